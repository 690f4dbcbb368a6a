''' <summary>
''' MessageControlClass: messages by status to a StructuredData control and to a log.
''' </summary>
Public Class MessageControlTests

    <Fact>
    Public Sub EachControlTakesTheMessagesOfItsStatusAndTheLogGetsEveryLine()
        Dim vLog As String = Path.Combine(NewTempFolder(), "log", "Job1.log")
        Dim vMsg As New eDocArrangeDll.MessageControlClass
        Dim vErrList As New StructuredDataClass
        ' Msg1 gets a log but no control; the property setter creates its entry with status ALL.
        vMsg.SetControlPropertyOfLog("Msg1", True, "ALL")
        vMsg.SetControlPropertyOfLogFileName("Msg1", vLog)
        ' Msg2 takes only ERR messages: of the three below, 一件目 is OK and 三件目 names Msg1, so only
        ' 二件目 reaches the list.
        vMsg.RegisterControl("Msg2", vErrList, eDocArrangeDll.enumMessageControlClassControlName.StructuredData, "ERR")

        vMsg.MessageOut("一件目")
        vMsg.MessageOut("二件目", , "ERR")
        vMsg.MessageOut("三件目", "Msg1", "ERR")

        Assert.Equal(1, vErrList.Count)
        With vErrList.ThreadOfNumber(1)
            Assert.Equal("ERR", .DataValue("Status"))
            Assert.Equal("二件目", .DataValue("Message"))
            Assert.True(IsDate(.DataValue("DateTime")))
        End With
        Dim vLines() As String = File.ReadAllLines(vLog, Text.Encoding.GetEncoding("Shift_JIS"))
        ' Each log line has text before its first tab, which is cut off; after it come the status,
        ' a tab and the message, and all three messages appear because Msg1's status is ALL.
        Assert.Equal({"OK" & vbTab & "一件目", "ERR" & vbTab & "二件目", "ERR" & vbTab & "三件目"}, vLines.Select(Function(l) l.Substring(l.IndexOf(vbTab) + 1)))

        ' ClearControl drops only the registration: the list keeps its one entry and gets nothing
        ' more.
        vMsg.ClearControl("Msg2")
        vMsg.MessageOut("四件目", , "ERR")
        Assert.Equal(1, vErrList.Count)
    End Sub

    <Fact>
    Public Sub ListSequenceFalsePutsEachMessageBeforeTheFirst()
        Dim vMsg As New eDocArrangeDll.MessageControlClass
        Dim vList As New StructuredDataClass
        vMsg.RegisterControl("Msg2", vList, eDocArrangeDll.enumMessageControlClassControlName.StructuredData)
        ' With ListSequence False each new thread is created before the current first one, so
        ' after a and b the order is b, a.
        vMsg.SetControlPropertyOfListSequence("Msg2", False)

        vMsg.MessageOut("a")
        vMsg.MessageOut("b")

        Assert.Equal("b", vList.ThreadOfNumber(1).DataValue("Message"))
        Assert.Equal("a", vList.ThreadOfNumber(2).DataValue("Message"))
    End Sub

    <Fact>
    Public Sub NamedEntriesAreFoundByNumberAndCopied()
        Dim vList As New StructuredDataClass
        vList.CreateThread("Job1").AddData("a", "Message")

        ' The thread named Job1 is also found by its number in a path, "\1\"; with one entry there
        ' is no number 2, and Clone keeps the name.
        Assert.True(vList.ExistsOfPathForNumber("\1\"))
        Assert.False(vList.ExistsOfNo(2))
        Assert.Equal("a", vList.Clone().Thread("Job1").DataValue("Message"))
    End Sub
End Class
