''' <summary>
''' FileSystemClass's folder search, as GetFileList runs it.
''' </summary>
Public Class FileSystemTests

    <Fact>
    Public Sub CancelInASubfolderStopsTheWholeSearch()
        Dim vFolder As String = NewTempFolder()
        ' Two subfolders with one file each, so a search that went on after the first folder would
        ' also report y.xdw.
        For Each vName As String In {"a/x.xdw", "b/y.xdw"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(vFolder, vName)))
            File.WriteAllText(Path.Combine(vFolder, vName), "")
        Next
        Dim vFileSys As New FileSystemClass With {.FindOption = FileSystemClass.eFindOption.SearchSubFolder}
        Dim vFound As New List(Of String)
        AddHandler vFileSys.eFindFile, Sub(vFileName, vFolderName)
                                           vFound.Add(vFileName)
                                           ' Cancelling inside the first find ends the search; the
                                           ' assertion shows it does not go on into folder b.
                                           vFileSys.CancelGetFilesWithEvents = True
                                       End Sub

        vFileSys.GetFilesWithEvents(vFolder, "*.xdw")

        Assert.Equal({"x.xdw"}, vFound)
    End Sub
End Class
