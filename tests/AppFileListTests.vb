''' <summary>
''' AppFileListClass: the job's file list in SQLite.
''' </summary>
Public Class AppFileListTests

    <Fact>
    Public Sub FilesAddedInATransactionAreReadBackInNoOrderAndANewListStartsEmpty()
        ' Each test uses a new folder, so the list database file is created by the constructor
        ' below rather than reopened.
        Dim vDb As String = Path.Combine(NewTempFolder(), "list.db")
        Dim vList As New AppFileListClass(vDb)
        vList.BeginTransaction()
        ' Eleven rows make the order check meaningful: read back by No, f10 and f11 must follow
        ' f9, which holds only if No sorts as a number, not as text where "10" would come before
        ' "2".
        For I As Integer = 1 To 11
            vList.AddFileList("InputFileList", "C:\in\", "f" & I & ".xdw", CStr(I))
        Next
        vList.Commit()
        vList.DisConnect()

        Assert.Equal(Enumerable.Range(1, 11).Select(Function(I) "f" & I & ".xdw"), ReadFileNames(vDb))

        ' Opening the same file with a new AppFileListClass is expected to leave FileList empty,
        ' so a new list does not carry the rows of an earlier run.
        Dim vAgain As New AppFileListClass(vDb)
        vAgain.DisConnect()
        Assert.Empty(ReadFileNames(vDb))
    End Sub

    <Fact>
    Public Sub InsertAfterARankQueryAndAClearedItemListKeepsEachValueWithItsColumn()
        Dim vList As New AppFileListClass(Path.Combine(NewTempFolder(), "list.db"))
        Dim vSql As New SqlCreateClass(New SqlModuleSQLite, vList.SQL)
        vSql.AddTable("FileList")
        vSql.CreateRank("ProcNo", "ProcNo", "1", {"ProcName"}, {SqlCreateClass.enumOrder.ASC}, "select ProcNo from ProcNo")
        vSql.PushItemAndValue("FileName", "a.xdw")
        vSql.PushItemAndValue("No", "1")
        ' ClearItemAndValue drops the two pairs pushed above; the single row read back shows that
        ' neither a.xdw nor anything from CreateRank's query reaches the insert.
        vSql.ClearItemAndValue()

        ' T_NUMERIC stores "1,000" as the number 1000, which the cast to text reads back without
        ' the comma.
        vSql.PushItemAndValue("No", "1,000", SqlCreateClass.enumDataType.T_NUMERIC)
        vSql.PushItemAndValue("FileName", "b.xdw")
        vList.SQL.ExecuteNonQuery(vSql.CreateInsert)

        Dim vRows As New List(Of String)
        vList.SQL.Read(Sub(vReader, vLine) vRows.Add(vReader.GetString("FileName") & " " & vReader.GetString("No")), "select FileName, cast(No as text) as No from FileList")
        vList.DisConnect()
        Assert.Equal({"b.xdw 1000"}, vRows)
        ' EscapeDateTime turns the slashes into dashes, doubles the single quote and wraps the
        ' value in quotes.
        Assert.Equal("'2020-01-02 10''00'", New SqlModuleSQLite().EscapeDateTime("2020/01/02 10'00"))
    End Sub

    Private Function ReadFileNames(ByVal vDb As String) As List(Of String)
        Dim vNames As New List(Of String)
        Dim vSQL As New SQLiteClass(vDb)
        vSQL.Read(Sub(vReader, vLine) vNames.Add(vReader.GetString("FileName")), "select FileName from FileList order by No")
        vSQL.Disconnect()
        Return vNames
    End Function
End Class
