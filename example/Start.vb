' Does Visual Studio's part and runs the macro: Example.exe path/to/App.sln
Module Start
    Sub Main(args As String())
        GenCat.DTE = PlainDTE.Open(args(0))
        GenCat.CreateCatFile4Rational()
    End Sub
End Module
