''' <summary>
''' ServiceMain as the service host runs it: OnStart with an ini in a temporary folder
''' ($XDG_CONFIG_HOME), the timer, OnStop.
''' </summary>
<Collection("ServiceMain")>
Public Class ServiceMainTests
    Implements IDisposable

    ''' <summary>
    ''' Exposes the protected OnStart and OnStop of ServiceMain so each test can start and stop the
    ''' service directly, without a service controller.
    ''' </summary>
    Private Class TestService
        Inherits ServiceMain
        Public Sub StartService()
            OnStart(Nothing)
        End Sub
        Public Sub StopService()
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test gets its own empty
    ''' config and document folders; nothing here deletes them afterwards.
    ''' </summary>
    Private mConfig As String = NewTempFolder()
    Private mDocs As String = NewTempFolder()
    Private mService As New TestService

    ''' <summary>
    ''' The ini, the job logs and the temp SQLite list all live under this folder inside the
    ''' redirected config home, so RunJob and the SQLite test read their files from here.
    ''' </summary>
    Private ReadOnly Property IniFolder() As String
        Get
            Return Path.Combine(mConfig, "BelvoRo", "eDocArrangement")
        End Get
    End Property

    ''' <summary>
    ''' These variables are process-wide and must be set before StartService runs; the Collection
    ''' attribute keeps these tests from running in parallel over them. MONO_EVENTLOG_TYPE with
    ''' "local:" makes Mono write event-log entries as files under mConfig, which the expired-trial
    ''' test reads.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mConfig)
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(mConfig, "eventlog"))
    End Sub

    ''' <summary>
    ''' Stopping here keeps one test's timer from running on into the next. In the SQLite test the
    ''' service has already been stopped once, so this is a second stop.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mService.StopService()
    End Sub

    ''' <summary>
    ''' The DetailSet thread of a job run every second over vFolder.
    ''' </summary>
    Private Function JobThread(ByVal vName As String, ByVal vFolder As String) As String()
        ' The lines use WriteIni's notation, where each leading "|" is one level of nesting. Hour
        ' 0, minute 0 and second 1 give a one-second schedule, and the folder becomes entry 0 of
        ' lstScheduleFolder.
        Return {"[!Thread] = \" & vName & "\ = " & vName,
            "|[!Thread] = chkProcScheduleSw = ", "||Value = 1",
            "|[!Thread] = optScheduleSetting = ", "||[!Thread] = 0 = ", "|||Value = True",
            "|[!Thread] = txtScheduleIntervalHour = ", "||Text = 0",
            "|[!Thread] = txtScheduleIntervalMinute = ", "||Text = 0",
            "|[!Thread] = txtScheduleIntervalSecond = ", "||Text = 1",
            "|[!Thread] = lstScheduleFolder = ", "||[!Thread] = List = ", "|||0 = " & vFolder}
    End Function

    ''' <summary>
    ''' An ini with one job, Job1, run every second over mDocs; vDetail adds lines to its thread.
    ''' </summary>
    Private Sub WriteJobIni(ByVal vBasicSet() As String, ByVal ParamArray vDetail() As String)
        ' The sections go in this order: BasicSet, then ProcSet naming Job1, then DetailSet with
        ' Job1's thread. The vDetail lines start with a single "|", so they join Job1's thread
        ' instead of opening a new one.
        Dim vLines As New List(Of String)({"[!LABEL_BasicSet]"})
        vLines.AddRange(vBasicSet)
        vLines.AddRange({"[!LABEL_ProcSet]", "Job1 = Job1", "[!LABEL_DetailSet]"})
        vLines.AddRange(JobThread("Job1", mDocs))
        vLines.AddRange(vDetail)
        WriteIni(Path.Combine(IniFolder, "eDocArrangement.ini"), vLines.ToArray)
    End Sub

    Private Sub MakeFiles(ByVal ParamArray vNames() As String)
        For Each vName As String In vNames
            ' The parent folder is created first so that names such as "sub/d.xdw" put the file in
            ' a subfolder. The files stay empty because the tests only check their names.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(mDocs, vName)))
            File.WriteAllText(Path.Combine(mDocs, vName), "")
        Next
    End Sub

    ''' <summary>
    ''' Starts the service and returns the job's log once it holds vUntil (10 seconds at most).
    ''' </summary>
    Private Function RunJob(ByVal vUntil As String, Optional ByVal vJob As String = "Job1") As String
        Dim vLog As String = Path.Combine(IniFolder, "log", vJob & ".log")
        mService.StartService()
        ' Polls up to 100 times at 100 ms, so about 10 seconds. The log is read again on each pass
        ' because the service keeps appending to it while the job runs.
        For I As Integer = 1 To 100
            If File.Exists(vLog) AndAlso ReadSjis(vLog).Contains(vUntil) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' On timeout the partial log, or an empty string, is returned instead of throwing, so the
        ' failing assertion shows what was actually logged.
        Return If(File.Exists(vLog), ReadSjis(vLog), "")
    End Function

    Private Function ReportedFiles(ByVal vLog As String) As String()
        ' Keeps only the lines containing "FileName = ", takes the text after those 11 characters,
        ' then drops mDocs and one separator. For example, "…FileName = " & mDocs & "/sub/d.pdf"
        ' gives "sub/d.pdf".
        Return vLog.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(l) l.Contains("FileName = ")).
            Select(Function(l) l.Substring(l.IndexOf("FileName = ") + 11).Substring(mDocs.Length + 1)).ToArray
    End Function

    <Fact>
    Public Sub IntervalJobCollectsTheXdwFilesOfItsFolderOnly()
        ' c.txt and sub/d.xdw are decoys, since only .xdw files in the top folder are expected.
        ' Both letter cases of the extension count, and the expectation lists B.XDW before a.xdw.
        MakeFiles("a.xdw", "B.XDW", "c.txt", "sub/d.xdw")
        WriteJobIni({})

        Dim vLog As String = RunJob("を終了しました")

        Assert.Equal({"B.XDW", "a.xdw"}, ReportedFiles(vLog))
    End Sub

    <Fact>
    Public Sub TargetExtListAndSubFoldersWidenTheSearch()
        MakeFiles("a.xdw", "c.txt", "sub/d.pdf", "sub/e.doc")
        ' The target-extension list replaces .xdw and the subfolder switch widens the search.
        ' a.xdw and sub/e.doc are expected to be left out, while c.txt and sub/d.pdf are expected
        ' to be reported.
        WriteJobIni({},
            "|[!Thread] = chkScheduleTargetExt = ", "||Value = 1",
            "|[!Thread] = txtScheduleTargetExt = ", "||Text = *.txt;*.pdf",
            "|[!Thread] = chkScheduleSubFolder = ", "||Value = 1")

        Dim vLog As String = RunJob("を終了しました")

        ' Backslashes are turned into "/" so the expectation holds whichever separator the
        ' reported path uses.
        Assert.Equal({"c.txt", "sub/d.pdf"}, ReportedFiles(vLog).Select(Function(f) f.Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub FolderThatCannotBeReadIsLoggedAsAnError()
        ' Deleting the watched folder makes the file search fail, so the test waits for the
        ' search-error line instead of the job's end line.
        Directory.Delete(mDocs)
        WriteJobIni({})

        Dim vLog As String = RunJob("ファイル検索でエラー")

        Assert.Contains("ERR" & vbTab & "フォルダ監視処理 (Job1) GetFileList_ファイル検索前", vLog)
        Assert.Contains("ファイル検索でエラーが発生しました。No such file or directory", vLog)
    End Sub

    <Fact>
    Public Sub JobWithTheSQLiteListRunsOverItAndStopDeletesTheDatabase()
        MakeFiles("a.xdw", "b.xdw")
        ' Choosing option 1 of optProcFileListType makes the job run over the SQLite file list.
        WriteJobIni({}, "|[!Thread] = optProcFileListType = ", "||[!Thread] = 1 = ", "|||Value = True")

        Dim vLog As String = RunJob("を終了しました")
        ' The database name carries the current process id; the service runs in this same process,
        ' so this path matches the one it creates.
        Dim vDb As String = Path.Combine(IniFolder, "temp", "filelist", "eDocArrangement_FileList_" & Process.GetCurrentProcess.Id & ".db")

        Assert.Equal({"a.xdw", "b.xdw"}, ReportedFiles(vLog))
        Assert.True(File.Exists(vDb))
        ' The database must still exist after the job and must disappear only when the service is
        ' stopped.
        mService.StopService()
        Assert.False(File.Exists(vDb))
    End Sub

    <Fact>
    Public Sub JobAfterASQLiteListJobRunsOverItsOwnFiles()
        ' Job2 gets a separate folder, so if Job1's SQLite list leaked into Job2, a.xdw would show
        ' up in Job2's log.
        Dim vDocs2 As String = NewTempFolder()
        MakeFiles("a.xdw")
        File.WriteAllText(Path.Combine(vDocs2, "b.xdw"), "")
        ' The ini is built by hand here because WriteJobIni only writes one job; no BasicSet
        ' section is written.
        Dim vLines As New List(Of String)({"[!LABEL_ProcSet]", "Job1 = Job1", "Job2 = Job2", "[!LABEL_DetailSet]"})
        vLines.AddRange(JobThread("Job1", mDocs))
        vLines.AddRange({"|[!Thread] = optProcFileListType = ", "||[!Thread] = 1 = ", "|||Value = True"})
        vLines.AddRange(JobThread("Job2", vDocs2))
        WriteIni(Path.Combine(IniFolder, "eDocArrangement.ini"), vLines.ToArray)

        ' Polls Job2's own log, since each job writes to its own log file.
        Dim vLog As String = RunJob("を終了しました", "Job2")

        Assert.Contains("処理しました。FileName = " & Path.Combine(vDocs2, "b.xdw"), vLog)
        Assert.DoesNotContain("a.xdw", vLog)
    End Sub

    <Fact>
    Public Sub FirstStartWritesTheTrialDates()
        WriteJobIni({})

        RunJob("を終了しました")

        ' Reads BasicSet back from the ini that the service rewrote on its first start.
        Dim vBasicSet As New DataClass
        With New DataSaveLoadClass
            .Load(vBasicSet, Path.Combine(IniFolder, "eDocArrangement.ini"), "BasicSet")
        End With
        Assert.Equal(Format(Today, "yyyy/MM/dd"), vBasicSet.DataValue("Date1"))
        Assert.Equal(Format(Today.AddMonths(1), "yyyy/MM/dd"), vBasicSet.DataValue("Date2"))
        Assert.Equal(Format(Today.AddMonths(1).AddDays(256 * 7), "yyyy/MM/dd"), vBasicSet.DataValue("Date3"))
    End Sub

    <Fact>
    Public Sub ExpiredTrialLeavesTheTimerOffAndWritesTheEventLog()
        MakeFiles("a.xdw")
        ' The trial dates lie in the past. Date3 keeps the same offset from Date2 that a first
        ' start writes.
        WriteJobIni({"Date1 = 2020/01/01", "Date2 = 2020/02/01", "Date3 = " & Format(#2/1/2020#.AddDays(256 * 7), "yyyy/MM/dd")})

        mService.StartService()
        ' There is no log line to poll for, so the test sleeps two seconds, longer than the
        ' one-second schedule, before checking that no job log appeared.
        Threading.Thread.Sleep(2000)

        Assert.False(File.Exists(Path.Combine(IniFolder, "log", "Job1.log")))
        ' Every file under the event-log folder is read and joined, because the names of the entry
        ' files are not known in advance.
        Dim vEntries As String = String.Join("", Directory.GetFiles(Path.Combine(mConfig, "eventlog"), "*", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
        Assert.Contains("この製品は、2020年02月01日まで動作します。", vEntries)
    End Sub

    Private Function MailIni(ByVal vPort As Integer, ByVal vAuthFlag As String, ByVal vListIndex As String, ByVal vErrOnly As String) As String()
        ' The password line is encrypted with this replacement table. The login succeeds only if
        ' the service decrypts it back to the plain password that SmtpListener was given.
        Dim vCryption As New StringCryptionClass
        vCryption.ReplaceTalbe = "AeFhUMKipX"
        ' vListIndex 0 picks LOGIN and 1 picks CRAM-MD5 from the list below. vAuthFlag "1" turns
        ' authentication on, and vErrOnly "1" limits the mail to error lines.
        Return {"|[!Thread] = chkProcMailSw = ", "||Value = 1",
            "|[!Thread] = chkProcMailErrOnly = ", "||Value = " & vErrOnly,
            "|[!Thread] = txtProcMailSmtpServer = ", "||Text = 127.0.0.1",
            "|[!Thread] = txtProcMailSmtpPort = ", "||Text = " & vPort,
            "|[!Thread] = chkProcMailAuthFlag = ", "||Value = " & vAuthFlag,
            "|[!Thread] = txtProcMailUser = ", "||Text = edoc",
            "|txtProcMailPassword = " & vCryption.EnCryption("pass-word"),
            "|[!Thread] = cboProcMailAuthType = ", "||ListIndex = " & vListIndex, "||[!Thread] = List = ", "|||0 = LOGIN", "|||1 = CRAM-MD5",
            "|[!Thread] = txtProcMailTo = ", "||Text = a@example.com,b@example.com",
            "|[!Thread] = txtProcMailFrom = ", "||Text = edoc@example.com",
            "|[!Thread] = txtProcMailSubject = ", "||Text = 文書整理サービスからの処理結果の通知です",
            "|[!Thread] = txtProcMailBody = ", "||Text = 処理結果"}
    End Function

    Private Function DecodeSubject(ByVal vMessage As String) As String
        ' A long subject header folds onto continuation lines that begin with a tab. The lookahead
        ' ends the match at the first CRLF not followed by a tab, and Singleline lets "." cross
        ' those line breaks.
        Dim vHeader As String = Text.RegularExpressions.Regex.Match(vMessage, "Subject: (.*?)\r\n(?!\t)", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
        ' Each ISO-2022-JP Base64 encoded word is decoded on its own and the results are
        ' concatenated, because a folded subject holds several encoded words.
        Return String.Concat(Text.RegularExpressions.Regex.Matches(vHeader, "=\?iso-2022-jp\?B\?(.*?)\?=").Cast(Of Text.RegularExpressions.Match).
            Select(Function(m) Text.Encoding.GetEncoding("iso-2022-jp").GetString(Convert.FromBase64String(m.Groups(1).Value))))
    End Function

    <Fact>
    Public Sub MailNoticeWithLoginCarriesEveryMessageOfTheJob()
        MakeFiles("a.xdw")
        Dim vServer As New SmtpListener("edoc", "pass-word")
        WriteJobIni({}, MailIni(vServer.Port, "1", "0", "0"))

        ' Waits first for the log line saying the mail was sent, then for the SMTP session to end,
        ' before reading Commands and Message.
        Dim vLog As String = RunJob("通知メールを送信しました。")
        vServer.Wait()

        Assert.Contains("AUTH LOGIN", vServer.Commands)
        Assert.Contains("MAIL FROM:<edoc@example.com>", vServer.Commands)
        ' The recipients are expected as two separate RCPT commands, in the order given in
        ' txtProcMailTo.
        Assert.Equal({"RCPT TO:<a@example.com>", "RCPT TO:<b@example.com>"}, vServer.Commands.Where(Function(c) c.StartsWith("RCPT")))
        Assert.Equal("文書整理サービスからの処理結果の通知です", DecodeSubject(vServer.Message))
        Assert.Contains("処理結果" & vbCrLf, vServer.Message)
        Assert.Contains("処理 (Job1) を開始します。", vServer.Message)
        Assert.Contains("処理しました。FileName = " & Path.Combine(mDocs, "a.xdw"), vServer.Message)
        Assert.Contains("処理 (Job1) を終了しました。", vServer.Message)
    End Sub

    <Fact>
    Public Sub MailNoticeWithCramMd5InErrorOnlyModeCarriesOnlyTheErrLines()
        MakeFiles("a.xdw")
        Dim vGone As String = Path.Combine(mDocs, "gone.xdw")
        ' ln -s makes a dangling symlink. It appears in the folder listing but cannot be opened,
        ' which produces the one error line the error-only mail must carry. This step needs a
        ' Unix-like system.
        Process.Start("ln", "-s " & Path.Combine(mDocs, "nothing") & " " & vGone).WaitForExit()
        Dim vServer As New SmtpListener("edoc", "pass-word")
        WriteJobIni({}, MailIni(vServer.Port, "1", "1", "1"))

        Dim vLog As String = RunJob("通知メールを送信しました。")
        vServer.Wait()

        Assert.Contains("AUTH CRAM-MD5", vServer.Commands)
        Assert.Contains("ファイルを開けません。FileName = " & vGone, vServer.Message)
        Assert.DoesNotContain("処理しました。", vServer.Message)
    End Sub

    <Fact>
    Public Sub FailedMailSendIsLoggedAndTheJobEnds()
        MakeFiles("a.xdw")
        ' Binding to port 0 and then stopping leaves a port that was just free and now has no
        ' listener, so the service's connection attempt is refused. Authentication is off because
        ' no session ever starts.
        Dim vClosed As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        vClosed.Start()
        Dim vPort As Integer = CType(vClosed.LocalEndpoint, Net.IPEndPoint).Port
        vClosed.Stop()
        WriteJobIni({}, MailIni(vPort, "0", "0", "0"))

        Dim vLog As String = RunJob("通知メール送信時にエラーが発生しました。")

        Assert.Contains("ERR" & vbTab & "通知メール送信時にエラーが発生しました。", vLog)
    End Sub
End Class
