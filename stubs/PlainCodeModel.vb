' A plain stand-in for Visual Studio's C# code model, which can't run here: a file's code elements
' read from its syntax tree, parsed with Roslyn, with only the members that GenCat calls.

Public Class PlainCodeModel
    Public ReadOnly Property CodeElements As CodeElements

    ''' <summary>The file's using directives, then its top-level namespaces and types.</summary>
    Public Sub New(path As String)
        Dim root = CSharpSyntaxTree.ParseText(File.ReadAllText(path)).GetCompilationUnitRoot()
        CodeElements = PlainCodeElement.Many(root.Usings.Cast(Of SyntaxNode)().Concat(root.Members))
    End Sub
End Class

''' <summary>A namespace, type, member or parameter.</summary>
Public Class PlainCodeElement
    Private ReadOnly Node As SyntaxNode

    Public Sub New(node As SyntaxNode)
        Me.Node = node
    End Sub

    ''' <summary>The code elements of the nodes; a field declaration gives one for each variable.</summary>
    Public Shared Function Many(nodes As IEnumerable) As CodeElements
        Dim elements As New List(Of Object)
        For Each node As SyntaxNode In nodes
            Dim parts As IEnumerable = If(TypeOf node Is BaseFieldDeclarationSyntax, CObj(node).Declaration.Variables, {node})
            For Each part As SyntaxNode In parts
                elements.Add(Make(GetType(PlainCodeElement), {GetType(CodeElement), ForKind(New PlainCodeElement(part).Kind)}, part))
            Next
        Next
        Return Make(GetType(PlainItems), {GetType(CodeElements)}, elements)
    End Function

    Private Shared Function ForKind(kind As vsCMElement) As System.Type
        Select Case kind
            Case vsCMElement.vsCMElementNamespace : Return GetType(CodeNamespace)
            Case vsCMElement.vsCMElementClass : Return GetType(CodeClass)
            Case vsCMElement.vsCMElementInterface : Return GetType(CodeInterface)
            Case vsCMElement.vsCMElementStruct : Return GetType(CodeStruct)
            Case vsCMElement.vsCMElementEnum : Return GetType(CodeEnum)
            Case vsCMElement.vsCMElementFunction : Return GetType(CodeFunction)
            Case vsCMElement.vsCMElementProperty : Return GetType(CodeProperty)
            Case vsCMElement.vsCMElementVariable : Return GetType(CodeVariable)
            Case vsCMElement.vsCMElementParameter : Return GetType(CodeParameter)
            Case Else : Return GetType(CodeElement)
        End Select
    End Function

    Public ReadOnly Property Kind As vsCMElement
        Get
            Select Case True
                Case TypeOf Node Is UsingDirectiveSyntax : Return vsCMElement.vsCMElementImportStmt
                Case TypeOf Node Is BaseNamespaceDeclarationSyntax : Return vsCMElement.vsCMElementNamespace
                Case TypeOf Node Is ClassDeclarationSyntax : Return vsCMElement.vsCMElementClass
                Case TypeOf Node Is InterfaceDeclarationSyntax : Return vsCMElement.vsCMElementInterface
                Case TypeOf Node Is StructDeclarationSyntax : Return vsCMElement.vsCMElementStruct
                Case TypeOf Node Is EnumDeclarationSyntax : Return vsCMElement.vsCMElementEnum
                Case TypeOf Node Is MethodDeclarationSyntax, TypeOf Node Is ConstructorDeclarationSyntax : Return vsCMElement.vsCMElementFunction
                Case TypeOf Node Is PropertyDeclarationSyntax : Return vsCMElement.vsCMElementProperty
                Case TypeOf Node Is VariableDeclaratorSyntax : Return vsCMElement.vsCMElementVariable
                Case TypeOf Node Is ParameterSyntax : Return vsCMElement.vsCMElementParameter
                ' Destructors, operators, delegates and events get vsCMElementOther in this stub.
                ' In Visual Studio's code model they have their own kinds, and a destructor or
                ' operator is a vsCMElementFunction there.
                Case Else : Return vsCMElement.vsCMElementOther
            End Select
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            If TypeOf Node Is BaseNamespaceDeclarationSyntax Then Return CObj(Node).Name.ToString()
            Return CObj(Node).Identifier.Text
        End Get
    End Property

    ''' <summary>The members of a namespace or type.</summary>
    Public ReadOnly Property Members As CodeElements
        Get
            Return Many(CObj(Node).Members)
        End Get
    End Property

    Public ReadOnly Property Parameters As CodeElements
        Get
            Return Many(CObj(Node).ParameterList.Parameters)
        End Get
    End Property

    ''' <summary>The type as written: a method's result type, void for a constructor.</summary>
    Public ReadOnly Property Type As CodeTypeRef
        Get
            Dim written As Object = If(TypeOf Node Is ConstructorDeclarationSyntax, "void", If(TypeOf Node Is MethodDeclarationSyntax, CObj(Node).ReturnType, CObj(Node).Type))
            Return Make(GetType(PlainCodeTypeRef), {GetType(CodeTypeRef)}, written.ToString())
        End Get
    End Property

    Public ReadOnly Property Access As vsCMAccess
        Get
            Dim modifiers = CObj(Node).Modifiers.ToString().Split(" "c)
            If modifiers.Contains("public") Then Return vsCMAccess.vsCMAccessPublic
            If modifiers.Contains("protected") AndAlso modifiers.Contains("internal") Then Return vsCMAccess.vsCMAccessProjectOrProtected
            If modifiers.Contains("protected") Then Return vsCMAccess.vsCMAccessProtected
            If modifiers.Contains("internal") Then Return vsCMAccess.vsCMAccessProject
            Return vsCMAccess.vsCMAccessPrivate
        End Get
    End Property

    ''' <summary>The // lines just above the element, without their markers; "" where there are none.</summary>
    Public ReadOnly Property Comment As String
        Get
            Dim lines As New List(Of String)
            Dim lineStart = True
            For Each trivia In Node.GetLeadingTrivia()
                If trivia.IsKind(SyntaxKind.SingleLineCommentTrivia) Then
                    lines.Add(trivia.ToString().Substring(2).Trim())
                    lineStart = False
                ElseIf trivia.IsKind(SyntaxKind.EndOfLineTrivia) Then
                    If lineStart Then lines.Clear()
                    lineStart = True
                End If
            Next
            Return String.Join(vbCrLf, lines)
        End Get
    End Property

    ''' <summary>
    ''' This stub ignores part and always returns where the declaration's own text starts, after its
    ''' leading comments, with line and column counted from 1. Visual Studio instead returns the
    ''' point for the part asked for, such as the header or the body.
    ''' </summary>
    Public Function GetStartPoint(part As vsCMPart) As TextPoint
        Dim start = Node.GetLocation().GetLineSpan().StartLinePosition
        Return Make(GetType(PlainEditPoint), {GetType(EditPoint)}, start.Line + 1, start.Character + 1)
    End Function
End Class

Public Class PlainCodeTypeRef
    Public ReadOnly Property AsString As String

    Public Sub New(written As String)
        AsString = written
    End Sub
End Class

Public Class PlainEditPoint
    Public Property Line As Integer
    Public Property LineCharOffset As Integer

    Public Sub New(line As Integer, lineCharOffset As Integer)
        Me.Line = line
        Me.LineCharOffset = lineCharOffset
    End Sub

    Public Function CreateEditPoint() As EditPoint
        Return Make(GetType(PlainEditPoint), {GetType(EditPoint)}, Line, LineCharOffset)
    End Function

    Public Sub MoveToPoint(point As TextPoint)
        Line = point.Line
        LineCharOffset = point.LineCharOffset
    End Sub
End Class
