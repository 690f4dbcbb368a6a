''' <summary>
''' LevelAnalyzeClass and LevelEventClass: text split into levels by tags, and levels walked back
''' into text.
''' </summary>
Public Class LevelTests

    ''' <summary>
    ''' The values in order, each child level in braces.
    ''' </summary>
    Private Shared Function Flat(ByVal vData As DataClass) As String
        ' The values are joined in order and a child level is put in braces, so a value a, then a
        ' level holding x, then c flattens to "a{x}c".
        Return String.Concat(vData.Key.Cast(Of String).Select(Function(k) If(vData.DataType(k) = DataClass.eDataType.Thread, "{" & Flat(vData.Thread(k)) & "}", vData.DataValue(k))))
    End Function

    <Fact>
    Public Sub TagsOpenLevelsAndASecondTextReusesThem()
        Dim vAnalyze As New LevelAnalyzeClass

        ' The tags split the text: each tag and the text between them sit in new levels, so
        ' "a<b>x</b>c" gives a, one level, then c.
        vAnalyze.AnalyzeString("a<b>x</b>c", "<b>", "</b>")
        Assert.Equal("a{<b>{x}</b>}c", Flat(vAnalyze.Data))

        ' Data is replaced so that the second result is not added to the first; the second call
        ' passes no tags and still splits on <b> and </b> from the first call.
        vAnalyze.Data = New DataClass
        vAnalyze.AnalyzeString("y<b>z</b>")
        Assert.Equal("y{<b>{z}</b>}", Flat(vAnalyze.Data))
    End Sub

    <Fact>
    Public Sub EveryLevelIsFlushedIntoTheTextOfItsParent()
        Dim vData As New DataClass
        vData.AddData("a")
        vData.CreateThread().CreateThread().AddData("c")
        vData.AddData("d")
        vData.CreateThread().AddData("e")

        ' The callback wraps each level's text in brackets, inner levels first: c becomes "[c]",
        ' its parent "[[c]]", and the root level is wrapped too.
        Dim vEvent As New LevelEventClass(vData, Function(ByRef vObj As LevelEventClass, ByRef vString As String, ByRef vLevel As Short) "[" & vString & "]")

        Assert.Equal("[a[[c]]d[e]]", vEvent.ReturnString)
    End Sub

    <Fact>
    Public Sub ErrorOfTheCallbackReachesTheCaller()
        Dim vData As New DataClass
        vData.CreateThread().AddData("c")

        Dim vThrow As LevelEventClass.LevelEvent = Function(ByRef vObj As LevelEventClass, ByRef vString As String, ByRef vLevel As Short) As String
                                                       Throw New InvalidOperationException(vString)
                                                   End Function

        ' The exception thrown inside the callback is not caught by the constructor and reaches
        ' the caller.
        Assert.Throws(Of InvalidOperationException)(Function() New LevelEventClass(vData, vThrow, LevelEventClass.enumEventMode.TopDown))
    End Sub
End Class
