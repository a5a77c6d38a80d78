''' <summary>
''' Checks the catalogue text that CreateCatFile4Rational writes for the sample solution by
''' searching it for the lines each feature should leave. The shared Cat field runs the macro once,
''' typing "Shop System" into its dialog, and every test reads that same text, so no test depends on
''' another's order. Operation and AssertCategoryHolds cut the text down to one operation or one
''' category before asserting. The last test makes a second, separate catalogue.
''' </summary>
Public Class CatalogueTests
    Private Shared ReadOnly Cat As String = Catalogue("Shop", "Shop System")

    ''' <summary>The text of one operation, up to the line that closes it.</summary>
    Private Shared Function Operation(name As String) As String
        Dim start = Cat.IndexOf("(object Operation """ & name & """")
        Assert.True(start >= 0, name & " is not catalogued")
        ' An operation ends at the first four tabs followed by ") " after its opening. For
        ' example, Operation("Find") covers Find's parameters, result and documentation, but
        ' nothing from the next operation.
        Return Cat.Substring(start, Cat.IndexOf(New String(ControlChars.Tab, 4) & ") ", start) - start)
    End Function

    ''' <summary>The catalogue has the category, and the class after it.</summary>
    Private Shared Sub AssertCategoryHolds(category As String, className As String)
        Dim start = Cat.IndexOf("(object Class_Category """ & category & """")
        Assert.True(start >= 0, category & " has no category")
        ' The class only has to appear somewhere after the category's opening line.
        Assert.True(Cat.IndexOf("(object Class """ & className & """ ", start) > start, className & " is not in " & category)
    End Sub

    <Fact>
    Public Sub CataloguesTheSolutionsProjectsClassesOperationsAndAttributes()
        Assert.StartsWith("(object Petal", Cat)
        Assert.Contains("(object Class_Category ""Shop System""", Cat)
        Assert.Contains("(object Class_Category ""Shop""", Cat)
        Assert.Contains("(object Class ""Customer"" ", Cat)
        Assert.Contains("(object Parameter ""name""", Operation("Find"))
        ' The result type is written as the source wrote it, here "Customer".
        Assert.Contains("result 	""Customer""", Operation("Find"))
        Assert.Contains("(object ClassAttribute ""Name""", Cat)
        ' The supplier path joins the typed system name and the project namespaces with "::".
        Assert.Contains("supplier   	""Logical View::Design Model::Shop System::Shop.Shop::Shop.Shop.Interfaces::ICustomerBFL"" ", Cat)
        Assert.EndsWith(")logical_presentations 	(list unit_reference_list)) " & vbCrLf, Cat)
    End Sub

    <Fact>
    Public Sub ListsEveryParameterOfAMethodAndNoneWhereItHasNone()
        Assert.Contains("(object Parameter ""id""", Operation("Delete"))
        ' Save takes no arguments, so its operation should have no parameters list at all.
        Assert.DoesNotContain("parameters", Operation("Save"))
    End Sub

    <Fact>
    Public Sub GivesAFolderThatHoldsOneClassItsCategory()
        ' Order.cs is the only file in Shop/Models.
        AssertCategoryHolds("Models", "Order")
    End Sub

    <Fact>
    Public Sub ReadsTheClassesOfAFileThatStartsWithUsingDirectives()
        ' Invoice.cs opens with "using System;", so the first code element of that file is the
        ' using directive rather than the namespace.
        Assert.Contains("result 	""decimal""", Operation("Charge"))
    End Sub

    <Fact>
    Public Sub GivesEachClassInAFolderItsOwnQuid()
        ' This takes 30 characters from the first "quid" after the class opens, which covers that
        ' class's quid line.
        Dim quid = Function(className As String) Cat.Substring(Cat.IndexOf("quid", Cat.IndexOf("(object Class """ & className & """ ")), 30)
        ' Invoice and Receipt share the Billing folder, so equal quids here would mean one value
        ' was reused across a folder.
        Assert.NotEqual(quid("Invoice"), quid("Receipt"))
    End Sub

    <Fact>
    Public Sub WritesTheAccessLevelIntoOpExportControlAlone()
        ' GetPublicKey is private but returns PublicKey, so the word "Public" in its name and type
        ' must not reach its export control.
        Assert.Contains("result 	""PublicKey""", Operation("GetPublicKey"))
        Assert.Contains("opExportControl 	""Private""", Operation("GetPublicKey"))
        Assert.Contains("opExportControl 	""Protected""", Operation("Load"))
        ' Save is internal, yet its catalogue entry is Public.
        Assert.Contains("opExportControl 	""Public""", Operation("Save"))
        Assert.Contains("opExportControl 	""Public""", Operation("Find"))
    End Sub

    <Fact>
    Public Sub WritesAnInterfaceProjectWithTheInterfaceTemplatesAndAQuid()
        ' The layer text runs from the ShopInterface category to the end of the catalogue.
        Dim layer = Cat.Substring(Cat.IndexOf("(object Class_Category ""ShopInterface"""))
        ' This searches the whole catalogue, so no template anywhere may keep its quid
        ' placeholder.
        Assert.DoesNotContain("%quid%", Cat)
        Assert.DoesNotContain("stereotype 	""layer""", layer)
        Assert.Contains("stereotype 	""Interface""", layer)
        Assert.Contains("Tiers Infrastructure::IShopInterfaceBase", layer)
        Assert.Contains("(object Operation ""Count""", layer)
    End Sub

    <Fact>
    Public Sub EscapesQuotesInAComment()
        ' The two // lines above Find are joined with CrLf, and each quote becomes a backslash and
        ' a quote.
        Assert.Contains("documentation 	""Finds a \""customer\""" & vbCrLf & "by id""", Operation("Find"))
    End Sub

    <Fact>
    Public Sub LeavesOutAssemblyInfoAndNestsAFileWithDependents()
        Assert.DoesNotContain("AssemblyInfo", Cat)
        ' Form1.Designer.cs is listed under Form1.cs, so Form1.cs becomes a category that holds
        ' the class Form1.Designer.
        AssertCategoryHolds("Form1.cs", "Form1.Designer")
    End Sub

    <Fact>
    Public Sub FillsEachRunsOwnNameAndQuids()
        Dim other = Catalogue("Mall", "Mall System")
        Assert.Contains("(object Class_Category ""Mall System""", other)
        Assert.DoesNotContain("Shop System", other)
        ' The sample files are the same; only the typed name changes, so namespaces are prefixed
        ' with Mall instead of Shop.
        Assert.Contains("::Mall.Shop::", other)
        Dim quid = Function(text As String) text.Substring(text.IndexOf("quid"), 30)
        ' This compares the first quid of each run.
        Assert.NotEqual(quid(Cat), quid(other))
    End Sub
End Class
