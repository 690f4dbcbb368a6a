' Walks a DataClass tree and hands its strings, with their level numbers, to a caller-supplied
' LevelEvent, building ReturnString from the results. The walk runs inside the constructor, which
' gives PushVisit to the root's Accept; PushVisit loops over a node's entries and gives itself to
' each child thread's Accept. In LevelDown mode, strings are buffered per level in mStack. When
' the walk moves up, each deeper level is joined, passed to the callback and pushed as one string
' into the level above, until level 1's result becomes ReturnString. In TopDown mode, strings go
' to the callback at once.
Namespace BelvoRo.VB
''' <summary>
''' レベルごとの処理
''' </summary>
Public Class LevelEventClass
    Private Const LOOP_LIMIT As Long = 1000
    Private mStack As DataClass
    Private mPreviousLevel As Short
    Private mReturnString As System.Text.StringBuilder
    ''' <summary>
    ''' Scratch text used only by Flush and emptied at its end.
    ''' </summary>
    Private mBufferString As String
    ''' <summary>メソッド定義</summary>
    Public Delegate Function LevelEvent(ByRef vObj As LevelEventClass, ByRef vString As String, ByRef vLevel As Short) As String
    Private mCallBackMethod As LevelEvent
    ''' <summary>イベントモード</summary>
    Public Enum enumEventMode
        ''' <summary>レベル下</summary>
        LevelDown = 0
        ''' <summary>深さ優先</summary>
        TopDown = 1
    End Enum
    ''' <summary>イベントモード</summary>
    Private mEventMode As Integer
    ''' <summary>
    ''' One entry per nested PushVisit call. The top of mLoopSw says whether the current node is
    ''' walked again, and the top of mLoopCount counts its passes.
    ''' </summary>
    Private mLoopSw As Stack
    Private mLoopCount As Stack
    Private mLoopRimit As Long
    Private mDropLevel As Integer


#Region "Property"
    Public ReadOnly Property ReturnString() As String
        Get
            Return mReturnString.ToString
        End Get
    End Property
    Public Property DropLevel() As Integer
        Get
            Return mDropLevel
        End Get
        Set(ByVal Value As Integer)
            mDropLevel = Value
        End Set
    End Property

    Public Property LoopRimit() As Long
        Get
            Return mLoopRimit
        End Get
        Set(ByVal Value As Long)
            mLoopRimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting LoopSw from the callback replaces the flag of the node being walked, and True makes
    ''' PushVisit walk that node's entries again after the current pass.
    ''' </summary>
    Public Property LoopSw() As Boolean
        Get
            If mLoopSw.Count = 0 Then
                Return False
            Else
                Return mLoopSw.Peek

            End If
        End Get
        Set(ByVal Value As Boolean)
            If mLoopSw.Count > 0 Then
                Call mLoopSw.Pop()
            End If
            Call mLoopSw.Push(Value)
        End Set
    End Property
    Public ReadOnly Property LoopCount() As Long
        Get

            If mLoopCount.Count = 0 Then
                Return 0
            Else
                Return mLoopCount.Peek
            End If
        End Get
    End Property
#End Region


    ''' <summary>
    ''' 文字列とレベルをバッファにプッシュする
    ''' </summary>
    ''' <param name="vString">文字列</param>
    ''' <param name="vLevel">レベル</param>
    Public Sub PushString(ByRef vString As String, ByRef vLevel As Short)
        ' A same or deeper level is only buffered. A shallower level first flushes each level left,
        ' from the deepest up.
        If mPreviousLevel = vLevel Then
            Call Push(vString, CStr(vLevel))
        ElseIf mPreviousLevel < vLevel Then
            Call Push(vString, CStr(vLevel))
        ElseIf mPreviousLevel > vLevel Then
            ' Going from level 3 back to 1 flushes 3 and then 2, so each level's text reaches its
            ' parent before the parent is flushed. Going deeper flushes nothing, even by several
            ' levels.
            For lLevel As Short = mPreviousLevel To vLevel + 1 Step -1
                Call Flush(lLevel)
            Next
            Call Push(vString, CStr(vLevel))
        End If
        mPreviousLevel = vLevel
    End Sub

    ''' <summary>
    ''' スタックをフラッシュする。
    ''' </summary>
    ''' <param name="vLevel">フラッシュするレベル</param>
    Public Sub Flush(Optional ByRef vLevel As Short = 1)
        Dim buf As String

        ' Pop takes the last entry and prepends it, so the buffer keeps push order: "a" then "b"
        ' gives "ab".
        While PopExists(CStr(vLevel))
            mBufferString = Pop(CStr(vLevel)) & mBufferString
        End While
        ' The result goes into the level above as one entry in place of the child strings. At
        ' level 1 it replaces ReturnString rather than adding to it.
        buf = mCallBackMethod(Me, mBufferString, vLevel)
        If vLevel > 1 Then
            Call Push(buf, CStr(vLevel - 1))
        Else
            mReturnString = New System.Text.StringBuilder(buf)
        End If
        mBufferString = ""
    End Sub

    Public Sub PushVisit(ByRef vObj As DataClass)
        Dim k As String
        Dim Visitor As DataClass.DelegateVisit
        Try

            Visitor = AddressOf PushVisit

            mLoopSw.Push(True)
            mLoopCount.Push(0)
            ' A pass repeats only if the callback sets LoopSw True during it, and stops once the
            ' count exceeds LoopRimit; with the default of 1000, passes 1 to 1000 run.
            While mLoopSw.Peek = True

                mLoopCount.Push(mLoopCount.Pop + 1)
                If mLoopCount.Peek > mLoopRimit Then
                    Exit While
                End If


                mLoopSw.Pop()
                mLoopSw.Push(False)
                For Each k In vObj.Key
                    ' Strings at a level below DropLevel go straight to the callback and their
                    ' results are appended. Deeper strings are skipped, but child threads are
                    ' still visited.
                    If vObj.DataType(k) = DataClass.eDataType.StringData Then
                        If mEventMode = enumEventMode.LevelDown Then
                            Call PushString(vObj.DataValue(k), vObj.LevelNo)
                        ElseIf mEventMode = enumEventMode.TopDown Then
                            If vObj.LevelNo < mDropLevel Then
                                mReturnString.Append(mCallBackMethod(Me, vObj.DataValue(k), vObj.LevelNo))
                            End If
                        End If
                    ElseIf vObj.DataType(k) = DataClass.eDataType.Thread Then
                        Call vObj.Thread(k).Accept(Visitor)
                    End If
                Next
            End While

            mLoopSw.Pop()
            mLoopCount.Pop()

        Catch ex As Exception
            ' Both stacks are popped before rethrowing so the enclosing calls still read their own
            ' entries.
            mLoopSw.Pop()
            mLoopCount.Pop()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' スタックにプッシュする
    ''' </summary>
    ''' <param name="vString">文字列</param>
    ''' <param name="vLevel">レベル</param>
    Private Sub Push(ByRef vString As String, ByRef vLevel As String)
        ' mStack keys one child thread per level number, as text, holding that level's pending
        ' strings in push order.
        If mStack.Exists(vLevel) Then
            Call mStack.Thread(vLevel).AddData(vString)
        Else
            Call mStack.CreateThread(vLevel).AddData(vString)
        End If
    End Sub

    ''' <summary>
    ''' スタックからポップする
    ''' </summary>
    ''' <param name="vLevel">レベル</param>
    ''' <returns>ポップした文字列</returns>
    Private Function Pop(ByRef vLevel As String) As String
        Dim data As DataClass

        Pop = ""
        If mStack.Exists(vLevel) Then
            data = mStack.Thread(vLevel)
            If data.Count > 0 Then
                Pop = data.DataValueOfNumber(data.Count)
                data.RemoveDataOfNumber(data.Count)
            End If
            data = Nothing
        End If

    End Function


    ''' <summary>
    ''' スタックにデータが存在するか確認する
    ''' </summary>
    ''' <param name="vLevel">レベル</param>
    ''' <returns>Boolean</returns>
    Private Function PopExists(ByRef vLevel As String) As Boolean
        PopExists = False
        If mStack.Exists(vLevel) Then
            If mStack.Thread(vLevel).Count > 0 Then
                PopExists = True
            End If
        End If
    End Function


    Private Sub Class_Initialize_Renamed()
        mReturnString = New System.Text.StringBuilder
        mStack = New DataClass
        mLoopCount = New Stack
        mLoopSw = New Stack
        mPreviousLevel = 1
        mDropLevel = 1000 '実質的に規制なし

        mLoopRimit = LOOP_LIMIT

    End Sub
    Public Sub New(ByRef vData As DataClass, ByRef vpLevelEvent As LevelEvent, Optional ByVal Value As enumEventMode = enumEventMode.LevelDown)
        MyBase.New()
        Class_Initialize_Renamed()


        mEventMode = Value

        Dim Visitor As DataClass.DelegateVisit
        Visitor = AddressOf PushVisit
        mCallBackMethod = vpLevelEvent

        Call vData.Accept(Visitor)

        ' Only LevelDown buffers, so only it needs the final flush of every level into ReturnString.
        If mEventMode = enumEventMode.LevelDown Then
            ' Levels are flushed from the last one seen down to 1, so whatever the walk left
            ' buffered is folded upward into ReturnString.
            For lLevel As Short = mPreviousLevel To 1 Step -1
                Call Flush(lLevel)
            Next
        End If

    End Sub
    Private Sub Class_Terminate_Renamed()
        mStack.Clear()
        mStack = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

End Class
End Namespace
