''' <summary>
''' ScheduleClass: one NextTime call is one timer tick.
''' </summary>
Public Class ScheduleTests

    <Fact>
    Public Sub IntervalJobIsDueAfterItsCountOfTicksAndAgainAfterTheNext()
        Dim vSchedule As New ScheduleClass
        ' With each NextTime counted as one tick, "0:0:2" makes the job due on the second tick.
        vSchedule.EntryJob("Job1", ScheduleClass.enumTimerType.Interval, "0:0:2")

        vSchedule.NextTime()
        Assert.Equal("", vSchedule.CheckSchedule)
        vSchedule.NextTime()
        Assert.Equal("Job1", vSchedule.CheckSchedule)
        ' Nothing more is handed out until the running job ends.
        vSchedule.NextTime()
        vSchedule.NextTime()
        Assert.Equal("", vSchedule.CheckSchedule)
        vSchedule.EndJob()
        ' After EndJob, CheckSchedule hands out Job1 again without a further tick.
        Assert.Equal("Job1", vSchedule.CheckSchedule)
    End Sub

    <Fact>
    Public Sub IntervalJobInsideItsNoRunWindowIsSkipped()
        Dim vSchedule As New ScheduleClass
        Dim vJob As DataClass = vSchedule.EntryJob("Job1", ScheduleClass.enumTimerType.Interval, "0:0:1")
        ' The no-run window covers the whole day, so the job that would be due on the second tick
        ' is never handed out.
        vSchedule.AddNoExec(vJob, "00:00～24:00")

        vSchedule.NextTime()
        vSchedule.NextTime()
        Assert.Equal("", vSchedule.CheckSchedule)
    End Sub

    <Fact>
    Public Sub FixedTimeJobIsDueOnceItsTimeHasPassed()
        Dim vSchedule As New ScheduleClass
        Dim vAt As Date = Now.AddSeconds(2)
        ' The job's time is two seconds ahead; the 2100 ms sleep below carries the clock past it,
        ' so the tick after the sleep finds the job due.
        vSchedule.EntryJob("Job1", ScheduleClass.enumTimerType.Time, Format(vAt, "HH:mm:ss"))

        vSchedule.NextTime()
        Assert.Equal("", vSchedule.CheckSchedule)
        Threading.Thread.Sleep(2100)
        vSchedule.NextTime()
        Assert.Equal("Job1", vSchedule.CheckSchedule)
    End Sub

    <Fact>
    Public Sub WeekdayJobShiftedByADayIsDueOnTheShiftedDay()
        Dim vSchedule As New ScheduleClass
        Dim vAt As Date = Now.AddSeconds(1)
        ' The weekday character comes from yesterday, e.g. on a Tuesday the previous day's
        ' DayOfWeek 1 picks 月, so the job can be due today only through the one-day shift.
        vSchedule.EntryJob("Job1", ScheduleClass.enumTimerType.DayOfWeekTime, Format(vAt, "HH:mm:ss"), "日月火水木金土"(vAt.AddDays(-1).DayOfWeek), 0, 1)

        Threading.Thread.Sleep(1100)
        vSchedule.NextTime()
        Assert.Equal("Job1", vSchedule.CheckSchedule)
    End Sub
End Class
