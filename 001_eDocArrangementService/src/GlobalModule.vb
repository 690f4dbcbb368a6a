''' <summary>
''' Settings, schedule and ini path shared by ServiceMain, and its event-log writer.
''' </summary>
Module GlobalModule
    Public gBasicSet As BelvoRo.VB.DataClass
    Public gProcSet As BelvoRo.VB.DataClass
    Public gProcPropertySet As BelvoRo.VB.DataClass
    Public gDetailSet As BelvoRo.VB.DataClass
    Public gcSchedule As BelvoRo.VB.ScheduleClass
    Public gIniFilePath As String

    '************************************************************************************************
    '* 関数名  : WriteEventLogError
    '*
    '* 機能    : アプリケーションのイベントログにエラーを書き込む（ソースはサービス名）
    '************************************************************************************************
    Public Sub WriteEventLogError(ByVal vMessage As String)
        EventLog.WriteEntry("eDocArrangementService", vMessage, EventLogEntryType.Error)
    End Sub
End Module
