' A plain stand-in for Visual Studio, which can't run here: its automation objects (DTE, the
' solution, projects, project items, documents, windows and the Output window) over a solution
' on disk, with only the members that GenCat calls. Each plain class below is handed out as a
' proxy that also answers for the EnvDTE interfaces it stands for.

Public Module Plain
    Private ReadOnly Generator As New ProxyGenerator()

    ''' <summary>Makes an object of a plain class that answers for the given EnvDTE interfaces.</summary>
    Public Function Make(plainClass As System.Type, interfaces As System.Type(), ParamArray ctorArgs() As Object) As Object
        Return Generator.CreateClassProxy(plainClass, interfaces, ProxyGenerationOptions.Default, ctorArgs, New SameName())
    End Function

    ''' <summary>
    ''' Answers an interface call with the plain class's public member of the same name, handing on
    ''' as many of the arguments as it takes.
    ''' </summary>
    Private Class SameName
        Implements IInterceptor
        Public Sub Intercept(invocation As IInvocation) Implements IInterceptor.Intercept
            Dim member = invocation.Proxy.GetType().BaseType.GetMethod(invocation.Method.Name)
            If member Is Nothing Then Throw New NotImplementedException(invocation.Method.DeclaringType.Name & "." & invocation.Method.Name)
            Try
                invocation.ReturnValue = member.Invoke(invocation.Proxy, invocation.Arguments.Take(member.GetParameters().Length).ToArray())
            Catch ex As Reflection.TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub
    End Class
End Module

Public Class PlainDTE
    Public ReadOnly Property Windows As Windows
    Public ReadOnly Property Solution As Solution
    Public ReadOnly Property Documents As Documents
    Public Property ActiveDocument As Document

    ''' <summary>Opens the solution file as Visual Studio would, and returns its DTE.</summary>
    Public Shared Function Open(solutionPath As String) As DTE
        Return Make(GetType(PlainDTE), {GetType(DTE)}, solutionPath)
    End Function

    Public Sub New(solutionPath As String)
        Windows = Make(GetType(PlainWindows), {GetType(Windows)})
        Documents = Make(GetType(PlainDocuments), {GetType(Documents)}, Me)
        Solution = Make(GetType(PlainSolution), {GetType(Solution)}, Me, solutionPath)
    End Sub
End Class

Public Class PlainWindows
    Private ReadOnly List As New List(Of Window) From {
        Make(GetType(PlainWindow), {GetType(Window)}, EnvDTE.Constants.vsWindowKindSolutionExplorer, Nothing),
        Make(GetType(PlainWindow), {GetType(Window)}, EnvDTE.Constants.vsWindowKindOutput, Make(GetType(PlainOutputWindow), {GetType(OutputWindow)}))}

    ''' <summary>Finds a window by its kind GUID, or by its number from 1.</summary>
    Public Function Item(index As Object) As Window
        If TypeOf index Is String Then Return List.First(Function(w) String.Equals(w.ObjectKind, index, StringComparison.OrdinalIgnoreCase))
        Return List(CInt(index) - 1)
    End Function
End Class

Public Class PlainWindow
    Public ReadOnly Property ObjectKind As String
    Public ReadOnly Property [Object] As Object
    Public Property AutoHides As Boolean
    Public Property Visible As Boolean

    Public Sub New(kind As String, content As Object)
        ObjectKind = kind
        [Object] = content
    End Sub

    Public Sub Activate()
        Visible = True
    End Sub
End Class

Public Class PlainOutputWindow
    Public ReadOnly Property OutputWindowPanes As OutputWindowPanes = Make(GetType(PlainPanes), {GetType(OutputWindowPanes)})
End Class

Public Class PlainOutputWindowPane
    Public ReadOnly Property Name As String
    Public Property Text As String = ""

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Sub Activate()
    End Sub

    Public Sub Clear()
        Text = ""
    End Sub

    ''' <summary>Keeps the text in the pane and also writes it to standard output.</summary>
    Public Sub OutputString(text As String)
        Me.Text &= text
        Console.Write(text)
    End Sub
End Class

''' <summary>A collection as EnvDTE hands them out: numbered from 1, or found by name.</summary>
Public Class PlainItems
    Protected ReadOnly List As List(Of Object)

    Public Sub New(items As IEnumerable)
        List = items.Cast(Of Object)().ToList()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(index As Object) As Object
        If Not TypeOf index Is String Then Return List(CInt(index) - 1)
        For Each found In List
            If found.Name = index Then Return found
        Next
        Throw New ArgumentException("No item is named " & index)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class PlainPanes
    Inherits PlainItems

    Public Sub New()
        MyBase.New(New List(Of Object))
    End Sub

    Public Function Add(name As String) As OutputWindowPane
        Dim pane = Make(GetType(PlainOutputWindowPane), {GetType(OutputWindowPane)}, name)
        List.Add(pane)
        Return pane
    End Function
End Class

Public Class PlainDocuments
    Private ReadOnly Host As PlainDTE
    Private ReadOnly List As New List(Of Document)

    Public Sub New(host As PlainDTE)
        Me.Host = host
    End Sub

    ''' <summary>Opens a project item's document, makes it the active one and returns its window.</summary>
    Public Function Open(item As ProjectItem) As Window
        Host.ActiveDocument = Make(GetType(PlainDocument), {GetType(Document)}, item)
        List.Add(Host.ActiveDocument)
        Return Make(GetType(PlainWindow), {GetType(Window)}, EnvDTE.Constants.vsDocumentKindText, Host.ActiveDocument)
    End Function

    Public Sub CloseAll()
        List.Clear()
        Host.ActiveDocument = Nothing
    End Sub
End Class

Public Class PlainDocument
    Public ReadOnly Property ProjectItem As ProjectItem

    Public Sub New(item As ProjectItem)
        ProjectItem = item
    End Sub
End Class

Public Class PlainSolution
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Projects As Projects

    ''' <summary>Reads the projects from the .sln's Project(...) = "Name", "path\Name.csproj" lines.</summary>
    Public Sub New(host As PlainDTE, solutionPath As String)
        Dim path = IO.Path.GetFullPath(solutionPath)
        FullName = path.Replace("/", "\")
        Dim found As New List(Of Object)
        For Each entry As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(File.ReadAllText(path), "Project\(""[^""]*""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*proj)""")
            found.Add(Make(GetType(PlainProject), {GetType(Project)}, host, entry.Groups(1).Value,
                           IO.Path.Combine(IO.Path.GetDirectoryName(path), entry.Groups(2).Value.Replace("\", "/"))))
        Next
        Projects = Make(GetType(PlainItems), {GetType(Projects)}, found)
    End Sub
End Class

Public Class PlainProject
    Public ReadOnly Property Name As String
    Public ReadOnly Property ProjectItems As ProjectItems

    Public Sub New(host As PlainDTE, name As String, projectFile As String)
        Me.Name = name
        ProjectItems = PlainProjectItem.InFolder(host, IO.Path.GetDirectoryName(projectFile), projectFile)
    End Sub
End Class

Public Class PlainProjectItem
    Private ReadOnly Host As PlainDTE
    Private ReadOnly Path As String
    Public ReadOnly Property ProjectItems As ProjectItems

    Public Sub New(host As PlainDTE, path As String, items As ProjectItems)
        Me.Host = host
        Me.Path = path
        ProjectItems = items
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(Path)
        End Get
    End Property

    Public ReadOnly Property FileCodeModel As FileCodeModel
        Get
            If IO.Path.GetExtension(Path) <> ".cs" Then Return Nothing
            Return Make(GetType(PlainCodeModel), {GetType(FileCodeModel)}, Path)
        End Get
    End Property

    Public Function Open(viewKind As String) As Window
        Return DirectCast(Host.Documents, PlainDocuments).Open(Me)
    End Function

    ''' <summary>
    ''' A folder's items as Solution Explorer shows them: subfolders but bin and obj, then files but
    ''' the project file, a file A.x nested under A.cs beside it.
    ''' </summary>
    Public Shared Function InFolder(host As PlainDTE, folder As String, Optional projectFile As String = Nothing) As ProjectItems
        Dim found As New List(Of Object)
        For Each subfolder In Directory.GetDirectories(folder).OrderBy(Function(d) d, StringComparer.OrdinalIgnoreCase)
            If Not {"bin", "obj"}.Contains(IO.Path.GetFileName(subfolder)) Then
                found.Add(Make(GetType(PlainProjectItem), {GetType(ProjectItem)}, host, subfolder, InFolder(host, subfolder)))
            End If
        Next
        Dim files = Directory.GetFiles(folder).Where(Function(f) f <> projectFile).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToList()
        Return Make(GetType(PlainItems), {GetType(ProjectItems)}, found.Concat(Nested(host, Nothing, files)))
    End Function

    ''' <summary>The files nested directly under owner, or those under none where owner is Nothing.</summary>
    Private Shared Function Nested(host As PlainDTE, owner As String, files As List(Of String)) As IEnumerable(Of Object)
        Dim ownerOf = Function(file As String) files.Where(Function(cs) cs <> file AndAlso cs.EndsWith(".cs") AndAlso file.StartsWith(cs.Substring(0, cs.Length - 2))).OrderBy(Function(cs) cs.Length).LastOrDefault()
        Return files.Where(Function(f) ownerOf(f) = owner).Select(Function(f) Make(GetType(PlainProjectItem), {GetType(ProjectItem)}, host, f,
                                                                                  Make(GetType(PlainItems), {GetType(ProjectItems)}, Nested(host, f, files).ToList())))
    End Function
End Class
