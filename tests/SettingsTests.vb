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

        ' LoadSetting fills the DataClass objects passed to it. Only ProcSet and DetailSet are
        ' checked here, so the other two are throwaway instances.
        eDocArrangeDll.eDocArrangeClass.LoadSetting(vIni, New DataClass, vProcSet, New DataClass, vDetailSet)

        Assert.Equal("職務1", vProcSet.DataValue("Job1"))
        ' "\Other\" is present in DetailSet but has no key in ProcSet, so it is expected to be
        ' left out.
        Assert.False(vDetailSet.Exists("\Other\"))
        With vDetailSet.Thread("\Job1\")
            ' ThreadOfPath reaches the same nested thread by a backslash path that the chained
            ' Thread calls reach one level at a time.
            Assert.Equal("True", .ThreadOfPath("\optScheduleSetting\0\").DataValue("Value"))
            Assert.Equal("C:\文書", .Thread("lstScheduleFolder").Thread("List").DataValue("0"))
        End With
    End Sub

    <Fact>
    Public Sub BinaryLoadReadsASavedDataClassAndRefusesAnyOtherType()
        Dim vFile As String = Path.Combine(NewTempFolder(), "data.bin")
        Dim vSaved As New DataClass
        vSaved.CreateThread("Job1").AddData("1", "Value")
        DataSaveLoadClass.BinarySave(vSaved, vFile)
        Dim vLoaded As DataClass = Nothing

        DataSaveLoadClass.BinaryLoad(vLoaded, vFile)
        Assert.Equal("1", vLoaded.Thread("Job1").DataValue("Value"))

        ' Overwrites the file with a serialized Version, so deserializing succeeds but yields a
        ' type other than DataClass.
        Using vStream As New FileStream(vFile, FileMode.Create)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(vStream, New Version(1, 2))
        End Using
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() DataSaveLoadClass.BinaryLoad(vLoaded, vFile))
    End Sub

    <Fact>
    Public Sub PositionsAreCheckedByNumberAndAMissingKeyIsNotSwapped()
        Dim vData As New DataClass
        vData.AddData("1", "a")
        vData.AddData("2", "b")

        ' Positions count from 1: with two entries, position 2 exists and position 3 does not.
        Assert.True(vData.ExistsOfNo(2))
        Assert.False(vData.ExistsOfNo(3))
        ' Swapping with a key that does not exist leaves the key order unchanged and does not
        ' throw.
        vData.SwapData("a", "missing")
        Assert.Equal({"a", "b"}, vData.Key.Cast(Of String))
    End Sub
End Class
