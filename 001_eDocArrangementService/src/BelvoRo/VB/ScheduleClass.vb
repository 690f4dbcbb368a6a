' Keeps a table of named jobs, each holding timing entries, and turns the passage of time into a
' queue of job names to run. A caller registers entries with EntryJob, optionally adds no-run
' windows with AddNoExec, and then calls NextTime on each tick. NextTime checks each calendar
' entry against the span since the previous tick, held in mBeforeTime, counts down each interval
' entry, and queues due job names under mLock. The caller then polls CheckSchedule, which hands
' out one queued name at a time and marks it running until EndJob is called. AllClear wipes the
' jobs, the queue and the running state together.
Option Strict Off
Option Explicit On
Namespace BelvoRo.VB
Public Class ScheduleClass
    ''' <summary>
    ''' CheckTime compares Date.CompareTo results against these values directly, so it relies on
    ''' that call returning exactly -1, 0 or 1.
    ''' </summary>
    Private Enum enumDateComparisonResult
        Earlier = -1
        Later = 1
        TheSame = 0
    End Enum

    ''' <summary>
    ''' Stored as each entry's Type and chooses how NextTime checks it: Interval counts down ticks,
    ''' DayOfWeekTime searches for a weekday, and the others build a date from the entry's Time
    ''' text.
    ''' </summary>
    Public Enum enumTimerType
        Interval = 0
        Time
        DateTime
        DayTime
        MonthDayTime
        DayOfWeekTime
    End Enum

    ''' <summary>
    ''' Tree keyed by job name; under each name, entry threads hold Type plus Interval/RemainTime,
    ''' Time, DayOfWeek, WeekNo, DayAdd or a NoExecList.
    ''' </summary>
    Private mJobData As DataClass
    ''' <summary>
    ''' Names waiting to run, keyed by the name itself so a name is queued at most once; read and
    ''' changed only inside SyncLock mLock.
    ''' </summary>
    Private mNextExecJob As New Collection '実行待ちのジョブ
    ''' <summary>
    ''' Empty means idle; CheckSchedule sets it, and no other name is handed out until EndJob or
    ''' AllClear empties it again.
    ''' </summary>
    Private mNowExecJob As String '実行中のジョブ
    ''' <summary>
    ''' End of the previous NextTime scan; CheckTime queues an occurrence only if it lies after this
    ''' and not after the current tick, so each occurrence fires once.
    ''' </summary>
    Private mBeforeTime As Date  '前回チェックした時間  20091020 件数制限時間追加対応
    Private mLock As New Object

    Public ReadOnly Property NowExecJob() As String
        Get
            NowExecJob = mNowExecJob
        End Get
    End Property

    '***************************************************************************
    '機能:禁止時間を追加
    '
    '引数:vDataRef  データクラス
    '    :vTime     禁止時間
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:2009.09.30
    '***************************************************************************
    Public Sub AddNoExec(ByRef vDataRef As DataClass, ByRef vTime As String)
        'スレッド作成
        vDataRef.CreateThread("NoExecList").AddData(vTime)
    End Sub

    '***************************************************************************
    '機能:禁止時間チェック
    '
    '引数:vDataRef  データクラス
    '
    '戻値:結果 True:時間中 False:時間外
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:2009.09.30
    '***************************************************************************
    Private Function CheckNoExec(ByRef vDataRef As DataClass) As Boolean
        Dim wResult As Boolean = False
        Dim wNoExecList As DataClass
        Dim wKey As String
        Dim wSplit As SplitClass
        Dim wTo As Date
        Dim wNow As Date
        Dim wFrom As Date

        'スレッドが存在しない
        If vDataRef.Exists("NoExecList") = False Then Exit Function

        ' vDataRef is an entry thread, so windows belong to one entry; CheckInterval is the only
        ' caller, so only interval entries are held back by them.
        wNoExecList = vDataRef.Thread("NoExecList")
        '登録されているすべてをチェック。どれか一つでも範囲内に含まれていればTrue
        For Each wKey In wNoExecList.Key
            wSplit = New SplitClass
            ' Each window is text such as "09:00～17:30", split on the full-width tilde; a value
            ' that does not give exactly two parts is skipped.
            wSplit.SplitD(wNoExecList.DataValue(wKey), "～")
            If (wSplit.Data.Count <> 2) Then GoTo JmpNext

            wNow = Now
            wFrom = CDate(Format(wNow, "yyyy/MM/dd " & wSplit.Data.DataValue("1") & ":00"))
            ' "24:00" cannot be parsed as a time of day, so it becomes midnight at the start of
            ' the next day.
            If wSplit.Data.DataValue("2") = "24:00" Then
                wTo = CDate(Format(DateAdd(DateInterval.Day, 1, wNow), "yyyy/MM/dd ") & "00:00:00")
            Else
                wTo = CDate(Format(wNow, "yyyy/MM/dd ") & wSplit.Data.DataValue("2") & ":00")
            End If
            ' Both ends are inclusive and built on today's date with seconds :00; "09:00～17:30"
            ' checked at 12:00 gives 09:00:00 to 17:30:00 today, so the result is True.
            If (wFrom <= wNow) And (wNow <= wTo) Then
                wSplit = Nothing
                wResult = True
                Exit For
            End If
JmpNext:
            wSplit = Nothing
        Next
        CheckNoExec = wResult
    End Function
    '***************************************************************************
    '機能:ジョブ登録(設定ファイルから呼び出し)
    '
    '引数:vName  :ジョブ名
    '    :vMode  :実行モード(定数)
    '    :vTime  :実行時刻
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:2009.09.30 新規作成
    '***************************************************************************
    Public Function EntryJob(ByRef vName As String, ByRef vMode As enumTimerType, ByRef vTime As String) As DataClass
        Dim ewData As DataClass

        ' Adds a new entry thread under the job; the returned entry can be passed to AddNoExec to
        ' give it no-run windows.
        ewData = mJobData.CreateThread(vName).CreateThread("")
        With ewData
            .AddData(vMode, "Type")
            If vMode = enumTimerType.Interval Then
                ' Interval and RemainTime both start at the seconds from ChangeSecond, so the
                ' first run comes after a full interval; "00:05:00" gives 300.
                .AddData(ChangeSecond(vTime), "Interval")
                .AddData(ChangeSecond(vTime), "RemainTime")
            Else
                .AddData(vTime, "Time")
            End If
        End With
        Return ewData
    End Function

    '***************************************************************************
    '機能:ジョブ登録の上書き(設定ファイルからのみ呼び出し)
    '
    '引数:vName  :ジョブ名
    '    :vMode  :実行モード(定数)
    '    :vTime  :実行時刻
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:2008.07.11 新規作成
    '***************************************************************************
    Public Function EntryJob(ByRef vName As String, ByRef vMode As enumTimerType, ByRef vTime As String, ByVal vDayOfWeek As String, Optional ByVal vWeekNo As Integer = 0, Optional ByVal vDayAdd As Integer = 0) As DataClass
        Dim ewData As DataClass

        ewData = mJobData.CreateThread(vName).CreateThread("")
        With ewData
            ' Only DayOfWeekTime is recorded; for any other mode the entry is returned without a
            ' Type.
            If vMode = enumTimerType.DayOfWeekTime Then
                .AddData(vMode, "Type")
                .AddData(vDayOfWeek, "DayOfWeek")
                .AddData(vTime, "Time")
                ' Stored only when non-zero; CheckTime treats a missing key as 0.
                If vWeekNo <> 0 Then .AddData(vWeekNo, "WeekNo")
                If vDayAdd <> 0 Then .AddData(vDayAdd, "DayAdd")
            End If
        End With
        Return ewData
    End Function

    '***************************************************************************
    '機能:ジョブ削除
    '
    '引数:なし
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Public Sub DeleteJob(ByRef vName As String)
        Dim wData As DataClass

        ' Any error while removing ends the method without reporting it.
        On Error GoTo EndRoutine

        wData = mJobData
        If wData.Exists(vName) Then
            ' Removes the job's whole subtree; a name already waiting in mNextExecJob stays in the
            ' queue.
            wData.Thread(vName).Clear()
            wData.RemoveData(vName)
        End If

        wData = Nothing
        Exit Sub
EndRoutine:
    End Sub
    '***************************************************************************
    '機能:オールクリア
    '
    '引数:なし
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Public Sub AllClear()
        ' Resetting the last-check time means the next NextTime only queues occurrences after this
        ' moment.
        mBeforeTime = Now
        mJobData.Clear()
        SyncLock mLock
            mNextExecJob.Clear()
        End SyncLock
        ' Also marks nothing as running, so CheckSchedule can hand out names again.
        EndJob()
    End Sub
    '***************************************************************************
    '機能:ジョブクリア
    '
    '引数:なし
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Public Sub EndJob()
        mNowExecJob = ""
    End Sub
    '***************************************************************************
    '機能:時計メソッド
    '
    '引数:なし
    '戻値:なし
    '
    '機能説明:実行されるジョブがあったときは実行待ちのジョブに追加する
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Public Sub NextTime()
        Dim wName As String
        Dim wKey As String
        Dim wNow As Date

        If mJobData.Count = 0 Then Exit Sub

        '次の実行時刻のチェック
        wNow = Now
        With mJobData
            ' Visits every entry of every job; several entries of one job queue the same name,
            ' which AddCollection keeps to one slot.
            For Each wName In .Key
                With .Thread(wName)
                    For Each wKey In .Key
                        With .Thread(wKey)
                            ' The five calendar types go to CheckTime and Interval goes to
                            ' CheckInterval; any other Type value is passed over.
                            If .DataValue("Type") = enumTimerType.Time Or .DataValue("Type") = enumTimerType.DayTime Or .DataValue("Type") = enumTimerType.MonthDayTime Or .DataValue("Type") = enumTimerType.DateTime Or .DataValue("Type") = enumTimerType.DayOfWeekTime Then
                                '日付と時刻でどっち
                                Call CheckTime(wNow, mJobData.Thread(wName).Thread(wKey), .DataValue("Type"))
                            ElseIf .DataValue("Type") = enumTimerType.Interval Then
                                Call CheckInterval(mJobData.Thread(wName).Thread(wKey))
                            End If
                        End With
                    Next
                End With
            Next
        End With
        ' Updated only after the scan, because CheckTime compares each entry against the previous
        ' value; if CheckInterval throws, this update is skipped.
        mBeforeTime = wNow
    End Sub
    '***************************************************************************
    '機能:ジョブがあればそのジョブ名を返し、実行は返す側の責任
    '
    '引数:なし
    '
    '戻値:
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:実行すべきジョブがあり、実行中でない場合はリターンして、実行中フラグにする
    '特記事項:実行中であればリターンは空文字列ということ
    '
    '履歴:
    '***************************************************************************
    Public Function CheckSchedule() As String
        Dim wResult As String = ""

        If mJobData.Count = 0 Then Return wResult
        If mNowExecJob <> "" Then Return wResult '実行中は戻る

        SyncLock mLock
            ' Returning inside SyncLock still releases the lock.
            If mNextExecJob.Count = 0 Then Return wResult
            '実行すべき
            wResult = mNextExecJob.Item(1)
            mNextExecJob.Remove(1)
        End SyncLock

        mNowExecJob = wResult '実行中にする

        CheckSchedule = wResult
    End Function
    '***************************************************************************
    '機能:指定したフォーマットを秒数に変換
    '
    '引数:vTime  :
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Public Function ChangeSecond(ByRef vTime As String) As Integer
        Dim wSplit As New SplitClass
        Dim wHour As Integer
        Dim wMin As Integer
        Dim wSec As Integer

        wSplit.SplitD(vTime, ":")
        ' Needs exactly H:M:S, so "01:30:00" gives 5400; any other shape gives 0, which makes an
        ' interval entry fire on every tick because RemainTime drops to -1 at once.
        If wSplit.Data.Count <> 3 Then
            ChangeSecond = 0
        Else
            wHour = wSplit.Data.DataValue("1")
            wMin = wSplit.Data.DataValue("2")
            wSec = wSplit.Data.DataValue("3")
            ChangeSecond = wHour * 3600 + wMin * 60 + wSec
        End If
    End Function

    '***************************************************************************
    '機能:実行モードに指定の時刻が現在時刻と同じならジョブを実行する
    '
    '引数:vTime     :チェック時刻
    '   :vDataRef  :Jobデータ
    '    :vMode     :実行モード
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:'2009.02.20
    '***************************************************************************
    Private Sub CheckTime(ByRef vTime As Date, ByRef vDataRef As DataClass, ByRef vMode As enumTimerType)
        Dim wChkTime As Date
        Dim wNo As Integer
        Dim wDayAdd As Integer
        Dim ewData As DataClass

        '現在時刻と今回実行する時刻を作成
        If vMode = enumTimerType.Time Then
            ' A time of day on today's date, so the entry fires daily.
            wChkTime = CDate(Format(vTime, "yyyy/MM/dd") & " " & vDataRef.DataValue("Time"))
        ElseIf vMode = enumTimerType.DayTime Then
            ' DayTime and MonthDayTime prepend only the current year/month or the current year, so
            ' their Time text must supply the day, or the month and day, itself.
            wChkTime = CDate(Format(vTime, "yyyy/MM/") & " " & vDataRef.DataValue("Time"))
        ElseIf vMode = enumTimerType.MonthDayTime Then
            wChkTime = CDate(Format(vTime, "yyyy/") & " " & vDataRef.DataValue("Time"))
        ElseIf vMode = enumTimerType.DayOfWeekTime Then
            wNo = 0
            wDayAdd = 0
            ewData = vDataRef
            If ewData.Exists("WeekNo") Then
                wNo = ewData.DataValue("WeekNo")
            End If
            If ewData.Exists("DayAdd") Then
                wDayAdd = ewData.DataValue("DayAdd")
            End If
            ' The search starts from the last check, not from now, moved back by DayAdd so that
            ' the weekday of a shifted date that falls on that day is still found. An occurrence
            ' that falls between two ticks is still found.
            wChkTime = CDate(Format(GetNearestDayOfTheWeek(DateAdd(DateInterval.Day, -wDayAdd, mBeforeTime), ewData.DataValue("DayOfWeek"), wNo, wDayAdd), "yyyy/MM/dd") & " " & ewData.DataValue("Time"))
            ewData = Nothing
        Else '日付シリアル
            ' A full date and time, so the entry fires only on the tick whose window contains it.
            wChkTime = CDate(vDataRef.DataValue("Time"))
        End If
        '前回のチェックと今回チェックの間に該当すればジョブを実行待ちに追加する
        If wChkTime.CompareTo(mBeforeTime) = enumDateComparisonResult.Later And _
             (wChkTime.CompareTo(vTime) = enumDateComparisonResult.TheSame Or _
              wChkTime.CompareTo(vTime) = enumDateComparisonResult.Earlier) Then
            ' With the previous tick at 08:29:59.6, this tick at 08:30:00.4 and Time "08:30",
            ' 08:30:00 lies inside the window and the job is queued; on the next tick mBeforeTime
            ' is 08:30:00.4, so it is not queued again.
            SyncLock mLock
                AddCollection(mNextExecJob, vDataRef.Parent.Name, vDataRef.Parent.Name)
            End SyncLock
        End If
    End Sub
    '***************************************************************************
    '機能:vDayOfWeek以降の曜日で最も近い日付のDateを返す
    '
    '引数:vDate      :開始日時
    '   :vDayOfWeek :開始曜日
    '   :vWeekNo    :第何曜日の
    '
    '戻値:日付
    '
    '機能説明:vWeekNoは1以降指定可
    '
    '備考:
    '
    '特記事項:vDayOfWeekが現在と一緒の曜日なら現在を返す
    '
    '履歴:2010.11.05
    '***************************************************************************
    Private Function GetNearestDayOfTheWeek(ByRef vDate As Date, ByRef vDayOfWeek As String, ByRef vWeekNo As Integer, ByRef vDayAdd As Integer) As Date
        Dim wNo As Integer = 0
        Dim wW As DayOfWeek
        Dim ewDate As Date

        ' An unrecognised name leaves Sunday.
        Select Case vDayOfWeek
            Case "日"
                wW = DayOfWeek.Sunday
            Case "月"
                wW = DayOfWeek.Monday
            Case "火"
                wW = DayOfWeek.Tuesday
            Case "水"
                wW = DayOfWeek.Wednesday
            Case "木"
                wW = DayOfWeek.Thursday
            Case "金"
                wW = DayOfWeek.Friday
            Case "土"
                wW = DayOfWeek.Saturday
        End Select
        ' Steps forward one day at a time, vDate included, until the weekday matches and, when
        ' vWeekNo is non-zero, the week of the month matches; (day+6)\7 is 1 for days 1–7, 2 for
        ' 8–14 and so on up to 5, so only 1 to 5 can match.
        While True
            ewDate = DateAdd(DateInterval.Day, wNo, vDate)
            If ewDate.DayOfWeek = wW AndAlso (vWeekNo = 0 OrElse vWeekNo = (CInt(Format(ewDate, "dd")) + 6) \ 7) Then Exit While
            wNo += 1
        End While
        ' Shifts the found day forward by DayAdd, undoing the backward shift CheckTime applied to
        ' the start. Monday with WeekNo 2 and DayAdd 1 finds the Monday on day 8–14 and returns
        ' the Tuesday after it; CheckTime keeps only the date.
        If vDayAdd = 0 Then
            Return ewDate
        Else
            Return DateAdd(DateInterval.Day, vDayAdd, ewDate)
        End If
    End Function

    '***************************************************************************
    '機能:インターバルによる実行の検査
    '
    '引数:vDataRef   :Jobデータ
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Private Sub CheckInterval(ByRef vDataRef As DataClass)
        Dim wInterval As Long
        ' The lock covers the whole countdown, so the RemainTime update and the queueing happen
        ' together.
        SyncLock mLock
            '一旦カウントダウンする
            With vDataRef
                ' RemainTime is stored as text; a value that is not a whole number throws out
                ' through NextTime.
                If Long.TryParse(.DataValue("RemainTime"), wInterval) = False Then
                    Throw New Exception("CheckInterval 残り時間の変換に失敗しました。値=""" & .DataValue("RemainTime") & """")
                End If
                ' One is subtracted per NextTime call, so Interval counts ticks and matches
                ' seconds only when NextTime runs once a second.
                wInterval -= 1
                Call .AddData(CStr(wInterval), "RemainTime")

                If wInterval <= 0 Then
                    ' Inside a no-run window the run is dropped, not deferred, because RemainTime
                    ' is still reset below.
                    If CheckNoExec(vDataRef) = False Then
                        AddCollection(mNextExecJob, vDataRef.Parent.Name, vDataRef.Parent.Name)
                    End If
                    '次のカウントを設定
                    .AddData(.DataValue("Interval"), "RemainTime")
                End If
            End With
        End SyncLock
    End Sub

    '***************************************************************************
    '機能:コレクションに追加(重複している場合は上書き)
    '
    '引数:vCollection  :コレクション
    '    :vValue       :値
    '    :vName        :キー
    '
    '戻値:なし
    '
    '機能説明:
    '
    '備考:
    '
    '特記事項:
    '
    '履歴:
    '***************************************************************************
    Private Sub AddCollection(ByRef vCollection As Collection, ByRef vValue As String, ByRef vName As String)
        ' A duplicate key is removed and added again, so the name moves to the end of the queue
        ' instead of appearing twice.
        If vCollection.Contains(vName) = False Then
            vCollection.Add(vValue, vName)
        Else
            vCollection.Remove(vName)
            vCollection.Add(vValue, vName)
        End If
    End Sub

    ''' <summary>
    ''' mBeforeTime starts at construction time, so the first NextTime only considers occurrences
    ''' after the object was created.
    ''' </summary>
    Sub New()
        mJobData = New DataClass
        mBeforeTime = Now
    End Sub
End Class

End Namespace
