' Splits a text into a nested DataClass tree by pairs of start and end tags, so that text between
' a pair sits deeper than the text around it. AnalyzeString turns the tags into regex patterns,
' escaping them unless RegEx is set. PreAnalyze then records every tag match in mAnalyzeData in
' text order. DeleteOnceTag can drop unpaired tags, and PreAnalyzeCheck compares the numbers of
' starts and ends. Only when those match does the main loop cut the text at the recorded tags and
' give each piece to AddString, which strips DeleteString and splits by the separator. The result
' is read from Data.
Namespace BelvoRo.VB

''' <summary>
''' レベルごとに解析する
''' </summary>
Public Class LevelAnalyzeClass

    ''' <summary>分解する文字列</summary>
    Private mData As DataClass
    ''' <summary>解析データ</summary>
    Private mAnalyzeData As DataClass
    ''' <summary>保留ポイント</summary>
    Private mSavePoint As Integer
    ''' <summary>解析対象文字列</summary>
    Private mTargetString As String
    ''' <summary>解析対象文字列</summary>
    Private mStartString As String
    ''' <summary>解析対象文字列</summary>
    Private mEndString As String
    ''' <summary>開始・終了文字列の正規表現（RegEx が False ならエスケープしたもの）</summary>
    Private mStartPattern As String
    Private mEndPattern As String
    ''' <summary>解析除去対象文字列</summary>
    Private mDeleteString As String = ""
    ''' <summary>
    ''' When True the tag text is not stored and the enclosed text sits one level below its
    ''' surroundings. When False the tag text sits one level below and the enclosed text two levels
    ''' below.
    ''' </summary>
    Private mOmitTag As Boolean
    ''' <summary>
    ''' When True StartString and EndString are used as regular expressions as given; when False
    ''' Quotemeta escapes them first.
    ''' </summary>
    Private mRegEx As Boolean
    ''' <summary>
    ''' Set only by PreAnalyzeCheck, so the early returns of AnalyzeString for empty input leave the
    ''' message of an earlier call in place.
    ''' </summary>
    Private mAnalyzeError As String
    Private mOceTagDelete As Boolean

#Region "Property"

    Public Property TargetString() As String
        Get
            Return mTargetString
        End Get
        Set(ByVal Value As String)
            mTargetString = Value
        End Set
    End Property

    Public Property StartString() As String
        Get
            Return mStartString
        End Get
        Set(ByVal Value As String)
            mStartString = Value
        End Set
    End Property

    Public Property EndString() As String
        Get
            Return mEndString
        End Get
        Set(ByVal Value As String)
            mEndString = Value
        End Set
    End Property

    Public Property OmitTag() As Boolean
        Get
            Return mOmitTag
        End Get
        Set(ByVal Value As Boolean)
            mOmitTag = Value
        End Set
    End Property

    Public Property RegEx() As Boolean
        Get
            Return mRegEx
        End Get
        Set(ByVal Value As Boolean)
            mRegEx = Value
        End Set
    End Property

    ''' <summary>
    ''' 除去文字列
    ''' </summary>
    Public Property DeleteString() As String
        Get
            Return mDeleteString
        End Get
        Set(ByVal Value As String)
            mDeleteString = Value
        End Set
    End Property
    ''' <summary>
    ''' 解析エラー文字列
    ''' </summary>
    Public ReadOnly Property AnalyzeError() As String
        Get
            Return mAnalyzeError
        End Get
    End Property

    ''' <summary>
    ''' 開始終了変数が同一の場合対になっていない変数は削除する
    ''' </summary>
    Public Property OceTagDelete() As Boolean
        Get
            Return mOceTagDelete
        End Get
        Set(ByVal Value As Boolean)
            mOceTagDelete = Value
        End Set
    End Property

    ''' <summary>
    ''' Root of the result tree. AnalyzeString adds to it without clearing it, so a second call
    ''' appends to the earlier result unless a new DataClass is assigned first.
    ''' </summary>
    Public Property Data() As DataClass
        Get
            Return mData
        End Get
        Set(ByVal Value As DataClass)
            mData = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' 複数の文字列を指示にしたがって分解する
    ''' </summary>
    ''' <param name="vTargetString">解析対象文字列</param>
    ''' <param name="vStartString">開始文字列</param>
    ''' <param name="vEndString">終了文字列</param>
    ''' <param name="vSeparator">分離文字列</param>
    Public Sub AnalyzeString(Optional ByRef vTargetString As String = "", Optional ByRef vStartString As String = "", Optional ByRef vEndString As String = "", Optional ByRef vSeparator As String = "")
        Dim pos As Integer
        Dim s As String
        Dim CurrentThread As DataClass
        Dim TargetThread As DataClass

        ' Any runtime error here, including the raise for an unmatched end tag below, goes to L0
        ' and is raised again as error 5000 with a wrapping message.
        On Error GoTo L0


        ' An empty argument keeps the value already set through the property, so callers may set
        ' properties and pass nothing. If a value is still empty, the method returns without
        ' touching Data or AnalyzeError.
        If vTargetString <> "" Then
            mTargetString = vTargetString
        End If
        If mTargetString = "" Then
            Exit Sub
        End If

        If vStartString <> "" Then
            mStartString = vStartString
        End If
        If mStartString = "" Then
            Exit Sub
        End If

        If vEndString <> "" Then
            mEndString = vEndString
        End If
        If mEndString = "" Then
            Exit Sub
        End If

        ' The escaped form goes to the patterns only, so StartString and EndString keep the given
        ' text, and a later call that reuses them escapes them only once.
        mStartPattern = If(mRegEx, mStartString, Quotemeta(mStartString))
        mEndPattern = If(mRegEx, mEndString, Quotemeta(mEndString))


        ' Fills mAnalyzeData with one entry per tag match, each holding Type, AllString and a
        ' 1-based StartPoint. Entries of an earlier call are dropped first.
        mAnalyzeData.Clear()
        PreAnalyze()

        If mOceTagDelete = True Then
            DeleteOnceTag()
        End If

        ' Only counts are compared, so "</b>x<b>" passes here and fails in the loop instead, when
        ' its End is met at the root.
        If PreAnalyzeCheck() = False Then
            Exit Sub
        End If

        pos = 1
        ' pos is the 1-based index of the first character not yet stored, and CurrentThread is the
        ' node receiving text, starting at the root.
        CurrentThread = mData


        For Each s In mAnalyzeData.Key
            TargetThread = mAnalyzeData.Thread(s)

            '開始位置までを追加
            AddString(CurrentThread, Mid(mTargetString, pos, CInt(TargetThread.DataValue("StartPoint")) - pos), vSeparator)

            ' Trace "a<b>c</b>d" with tags "<b>" and "</b>" and OmitTag False. The Start at 2
            ' stores "a" in the root, sets pos to 5, and opens a child holding "<b>" plus a
            ' grandchild. The End at 6 stores "c" (Mid from 5, length 1) in the grandchild, sets
            ' pos to 10, and stores "</b>" in the child. The tail then stores "d" in the root.
            Select Case TargetThread.DataValue("Type")
                Case "Start"
                    ' pos skips the text actually matched, so a regex tag advances by its match
                    ' length rather than its pattern length. Adjacent tags give an empty piece
                    ' that AddString still stores.
                    pos = CInt(TargetThread.DataValue("StartPoint")) + Len(TargetThread.DataValue("AllString"))
                    CurrentThread = CurrentThread.CreateThread
                    If mOmitTag = False Then
                        'タグは省略しない場合
                        CurrentThread.AddData(TargetThread.DataValue("AllString"))
                        CurrentThread = CurrentThread.CreateThread
                    End If
                Case "End"
                    pos = CInt(TargetThread.DataValue("StartPoint")) + Len(TargetThread.DataValue("AllString"))
                    If CurrentThread.Parent Is Nothing Then
                        Err.Raise(5000, , "LevelAnalyzeClass2 AnalyzeStringでエラーが発生しました。" & vbCrLf & _
                                     "ErrNo = " & Err.Number & " " & Err.Description)
                    End If
                    CurrentThread = CurrentThread.Parent
                    ' Mirrors the Start case: the tag sits one level above the enclosed text, so a
                    ' second step up returns to the level outside the pair.
                    If mOmitTag = False Then
                        'タグは省略しない場合
                        CurrentThread.AddData(TargetThread.DataValue("AllString"))
                        CurrentThread = CurrentThread.Parent
                    End If

            End Select
            TargetThread = Nothing
        Next

        '終了位置から最後までを追加
        If Len(mTargetString) >= pos Then
            AddString(CurrentThread, Mid(mTargetString, pos, (Len(mTargetString) - pos + 1)), vSeparator)
        Else
            CurrentThread.AddData("")
        End If
        CurrentThread = Nothing
        Exit Sub

L0:
        Err.Raise(5000, , "LevelAnalyzeClass AnalyzeStringでエラーが発生しました。" & vbCrLf & _
                     "ErrNo = " & Err.Number & " " & Err.Description)
    End Sub

    ''' <summary>
    ''' 文字列をスレッドに追加する
    ''' </summary>
    ''' <param name="vCurrentThread">データ格納スレッド</param>
    ''' <param name="vWkString">データ文字列</param>
    ''' <param name="vSeparator">分離文字列</param>
    Private Sub AddString(ByRef vCurrentThread As DataClass, ByVal vWkString As String, ByRef vSeparator As String)
        Dim LineKey As String
        Dim LineData As DataClass
        Dim SplitLine As SplitClass


        SplitLine = New SplitClass

        ' DeleteString is a regex pattern removed from each text piece before splitting. Tag text
        ' is stored directly by AnalyzeString and never passes through here.
        If mDeleteString.Length <> 0 Then
            vWkString = System.Text.RegularExpressions.Regex.Replace(vWkString, mDeleteString, "")
        End If

        ' With a separator, each piece SplitClass returns becomes its own entry, in order. Without
        ' one, the whole piece, even an empty one, is a single entry.
        If vSeparator.Length <> 0 Then
            SplitLine.Data.Clear()
            SplitLine.SplitRegex(vWkString, vSeparator)
            '分離した行を追加
            LineData = SplitLine.Data
            For Each LineKey In LineData.Key
                vCurrentThread.AddData(LineData.DataValue(LineKey))
            Next
            LineData = Nothing
        Else
            '行そのままの場合
            vCurrentThread.AddData(vWkString)
        End If

    End Sub


    ''' <summary>
    ''' 事前分析
    ''' </summary>
    Private Sub PreAnalyze()
        ' Identical start and end patterns cannot be told apart by text, so that case takes the
        ' same-tag path, which assigns Start and End by order.
        If mStartPattern = mEndPattern Then
            PreAnalyzeOfSameTags()
        Else
            PreAnalyzeOfDifferentTags()
        End If
    End Sub
    ''' <summary>
    ''' 開始終了変数が異なる場合の事前分析
    ''' </summary>
    Private Sub PreAnalyzeOfDifferentTags()
        Dim rgx As System.Text.RegularExpressions.Regex
        Dim mc As System.Text.RegularExpressions.Match
        Dim tg As DataClass
        Dim wkRgx As System.Text.RegularExpressions.Regex
        Dim wkMc As System.Text.RegularExpressions.Match

        ' One alternation finds both tags in a single left-to-right scan, so records come out in
        ' text order.
        rgx = New System.Text.RegularExpressions.Regex(mStartPattern & "|" & mEndPattern)
        mc = rgx.Match(mTargetString)
        Do While mc.Success = True
            tg = mAnalyzeData.CreateThread
            wkRgx = New System.Text.RegularExpressions.Regex(mStartPattern)
            wkMc = wkRgx.Match(mc.Value)
            ' A match is a Start only when the start pattern's first match is the whole matched
            ' text. For start "a" and end "ba", the match "ba" contains "a", but "a" is not "ba",
            ' so it is recorded as an End. StartPoint is Index + 1 to fit the 1-based Mid.
            If wkMc.Success = True Then
                If mc.Value = wkMc.Value Then
                    tg.AddData("Start", "Type")
                    tg.AddData(mc.Value, "AllString")
                    tg.AddData(mc.Index + 1, "StartPoint")
                Else
                    tg.AddData("End", "Type")
                    tg.AddData(mc.Value, "AllString")
                    tg.AddData(mc.Index + 1, "StartPoint")
                End If
            Else
                tg.AddData("End", "Type")
                tg.AddData(mc.Value, "AllString")
                tg.AddData(mc.Index + 1, "StartPoint")
            End If

            tg = Nothing
            mc = mc.NextMatch
        Loop

    End Sub

    ''' <summary>
    ''' 開始終了変数が同一の場合の事前分析
    ''' </summary>
    Private Sub PreAnalyzeOfSameTags()
        Dim mc As System.Text.RegularExpressions.Match
        Dim rgx As System.Text.RegularExpressions.Regex
        Dim tg As DataClass

        Dim target As Boolean = False

        rgx = New System.Text.RegularExpressions.Regex(mStartPattern)

        mc = rgx.Match(mTargetString)
        ' Matches alternate Start, End, Start and so on by position. In "x$a$y$b$" with "$" as the
        ' tag, the four matches are Start, End, Start, End; an odd count leaves a trailing Start.
        Do While mc.Success = True
            tg = mAnalyzeData.CreateThread
            If target = False Then
                tg.AddData("Start", "Type")
                tg.AddData(mc.Value, "AllString")
                tg.AddData(mc.Index + 1, "StartPoint")
            Else
                tg.AddData("End", "Type")
                tg.AddData(mc.Value, "AllString")
                tg.AddData(mc.Index + 1, "StartPoint")
            End If
            tg = Nothing
            target = Not target
            mc = mc.NextMatch
        Loop

    End Sub

    ''' <summary>
    ''' 事前分析のチェック
    ''' </summary>
    ''' <returns>開始タグと終了タグの数が一致した場合True</returns>
    Private Function PreAnalyzeCheck() As Boolean
        Dim k As Object
        Dim startcnt As Short
        Dim endcnt As Short

        For Each k In mAnalyzeData.Key
            If mAnalyzeData.Thread(k).DataValue("Type") = "Start" Then
                startcnt = startcnt + 1
            End If
            If mAnalyzeData.Thread(k).DataValue("Type") = "End" Then
                endcnt = endcnt + 1
            End If
        Next

        If startcnt = endcnt Then
            mAnalyzeError = ""
            Return True
        Else
            mAnalyzeError = "開始タグと終了タグの数が一致しませんでした。"
            Return False
        End If

    End Function


    ''' <summary>
    ''' 開始タグ、終了タグが一つの場合は削除
    ''' </summary>
    Private Sub DeleteOnceTag()
        Dim j As Integer
        Dim k As String
        Dim prevType As String
        Dim prevNo As Integer
        Dim deletetg As DataClass
        Dim deleteno As Integer

        deletetg = New DataClass


        j = 1
        prevType = ""
        ' j is the 1-based position of the current record and prevNo that of the previous one. A
        ' Start after a Start drops the earlier Start, and an End after an End drops the earlier
        ' End. An End with nothing before it drops itself, and a Start left at the end is dropped
        ' after the loop. Trace S,S,E,E,E: positions 1, 3 and 4 are marked, leaving S at 2 and E
        ' at 5.
        For Each k In mAnalyzeData.Key
            If mAnalyzeData.Thread(k).DataValue("Type") = "Start" Then
                '開始タグの場合

                If prevType = "Start" Then
                    deletetg.AddData(prevNo)
                End If
                prevType = "Start"
                prevNo = j
            ElseIf mAnalyzeData.Thread(k).DataValue("Type") = "End" Then
                '終了タグの場合

                If prevType = "End" Then
                    deletetg.AddData(prevNo)
                End If
                If prevType = "" Then
                    deletetg.AddData(j)
                End If
                prevType = "End"
                prevNo = j
            End If
            j = j + 1
        Next k

        If prevType = "Start" And prevNo <> 0 Then
            deletetg.AddData(prevNo)
        End If

        ' Positions are marked in rising order, so reversing removes the highest first and each
        ' lower position still points at its record.
        deletetg.Reverse()
        For Each k In deletetg.Key
            deleteno = deletetg.DataValue(k)
            mAnalyzeData.RemoveDataOfNumber(deleteno)
        Next
        deletetg = Nothing
    End Sub


    ''' <summary>
    ''' 正規表現の文字をメタ文字とする
    ''' </summary>
    ''' <param name="vString">対象文字列</param>
    ''' <returns>メタ文字列</returns>
    Public Function Quotemeta(ByRef vString As String) As String
        Dim rgx As System.Text.RegularExpressions.Regex

        ' Escapes + ? . * ^ $ ( ) [ ] { } | \ and / with a backslash, so "a.b" becomes "a\.b";
        ' other characters pass unchanged.
        rgx = New System.Text.RegularExpressions.Regex("([\+\?\.\*\^\$\(\)\[\]\{\}\|\\\/])")
        Quotemeta = rgx.Replace(vString, "\$1")
    End Function


    Private Sub Class_Initialize_Renamed()
        mData = New DataClass
        mAnalyzeData = New DataClass
        mSavePoint = 0
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        mAnalyzeData = Nothing
        mData = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

End Class
End Namespace
