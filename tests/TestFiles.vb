''' <summary>
''' Temporary folders and Shift_JIS ini files for the tests.
''' </summary>
Module TestFiles
    Public Function NewTempFolder() As String
        Dim vPath As String = Path.Combine(Path.GetTempPath(), "edoc-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(vPath)
        Return vPath
    End Function

    ''' <summary>
    ''' Writes an ini: each line's leading "|" become tabs of depth, and " = " between key and
    ''' value becomes a tab.
    ''' </summary>
    Public Sub WriteIni(ByVal vFile As String, ByVal ParamArray vLines() As String)
        Dim vText As New Text.StringBuilder
        For Each vLine As String In vLines
            Dim vDepth As Integer = vLine.Length - vLine.TrimStart("|"c).Length
            vText.Append(New String(vbTab(0), vDepth) & vLine.Substring(vDepth).Replace(" = ", vbTab) & vbCrLf)
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(vFile))
        File.WriteAllText(vFile, vText.ToString, Text.Encoding.GetEncoding("Shift_JIS"))
    End Sub

    Public Function ReadSjis(ByVal vFile As String) As String
        Return File.ReadAllText(vFile, Text.Encoding.GetEncoding("Shift_JIS"))
    End Function
End Module
