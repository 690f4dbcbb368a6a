''' <summary>
''' DataSaveLoadClass reading an ini, as ServiceMain.StartProc loads it.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub JobThreadsOfDetailSetAreLoadedForTheKeysOfProcSet()
        Dim vIni As String = Path.Combine(NewTempFolder(), "eDocArrangement.ini")
        WriteIni(vIni,
            "[!LABEL_ProcSet]", "Job1 = 職務1",
            "[!LABEL_DetailSet]",
            "[!Thread] = \Job1\ = Job1",
            "|[!Thread] = optScheduleSetting = ",
            "||[!Thread] = 0 = ",
            "|||Value = True",
            "|[!Thread] = lstScheduleFolder = ",
            "||[!Thread] = List = ",
            "|||0 = C:\文書",
            "[!Thread] = \Other\ = Other",
            "|[!Thread] = chkProcScheduleSw = ",
            "||Value = 1")
        Dim vProcSet As New DataClass
        Dim vDetailSet As New DataClass

        eDocArrangeDll.eDocArrangeClass.LoadSetting(vIni, New DataClass, vProcSet, New DataClass, vDetailSet)

        Assert.Equal("職務1", vProcSet.DataValue("Job1"))
        Assert.False(vDetailSet.Exists("\Other\"))
        With vDetailSet.Thread("\Job1\")
            Assert.Equal("True", .ThreadOfPath("\optScheduleSetting\0\").DataValue("Value"))
            Assert.Equal("C:\文書", .Thread("lstScheduleFolder").Thread("List").DataValue("0"))
        End With
    End Sub
End Class
