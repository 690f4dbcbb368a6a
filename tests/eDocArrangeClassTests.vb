''' <summary>
''' eDocArrangeClass running a job over FileList or over the SQLite list, as ServiceMain calls it.
''' </summary>
Public Class eDocArrangeClassTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets a fresh folder, ini and a.xdw.
    ''' </summary>
    Private mFolder As String = NewTempFolder()
    Private mAC As New eDocArrangeDll.eDocArrangeClass
    Private mMail As New StructuredDataClass

    Public Sub New()
        WriteIni(Path.Combine(mFolder, "eDocArrangement.ini"),
            "[!LABEL_ProcSet]", "Job1 = Job1",
            "[!LABEL_DetailSet]", "[!Thread] = \Job1\ = Job1", "|[!Thread] = chkProcScheduleSw = ", "||Value = 1")
        File.WriteAllText(Path.Combine(mFolder, "a.xdw"), "")
        ' Order matters: the settings are loaded, then the caller name is set and the log and
        ' message targets are registered, all before any job runs.
        mAC.AllLoadSetting(Path.Combine(mFolder, "eDocArrangement.ini"), False)
        mAC.CallProgramName = "Test"
        ' Msg1 writes Job1's log file. Msg2 stores each message as a thread in mMail, which
        ' Messages reads back.
        mAC.Msg.SetControlPropertyOfLog("Msg1", mAC.SetLogSet("Job1"))
        mAC.Msg.RegisterControl("Msg2", mMail, eDocArrangeDll.enumMessageControlClassControlName.StructuredData)
    End Sub

    Private Function Messages() As String()
        ' Each stored message becomes "Status Message", in key order, for example "OK
        ' 処理しました。FileName = …".
        Return mMail.RefDataKey.Cast(Of String).Select(Function(k) mMail.Thread(k).DataValue("Status") & " " & mMail.Thread(k).DataValue("Message")).ToArray
    End Function

    <Fact>
    Public Sub JobRunsOverFileListReportingEachFileAndLogsIt()
        For Each vFile As String In {Path.Combine(mFolder, "a.xdw"), Path.Combine(mFolder, "gone.xdw")}
            ' gone.xdw is never created, so it yields the error message that sits between the
            ' start and end lines.
            mAC.FileList.CreateThread(vFile).AddData(vFile, "フルパスファイル名")
        Next

        ' The calls go in this order: CheckCondition, then EntryExecProc, then ExecProc.
        Assert.True(mAC.CheckCondition("Job1"))
        mAC.EntryExecProc("Job1")
        mAC.ExecProc()

        Dim vMessages() As String = Messages()
        Assert.Equal({"OK Test : 処理 (Job1) を開始します。", "OK 処理しました。FileName = " & Path.Combine(mFolder, "a.xdw")}, vMessages.Take(2))
        Assert.StartsWith("ERR ファイルを開けません。FileName = " & Path.Combine(mFolder, "gone.xdw") & " ", vMessages(2))
        Assert.Equal("OK Test : 処理 (Job1) を終了しました。", vMessages(3))
        ' The log is expected to hold four lines: start, one success, one error and end.
        Assert.Equal(4, File.ReadAllLines(Path.Combine(mFolder, "log", "Job1.log")).Length)
    End Sub

    <Fact>
    Public Sub JobThatTheSettingsLackIsRefused()
        Assert.False(mAC.CheckCondition("Job2"))
        Assert.Equal({"ERR 処理 (Job2) の設定が見つかりません。"}, Messages)
    End Sub

    <Fact>
    Public Sub JobRunsOverTheDatabaseListInNoOrder()
        Dim vDb As String = Path.Combine(mFolder, "list.db")
        With New AppFileListClass(vDb)
            ' The rows go in with gone.xdw first, yet a.xdw is expected to be reported first.
            .AddFileList("InputFileList", FileSystemClass.AddYen(mFolder), "gone.xdw", "2")
            .AddFileList("InputFileList", FileSystemClass.AddYen(mFolder), "a.xdw", "1")
            .DisConnect()
        End With
        ' Setting DbFilePath makes the job run over this database instead of FileList.
        mAC.DbFilePath = vDb

        mAC.EntryExecProc("Job1")
        mAC.ExecProc()

        Assert.Equal("OK 処理しました。FileName = " & FileSystemClass.AddYen(mFolder) & "a.xdw", Messages(1))
        Assert.StartsWith("ERR ファイルを開けません。FileName = " & FileSystemClass.AddYen(mFolder) & "gone.xdw", Messages(2))
    End Sub

    <Fact>
    Public Sub CancelFileFlagStopsTheJobBeforeItsNextFile()
        mAC.FileList.CreateThread("a").AddData(Path.Combine(mFolder, "a.xdw"), "フルパスファイル名")
        ' The flag is set before the job starts, so the job stops after its start line and before
        ' it handles any file.
        mAC.CancelFileFlag = True

        mAC.EntryExecProc("Job1")
        mAC.ExecProc()

        Assert.Equal({"OK Test : 処理 (Job1) を開始します。", "ERR 処理 (Job1) を中止しました。"}, Messages)
    End Sub
End Class
