''' <summary>
''' AppFileListClass: the job's file list in SQLite.
''' </summary>
Public Class AppFileListTests

    <Fact>
    Public Sub FilesAddedInATransactionAreReadBackInNoOrderAndANewListStartsEmpty()
        Dim vDb As String = Path.Combine(NewTempFolder(), "list.db")
        Dim vList As New AppFileListClass(vDb)
        vList.BeginTransaction()
        For I As Integer = 1 To 11
            vList.AddFileList("InputFileList", "C:\in\", "f" & I & ".xdw", CStr(I))
        Next
        vList.Commit()
        vList.DisConnect()

        Assert.Equal(Enumerable.Range(1, 11).Select(Function(I) "f" & I & ".xdw"), ReadFileNames(vDb))

        Dim vAgain As New AppFileListClass(vDb)
        vAgain.DisConnect()
        Assert.Empty(ReadFileNames(vDb))
    End Sub

    Private Function ReadFileNames(ByVal vDb As String) As List(Of String)
        Dim vNames As New List(Of String)
        Dim vSQL As New SQLiteClass(vDb)
        vSQL.Read(Sub(vReader, vLine) vNames.Add(vReader.GetString("FileName")), "select FileName from FileList order by No")
        vSQL.Disconnect()
        Return vNames
    End Function
End Class
