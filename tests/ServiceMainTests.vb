''' <summary>
''' ServiceMain as the service host runs it: OnStart with an ini in a temporary folder
''' ($XDG_CONFIG_HOME), the timer, OnStop.
''' </summary>
<Collection("ServiceMain")>
Public Class ServiceMainTests
    Implements IDisposable

    Private Class TestService
        Inherits ServiceMain
        Public Sub Start()
            OnStart(Nothing)
        End Sub
        Public Sub [Stop]()
            OnStop()
        End Sub
    End Class

    Private mConfig As String = NewTempFolder()
    Private mDocs As String = NewTempFolder()
    Private mService As New TestService

    Private ReadOnly Property IniFolder() As String
        Get
            Return Path.Combine(mConfig, "BelvoRo", "eDocArrangement")
        End Get
    End Property

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mConfig)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mService.Stop()
    End Sub

    ''' <summary>
    ''' An ini with one job, Job1, run every second over mDocs; vDetail adds lines to its thread.
    ''' </summary>
    Private Sub WriteJobIni(ByVal vBasicSet() As String, ByVal ParamArray vDetail() As String)
        Dim vLines As New List(Of String)({"[!LABEL_BasicSet]"})
        vLines.AddRange(vBasicSet)
        vLines.AddRange({"[!LABEL_ProcSet]", "Job1 = Job1", "[!LABEL_DetailSet]", "[!Thread] = \Job1\ = Job1",
            "|[!Thread] = chkProcScheduleSw = ", "||Value = 1",
            "|[!Thread] = optScheduleSetting = ", "||[!Thread] = 0 = ", "|||Value = True",
            "|[!Thread] = txtScheduleIntervalHour = ", "||Text = 0",
            "|[!Thread] = txtScheduleIntervalMinute = ", "||Text = 0",
            "|[!Thread] = txtScheduleIntervalSecond = ", "||Text = 1",
            "|[!Thread] = lstScheduleFolder = ", "||[!Thread] = List = ", "|||0 = " & mDocs})
        vLines.AddRange(vDetail)
        WriteIni(Path.Combine(IniFolder, "eDocArrangement.ini"), vLines.ToArray)
    End Sub

    Private Sub MakeFiles(ByVal ParamArray vNames() As String)
        For Each vName As String In vNames
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(mDocs, vName)))
            File.WriteAllText(Path.Combine(mDocs, vName), "")
        Next
    End Sub

    ''' <summary>
    ''' Starts the service and returns Job1's log once it holds vUntil (10 seconds at most).
    ''' </summary>
    Private Function RunJob(ByVal vUntil As String) As String
        Dim vLog As String = Path.Combine(IniFolder, "log", "Job1.log")
        mService.Start()
        For I As Integer = 1 To 100
            If File.Exists(vLog) AndAlso ReadSjis(vLog).Contains(vUntil) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(vLog), ReadSjis(vLog), "")
    End Function

    Private Function ReportedFiles(ByVal vLog As String) As String()
        Return vLog.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(l) l.Contains("FileName = ")).
            Select(Function(l) l.Substring(l.IndexOf("FileName = ") + 11).Substring(mDocs.Length + 1)).ToArray
    End Function

    <Fact>
    Public Sub IntervalJobCollectsTheXdwFilesOfItsFolderOnly()
        MakeFiles("a.xdw", "B.XDW", "c.txt", "sub/d.xdw")
        WriteJobIni({})

        Dim vLog As String = RunJob("を終了しました")

        Assert.Equal({"B.XDW", "a.xdw"}, ReportedFiles(vLog))
    End Sub

    <Fact>
    Public Sub TargetExtListAndSubFoldersWidenTheSearch()
        MakeFiles("a.xdw", "c.txt", "sub/d.pdf", "sub/e.doc")
        WriteJobIni({},
            "|[!Thread] = chkScheduleTargetExt = ", "||Value = 1",
            "|[!Thread] = txtScheduleTargetExt = ", "||Text = *.txt;*.pdf",
            "|[!Thread] = chkScheduleSubFolder = ", "||Value = 1")

        Dim vLog As String = RunJob("を終了しました")

        Assert.Equal({"c.txt", "sub/d.pdf"}, ReportedFiles(vLog).Select(Function(f) f.Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub FolderThatCannotBeReadIsLoggedAsAnError()
        Directory.Delete(mDocs)
        WriteJobIni({})

        Dim vLog As String = RunJob("ファイル検索でエラー")

        Assert.Contains("ERR" & vbTab & "フォルダ監視処理 (Job1) GetFileList_ファイル検索前", vLog)
        Assert.Contains("ファイル検索でエラーが発生しました。No such file or directory", vLog)
    End Sub
End Class
