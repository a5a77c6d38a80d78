''' <summary>
''' Tests GenCat's helper calls one at a time, outside a full catalogue run. They cover
''' messages-pane output, one layer's text built from a project's items, file writing with its error
''' dialog, and a RationalBase's rendering. Each test that needs Visual Studio first opens its own
''' PlainDTE, because every call reads GenCat.DTE.
''' </summary>
Public Class OtherCallsTests
    <Fact>
    Public Sub OutputStringWritesLinesToTheMessagesPaneAndClearedEmptiesItFirst()
        GenCat.DTE = PlainDTE.Open(WriteSolution("Shop"))
        GenCat.OutputString("first")
        GenCat.OutputString("second")
        Dim pane = GenCat.GetOutputWindowPane("Code Generator Messages")
        Assert.Equal("first" & vbCrLf & "second" & vbCrLf, CObj(pane).Text)
        GenCat.OutputString("Cleared")
        ' Writing exactly "Cleared" empties the pane before adding the line, so "first" and
        ' "second" are gone.
        Assert.Equal("Cleared" & vbCrLf, CObj(pane).Text)
        Assert.True(GenCat.DTE.Windows.Item(EnvDTE.Constants.vsWindowKindOutput).Visible)
    End Sub

    <Fact>
    Public Sub GenrateSubLayerBuildsOneLayersText()
        GenCat.DTE = PlainDTE.Open(WriteSolution("Shop"))
        Dim layer = GenCat.GenrateSubLayer(GenCat.DTE.Solution.Projects.Item(1).ProjectItems, "(object Class ""%ClassName%"" %SystemName%)")
        Assert.Contains("(object Class ""Customer"" RAD.TVTO.Teacher) 			operations", layer)
        Assert.Contains("(object Class_Category ""Models""", layer)
    End Sub

    <Fact>
    Public Sub WriteTextToFileReplacesTheFileWithTheTextAndALineEnd()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "an older and longer text")
        GenCat.WriteTextToFile("text", file)
        Assert.Equal("text" & vbCrLf, IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub WriteTextToFileShowsFileErrorWhenTheFileCannotBeOpened()
        ' The folder does not exist, so opening the file fails. Exactly one dialog is expected,
        ' and it is answered with empty text.
        Dim shown = Answering("", Sub() GenCat.WriteTextToFile("text", Path.Combine(Path.GetTempPath(), "no such folder", "a.txt")))
        Assert.Equal(1, shown.Count)
        Assert.Contains("File Error", shown(0))
    End Sub

    <Fact>
    Public Sub RationalBaseRendersItsHeaderQuidAndClosing()
        Dim petal As New GenCat.RationalBase()
        petal.SetQuid()
        ' The quid must be 12 lowercase hex digits, with CrLf line ends throughout.
        Assert.Matches("^\(object RationalBase \r\n    quid    \t""[0-9a-f]{12}""\r\n   \r\n\)\r\n$", petal.ToString())
    End Sub
End Class
