Imports System.Text
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BelvoRo.VB
Public Class DataSaveLoadClass
    
    ''' <summary>
    ''' Target path for Save, Load and the line readers; Save and Load replace it only when given a
    ''' non-empty name, so a name given once stays in effect for later calls.
    ''' </summary>
    Private mFileName As String
    ''' <summary>
    ''' Maps each label header (the first tab field of a [!LABEL_ line) to the 1-based file line it
    ''' sits on. It is rebuilt by ReadFileOfLabelAnalyze before every Save.
    ''' </summary>
    Private mIndex As New DataClass
    ''' <summary>
    ''' Holds the lines from whichever reader ran last, keyed by line number. Each reader clears it
    ''' first, so it only ever holds one read's result.
    ''' </summary>
    Private mReadBuffer As New Collection
    ''' <summary>
    ''' Output lines produced by SaveVisit, already indented and escaped, waiting to be written as
    ''' one label section.
    ''' </summary>
    Private mWriteBuffer As New Collection
    ''' <summary>
    ''' Shift_JIS is used for every text read and write here; the binary routines do not use it.
    ''' </summary>
    Private mEncoding As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' When this holds any keys, LoadSub keeps only top-level threads whose key exists here, along
    ''' with everything nested under them. When it is empty, everything is loaded.
    ''' </summary>
    Private mLoadOptionOfThreadKey As New DataClass

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property

    Public ReadOnly Property LoadOptionOfThreadKey() As DataClass
        Get
            Return mLoadOptionOfThreadKey
        End Get
    End Property

    ''' <summary>
    ''' Serializes the whole DataClass graph with BinaryFormatter; FileMode.Create truncates an
    ''' existing file.
    ''' </summary>
    Shared Sub BinarySave(ByRef vData As DataClass, ByRef vFileName As String)
        Dim bf As New BinaryFormatter
        Using fs As New FileStream(vFileName, System.IO.FileMode.Create)
            bf.Serialize(fs, vData)
        End Using

    End Sub

    ''' <summary>
    ''' vData is ByRef because it is replaced by the newly deserialized object rather than filled
    ''' in. The file is opened read-only with shared read.
    ''' </summary>
    Shared Sub BinaryLoad(ByRef vData As DataClass, ByRef vFileName As String)
        Dim bf As New BinaryFormatter With {.Binder = New DataClassBinder}
        Using fs As New FileStream(vFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            vData = DirectCast(bf.Deserialize(fs), DataClass)
        End Using

    End Sub

    ''' <summary>
    ''' Lets BinaryLoad create only the types that a saved DataClass is made of: this assembly's
    ''' classes, Hashtable and ArrayList. Any other type in the file is refused before it is created.
    ''' </summary>
    Private Class DataClassBinder
        Inherits Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' The assembly name from the stream is ignored; the type name is first resolved
            ' against the assembly that defines DataClass.
            Dim vType As Type = GetType(DataClass).Assembly.GetType(typeName)
            If vType Is Nothing AndAlso (typeName = GetType(Hashtable).FullName OrElse typeName = GetType(ArrayList).FullName) Then
                vType = GetType(Hashtable).Assembly.GetType(typeName)
            End If
            If vType Is Nothing Then Throw New Runtime.Serialization.SerializationException("読み込めない型です。Type = " & typeName)
            Return vType
        End Function
    End Class

    Public Sub Save(ByRef vData As DataClass, Optional ByRef vFileName As String = "", Optional ByRef vLabel As String = "")
        Dim call_back As New DataClass.DelegateVisit(AddressOf SaveVisit)


        If vFileName <> "" Then mFileName = vFileName

        ' The file must be read before the StreamWriter below opens it with append False, which
        ' empties it. After that, mReadBuffer and mIndex hold the only copy of the old contents.
        ReadFileOfLabelAnalyze()
        Using fs As New System.IO.StreamWriter(mFileName, False, mEncoding)
            ' SaveVisit only appends, so the buffer is cleared before walking the data.
            mWriteBuffer.Clear()
            vData.Accept(call_back)
            Dim index As Integer
            Dim Str As String
            Dim label_no As Integer
            If mIndex.Exists("[!LABEL_" & vLabel & "]") Then
                index = 1
                For Each Str In mReadBuffer
                    ' Copies the lines before the label's recorded header line; the old header and
                    ' body are dropped.
                    If index >= mIndex.DataValue("[!LABEL_" & vLabel & "]") Then Exit For
                    fs.WriteLine(Str)
                    index = index + 1
                Next
                ' The header carries the count of body lines, which GetLineTotal reads back.
                fs.WriteLine("[!LABEL_" & vLabel & "]" & vbTab & mWriteBuffer.Count)
                For Each Str In mWriteBuffer
                    fs.WriteLine(Str)
                Next
                ' If another label follows this one in mIndex, copying resumes at that label's
                ' header line, which skips the old body whatever its length.
                If mIndex("[!LABEL_" & vLabel & "]") < mIndex.Count Then
                    label_no = mIndex.DataValueOfNumber(mIndex("[!LABEL_" & vLabel & "]") + 1)
                    index = 1
                    For Each Str In mReadBuffer
                        If index >= label_no Then fs.WriteLine(Str)
                        index = index + 1
                    Next
                End If
            Else
                For Each Str In mReadBuffer
                    fs.WriteLine(Str)
                Next
                fs.WriteLine("[!LABEL_" & vLabel & "]" & vbTab & mWriteBuffer.Count)
                For Each Str In mWriteBuffer
                    fs.WriteLine(Str)
                Next
            End If
            fs.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Builds the same section text in memory with CRLF line ends, for use with LoadString. The
    ''' header here has no line count; the label readers match headers by prefix, so they do not
    ''' need it.
    ''' </summary>
    Public Function GetSaveString(ByRef vData As DataClass, Optional ByRef vLabel As String = "") As String
        Dim call_back As New DataClass.DelegateVisit(AddressOf SaveVisit)


        mWriteBuffer.Clear()

        Dim Str As String
        Dim ReturnStr As String
        ReturnStr = "[!LABEL_" & vLabel & "]" & vbCrLf
        vData.Accept(call_back)
        For Each Str In mWriteBuffer
            ReturnStr = ReturnStr & Str & vbCrLf
        Next
        GetSaveString = ReturnStr
    End Function

    Public Sub Load(ByRef vData As DataClass, Optional ByRef vFileName As String = "", Optional ByRef vLabel As String = "")
        LoadSub(vData, "File", vFileName, vLabel)
    End Sub

    Public Sub LoadString(ByRef vData As DataClass, ByRef vString As String, Optional ByRef vLabel As String = "")
        LoadSub(vData, "String", vString, vLabel)
    End Sub

    ''' <summary>
    ''' Parses section lines into vData. The number of leading tabs gives the depth pos: depth 0
    ''' entries go to vData and deeper entries go to the last open thread. A line is
    ''' key&lt;tab&gt;value, or [!Thread]&lt;tab&gt;key&lt;tab&gt;name to open a child thread.
    ''' </summary>
    Private Sub LoadSub(ByRef vData As DataClass, ByRef vMode As String, Optional ByRef vFileName As String = "", Optional ByRef vLabel As String = "")
        Dim pos As Short                ' ポジション
        Dim str As String               ' 一行文字列
        Dim str_data() As String        ' 分解文字列格納用
        Dim thread_data As DataClass
        Dim thread_key_data As DataClass
        Dim thread_key_buffer As New Collection
        ' Index of the innermost open thread in thread_key_buffer (0-based), or -1 when none is
        ' open.
        Dim thread_key_counter As Short = -1
        Dim option_of_thread_key As Boolean

        If vData Is Nothing Then Exit Sub
        If vMode = "File" Then
            If vFileName <> "" Then mFileName = vFileName
            ReadFileOfLabelMode(vLabel)
        Else
            ReadStringOfLabelMode(vFileName, vLabel)
        End If

        For Each Str In mReadBuffer
            str_data = Nothing
            str_data = Split(Str, vbTab)
            ' A line with no tab has no key/value pair, so it is ignored.
            If UBound(str_data) = 0 Then
            Else
                For pos = 0 To UBound(str_data)
                    If str_data(pos) <> "" Then Exit For
                Next
                ' Blank and [!#] comment lines are filtered here as well, so they never change the
                ' thread filter state.
                If pos > UBound(str_data) OrElse (pos = UBound(str_data) AndAlso str_data(pos) = "") Then    'スペースの場合は無視
                ElseIf Left(str_data(pos), 4) = "[!#]" Then                             'コメントの場合は無視
                ElseIf mLoadOptionOfThreadKey.Count > 0 Then
                    ' Outside a selected thread, everything up to the next top-level [!Thread]
                    ' line is skipped. A top-level thread whose key is selected switches reading
                    ' on; any other keeps it off.
                    If option_of_thread_key = False Then
                        If str_data(0) <> "[!Thread]" Then Continue For
                        If UBound(str_data) >= 1 Then

                            If mLoadOptionOfThreadKey.Exists(str_data(1)) Then
                                option_of_thread_key = True
                            Else
                                option_of_thread_key = False
                                Continue For
                            End If
                        End If
                    Else
                        ' Inside a selected thread, only a new top-level [!Thread] can switch
                        ' reading off again; nested lines keep the current state.
                        If str_data(0) = "[!Thread]" Then
                            If UBound(str_data) >= 1 Then
                                If mLoadOptionOfThreadKey.Exists(str_data(1)) Then
                                    option_of_thread_key = True
                                Else
                                    option_of_thread_key = False
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                End If

                If pos > UBound(str_data) OrElse (pos = UBound(str_data) AndAlso str_data(pos) = "") Then Continue For
                If Left(str_data(pos), 4) = "[!#]" Then Continue For

                With thread_key_buffer
                    ' Closes threads at depth pos or deeper, so the top of the stack becomes the
                    ' parent for this line. Example: after a [!Thread] at depth 0 (counter 0) and
                    ' a nested [!Thread] at depth 1 (counter 1), a line at depth 1 pops once and
                    ' is added to the outer thread.
                    Do While (pos <= thread_key_counter) And (Not (pos = 0 And thread_key_counter = -1))
                        .Remove(.Count)
                        thread_key_counter -= 1
                    Loop
                End With

                If str_data(pos) = "[!Thread]" Then
                    If pos = 0 Then
                        thread_data = vData.CreateThread(Decode(str_data(pos + 1)))
                        thread_data.Name = Decode(str_data(pos + 2))                    'サムネイル名
                        thread_key_buffer.Add(thread_data)
                        thread_key_counter += 1
                    Else
                        ' Collection is 1-based, so Item(Count) is the innermost open thread.
                        thread_key_data = thread_key_buffer.Item(thread_key_buffer.Count).CreateThread(Decode(str_data(pos + 1)))
                        thread_key_data.Name = Decode(str_data(pos + 2))                    'サムネイル名
                        thread_key_buffer.Add(thread_key_data)
                        thread_key_counter += 1
                    End If
                Else
                    If pos = 0 Then
                        ' The key is the first field and the value the next one; AddData takes the
                        ' value first.
                        vData.AddData(Decode(str_data(pos + 1)), Decode(str_data(pos)))
                    Else
                        thread_key_buffer.Item(thread_key_buffer.Count).AddData(Decode(str_data(pos + 1)), Decode(str_data(pos)))
                    End If
                End If
            End If
        Next
        thread_key_buffer = Nothing
    End Sub

    Private Sub ReadFile(ByRef vStartNo As Integer, ByRef vEndNo As Integer)
        Dim line_no As Integer
        Dim Str As String

        mReadBuffer.Clear()
        If File.Exists(mFileName) = False Then Exit Sub
        Dim fs As New FileStream(mFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Using fs2 As New System.IO.StreamReader(fs, mEncoding)
            If vStartNo = 0 Then vStartNo = 1
            If vEndNo = 0 Then vEndNo = 9999999
            line_no = 1
            Do While fs2.EndOfStream = False And line_no < vEndNo
                Str = fs2.ReadLine
                If line_no >= vStartNo Then
                    mReadBuffer.Add(Str, line_no)
                End If
                line_no = line_no + 1
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Buffers only the body of the first section whose header begins with [!LABEL_ plus vLabel and
    ''' ], and stops at the next header. A missing file or label leaves the buffer empty, so Load
    ''' then adds nothing.
    ''' </summary>
    Private Sub ReadFileOfLabelMode(ByRef vLabel As String)
        Dim line_no As Integer
        Dim Str As String
        Dim catch_str As Boolean

        mReadBuffer.Clear()
        If File.Exists(mFileName) = False Then Exit Sub

        Dim fs As New FileStream(mFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Using fs2 As New System.IO.StreamReader(fs, mEncoding)
            line_no = 1
            Do While fs2.EndOfStream = False
                Str = fs2.ReadLine
                ' Like matches any line that starts with [!LABEL_ and has a later ]; the bracket
                ' classes stand for literal brackets.
                If Str Like "[[]!LABEL_*[]]*" Then
                    ' This is a prefix match, so the count after the tab is ignored. A longer
                    ' label such as AB still does not match A, because the closing bracket is part
                    ' of the compared text.
                    If Left(Str, Len("[!LABEL_" & vLabel & "]")) = "[!LABEL_" & vLabel & "]" Then
                        catch_str = True
                    Else
                        If catch_str = True Then Exit Do
                    End If
                Else
                    If catch_str = True Then mReadBuffer.Add(Str, line_no)
                End If
                line_no = line_no + 1
            Loop
        End Using

    End Sub

    Private Sub ReadStringOfLabelMode(ByRef vString As String, ByRef vLabel As String)
        Dim line_no As Integer = 0
        Dim Str As String
        Dim catch_str As Boolean

        mReadBuffer.Clear()
        If vString Is Nothing Then Exit Sub

        ' Splits on CRLF, matching GetSaveString; keys start at 0 here but only need to be unique.
        For Each Str In Split(vString, vbCrLf)
            If Str Like "[[]!LABEL_*[]]*" Then
                If Left(Str, Len("[!LABEL_" & vLabel & "]")) = "[!LABEL_" & vLabel & "]" Then
                    catch_str = True
                Else
                    If catch_str = True Then Exit For
                End If
            Else
                If catch_str = True Then mReadBuffer.Add(Str, line_no)
            End If
            line_no = line_no + 1
        Next

    End Sub

    ''' <summary>
    ''' Reads the whole file into mReadBuffer and records each header's line number in mIndex, which
    ''' gives Save everything it needs to rewrite the file.
    ''' </summary>
    Private Sub ReadFileOfLabelAnalyze()
        Dim line_no As Integer
        Dim Str As String

        mReadBuffer.Clear()
        mIndex.Clear()
        If File.Exists(mFileName) = False Then Exit Sub

        Dim fs As New FileStream(mFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)

        Using fs2 As New System.IO.StreamReader(fs, mEncoding)
            line_no = 1
            Do While fs2.EndOfStream = False
                Str = fs2.ReadLine
                If Str Like "[[]!LABEL_*[]]*" Then
                    mIndex.AddData(line_no, Str.Split(vbTab)(0))
                End If
                mReadBuffer.Add(Str, line_no)
                line_no = line_no + 1
            Loop
        End Using

    End Sub

    ''' <summary>
    ''' Returns the second tab field of a header line, which is the body count written by Save, or 0
    ''' when there is none. A non-numeric field raises a conversion error.
    ''' </summary>
    Private Function GetLineTotal(ByRef vString As String) As Integer
        Dim label_line As Integer = 0

        If vString.Split(vbTab).GetLength(0) >= 2 Then
            label_line = vString.Split(vbTab)(1)
        End If
        Return label_line
    End Function

    ''' <summary>
    ''' Walks one DataClass level. String entries become indented key&lt;tab&gt;value lines and
    ''' Reference entries are left out. Every other entry is written as a [!Thread] line and then
    ''' visited recursively, so its children follow the thread header one tab deeper.
    ''' </summary>
    Public Sub SaveVisit(ByRef vObj As DataClass)
        Dim key As String
        Dim call_back As New DataClass.DelegateVisit(AddressOf SaveVisit)


        For Each key In vObj.Key
            If vObj.DataType(key) = DataClass.eDataType.StringData Then
                ' The indent is LevelNo minus one tabs, which LoadSub reads back as the depth.
                mWriteBuffer.Add(New String(vbTab, vObj.LevelNo - 1) & Encode(key) & vbTab & Encode(vObj.DataValue(key)))
            ElseIf vObj.DataType(key) = DataClass.eDataType.Reference Then
            Else
                mWriteBuffer.Add(New String(vbTab, vObj.LevelNo - 1) & "[!Thread]" & vbTab & Encode(key) & vbTab & Encode(vObj.Thread(key).Name))
                vObj.Thread(key).Accept(call_back)
            End If
        Next
    End Sub

    Private Function Encode(ByRef vText As String) As String
        Dim String_Builder As New StringBuilder(vText)
        ' CRLF is replaced before lone CR and LF, so a pair becomes one [!CrLf] token. Escaping
        ' keeps each value on one line with no stray tabs.
        Return String_Builder.Replace(vbTab, "[!Tab]").Replace(vbCrLf, "[!CrLf]").Replace(vbCr, "[!Cr]").Replace(vbLf, "[!Lf]").ToString
    End Function

    Private Function Decode(ByRef vText As String) As String
        Dim String_Builder As New StringBuilder(vText)
        ' Reverses Encode in the same order.
        Return String_Builder.Replace("[!Tab]", vbTab).Replace("[!CrLf]", vbCrLf).Replace("[!Cr]", vbCr).Replace("[!Lf]", vbLf).ToString
    End Function

End Class
End Namespace
