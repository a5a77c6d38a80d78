Public Class CatalogueTests
    Private Shared ReadOnly Cat As String = Catalogue("Shop", "Shop System")

    ''' <summary>The text of one operation, up to the line that closes it.</summary>
    Private Shared Function Operation(name As String) As String
        Dim start = Cat.IndexOf("(object Operation """ & name & """")
        Assert.True(start >= 0, name & " is not catalogued")
        Return Cat.Substring(start, Cat.IndexOf(New String(ControlChars.Tab, 4) & ") ", start) - start)
    End Function

    <Fact>
    Public Sub CataloguesTheSolutionsProjectsClassesOperationsAndAttributes()
        Assert.StartsWith("(object Petal", Cat)
        Assert.Contains("(object Class_Category ""Shop System""", Cat)
        Assert.Contains("(object Class_Category ""Shop""", Cat)
        Assert.Contains("(object Class ""Customer"" ", Cat)
        Assert.Contains("(object Parameter ""name""", Operation("Find"))
        Assert.Contains("result 	""Customer""", Operation("Find"))
        Assert.Contains("(object ClassAttribute ""Name""", Cat)
        Assert.EndsWith(")logical_presentations 	(list unit_reference_list)) " & vbCrLf, Cat)
    End Sub
End Class
