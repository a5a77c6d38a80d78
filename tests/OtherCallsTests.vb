Public Class OtherCallsTests
    <Fact>
    Public Sub WriteTextToFileShowsFileErrorWhenTheFileCannotBeOpened()
        Dim shown = Answering("", Sub() GenCat.WriteTextToFile("text", Path.Combine(Path.GetTempPath(), "no such folder", "a.txt")))
        Assert.Equal(1, shown.Count)
        Assert.Contains("File Error", shown(0))
    End Sub
End Class
