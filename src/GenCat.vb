' Builds a class-category model file in the petal text format from the open solution and writes it
' to C:\<solution name>.cat. CreateCatFile4Rational walks each project through DTE, and
' GenrateSubLayer recurses into project items. For each C# source file, GenrateSubLayer opens the
' file and GenarateRationalProp reads its classes through the code model to produce operations,
' parameters and attributes. All text comes from filling %placeholder% slots in the module's
' string templates, and each Replace of %quid% takes a new value from GetQuid. The Start/End
' template pairs must be appended in matching order to keep the parentheses balanced, and Option
' Strict Off is needed because much of the code binds late, such as objItem.Name on an Object.
Option Strict Off
Imports EnvDTE
Imports VSLangProj
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml.XPath

Public Module GenCat
    ''' <summary>
    ''' Automation root for the IDE. It must be assigned before any method here is called, because
    ''' each one reaches windows, documents or the solution through it, and a Nothing value makes
    ''' the first access throw.
    ''' </summary>
    Public DTE As EnvDTE.DTE
    Private OutString As String
    ''' <summary>
    ''' Default for %SystemFarsiName%. CreateCatFile4Rational overwrites it with the InputBox
    ''' answer, and because this is a module field the answer stays in place for later runs.
    ''' </summary>
    Private SystemFarsiName = "سيستم مربيان"
    ''' <summary>
    ''' Fills %SystemName% in the class templates handled by GenrateSubLayer, wherever the caller
    ''' has not already replaced that placeholder with the solution name.
    ''' </summary>
    Private SystemName = "RAD.TVTO.Teacher"

    ''' <summary>
    ''' Opens the parameters list of one operation. GenarateRationalProp writes it once before the
    ''' first Parameter entry and closes it with ParameterEnd.
    ''' </summary>
    Private ParameterStart As String = "					        parameters 	(list Parameters " & vbCrLf
    ''' <summary>
    ''' One parameter entry, filled with the parameter name, its type as text and a new quid.
    ''' </summary>
    Private Parameter As String = "					            (object Parameter ""%parameter%""" & vbCrLf & _
                                  "					                 quid       	""%quid%""" & vbCrLf & _
                                  "           					    type       	""%type%"")" & vbCrLf

    Private ParameterEnd As String = "					        ) " & vbCrLf
    ''' <summary>
    ''' The attribute list follows the same pattern: AttributesStart once, then one Attribute per
    ''' property with its name and type, then AttributesEnd.
    ''' </summary>
    Private AttributesStart As String = "					        class_attributes 	(list class_attribute_list " & vbCrLf
    Private Attribute As String = "					            (object ClassAttribute ""%attribute%""" & vbCrLf & _
                             "					                 quid       	""%quid%""" & vbCrLf & _
                             "           					    type       	""%type%"")" & vbCrLf

    Private AttributesEnd As String = "					        ) " & vbCrLf
    Private OperationsStart As String = " 			operations 	(list Operations " & vbCrLf
    ''' <summary>
    ''' Has no closing parenthesis. OperationEnd supplies it, which lets an optional parameter list
    ''' sit inside the operation object. The literal "Public" in opExportControl is the token
    ''' GenarateRationalProp replaces with the method's access.
    ''' </summary>
    Private Operation As String = "				(object Operation ""%Operation%""" & vbCrLf & _
                              "				    quid       	""%quid%""" & vbCrLf & _
                              "				    documentation 	""%documation%""" & vbCrLf & _
                              "				    concurrency 	""Sequential""" & vbCrLf & _
                              "				    result 	""%result%""" & vbCrLf & _
                              "				    opExportControl 	""Public""" & vbCrLf & _
                              "				    uid        	0" & vbCrLf
    Private OperationEnd As String = " 				) " & vbCrLf
    Private OperationsEnd As String = "			) " & vbCrLf
    Private MessageStart As String = "               messages   	(list Messages " & vbCrLf
    Private MessageEnd As String = "               ) " & vbCrLf
    ''' <summary>
    ''' One Replace of %quid% fills both quid and quidu here, so the two fields get the same value.
    ''' </summary>
    Private Message As String = "					(object Message ""%function%""" & vbCrLf & _
                              "					    quid       	""%quid%""" & vbCrLf & _
                              "					    frequency  	""Aperiodic""" & vbCrLf & _
                              "					    synchronization 	""ProcedureCall""" & vbCrLf & _
                              "					    dir        	""FromClientToSupplier""" & vbCrLf & _
                              "					    sequence   	""1.1""" & vbCrLf & _
                              "					    ordinal    	1" & vbCrLf & _
                              "					    quidu      	""%quid%""" & vbCrLf & _
                              "					    creation   	FALSE)" & vbCrLf
    'Header
    Private PortalFirst As String = "(object Petal " & vbCrLf & _
                                    "    version    	45" & vbCrLf & _
                                    "    _written   	""Rose 7.6.0109.2314""" & vbCrLf & _
                                    "    charSet    	178)" & vbCrLf & _
                                    "(object Class_Category ""%SystemFarsiName%""" & vbCrLf & _
                                    "    is_unit    	TRUE" & vbCrLf & _
                                    "    is_loaded  	TRUE" & vbCrLf & _
                                    "    quid       	""%quid%""" & vbCrLf & _
                                    "    stereotype 	""subsystem""" & vbCrLf & _
                                    "    exportControl 	""Public""" & vbCrLf & _
                                    "    logical_models 	(list unit_reference_list" & vbCrLf
    'Layer
    Private RationalProject As String = "	(object Class_Category ""%ProjectName%""" & vbCrLf & _
                                       "	    quid       	""%quid%""" & vbCrLf & _
                                       "	    stereotype 	""layer""" & vbCrLf & _
                                       "	    exportControl 	""Public""" & vbCrLf & _
                                       "	    logical_models 	(list unit_reference_list" & vbCrLf

    'Interface Layer
    Private IRationalProject As String = "		(object Class_Category ""%ProjectName%""" & vbCrLf & _
                                      "		    quid       	""%quid%""" & vbCrLf & _
                                      "		    exportControl 	""Public""" & vbCrLf & _
                                      "		    logical_models 	(list unit_reference_list" & vbCrLf
    ''' <summary>
    ''' Each closer ends the logical_models list and the category object opened by RationalProject
    ''' or IRationalProject, so every use of one of those templates has to be followed by its
    ''' matching closer.
    ''' </summary>
    Private RationalProjectEnd As String = "   ))" & vbCrLf
    Private IRationalProjectEnd As String = "   ))" & vbCrLf

    'Footer
    Private PortalLast As String = ")logical_presentations 	(list unit_reference_list)) "


    'Class Features
    Private RationalClassTemp As String = "		(object Class ""%ClassName%"" " & vbCrLf & _
                              "		    quid       	""%quid%"" " & vbCrLf & _
                              "		    stereotype 	""control"" " & vbCrLf & _
                              "		    superclasses 	(list inheritance_relationship_list " & vbCrLf & _
                              "			(object Inheritance_Relationship " & vbCrLf & _
                              "			    quid       	""%quid%"" " & vbCrLf & _
                              "			    supplier   	""Logical View::General Components::Tiers Infrastructure::%LayerName%Base"" " & vbCrLf & _
                              "			    quidu      	""%quid%"")) " & vbCrLf & _
                              "		    realized_interfaces 	(list realize_rel_list " & vbCrLf & _
                              "			(object Realize_Relationship " & vbCrLf & _
                              "			    quid       	""%quid%"" " & vbCrLf & _
                              "			    stereotype 	""Implementation"" " & vbCrLf & _
                              "			    supplier   	""Logical View::Design Model::%SystemFarsiName%::%SystemName%.%LayerName%::%SystemName%.%LayerName%.Interfaces::I%ClassName%BFL"" " & vbCrLf & _
                              "			    quidu      	""%quid%"")) " & vbCrLf
    ''' <summary>
    ''' RationalClassTemp leaves its class object open after the superclass and realize lists. This
    ''' closer is appended after the member text, so operations and attributes land inside the
    ''' class.
    ''' </summary>
    Private RationalClassTempEnd As String = "       )" & vbCrLf

    'Interface Class Features
    Private IRationalClassTemp As String = "			(object Class ""%ClassName%""" & vbCrLf & _
                                      "			    quid       	""%quid%""" & vbCrLf & _
                                      "			    stereotype 	""Interface""" & vbCrLf & _
                                      "			    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                                      "				(object Inheritance_Relationship" & vbCrLf & _
                                      "				    quid       	""%quid%""" & vbCrLf & _
                                      "				    supplier   	""Logical View::General Components::Tiers Infrastructure::I%LayerName%Base""" & vbCrLf & _
                                      "				    quidu      	""%quid%""))" & vbCrLf
    ''' <summary>
    ''' Both class closers hold a single parenthesis, so a class closes the same way whichever one
    ''' is appended. GenrateSubLayer appends RationalClassTempEnd for both kinds of class.
    ''' </summary>
    Private IRationalClassTempEnd As String = "           )" & vbCrLf

    'RationalClassBFL
    'Class Features
    Private RationalClassBFL As String = "		(object Class ""%ClassName%BFL"" " & vbCrLf & _
                              "		    quid       	""%quid%"" " & vbCrLf & _
                              "		    stereotype 	""control"" " & vbCrLf & _
                              "		    superclasses 	(list inheritance_relationship_list " & vbCrLf & _
                              "			(object Inheritance_Relationship " & vbCrLf & _
                              "			    quid       	""%quid%"" " & vbCrLf & _
                              "			    supplier   	""Logical View::General Components::Tiers Infrastructure::BusinessFacadeLayerBase"" " & vbCrLf & _
                              "			    quidu      	""%quid%"")) " & vbCrLf & _
                              "		    realized_interfaces 	(list realize_rel_list " & vbCrLf & _
                              "			(object Realize_Relationship " & vbCrLf & _
                              "			    quid       	""%quid%"" " & vbCrLf & _
                              "			    stereotype 	""Implementation"" " & vbCrLf & _
                              "			    supplier   	""Logical View::Design Model::%SystemFarsiName%::%SystemName%.BizFacadeLayer::%SystemName%.BizFacadeLayer.Interfaces::I%ClassName%BFL"" " & vbCrLf & _
                              "			    quidu      	""%quid%""))) " & vbCrLf

    ''' <summary>
    ''' Unlike RationalClassTemp, this template and the BFL, BLL, Table, TableBase and DAL templates
    ''' end with the class's own closing parenthesis, so they form complete class objects that take
    ''' no member text. Several of them carry fixed quid literals in place of %quid%, so those
    ''' values repeat in every copy.
    ''' </summary>
    Private IRationalClassBFL As String = "			(object Class ""I%ClassName%BFL""" & vbCrLf & _
                                      "			    quid       	""%quid%""" & vbCrLf & _
                                      "			    stereotype 	""Interface""" & vbCrLf & _
                                      "			    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                                      "				(object Inheritance_Relationship" & vbCrLf & _
                                      "				    quid       	""%quid%""" & vbCrLf & _
                                      "				    supplier   	""Logical View::General Components::Tiers Infrastructure::IBusinessFacadeLayerBase""" & vbCrLf & _
                                      "				    quidu      	""%quid%"")))" & vbCrLf

    'RationalClassBLL
    'Class Features
    Private RationalClassBLL As String = "		(object Class ""%ClassName%BLL""" & vbCrLf & _
                             "		    quid       	""40E10AA001FB""" & vbCrLf & _
                             "		    stereotype 	""control""" & vbCrLf & _
                             "		    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                             "			(object Inheritance_Relationship" & vbCrLf & _
                             "			    quid       	""%quid%""" & vbCrLf & _
                             "			    supplier   	""Logical View::General Components::Tiers Infrastructure::BusinessLogicLayerBase""" & vbCrLf & _
                             "			    quidu      	""%quid%""))" & vbCrLf & _
                             "		    realized_interfaces 	(list realize_rel_list" & vbCrLf & _
                             "			(object Realize_Relationship" & vbCrLf & _
                             "			    quid       	""40E16393027A""" & vbCrLf & _
                             "			    stereotype 	""Implementation""" & vbCrLf & _
                             "			    supplier   	""Logical View::Design Model::%SystemFarsiName%::%SystemName%.BizLogicLayer::%SystemName%.BizLogicLayer.Interfaces::I%ClassName%BLL""" & vbCrLf & _
                             "			    quidu      	""40E10EC10381"")))" & vbCrLf

    'InterfaceClasses Features
    Private IRationalClassBLL As String = "			(object Class ""I%ClassName%BLL""" & vbCrLf & _
                                    "			    quid       	""40E10EC10381""" & vbCrLf & _
                                    "			    stereotype 	""Interface""" & vbCrLf & _
                                    "			    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                                    "				(object Inheritance_Relationship" & vbCrLf & _
                                    "				    quid       	""40E1611D01F1""" & vbCrLf & _
                                    "				    supplier   	""Logical View::General Components::Tiers Infrastructure::IBusinessLogicLayerBase""" & vbCrLf & _
                                    "				    quidu      	""409C676100BA"")))" & vbCrLf

    'RationalClassTable
    'Class Features
    Private RationalClassTable As String = "		(object Class ""%ClassName%Table""" & vbCrLf & _
                              "		    quid       	""40E11B0A0062""" & vbCrLf & _
                              "		    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                              "			(object Inheritance_Relationship" & vbCrLf & _
                              "			    quid       	""40E23F0C0396""" & vbCrLf & _
                              "			    supplier   	""Logical View::Design Model::%SystemFarsiName%::%SystemName%.Data::Base::CertificateTableBase""" & vbCrLf & _
                              "			    quidu      	""40E11ECA030B"")))" & vbCrLf
    'TableBase Features
    Private RationalClassTableBase As String = "			(object Class ""%ClassName%TableBase""" & vbCrLf & _
                                  "			    quid       	""40E11ECA030B""" & vbCrLf & _
                                  "			    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                                  "				(object Inheritance_Relationship" & vbCrLf & _
                                  "				    quid       	""40E23F0A03CA""" & vbCrLf & _
                                  "				    supplier   	""Logical View::General Components::Data::DataTableBase""" & vbCrLf & _
                                  "				    quidu      	""409C8FAC00EF"")))" & vbCrLf

    'RationalClassDAL
    'Class Features
    Private RationalClassDAL As String = "		(object Class ""%ClassName%DAL""" & vbCrLf & _
                             "		    quid       	""40E120D2014B""" & vbCrLf & _
                             "		    stereotype 	""control""" & vbCrLf & _
                             "		    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                             "			(object Inheritance_Relationship" & vbCrLf & _
                             "			    quid       	""40E24A1300AC""" & vbCrLf & _
                             "			    supplier   	""Logical View::General Components::Tiers Infrastructure::DataAccessLayerBase""" & vbCrLf & _
                             "			    quidu      	""409E132200A4""))" & vbCrLf & _
                             "		    realized_interfaces 	(list realize_rel_list" & vbCrLf & _
                             "			(object Realize_Relationship" & vbCrLf & _
                             "			    quid       	""40F8C37100FF""" & vbCrLf & _
                             "			    stereotype 	""Implementation""" & vbCrLf & _
                             "			    supplier   	""Logical View::Design Model::سيستم مربيان::RAD.TVTO.Teacher.DataAccessLayer::RAD.TVTO.Teacher.DataAccessLayer.Interfaces::ITelrevexSchoolRegStudentDAL""" & vbCrLf & _
                             "			    quidu      	""40F52C1C0118"")))" & vbCrLf
    ''' <summary>
    ''' The exportControl line comes after the superclass list, so the final parenthesis ends the
    ''' class rather than the inheritance list.
    ''' </summary>
    Private IRationalClassDAL As String = "			(object Class ""I%ClassName%DAL""" & vbCrLf & _
                                     "			    quid       	""40E122B303A0""" & vbCrLf & _
                                     "			    stereotype 	""Interface""" & vbCrLf & _
                                     "			    superclasses 	(list inheritance_relationship_list" & vbCrLf & _
                                     "				(object Inheritance_Relationship" & vbCrLf & _
                                     "				    quid       	""40E2469A0347""" & vbCrLf & _
                                     "				    supplier   	""Logical View::General Components::Tiers Infrastructure::IDataAccessLayerBase""" & vbCrLf & _
                                     "				    quidu      	""409C667A02FD""))" & vbCrLf & _
                                     "			    exportControl 	""Protected"")" & vbCrLf

    ''' <summary>
    ''' Writes a line to the "Code Generator Messages" pane and creates the pane if needed. Passing
    ''' exactly "Cleared" empties the pane first, and that word is then still written as the first
    ''' line.
    ''' </summary>
    Public Sub OutputString(ByVal OutStr As String)
        Dim OuptWpane As OutputWindowPane
        If OutStr.Equals("Cleared") Then
            OuptWpane = GetOutputWindowPane("Code Generator Messages", True)
            OuptWpane.Clear()
        End If
        OuptWpane = GetOutputWindowPane("Code Generator Messages", True)
        OuptWpane.OutputString(OutStr)
        OuptWpane.OutputString(vbCrLf)
    End Sub
    ''' <summary>
    ''' Returns the Output window pane with the given name. A missing pane shows up as the exception
    ''' thrown by Item and is then added, so repeated calls with one name share one pane. The pane
    ''' is activated before it is returned.
    ''' </summary>
    Public Function GetOutputWindowPane(ByVal Name As String, Optional ByVal show As Boolean = True) As OutputWindowPane
        Dim win As Window
        Dim ow As OutputWindow
        Dim owp As OutputWindowPane

        'First obtain the output window
        win = DTE.Windows.Item(EnvDTE.Constants.vsWindowKindOutput)
        ' Stops the Output window from auto-hiding. With show True it is also made visible; with
        ' False its visibility is left as it is.
        win.AutoHides = False
        If show Then win.Visible = True
        ' Window.Object is late-bound here, and the value is the OutputWindow because the window
        ' fetched above is the Output window.
        ow = win.Object

        'Now look for the output pane
        Try
            'Assume it exists and get it
            owp = ow.OutputWindowPanes.Item(Name)
        Catch ex As System.Exception
            'Doesn't exist, create a new one
            owp = ow.OutputWindowPanes.Add(Name)
        End Try

        'Make it the visible pane
        owp.Activate()
        Return owp

    End Function
    ''' <summary>
    ''' Makes a quid-style identifier: the GUID's 32 hex digits with hyphens removed, taken from
    ''' index 1 for 12 characters, so the first digit is skipped. Each call yields a new value, but
    ''' String.Replace fills every %quid% in a template from one call, so all quid slots in one
    ''' filled template share it.
    ''' </summary>
    Private Function GetQuid() As String
        Return System.Guid.NewGuid().ToString().Replace("-", "").Substring(1, 12)
    End Function
    ''' <summary>
    ''' Entry point. It builds the whole model text in memory and writes it once at the end, so no
    ''' file is written if an exception reaches the outer handler before WriteTextToFile.
    ''' </summary>
    Public Sub CreateCatFile4Rational()
        Try
            DTE.Windows.Item(EnvDTE.Constants.vsWindowKindSolutionExplorer).Activate()
            Dim objItem As Object
            ' The path is computed before the InputBox, so the answer given there changes the
            ' category name in the text but not the file name. An existing file with this name is
            ' overwritten.
            Dim CatFileName As String = "C:\" & GetSolutionName() & ".cat"
            Dim CatText As String = ""
            ' The answer, which defaults to the solution name, replaces the module's
            ' SystemFarsiName, so it also feeds GenrateSubLayer, which reads that field.
            SystemFarsiName = InputBox("Please inter solution name Cat File Generate In C:\UrSolution Name.cat", "Solution Name", GetSolutionName)
            ' Each run fills its own copies of the templates.
            Dim Header As String = PortalFirst.Replace("%SystemFarsiName%", SystemFarsiName)
            Header = Header.Replace("%SystemName%", SystemName)
            ' PortalFirst holds a single %quid%, the one for the top category.
            Header = Header.Replace("%quid%", GetQuid())
            ' The class template gets the solution name for %SystemName% here, so
            ' GenrateSubLayer's later Replace with the module's SystemName no longer finds that
            ' placeholder in it.
            Dim ClassTemp As String = RationalClassTemp.Replace("%SystemName%", GetSolutionName())
            Dim IClassTemp As String = IRationalClassTemp.Replace("%SystemName%", GetSolutionName())
            CatText += Header + vbCrLf
            For Each objItem In DTE.Solution.Projects
                ' Projects whose name contains "Interface" (case-sensitive) become plain
                ' categories holding interface classes; all others become categories with the
                ' layer stereotype holding control classes. For example, a project named
                ' "Orders.Interfaces" takes the Else branch.
                If objItem.Name.IndexOf("Interface") = -1 Then
                    Try
                        ' %LayerName% becomes the project name, so each class in this project
                        ' inherits from <project>Base. If this expression throws, nothing for the
                        ' project is appended, a message box shows the error, and the loop moves
                        ' on to the next project.
                        CatText += RationalProject.Replace("%ProjectName%", objItem.Name).Replace("%quid%", GetQuid) + vbCrLf + GenrateSubLayer(objItem.ProjectItems, ClassTemp.Replace("%LayerName%", objItem.Name)) + vbCrLf + RationalProjectEnd + vbCrLf
                    Catch ex As Exception
                        MsgBox("GenarateMaster" & ex.ToString())
                    End Try
                Else
                    Try
                        ' Interface projects use IClassTemp, so their classes inherit from
                        ' I<project>Base.
                        CatText += IRationalProject.Replace("%ProjectName%", objItem.Name).Replace("%quid%", GetQuid) + vbCrLf + GenrateSubLayer(objItem.ProjectItems, IClassTemp.Replace("%LayerName%", objItem.Name)) + vbCrLf + IRationalProjectEnd + vbCrLf
                    Catch ex As Exception
                        MsgBox("GenarateMaster" & ex.ToString())
                    End Try
                End If
            Next
            ' PortalLast closes the header's logical_models list and its category object, with an
            ' empty logical_presentations list between them.
            CatText += PortalLast

            WriteTextToFile(CatText, CatFileName)
        Catch ex As Exception
            MsgBox("GenarateMaster" & ex.ToString())
        End Try

    End Sub
    ''' <summary>
    ''' The document is already open, because GenrateSubLayer calls objItem.Open to build the
    ''' argument. Activating the first entry of DTE.Windows can change DTE.ActiveDocument, which is
    ''' the document GenarateRationalProp reads.
    ''' </summary>
    Private Function GenrateXMLMethods(ByVal win As Window) As String
        Dim ClassName As Object
        Try
            DTE.Windows.Item(1).Activate()
        Catch
            MsgBox("this Class Not Check in " + ClassName)
        End Try

        Return GenarateRationalProp()
    End Function
    ''' <summary>
    ''' Recursively turns project items into category and class text. RationalType is the current
    ''' project's class template with %LayerName% already filled, and nested items become further
    ''' categories through RationalProject. The result is the gathered text plus one trailing space.
    ''' </summary>
    Public Function GenrateSubLayer(ByVal projitems As EnvDTE.ProjectItems, ByVal RationalType As String) As String
        ' A Nothing collection returns Nothing, which the caller's string concatenation treats as
        ' empty text.
        If projitems Is Nothing Then
            Exit Function
        End If
        Dim objItem As EnvDTE.ProjectItem
        Dim CatText As String = ""
        Try
            ' Fills the system placeholders still left in the template: the module's SystemName
            ' and the category name taken from the InputBox.
            RationalType = RationalType.Replace("%SystemName%", SystemName)
            RationalType = RationalType.Replace("%SystemFarsiName%", SystemFarsiName)
            For Each objItem In projitems
                ' Closes every open document before each item, so at most the file opened below is
                ' open when its members are read.
                DTE.Documents.CloseAll()
                ' Matches any name containing ".cs", such as "Order.cs". Folders and other items
                ' take the Else branch.
                If objItem.Name.IndexOf(".cs") <> -1 Then
                    ' A source item with two or more child items is written as a nested category,
                    ' and its children are recursed into instead of producing a class.
                    If objItem.ProjectItems.Count > 1 Then
                        CatText += RationalProject.Replace("%quid%", GetQuid()).Replace("%ProjectName%", objItem.Name) + vbCrLf + GenrateSubLayer(objItem.ProjectItems, RationalType.Replace("%LayerName%", objItem.Name)) + vbCrLf + RationalProjectEnd + vbCrLf
                    ElseIf objItem.Name.IndexOf("Assem") = -1 Then
                        Try
                            ' Class text is the template with a new quid and the file name minus
                            ' ".cs" as %ClassName%, then the members read from the opened file,
                            ' then the closer. For example, "Order.cs" gives class "Order"
                            ' realizing "IOrderBFL". Names containing "Assem", such as
                            ' AssemblyInfo.cs, never reach this branch.
                            CatText += RationalType.Replace("%quid%", GetQuid()).Replace("%ClassName%", objItem.Name.Replace(".cs", "")) & (GenrateXMLMethods(objItem.Open(EnvDTE.Constants.vsViewKindPrimary))) & RationalClassTempEnd
                        Catch ex As Exception
                            MsgBox("GenarateMaster" & ex.ToString())
                        End Try
                    End If
                Else
                    If Not (objItem Is Nothing) Then
                        Try
                            ' Non-source items with no child are skipped entirely.
                            If (objItem.ProjectItems.Count > 0) Then
                                ' %LayerName% was already filled with the project name by the
                                ' caller, so that Replace changes nothing and nested classes
                                ' keep the project as their layer.
                                CatText += RationalProject.Replace("%quid%", GetQuid()).Replace("%quid%", GetQuid()).Replace("%ProjectName%", objItem.Name) + vbCrLf + GenrateSubLayer(objItem.ProjectItems, RationalType.Replace("%LayerName%", objItem.Name)) + vbCrLf + RationalProjectEnd + vbCrLf
                            End If
                        Catch ex As Exception
                            MsgBox("GenarateMaster" & ex.ToString())
                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("GenarateMaster" & ex.ToString())
            ' After an error the message is shown, and the Return below still hands back the text
            ' gathered before the failure.
            GenrateSubLayer = ""
        End Try

        ' The trailing space is added to every result, including an empty one.
        Return CatText & " "
    End Function
    ''' <summary>
    ''' Reads the active document's code model and returns text for the classes it finds. Operations
    ''' of all found classes go into one list in member order, followed by one attribute list
    ''' holding all their properties. Either list is left out when it is empty.
    ''' </summary>
    Private Function GenarateRationalProp() As String
        ' A failing statement is skipped and execution goes on with the next one, so a member that
        ' cannot be read loses only the text that statement would have added.
        On Error Resume Next
        Dim objElement As CodeElement
        Dim objProperty As CodeProperty
        Dim objFunction As CodeFunction
        Dim objElement2 As Object
        Dim objParamElement As CodeElement
        Dim objParameter As CodeParameter
        Dim prjItem As EnvDTE.ProjectItem
        Dim objFileCodeModel As EnvDTE.FileCodeModel
        Dim ep As EnvDTE.EditPoint
        Dim objClass As CodeClass

        ' The document read is whichever one is active, which GenrateXMLMethods sets just before
        ' this call.
        prjItem = DTE.ActiveDocument.ProjectItem

        objFileCodeModel = prjItem.FileCodeModel()
        ' Only the first top-level code element after the using directives is read. Only classes
        ' found directly among its members are scanned, such as classes inside a namespace. A
        ' class declared at file top level, or nested deeper, is not reached.
        objElement = objFileCodeModel.CodeElements.Cast(Of CodeElement)().First(Function(e) e.Kind <> vsCMElement.vsCMElementImportStmt)

        ep = objElement.GetStartPoint(vsCMPart.vsCMPartHeader).CreateEditPoint
        Dim IsFirstOperation As Boolean = True

        ' Properties are gathered here and written only after all operations, so the attribute
        ' list comes after the operations list.
        Dim propArray As New Collection
        Dim strDocument As String
        ' objElement is reused as the inner loop variable. For Each evaluated this Members
        ' collection once at the start, so the reassignment does not change which members the
        ' outer loop visits.
        For Each objElement2 In CObj(objElement).Members
            ' Only members of these classes are scanned. Classes nested inside a class are not
            ' entered, and structs or interfaces at this level are skipped.
            If objElement2.Kind = vsCMElement.vsCMElementClass Then
                objClass = objElement2

                For Each objElement In objElement2.Members
                    If objElement.Kind = vsCMElement.vsCMElementProperty Then
                        objProperty = objElement
                        propArray.Add(objProperty)
                    End If
                    If objElement.Kind = vsCMElement.vsCMElementFunction Then
                        objFunction = objElement
                        ep.MoveToPoint(objFunction.GetStartPoint(vsCMPart.vsCMPartHeader))
                        Dim Params As CodeElements = objFunction.Parameters

                        ' OperationsStart is written once, before the first function of any class
                        ' in the file.
                        If IsFirstOperation Then
                            strDocument += OperationsStart
                            IsFirstOperation = False

                        End If
                        ' The "Public" Replace runs before the name, result type and
                        ' documentation are filled in, so only opExportControl takes the access.
                        ' Access maps as vsCMAccessPrivate to Private, and vsCMAccessProject to
                        ' vsCMAccessPublic to Public. Double quotes in the doc comment become
                        ' \" so the quoted field stays closed.
                        strDocument += Operation.Replace("Public", objFunction.Access.ToString.Replace("Project", "Public")).Replace("vsCMAccess", "").Replace("%quid%", GetQuid()).Replace("%Operation%", objFunction.Name).Replace("%result%", objFunction.Type.AsString).Replace("%documation%", objFunction.Comment.Replace("""", "\"""))


                        ' A parameter list is written when the method has parameters.
                        If (Params.Count > 0) Then
                            ' The flag makes ParameterStart appear once before the first entry,
                            ' and ParameterEnd once after the last.
                            Dim IsFirstParameter As Boolean = True
                            For Each objParamElement In Params
                                objParameter = objParamElement
                                If IsFirstParameter Then
                                    strDocument += ParameterStart
                                    IsFirstParameter = False
                                End If
                                ' Type.AsString supplies the parameter type as text.
                                strDocument += Parameter.Replace("%quid%", GetQuid()).Replace("%parameter%", objParameter.Name).Replace("%type%", objParameter.Type.AsString)
                            Next
                            If (Not IsFirstParameter) Then
                                strDocument += ParameterEnd
                            End If
                        End If
                        ' Closes the operation object that the Operation template left open, after
                        ' any parameter list.
                        strDocument += OperationEnd
                    End If
                Next
            End If
        Next
        ' Closes the operations list only when at least one function was written, matching the
        ' single OperationsStart.
        If Not IsFirstOperation Then
            strDocument += OperationsEnd
        End If
        Dim IsFirstAttribute As Boolean = True


        ' Items are late-bound through Object; each one is a CodeProperty gathered above.
        For Each objProp As Object In propArray

            If IsFirstAttribute Then
                strDocument += AttributesStart
                IsFirstAttribute = False

            End If
            ' Each property becomes a class attribute with its name and type text.
            strDocument += Attribute.Replace("%quid%", GetQuid()).Replace("%attribute%", objProp.Name).Replace("%type%", objProp.Type.AsString)
        Next
        If Not IsFirstAttribute Then
            strDocument += AttributesEnd
        End If

        ' Returns Nothing when no function or property was found, which the caller's &
        ' concatenation treats as empty text.
        Return strDocument
    End Function
    Private Function GetSolutionName() As String
        Dim Solutionname As String = DTE.Solution.FullName
        ' Cuts at the last ".s", then keeps what follows the last backslash. For example,
        ' "D:\Work\App.sln" becomes "D:\Work\App", then "App". If the path has no ".s",
        ' Substring gets length -1 and throws.
        Solutionname = Solutionname.Substring(0, Solutionname.LastIndexOf(".s"))
        ' The loop leaves i at the index of the last backslash. For "D:\Work\App", j goes 0→2 (i
        ' 2), then 2→7 (i 7), then 7→-1, so Substring(8) gives "App". The search starts at index
        ' 1, so a name with no backslash keeps i at 0 and loses its first character.
        Dim i, j As Integer
        Do
            i = j
            j = Solutionname.IndexOf("\", j + 1)
        Loop While j <> -1

        Solutionname = Solutionname.Substring(i + 1)
        Return Solutionname

    End Function
    ''' <summary>
    ''' Searches the current document through the Find object: literal, case-insensitive, forward
    ''' and including hidden text. It returns no value, so callers get Nothing.
    ''' </summary>
    Private Function FindText(ByVal TextMustBeFund As String) As String
        ' Errors are not thrown here; they are recorded in Err, which is checked after Execute.
        On Error Resume Next
        DTE.ExecuteCommand("Edit.Find", "")
        DTE.Find.FindWhat = TextMustBeFund
        DTE.Find.Target = vsFindTarget.vsFindTargetCurrentDocument
        DTE.Find.MatchCase = False
        DTE.Find.MatchWholeWord = False
        DTE.Find.Backwards = False
        DTE.Find.MatchInHiddenText = True
        DTE.Find.PatternSyntax = vsFindPatternSyntax.vsFindPatternSyntaxLiteral
        DTE.Find.Action = vsFindAction.vsFindActionFind

        ' Clears any error left by the setup statements, so the check below reflects Execute
        ' alone.
        Err.Clear()
        DTE.Find.Execute()
        If Err.Number = 0 Then
            ' On success the Find window opened by Edit.Find is closed without saving. On failure
            ' it stays open and a message shows the error source.
            DTE.Windows.Item(EnvDTE.Constants.vsWindowKindFindReplace).Close(vsSaveChanges.vsSaveChangesNo)
        Else
            MsgBox("Find Text Error Is " & Err.Source)
        End If

    End Function
    ''' <summary>
    ''' Moves the caret one character right, then extends the selection over the next word and
    ''' returns the selected text. Selection is used late-bound as a text selection, which Option
    ''' Strict Off allows.
    ''' </summary>
    Private Function GetNextWord() As String
        DTE.ActiveDocument.Selection.CharRight()

        DTE.ActiveDocument.Selection.WordRight(True)

        Return DTE.ActiveDocument.Selection.Text
    End Function
    ''' <summary>
    ''' Writes Text plus a line ending to FileName, creating or overwriting it, through a file
    ''' number taken from FreeFile. Errors from FileOpen or PrintLine are caught and shown in a
    ''' message box, and FileClose runs after the Try in either case.
    ''' </summary>
    Public Sub WriteTextToFile(ByVal Text As String, ByVal FileName As String)
        Dim iFFNum As Integer
        iFFNum = FreeFile()
        Try
            FileOpen(iFFNum, FileName, OpenMode.Output)
            If Err.Number <> 0 Then
                MsgBox("File Error")
            Else
                PrintLine(iFFNum, Text)
            End If
        Catch ex As System.Exception
            MsgBox("File Error" & ex.ToString())
        End Try
        FileClose(iFFNum)
    End Sub
    ''' <summary>
    ''' Base for an object-style petal node made of a name, a quid and child nodes rendered in
    ''' sequence.
    ''' </summary>
    Public Class RationalBase
        Private Name As String = "RationalBase"
        Private quid As String
        ''' <summary>
        ''' Starts as an empty array, so ToString renders no children rather than failing on
        ''' Nothing.
        ''' </summary>
        Private subObject() As RationalBase = {}
        Private documentation As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The quid stays Nothing, which prints as an empty string, until SetQuid is called.
        ''' </summary>
        Public Sub SetQuid()
            quid = GetQuid()
        End Sub
        ''' <summary>
        ''' Declared Shadows rather than Overrides, so this version runs only through a
        ''' RationalBase-typed reference; through Object, the inherited Object.ToString is used.
        ''' Children are rendered by this same method because subObject is typed RationalBase, so
        ''' nesting recurses.
        ''' </summary>
        Public Shadows Function ToString() As String
            Return "(object " & Name & " " & vbCrLf & "    quid    	""" & quid & """" & vbCrLf & "   " & String.Concat(subObject.Select(Function(o) o.ToString())) & vbCrLf & ")" & vbCrLf
        End Function
    End Class
    ''' <summary>
    ''' Portal's own fields are private and not read by the ToString it inherits, so they do not
    ''' appear in its output, and the node's name is still "RationalBase".
    ''' </summary>
    Public Class Portal
        Inherits RationalBase
        Private version As String = "45"
        Private _written As String = """Rose 7.6.0109.2314"""
        Private charSet As String = "178"
    End Class
End Module
