' Runs as a Windows service that asks a schedule once a second which named jobs are due, and runs
' each job in turn. For each job it checks the job's condition, collects target files from the
' configured folders into either an in-memory list or a per-process database file, runs the
' arrangement, and can mail the collected log. StartProc loads the INI settings into shared global
' data sets, checks the product id and trial dates, builds gcSchedule and only then starts Timer1.
' Timer1_Elapsed calls ExecArrangementProc, which calls GetFileList, whose folder search raises
' events that mFileSys_eFindFile handles. mNowExec keeps ticks from overlapping, and mStopFlag
' lets EndProc end a run between jobs before it finalizes mAC and deletes the file-list database.
Imports System.ServiceProcess
Imports System.Timers
Imports eDocArrangementService.BelvoRo.VB
Imports eDocArrangeDll

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ServiceMain
    Inherits System.ServiceProcess.ServiceBase

    'サービスはコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even when disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Windows サービス デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ' メモ: 以下のプロシージャは Windows サービス デザイナで必要です。
    ' Windows サービス デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ServiceMain
        '
        Me.CanShutdown = True
        Me.ServiceName = "eDocArrangementService"

    End Sub

    ''' <summary>
    ''' This is a System.Timers.Timer, so Elapsed is raised on thread-pool threads and ticks can
    ''' arrive while an earlier tick is still running; StartProc sets its interval to 1000.
    ''' </summary>
    Private Timer1 As New Timer
    Private mAC As eDocArrangeClass
    Private mMsg As MessageControlClass
    ''' <summary>
    ''' True while a tick is taking jobs from the schedule; EndProc waits for it to go False before
    ''' tearing down.
    ''' </summary>
    Private mNowExec As Boolean = False
    ''' <summary>
    ''' Set only by EndProc and never reset, so after a stop no further job starts within the
    ''' current tick.
    ''' </summary>
    Private mStopFlag As Boolean = False

    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As ServiceBase

        ' 同一プロセス内に複数の NT サービスを実行することができます。
        ' サービスを追加するには、次の行を変更して、
        ' 実行するサービスを含む新しい配列を作成します。
        ServicesToRun = New ServiceBase() {New ServiceMain}

        ' ServiceBase.Run blocks until every service in the array has stopped.
        ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that each file found by GetFilesWithEvents reaches
    ''' mFileSys_eFindFile.
    ''' </summary>
    Private WithEvents mFileSys As New FileSystemClass
    ''' <summary>
    ''' Path of the per-process file-list database built by SetDbFilePath; EndProc deletes this
    ''' file.
    ''' </summary>
    Private mDbFilePath As String
    Private mFileList As AppFileListClass
    ''' <summary>
    ''' Number of rows added to the database list in the current GetFileList run; it also supplies
    ''' the sequence number 1, 2, 3 and so on for each row.
    ''' </summary>
    Private mFileCount As Int64
    ''' <summary>
    ''' Picks which list counts as the job's file list; GetFileList sets it again for every job.
    ''' </summary>
    Private mUseDbFileList As Boolean

    '************************************************************************************************
    '* 関数名  : OnStart
    '*
    '* 機能    : サービス開始処理
    '*
    '* 機能説明: サービス開始処理
    '*
    '* 戻り値  :
    '*
    '* 備考    :
    '*
    '************************************************************************************************
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            ' The handler is attached before StartProc starts the timer. If StartProc throws or
            ' leaves early, the timer never starts and the service keeps running without doing any
            ' work.
            AddHandler Timer1.Elapsed, AddressOf Timer1_Elapsed
            StartProc()
        Catch ex As Exception
            WriteEventLogError(ex.Message)
        End Try
    End Sub

    '************************************************************************************************
    '* 関数名  : OnStop
    '*
    '* 機能    : サービス停止処理
    '*
    '* 機能説明: サービス停止処理
    '*
    '* 戻り値  :
    '*
    '* 備考    :
    '*
    '************************************************************************************************
    Protected Overrides Sub OnStop()
        Try
            ' OnStop and OnShutdown both end in EndProc; OnShutdown is only called because
            ' InitializeComponent sets CanShutdown.
            EndProc()
        Catch ex As Exception
            WriteEventLogError(ex.Message)
        End Try
    End Sub

    '************************************************************************************************
    '* 関数名  : OnShutdown
    '*
    '* 機能    : サービスシャットダウン処理
    '*
    '* 機能説明: サービスシャットダウン処理
    '*
    '* 戻り値  :
    '*
    '* 備考    :
    '*
    '************************************************************************************************
    Protected Overrides Sub OnShutdown()
        Try
            EndProc()
        Catch ex As Exception
            WriteEventLogError(ex.Message)
        End Try
    End Sub

    '************************************************************************************************
    '* 関数名  : EndProc
    '*
    '* 機能    : サービス停止処理
    '*
    '* 機能説明: サービス停止処理
    '*
    '* 戻り値  :
    '*
    '* 備考    :
    '*
    '************************************************************************************************
    Private Sub EndProc()
        Dim vCount As Integer

        ' The flag is set first, so a tick that is running stops at its next job boundary instead
        ' of taking more jobs.
        mStopFlag = True

        With Timer1
            .Stop()
            .Enabled = False
        End With
        ' Stopping the timer and removing the handler keep any new tick from starting a run while
        ' teardown proceeds.
        RemoveHandler Timer1.Elapsed, AddressOf Timer1_Elapsed

        vCount = 0
        ' mAC is only created by the first ExecArrangementProc, so this waits briefly in case a
        ' job is starting up. vCount reaches 4 after four one-second sleeps, and then the loop
        ' exits even if mAC is still Nothing.
        Do While mAC Is Nothing
            CommonLibClass.Sleep(1000)
            vCount += 1
            If vCount > 3 Then
                Exit Do
            End If
        Loop

        Try
            If Not mAC Is Nothing Then
                ' Tells a running arrangement to cancel its file processing; any error while doing
                ' so is ignored so shutdown can continue.
                mAC.CancelFileFlag = True
            End If
        Catch ex As Exception

        End Try

        ' Blocks with no timeout until Timer1_Elapsed clears mNowExec, either after its loop ends
        ' or in its Catch block.
        Do While mNowExec
            CommonLibClass.Sleep(1000)
        Loop

        ' An instance is created here only so that the finalize call runs even when no job ever
        ' ran.
        If mAC Is Nothing Then
            mAC = New eDocArrangeClass
        End If
        mAC.DocuWorksFinalize()

        Try
            ' Removes the file-list database made by SetDbFilePath, if any job used one.
            If Not mDbFilePath = "" Then
                If IO.File.Exists(mDbFilePath) = True Then
                    FileSystemClass.DeleteFile(mDbFilePath, 5)
                End If
            End If
        Catch ex As Exception

        End Try

        ' NAR and the clearing of the global data sets drop the references held for jobs before
        ' the forced collection and finalizer wait.
        NAR(mMsg)
        NAR(mAC)
        gBasicSet = Nothing
        gProcSet = Nothing
        gProcPropertySet = Nothing
        gDetailSet = Nothing
        gcSchedule = Nothing

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    Private Sub Timer1_Elapsed( _
            ByVal sender As System.Object, _
            ByVal e As System.Timers.ElapsedEventArgs _
        )

        Dim vName As String
        Try
            With gcSchedule
                ' The timer fires every second, but a run can take much longer. A tick that
                ' arrives while a run is in progress returns at once, so jobs run one after
                ' another. The check and the set are one step under a lock, since ticks come on pool
                ' threads.
                SyncLock Timer1
                    If mNowExec = True Then
                        Exit Sub
                    End If
                    mNowExec = True
                End SyncLock

                ' NextTime is called once per tick, before any due job is taken.
                .NextTime()

                ' CheckSchedule returns the name of a due job, or an empty string when none is
                ' due. The loop runs jobs until it gets an empty string, and EndJob follows every
                ' job, including when a stop is detected.
                vName = .CheckSchedule
                Do Until vName = ""
                    If mStopFlag = True Then
                        '停止中の場合は処理を中止する
                        .EndJob()
                        Exit Do
                    End If
                    ExecArrangementProc(vName)
                    .EndJob()

                    vName = .CheckSchedule

                    ' The optional pause from txtProcWait runs after the next name has been
                    ' fetched, so it also happens after the last job, when vName is already empty.
                    With gBasicSet
                        If .Exists("オプション設定") = True Then
                            With .Thread("オプション設定")
                                If .Exists("txtProcWait") = True Then
                                    With .Thread("txtProcWait")
                                        ' Text that is not numeric makes CInt throw, and the outer
                                        ' Catch then ends the job and logs the error.
                                        If CInt(.DataValue("Text")) > 0 Then
                                            CommonLibClass.Sleep(CInt(.DataValue("Text")))
                                        End If
                                    End With
                                End If
                            End With
                        End If
                    End With
                Loop

            End With

            ' This line is reached when the loop ends normally or stops; the Catch below clears
            ' the flag on the error path.
            mNowExec = False

        Catch ex As Exception
            ' On any error the current job is ended and mNowExec is cleared, so later ticks can
            ' run again; the message goes to the event log.
            gcSchedule.EndJob()
            mNowExec = False
            WriteEventLogError(ex.Message)
        End Try
    End Sub

    Private Sub StartProc()

        ' The order matters: fresh data sets, locate the INI, load the settings, check the
        ' licence, build the schedule, and only then start the timer.
        gBasicSet = New DataClass
        gProcSet = New DataClass
        gProcPropertySet = New DataClass
        gDetailSet = New DataClass

        With New IniFilePathClass
            .CompanyName = "BelvoRo"
            .ApplicationName = "eDocArrangement"
            .IniFileName = "eDocArrangement.ini"
            ' gIniFilePath is also the base for CreateTempFolder and for the name of the file-list
            ' database.
            gIniFilePath = .GetIniFilePathForOpen
        End With

        eDocArrangeClass.LoadSetting(gIniFilePath, gBasicSet, gProcSet, gProcPropertySet, gDetailSet)

        ' With no valid product id, trial dates are written on first start; SetAppStartDate does
        ' nothing once Date1 exists.
        If CheckProductId() = False Then
            SetAppStartDate()
        End If

        ' If the date check fails, the schedule is never built and the timer never starts.
        If AppDateCheck() = False Then
            Exit Sub
        End If

        ' This value is replaced in GetFileList for each job before anything reads it.
        mUseDbFileList = True

        SetSchedule()

        With Timer1
            .Interval = 1000
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Returns False when there is no ProductId. Otherwise the password is the first 15 characters,
    ''' taken in three pieces of 4, 4 and 7, and the check code is the last 7 characters; for a
    ''' 22-character id these do not overlap. The result is CryptoClass.Checked. An id shorter than
    ''' 4 characters makes Substring throw.
    ''' </summary>
    Public Function CheckProductId() As Boolean
        '試用版判断用利用
        Dim vProductId As String

        With gBasicSet
            If .Exists("ProductId") = False Then
                Return False
            End If

            vProductId = gBasicSet.DataValue("ProductId")
            With New CryptoClass
                .TableString = "OUVIXTPABCKLMDQRSFGJZWNHEY"
                .PasswordString = vProductId.Substring(0, 4) & Mid(vProductId, 5, 4) & Mid(vProductId, 9, 7)
                .CheckCode = Right(vProductId, 7)

                If .Checked = True Then
                    Return True
                Else
                    Return False
                End If
            End With
        End With
    End Function

    ''' <summary>
    ''' Returns True only when Date1, Date2 and Date3 all parse as dates and are consistent with
    ''' each other. Without a valid product id, today must also lie between Date1 and Date2
    ''' inclusive. Every failure writes a message to the event log and returns False.
    ''' </summary>
    Public Function AppDateCheck() As Boolean
        Dim vToDay As String
        Dim vLimitDate As String
        Dim vExpirationDate1 As String
        Dim vExpirationDate2 As String

        AppDateCheck = False

        If IsDate(gBasicSet.DataValue("Date1")) = False Then
            WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
            Exit Function
        End If

        If IsDate(gBasicSet.DataValue("Date2")) = False Then
            WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
            Exit Function
        End If

        If IsDate(gBasicSet.DataValue("Date3")) = False Then
            WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
            Exit Function
        End If

        With gBasicSet
            vLimitDate = Format(CDate(gBasicSet.DataValue("Date1")), "yyyy/MM/dd")
            vExpirationDate1 = Format(CDate(gBasicSet.DataValue("Date2")), "yyyy/MM/dd")
            vExpirationDate2 = Format(CDate(gBasicSet.DataValue("Date3")), "yyyy/MM/dd")

            ' Dates are compared as yyyy/MM/dd strings below; the fixed width makes string order
            ' match date order.
            vToDay = Format(Today, "yyyy/MM/dd")

            If Trim(vLimitDate) = "" Then
                WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
                Return False
            End If

            If Trim(vExpirationDate1) = "" Then
                WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
                Return False
            End If

            If Trim(vExpirationDate2) = "" Then
                WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
                Return False
            End If

            ' Date3 must lie exactly 256 week boundaries after Date2, which is what
            ' SetAppStartDate writes: adding 256 weeks, that is 1792 days, always crosses exactly
            ' 256 week starts.
            If DateDiff(DateInterval.WeekOfYear, CDate(vExpirationDate1), CDate(vExpirationDate2)) <> 256 Then
                WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
                Return False
            End If

            ' Date2 must fall in the month after Date1, which matches the one-month DateAdd in
            ' SetAppStartDate.
            If DateDiff(DateInterval.Month, CDate(vLimitDate), CDate(vExpirationDate1)) <> 1 Then
                WriteEventLogError("試用期限情報が不正です。再インストールを行ってください。")
                Return False
            End If

            ' A valid product id skips the date window, but the date values must still pass the
            ' checks above.
            If CheckProductId() = False Then

                If vToDay > vExpirationDate1 Then
                    WriteEventLogError("この製品は、" & _
                        Format(CDate(vExpirationDate1), "yyyy年MM月dd日") & _
                        "まで動作します。" & vbCrLf & _
                        "有効期限をすぎています。製品を購入してください。[" & vToDay & "]")
                    Return False
                End If

                If vToDay < vLimitDate Then
                    WriteEventLogError("この製品は、" & _
                        Format(CDate(vLimitDate), "yyyy年MM月dd日") & _
                        "より前の日付では動作しません。" & vbCrLf & _
                        "製品を購入してください。[" & vToDay & "]")
                    Return False
                End If
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Runs only when Date1 is absent. With today as day D it writes Date1 = D, Date2 = D plus one
    ''' month, and Date3 = Date2 plus 256 weeks, then saves the whole gBasicSet to the INI under
    ''' BasicSet. DateAdd clamps to month end, so a start on the 31st gives a Date2 on the last day
    ''' of the next month.
    ''' </summary>
    Public Sub SetAppStartDate()
        With gBasicSet
            If .Exists("Date1") = True Then
                Exit Sub
            End If

            With New DataSaveLoadClass
                Dim vToday As String = Format(Today, "yyyy/MM/dd")
                With gBasicSet
                    .AddData(vToday, "Date1")
                    .AddData(Format(DateAdd("m", 1, vToday), "yyyy/MM/dd"), "Date2")
                    .AddData(Format(DateAdd("ww", 256, DateAdd("m", 1, vToday)), "yyyy/MM/dd"), "Date3")
                End With
                .Save(gBasicSet, gIniFilePath, "BasicSet")
            End With
        End With
    End Sub

    ''' <summary>
    ''' Registers one schedule entry per enabled process, or several for a time list. Only processes
    ''' whose chkProcScheduleSw Value is "1" are entered. Option 0 builds an interval from three
    ''' text fields; for example 1, 30 and 0 give "1:30:0". Option 1 appends ":00" to each hh:mm
    ''' time, so 09:30 becomes 09:30:00.
    ''' </summary>
    Private Sub SetSchedule()
        gcSchedule = New ScheduleClass

        For Each vKey As String In gProcSet.Key
            With gDetailSet.Thread("\" & vKey & "\")
                If .Thread("chkProcScheduleSw").DataValue("Value") = "1" Then
                    Dim vTime As String
                    Dim vD As String
                    Dim vJobNo As DataClass
                    Dim I As Integer
                    If .ThreadOfPath("\optScheduleSetting\0\").DataValue("Value") = "True" Then
                        vTime = .Thread("txtScheduleIntervalHour").DataValue("Text") & _
                                ":" & _
                                .Thread("txtScheduleIntervalMinute").DataValue("Text") & _
                                ":" & _
                                .Thread("txtScheduleIntervalSecond").DataValue("Text")

                        vJobNo = gcSchedule.EntryJob(vKey, _
                                        ScheduleClass.enumTimerType.Interval, _
                                        vTime)
                        If .Exists("lstScheduleIntervalNoExec") = True Then
                            ' List entries are keyed by the strings "0" to Count-1, and each one
                            ' is attached as a no-run entry to the interval job just entered.
                            For I = 0 To CInt(.Thread("lstScheduleIntervalNoExec").Thread("List").Count) - 1
                                vD = .Thread("lstScheduleIntervalNoExec").Thread("List").DataValue(I.ToString)
                                gcSchedule.AddNoExec(vJobNo, vD)
                            Next I
                        End If
                    ElseIf .ThreadOfPath("\optScheduleSetting\1\").DataValue("Value") = "True" Then
                        ' A single txtScheduleTime takes precedence; only without it does each
                        ' lstScheduleTime entry become a separate time job.
                        If .Exists("txtScheduleTime") = True Then
                            vTime = .Thread("txtScheduleTime").DataValue("Text") & ":00"
                            gcSchedule.EntryJob(vKey, _
                                            ScheduleClass.enumTimerType.Time, _
                                            vTime)
                        Else
                            For I = 0 To CInt(.Thread("lstScheduleTime").Thread("List").Count) - 1
                                vD = .Thread("lstScheduleTime").Thread("List").DataValue(I.ToString) & ":00"
                                gcSchedule.EntryJob(vKey, _
                                            ScheduleClass.enumTimerType.Time, _
                                            vD)

                            Next I
                        End If
                    End If
                End If
            End With
        Next vKey
    End Sub

    ''' <summary>
    ''' mAC is created once and reused by later jobs; the INI settings are loaded into it only at
    ''' creation. Each job then routes Msg1 to the job's log and Msg2 to vMailLog. The job stops
    ''' early when its condition fails or no files were found; otherwise it runs, then mails the
    ''' log.
    ''' </summary>
    Private Sub ExecArrangementProc(ByVal vName As String)
        If mAC Is Nothing Then
            mAC = New eDocArrangeClass
            mMsg = mAC.Msg

            mAC.AllLoadSetting(gIniFilePath, False)

            mAC.CallProgramName = "eDocArrangement Service"
        End If

        Dim vMailLog As New BelvoRo.VB.StructuredDataClass
        ' "NONE" means no mail; "ERR" or "ALL" is also passed as the filter for what Msg2
        ' collects.
        Dim vMail As String = GetSendMailSetting(vName)
        With mMsg
            .SetControlPropertyOfLog("Msg1", mAC.SetLogSet(vName), "ALL")
            ' Msg2 is cleared so messages from an earlier job do not reach this job's mail log.
            .ClearControl("Msg2")

            If vMail <> "NONE" Then
                .RegisterControl("Msg2", vMailLog, enumMessageControlClassControlName.StructuredData, vMail)
                .SetControlPropertyOfListSequence("Msg2", True, vMail)
            End If
        End With

        If mAC.CheckCondition(vName) = False Then
            '実行条件を満たしていない場合読込んでいるファイルを解放して処理を抜ける
            vMailLog.Clear()
            mAC.FileList.Clear()
            NAR(vMailLog)
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Exit Sub
        End If

        GetFileList(vName)
        Dim vFileListCount As Int64
        ' With the database list, the file-found handler adds only rows, not FileList entries, so
        ' the count has to come from mFileCount.
        If mUseDbFileList = True Then
            vFileListCount = mFileCount
        Else
            vFileListCount = mAC.FileList.Count
        End If
        If vFileListCount = 0 Then
            '処理対象ファイルがない場合そのまま終わる
            vMailLog.Clear()
            mAC.FileList.Clear()
            NAR(vMailLog)
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Exit Sub
        End If

        ' EntryExecProc must come before ExecProc for the same job name.
        mAC.EntryExecProc(vName)
        mAC.ExecProc()

        ' Mail is checked after the run, so vMailLog holds the messages produced by the run.
        CheckMailSend(vName, vMailLog)

        vMailLog.Clear()
        mAC.ExecData.Clear()
        mAC.FileList.Clear()

        NAR(vMailLog)
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Any exception from ReleaseComObject is swallowed, including the one raised for an object
    ''' that is not a COM wrapper.
    ''' </summary>
    Private Sub NAR(ByVal o As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resets the per-job list state, optionally opens the database list inside a transaction, then
    ''' searches each configured folder. The default pattern is "*.xdw" unless chkScheduleTargetExt
    ''' is "1", and subfolders are included only when chkScheduleSubFolder is "1". vStep records the
    ''' current step so an error message shows where the search failed.
    ''' </summary>
    Private Sub GetFileList(ByVal vName As String)
        Dim vStep As String
        Dim vFolder As String
        Dim vFindExt As String
        Dim vTargetFolders As DataClass

        With gDetailSet.Thread("\" & vName & "\")
            vStep = "GetFileList_Start1"

            mFileList = Nothing
            mFileCount = 0
            mUseDbFileList = False
            ' Clearing this means mAC uses the in-memory list unless the database option below
            ' sets a path again.
            mAC.DbFilePath = ""

            Try
                If .Exists("optProcFileListType") = True Then
                    With .Thread("optProcFileListType")
                        If .Thread("1").DataValue("Value") = "True" Then
                            mUseDbFileList = True

                            SetDbFilePath()

                            mFileList = New AppFileListClass(mDbFilePath)

                            ' All AddFileList inserts made by the event handler during the search
                            ' go into this one transaction.
                            mFileList.BeginTransaction()

                            mAC.DbFilePath = mDbFilePath
                        End If
                    End With
                End If

                vTargetFolders = .Thread("lstScheduleFolder").Thread("List")
                For Each vKey As String In vTargetFolders.Key
                    vStep = "GetFileList_Start2"
                    Dim vFindOpt As Integer
                    vFindExt = "*.xdw"
                    vStep = "GetFileList_検索ファイル名セット"
                    If .Exists("chkScheduleTargetExt") = True Then
                        If .Thread("chkScheduleTargetExt").DataValue("Value") = "1" Then
                            vFindExt = .Thread("txtScheduleTargetExt").DataValue("Text")
                        End If
                    End If

                    vStep = "GetFileList_下位フォルダセット"
                    vFindOpt = FileSystemClass.eFindOption.None
                    If .Exists("chkScheduleSubFolder") = True Then
                        If .Thread("chkScheduleSubFolder").DataValue("Value") = "1" Then
                            vFindOpt = FileSystemClass.eFindOption.SearchSubFolder
                        End If
                    End If

                    ' Folder entries may contain macros, which mAC.MacroReplace expands before the
                    ' search.
                    vFolder = mAC.MacroReplace(vTargetFolders.DataValue(vKey))

                    vStep = "GetFileList_ファイル検索前 " & "Folder=""" & vFolder & """ FileName=""" & vFindExt & """"

                    With mFileSys
                        ' The chosen subfolder option is combined with the alias-word and macro
                        ' flags on every search.
                        .FindOption = CType(vFindOpt Or FileSystemClass.eFindOption.id_assign_alias_word Or FileSystemClass.eFindOption.id_assign_macro, FileSystemClass.eFindOption)
                        .GetFilesWithEvents(vFolder, vFindExt)
                    End With

                    vStep = "GetFileList_ファイル検索後 " & "Folder=""" & vFolder & """ FileName=""" & vFindExt & """"
                Next vKey
                vTargetFolders = Nothing

            Catch ex As Exception
                ' The message is suppressed only when chkLogMonitorErrNoOut exists and its Value
                ' is not "0".
                Dim vErrMsg As String = "フォルダ監視処理 (" & vName & ") " & vStep & ":" & ex.Message
                With gDetailSet.Thread("\" & vName & "\")
                    If .Exists("chkLogMonitorErrNoOut") = True Then
                        If .Thread("chkLogMonitorErrNoOut").DataValue("Value") = "0" Then
                            mMsg.MessageOut(vErrMsg, "Msg1", "ERR")
                        End If
                    Else
                        mMsg.MessageOut(vErrMsg, "Msg1", "ERR")
                    End If
                End With
                If mFileList Is Nothing = False Then
                    With mFileList
                        ' The Finally block below runs after this rollback as well as on success,
                        ' so the connection is closed on both paths.
                        .Rollback()
                    End With
                End If
            Finally
                If mFileList Is Nothing = False Then
                    With mFileList
                        .Commit()
                        .DisConnect()
                    End With
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Called once per file found. In memory, a path already in FileList is reported as an error
    ''' and skipped, so it is never added twice; otherwise a thread keyed by the full path is
    ''' created, holding that same path as data. With the database, a row with the folder, the name
    ''' and the next sequence number goes into InputFileList. mFileCount rises only after the insert
    ''' succeeds, and errors are rethrown to whatever raised the event.
    ''' </summary>
    Private Sub mFileSys_eFindFile(ByVal vFileName As String, ByVal vFolderName As String) Handles mFileSys.eFindFile
        If mUseDbFileList = False Then
            With mAC
                If .FileList.Exists(IO.Path.Combine(vFolderName, vFileName)) = True Then
                    mMsg.MessageOut( _
                        "全角半角のみが違う同一ファイルを同時に処理できません。" & _
                        "FileName = " & IO.Path.Combine(vFolderName, vFileName), _
                        "Msg1", _
                        "ERR")
                    Exit Sub

                End If

                .FileList.CreateThread(IO.Path.Combine(vFolderName, vFileName), Nothing, Nothing)
                .FileList.CurrentThread.AddData(IO.Path.Combine(vFolderName, vFileName), "フルパスファイル名", Nothing, Nothing)
            End With
        Else
            Try
                mFileList.AddFileList( _
                    "InputFileList", _
                    FileSystemClass.AddYen(vFolderName), _
                    vFileName, _
                    (mFileCount + 1).ToString _
                )
                mFileCount += 1
            Catch ex As Exception
                Throw ex
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds &lt;INI folder&gt;\temp\filelist\&lt;INI name&gt;_FileList_&lt;process id&gt;.db; for
    ''' eDocArrangement.ini in process 1234 the name is eDocArrangement_FileList_1234.db. The path
    ''' is the same for every job in this process.
    ''' </summary>
    Private Sub SetDbFilePath()
        Dim vFilelistDiv As String = CreateTempFolder("filelist")
        With Process.GetCurrentProcess
            mDbFilePath = IO.Path.Combine( _
                vFilelistDiv, _
                IO.Path.GetFileNameWithoutExtension(gIniFilePath) & "_FileList_" & _
                .Id.ToString & ".db" _
            )
        End With
    End Sub

    ''' <summary>
    ''' Returns "NONE" when chkProcMailSw is missing, is not "1", or chkProcServerSettingOnly is
    ''' "1". Otherwise it returns "ERR" when chkProcMailErrOnly is "1", and "ALL" when it is not.
    ''' </summary>
    Private Function GetSendMailSetting(ByVal vName As String) As String
        Dim vRet As String
        vRet = "NONE"

        With gDetailSet.Thread("\" & vName & "\")
            If .Exists("chkProcMailSw") = False Then
                Return vRet
            End If

            If .Thread("chkProcMailSw").DataValue("Value") = "1" Then
                If .Exists("chkProcServerSettingOnly") = True Then
                    If .Thread("chkProcServerSettingOnly").DataValue("Value") = "1" Then
                        'サーバー設定のみの場合はメール送信カット
                        Return vRet
                    End If
                End If
                If .Thread("chkProcMailErrOnly").DataValue("Value") = "1" Then
                    vRet = "ERR"
                Else
                    vRet = "ALL"
                End If
            End If

        End With
        Return vRet
    End Function

    ''' <summary>
    ''' Repeats the switch checks of GetSendMailSetting. In error-only mode, mail goes out only when
    ''' some entry has Status "ERR"; in the other mode, it goes out when the log has any entry.
    ''' </summary>
    Private Sub CheckMailSend( _
            ByVal vName As String, _
            ByRef vMailLog As BelvoRo.VB.StructuredDataClass _
        )

        With gDetailSet.Thread("\" & vName & "\")
            If .Exists("chkProcMailSw") = False Then
                Exit Sub 'メール送信しない場合は即抜ける
            End If

            If .Thread("chkProcMailSw").DataValue("Value") = "1" Then
                If .Exists("chkProcServerSettingOnly") = True Then
                    If .Thread("chkProcServerSettingOnly").DataValue("Value") = "1" Then
                        'サーバー設定のみの場合はメール送信カット
                        Exit Sub
                    End If
                End If
                If .Thread("chkProcMailErrOnly").DataValue("Value") = "1" Then
                    Dim vKey As String
                    Dim vErrFind As Boolean = False
                    For Each vKey In vMailLog.RefDataKey
                        With vMailLog.Thread(vKey)
                            If .DataValue("Status") = "ERR" Then
                                vErrFind = True
                                Exit For
                            End If
                        End With
                    Next vKey
                    If vErrFind = True Then
                        MailSend(vName, vMailLog)
                    End If
                Else
                    If vMailLog.Count > 0 Then
                        MailSend(vName, vMailLog)
                    End If
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' The body is the configured text, a line break, then one "DateTime Message" line per log
    ''' entry, or per ERR entry in error-only mode. Server, port and, when chkProcMailAuthFlag is
    ''' "1", user, decrypted password and auth type come from the job settings. A send failure is
    ''' logged to Msg1 and not thrown.
    ''' </summary>
    Private Sub MailSend( _
            ByVal vName As String, _
            ByRef vMailLog As BelvoRo.VB.StructuredDataClass _
        )
        Const C_StatusName As String = "Status"
        Const C_DateTimeName As String = "DateTime"
        Const C_MessageName As String = "Message"

        Dim vMailBody As String
        vMailBody = ""

        With gDetailSet.Thread("\" & vName & "\")

            Dim vKey As String
            If .Thread("chkProcMailErrOnly").DataValue("Value") = "1" Then
                Dim vData As BelvoRo.VB.StructuredDataClass
                For Each vKey In vMailLog.RefDataKey
                    vData = vMailLog.Thread(vKey)
                    With vData
                        If .DataValue(C_StatusName) = "ERR" Then
                            vMailBody &= .DataValue(C_DateTimeName) & " " & _
                                         .DataValue(C_MessageName) & vbCrLf
                        End If
                    End With
                    vData = Nothing
                Next
            Else
                For Each vKey In vMailLog.RefDataKey
                    With vMailLog.Thread(vKey)
                        vMailBody &= .DataValue(C_DateTimeName) & " " & _
                                     .DataValue(C_MessageName) & vbCrLf
                    End With
                Next vKey
            End If

            Dim vSmtp As New SmtpClass
            vSmtp.SmtpServer = .Thread("txtProcMailSmtpServer").DataValue("Text")
            ' Port text that is not numeric makes CInt throw here, before any sending is
            ' attempted.
            vSmtp.Port = CInt(.Thread("txtProcMailSmtpPort").DataValue("Text"))
            If .Thread("chkProcMailAuthFlag").DataValue("Value") = "1" Then
                vSmtp.UserName = .Thread("txtProcMailUser").DataValue("Text")
                Dim vCryption As New StringCryptionClass
                vCryption.ReplaceTalbe = "AeFhUMKipX"
                ' The stored password is read straight from the job's own data, not from a Text
                ' sub-thread, and decrypted with the replacement table set above.
                vSmtp.Password = vCryption.DeCryption(.DataValue("txtProcMailPassword"))
                vCryption = Nothing
                Dim vAuthType As Object
                ' The value of ListIndex is used as the key into the list, and the item it finds
                ' is the auth type name.
                vAuthType = .Thread("cboProcMailAuthType").Thread("List").DataValue(.Thread("cboProcMailAuthType").DataValue("ListIndex"))
                ' A name other than CRAM-MD5 or LOGIN leaves AuthMethod as SmtpClass has it.
                Select Case vAuthType
                    Case "CRAM-MD5"
                        vSmtp.AuthMethod = SmtpClass.SmtpAuthMethod.CramMd5
                    Case "LOGIN"
                        vSmtp.AuthMethod = SmtpClass.SmtpAuthMethod.Login
                End Select
            Else
                vSmtp.UserName = ""
                vSmtp.Password = ""
                vSmtp.AuthMethod = SmtpClass.SmtpAuthMethod.None
            End If

            Dim vMessage As New SmtpMailMessageClass
            Dim vSplit As New SplitClass
            ' Recipients are split on commas, and each piece is added with an empty display name.
            vSplit.SplitD(.Thread("txtProcMailTo").DataValue("Text"), ",")
            For Each vKey In vSplit.Data.Key
                vMessage.To.AddData(vSplit.Data.DataValue(vKey), "")
            Next vKey
            vSplit = Nothing
            vMessage.From = .Thread("txtProcMailFrom").DataValue("Text")
            vMessage.Subject = .Thread("txtProcMailSubject").DataValue("Text")
            vMessage.Body = .Thread("txtProcMailBody").DataValue("Text") & vbCrLf & vMailBody
            Try
                vSmtp.Send(vMessage)
                mMsg.MessageOut("通知メールを送信しました。", "Msg1", "OK")
            Catch ex As Exception
                mMsg.MessageOut("通知メール送信時にエラーが発生しました。 " & ex.Message, "Msg1", "ERR")
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns &lt;INI folder&gt;\temp\&lt;name&gt;, creating it when missing; CreateDirectory also
    ''' creates the temp folder if that is absent.
    ''' </summary>
    Public Function CreateTempFolder(ByVal aFolderName As String) As String
        Dim vPath As String

        vPath = IO.Path.Combine( _
            IO.Path.GetDirectoryName(gIniFilePath) & "\temp\", _
            aFolderName _
        )

        If IO.Directory.Exists(vPath) = False Then
            System.IO.Directory.CreateDirectory(vPath)
        End If
        Return vPath
    End Function
End Class
