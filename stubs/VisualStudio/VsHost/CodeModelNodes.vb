' Stands in for Visual Studio's code model parser: reads a Visual Basic or C# file (its TextBuffer)
' with Roslyn into CodeNodes (namespaces, types, members, attributes, parameters, imports) whose
' start/end/body points are points of the buffer, and resolves type names (bases, variable types,
' attributes) against the project's own classes and the loaded .NET assemblies.
Imports System.Reflection
Imports Microsoft.CodeAnalysis
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax

''' <summary>One element of the code model, as read from the syntax tree.</summary>
Public Class CodeNode
    Public Kind As EnvDTE.vsCMElement
    Public Name As String = ""
    Public FullName As String = ""
    Public Language As String
    Public ProjectItem As EnvDTE.ProjectItem
    Public InfoLocation As EnvDTE.vsCMInfoLocation = EnvDTE.vsCMInfoLocation.vsCMInfoLocationProject
    Public IsShared As Boolean
    Public Access As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault
    ''' <summary>Attribute: its argument list; attribute argument: its expression.</summary>
    Public Value As String = ""
    ''' <summary>Variable, function, property or parameter type as written.</summary>
    Public TypeName As String
    Public ReadOnly BaseNames As New List(Of String)
    Public Members As New List(Of CodeNode)
    Public ReadOnly Attributes As New List(Of CodeNode)
    Public ReadOnly Parameters As New List(Of CodeNode)
    ''' <summary>The declarations (one per file) of a class merged in the project's code model.</summary>
    Public Parts As List(Of CodeNode)
    Public ParentNode As CodeNode
    Public Scope As CodeScope
    Public ExternalType As Type
    Public AttrStart, Start, [End], BodyStart, BodyEnd, NameStart, NameEnd, HeaderEnd As TextPointStandIn
    Friend Element As EnvDTE.CodeElement

    Public ReadOnly Property IsType As Boolean
        Get
            Select Case Kind
                Case EnvDTE.vsCMElement.vsCMElementClass, EnvDTE.vsCMElement.vsCMElementModule, EnvDTE.vsCMElement.vsCMElementStruct,
                     EnvDTE.vsCMElement.vsCMElementInterface, EnvDTE.vsCMElement.vsCMElementEnum, EnvDTE.vsCMElement.vsCMElementDelegate
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property IsMergeable As Boolean
        Get
            Return Kind = EnvDTE.vsCMElement.vsCMElementNamespace OrElse (IsType AndAlso Kind <> EnvDTE.vsCMElement.vsCMElementDelegate AndAlso Kind <> EnvDTE.vsCMElement.vsCMElementEnum)
        End Get
    End Property

    ''' <summary>The element of the enclosing node (or Nothing at the top).</summary>
    Public ReadOnly Property ParentElement As Object
        Get
            Return If(ParentNode Is Nothing, Nothing, CodeElementFactory.Make(ParentNode))
        End Get
    End Property
End Class

''' <summary>What a name in a file can refer to: its imports and enclosing namespaces/types.</summary>
Public Class CodeScope
    Public IsVB As Boolean
    Public ReadOnly [Imports] As New List(Of String)
    ''' <summary>Enclosing namespaces and types, innermost first.</summary>
    Public Containers As New List(Of String)
    Public Model As ProjectCodeModelStandIn

    Public Function Nested(container As String) As CodeScope
        Dim S As New CodeScope With {.IsVB = IsVB, .Model = Model}
        S.Imports.AddRange([Imports])
        S.Containers = New List(Of String) From {container}
        S.Containers.AddRange(Containers)
        Return S
    End Function
End Class

''' <summary>Reads a file's syntax tree into CodeNodes.</summary>
Public Class CodeModelBuilder

    Private ReadOnly Buffer As TextBuffer
    Private ReadOnly Pit As EnvDTE.ProjectItem
    Private ReadOnly Lang As String
    Private ReadOnly Model As ProjectCodeModelStandIn
    Private ReadOnly RootNamespace As String

    Public Sub New(buffer As TextBuffer, pit As EnvDTE.ProjectItem, language As String, model As ProjectCodeModelStandIn)
        Me.Buffer = buffer
        Me.Pit = pit
        Me.Lang = language
        Me.Model = model
        If model IsNot Nothing AndAlso language = EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB Then RootNamespace = model.RootNamespace
    End Sub

    Public Function Build() As List(Of CodeNode)
        If Lang = EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB Then
            Dim Root = CType(Microsoft.CodeAnalysis.VisualBasic.VisualBasicSyntaxTree.ParseText(Buffer.Text).GetRoot(), VBS.CompilationUnitSyntax)
            Dim Scope As New CodeScope With {.IsVB = True, .Model = Model}
            If Model IsNot Nothing Then Scope.Imports.AddRange(Model.ProjectImports)
            Dim L As New List(Of CodeNode)
            For Each I As VBS.ImportsStatementSyntax In Root.Imports
                For Each C As VBS.ImportsClauseSyntax In I.ImportsClauses
                    Dim SC = TryCast(C, VBS.SimpleImportsClauseSyntax)
                    If SC IsNot Nothing AndAlso SC.Alias Is Nothing Then Scope.Imports.Add(SC.Name.ToString())
                    L.Add(Leaf(EnvDTE.vsCMElement.vsCMElementImportStmt, C.ToString(), C.ToString(), C, Nothing))
                Next
            Next
            If HasContent(RootNamespace) Then Scope = Scope.Nested(RootNamespace)
            L.AddRange(WalkVB(Root.Members, RootNamespace, Scope, Nothing))
            Return L
        Else
            Dim Root = CType(Microsoft.CodeAnalysis.CSharp.CSharpSyntaxTree.ParseText(Buffer.Text).GetRoot(), CSS.CompilationUnitSyntax)
            Dim Scope As New CodeScope With {.IsVB = False, .Model = Model}
            Dim L As New List(Of CodeNode)
            L.AddRange(CsUsings(Root.Usings, Scope))
            L.AddRange(WalkCS(Root.Members, "", Scope, Nothing))
            Return L
        End If
    End Function

    Private Shared Function HasContent(s As String) As Boolean
        Return s IsNot Nothing AndAlso s.Length > 0
    End Function

    Private Shared Function Join(prefix As String, name As String) As String
        Return If(HasContent(prefix), prefix & "." & name, name)
    End Function

    Private Function P(pos As Integer) As TextPointStandIn
        Return Buffer.PointAt(pos)
    End Function

    ''' <summary>Offset of the start of the line after the one holding pos (or pos at the end).</summary>
    Private Function NextLineStart(pos As Integer) As Integer
        Dim L As Integer = Buffer.LineOf(pos)
        If L >= Buffer.LineCount Then Return Buffer.LineStart(L) + Buffer.LineLength(L)
        Return Buffer.LineStart(L + 1)
    End Function

    ''' <summary>The start of pos's line when only blanks stand before pos on it, else pos.</summary>
    Private Function LineStartIfBlank(pos As Integer) As Integer
        Dim S As Integer = Buffer.LineStart(Buffer.LineOf(pos))
        If Buffer.GetText(S, pos).Trim().Length = 0 Then Return S
        Return pos
    End Function

    ''' <summary>The first token of a node that is not part of its attribute lists.</summary>
    Private Shared Function StartAfterAttributes(node As SyntaxNode) As Integer
        Dim Tok As SyntaxToken = node.GetFirstToken()
        While Tok.Span.End <= node.Span.End AndAlso Tok.Parent IsNot Nothing AndAlso
              Tok.Parent.AncestorsAndSelf().TakeWhile(Function(a) a IsNot node).Any(Function(a) TypeOf a Is VBS.AttributeListSyntax OrElse TypeOf a Is CSS.AttributeListSyntax)
            Tok = Tok.GetNextToken()
        End While
        Return If(Tok.Span.End <= node.Span.End, Tok.SpanStart, node.SpanStart)
    End Function

    Private Function Leaf(kind As EnvDTE.vsCMElement, name As String, fullName As String, node As SyntaxNode, parent As CodeNode) As CodeNode
        Dim N As New CodeNode With {.Kind = kind, .Name = name, .FullName = fullName, .Language = Lang, .ProjectItem = Pit, .ParentNode = parent}
        N.AttrStart = P(node.SpanStart)
        N.Start = P(StartAfterAttributes(node))
        N.End = P(node.Span.End)
        N.HeaderEnd = N.End
        N.NameStart = N.Start
        N.NameEnd = N.End
        Return N
    End Function

    Private Sub SetName(n As CodeNode, tok As SyntaxToken)
        n.NameStart = P(tok.SpanStart)
        n.NameEnd = P(tok.Span.End)
    End Sub

#Region "Visual Basic"

    Private Function WalkVB(members As SyntaxList(Of VBS.StatementSyntax), prefix As String, scope As CodeScope, parent As CodeNode) As List(Of CodeNode)
        Dim L As New List(Of CodeNode)
        For Each M As VBS.StatementSyntax In members
            If TypeOf M Is VBS.NamespaceBlockSyntax Then
                Dim NB = CType(M, VBS.NamespaceBlockSyntax)
                Dim Written As String = NB.NamespaceStatement.Name.ToString()
                Dim Full As String = If(Written.StartsWith("Global.", StringComparison.OrdinalIgnoreCase), Written.Substring(7), If(Written.Equals("Global", StringComparison.OrdinalIgnoreCase), "", Join(prefix, Written)))
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementNamespace, Written, Full, M, parent)
                VBBody(N, NB.NamespaceStatement, NB.EndNamespaceStatement)
                SetName(N, NB.NamespaceStatement.Name.GetLastToken())
                N.Members = WalkVB(NB.Members, Full, scope.Nested(Full), N)
                L.Add(N)
            ElseIf TypeOf M Is VBS.TypeBlockSyntax Then
                Dim TB = CType(M, VBS.TypeBlockSyntax)
                Dim Kind As EnvDTE.vsCMElement = EnvDTE.vsCMElement.vsCMElementClass
                If TypeOf M Is VBS.ModuleBlockSyntax Then Kind = EnvDTE.vsCMElement.vsCMElementModule
                If TypeOf M Is VBS.StructureBlockSyntax Then Kind = EnvDTE.vsCMElement.vsCMElementStruct
                If TypeOf M Is VBS.InterfaceBlockSyntax Then Kind = EnvDTE.vsCMElement.vsCMElementInterface
                Dim Name As String = TB.BlockStatement.Identifier.ValueText
                Dim N = Leaf(Kind, Name, Join(prefix, Name), M, parent)
                N.Scope = scope
                VBBody(N, TB.BlockStatement, TB.EndBlockStatement)
                SetName(N, TB.BlockStatement.Identifier)
                VBAttributes(N, TB.BlockStatement.AttributeLists)
                For Each I As VBS.InheritsStatementSyntax In TB.Inherits
                    For Each T As VBS.TypeSyntax In I.Types
                        N.BaseNames.Add(T.ToString())
                    Next
                Next
                N.Members = WalkVB(TB.Members, N.FullName, scope.Nested(N.FullName), N)
                L.Add(N)
            ElseIf TypeOf M Is VBS.EnumBlockSyntax Then
                Dim EB = CType(M, VBS.EnumBlockSyntax)
                ' Enum nodes are given no members here, unlike Visual Studio, whose
                ' CodeEnum.Members lists one variable element for each enum value.
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementEnum, EB.EnumStatement.Identifier.ValueText, Join(prefix, EB.EnumStatement.Identifier.ValueText), M, parent)
                VBBody(N, EB.EnumStatement, EB.EndEnumStatement)
                SetName(N, EB.EnumStatement.Identifier)
                L.Add(N)
            ElseIf TypeOf M Is VBS.MethodBlockBaseSyntax Then
                Dim MB = CType(M, VBS.MethodBlockBaseSyntax)
                Dim N = VBMethod(MB.BlockStatement, M, prefix, scope, parent)
                If N IsNot Nothing Then
                    VBBody(N, MB.BlockStatement, MB.EndBlockStatement)
                    L.Add(N)
                End If
            ElseIf TypeOf M Is VBS.MethodBaseSyntax AndAlso Not TypeOf M Is VBS.PropertyStatementSyntax AndAlso Not TypeOf M Is VBS.EventStatementSyntax AndAlso Not TypeOf M Is VBS.DelegateStatementSyntax Then
                Dim N = VBMethod(CType(M, VBS.MethodBaseSyntax), M, prefix, scope, parent)
                If N IsNot Nothing Then L.Add(N)
            ElseIf TypeOf M Is VBS.PropertyBlockSyntax OrElse TypeOf M Is VBS.PropertyStatementSyntax Then
                Dim PS As VBS.PropertyStatementSyntax = If(TypeOf M Is VBS.PropertyBlockSyntax, CType(M, VBS.PropertyBlockSyntax).PropertyStatement, CType(M, VBS.PropertyStatementSyntax))
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementProperty, PS.Identifier.ValueText, Join(prefix, PS.Identifier.ValueText), M, parent)
                N.Scope = scope
                SetName(N, PS.Identifier)
                N.IsShared = PS.Modifiers.Any(Function(t) t.ValueText = "Shared")
                If TypeOf PS.AsClause Is VBS.SimpleAsClauseSyntax Then N.TypeName = CType(PS.AsClause, VBS.SimpleAsClauseSyntax).Type.ToString()
                VBAttributes(N, PS.AttributeLists)
                If TypeOf M Is VBS.PropertyBlockSyntax Then VBBody(N, PS, CType(M, VBS.PropertyBlockSyntax).EndPropertyStatement)
                L.Add(N)
            ElseIf TypeOf M Is VBS.EventBlockSyntax OrElse TypeOf M Is VBS.EventStatementSyntax Then
                Dim ES As VBS.EventStatementSyntax = If(TypeOf M Is VBS.EventBlockSyntax, CType(M, VBS.EventBlockSyntax).EventStatement, CType(M, VBS.EventStatementSyntax))
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementEvent, ES.Identifier.ValueText, Join(prefix, ES.Identifier.ValueText), M, parent)
                SetName(N, ES.Identifier)
                L.Add(N)
            ElseIf TypeOf M Is VBS.DelegateStatementSyntax Then
                Dim DS = CType(M, VBS.DelegateStatementSyntax)
                ' Delegate nodes get neither parameters nor a return type here, while Visual
                ' Studio's CodeDelegate exposes both through its Parameters and Type.
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementDelegate, DS.Identifier.ValueText, Join(prefix, DS.Identifier.ValueText), M, parent)
                SetName(N, DS.Identifier)
                L.Add(N)
            ElseIf TypeOf M Is VBS.FieldDeclarationSyntax Then
                Dim FD = CType(M, VBS.FieldDeclarationSyntax)
                Dim IsShared As Boolean = FD.Modifiers.Any(Function(t) t.ValueText = "Shared" OrElse t.ValueText = "Const")
                For Each D As VBS.VariableDeclaratorSyntax In FD.Declarators
                    Dim TypeName As String = Nothing
                    If TypeOf D.AsClause Is VBS.SimpleAsClauseSyntax Then TypeName = CType(D.AsClause, VBS.SimpleAsClauseSyntax).Type.ToString()
                    If TypeOf D.AsClause Is VBS.AsNewClauseSyntax Then
                        Dim NE = TryCast(CType(D.AsClause, VBS.AsNewClauseSyntax).NewExpression, VBS.ObjectCreationExpressionSyntax)
                        If NE IsNot Nothing Then TypeName = NE.Type.ToString()
                    End If
                    For Each Nm As VBS.ModifiedIdentifierSyntax In D.Names
                        Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementVariable, Nm.Identifier.ValueText, Join(prefix, Nm.Identifier.ValueText), If(FD.Declarators.Count = 1 AndAlso D.Names.Count = 1, CType(M, SyntaxNode), Nm), parent)
                        N.Scope = scope
                        N.IsShared = IsShared
                        N.TypeName = TypeName
                        SetName(N, Nm.Identifier)
                        VBAttributes(N, FD.AttributeLists)
                        L.Add(N)
                    Next
                Next
            End If
        Next
        Return L
    End Function

    Private Function VBMethod(stmt As VBS.MethodBaseSyntax, node As SyntaxNode, prefix As String, scope As CodeScope, parent As CodeNode) As CodeNode
        Dim Name As String
        Dim NameTok As SyntaxToken
        If TypeOf stmt Is VBS.MethodStatementSyntax Then
            NameTok = CType(stmt, VBS.MethodStatementSyntax).Identifier
            Name = NameTok.ValueText
        ElseIf TypeOf stmt Is VBS.SubNewStatementSyntax Then
            NameTok = CType(stmt, VBS.SubNewStatementSyntax).NewKeyword
            Name = "New"
        ElseIf TypeOf stmt Is VBS.OperatorStatementSyntax Then
            NameTok = CType(stmt, VBS.OperatorStatementSyntax).OperatorToken
            Name = NameTok.ValueText
        ElseIf TypeOf stmt Is VBS.DeclareStatementSyntax Then
            NameTok = CType(stmt, VBS.DeclareStatementSyntax).Identifier
            Name = NameTok.ValueText
        Else
            Return Nothing ' accessors belong to their property or event
        End If
        Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementFunction, Name, Join(prefix, Name), node, parent)
        N.Scope = scope
        SetName(N, NameTok)
        N.IsShared = stmt.Modifiers.Any(Function(t) t.ValueText = "Shared")
        Dim MS = TryCast(stmt, VBS.MethodStatementSyntax)
        If MS IsNot Nothing AndAlso TypeOf MS.AsClause Is VBS.SimpleAsClauseSyntax Then N.TypeName = CType(MS.AsClause, VBS.SimpleAsClauseSyntax).Type.ToString()
        VBAttributes(N, stmt.AttributeLists)
        If stmt.ParameterList IsNot Nothing Then
            For Each Pa As VBS.ParameterSyntax In stmt.ParameterList.Parameters
                Dim PN = Leaf(EnvDTE.vsCMElement.vsCMElementParameter, Pa.Identifier.Identifier.ValueText, Pa.Identifier.Identifier.ValueText, Pa, N)
                PN.Scope = scope
                If TypeOf Pa.AsClause Is VBS.SimpleAsClauseSyntax Then PN.TypeName = CType(Pa.AsClause, VBS.SimpleAsClauseSyntax).Type.ToString()
                N.Parameters.Add(PN)
            Next
        End If
        N.HeaderEnd = P(stmt.Span.End)
        Return N
    End Function

    ''' <summary>Body points of a VB block: from the line after its first statement to the start of its End line.</summary>
    Private Sub VBBody(n As CodeNode, first As SyntaxNode, last As SyntaxNode)
        n.HeaderEnd = P(first.Span.End)
        n.BodyStart = P(NextLineStart(first.Span.End))
        n.BodyEnd = P(If(last Is Nothing OrElse last.Span.Length = 0, n.End.Pos, LineStartIfBlank(last.SpanStart)))
        If n.BodyEnd.Pos < n.BodyStart.Pos Then n.BodyEnd.Pos = n.BodyStart.Pos
    End Sub

    Private Sub VBAttributes(n As CodeNode, lists As SyntaxList(Of VBS.AttributeListSyntax))
        For Each AL As VBS.AttributeListSyntax In lists
            For Each A As VBS.AttributeSyntax In AL.Attributes
                Dim AN = Leaf(EnvDTE.vsCMElement.vsCMElementAttribute, A.Name.ToString(), A.Name.ToString(), A, n)
                AN.Scope = n.Scope
                If A.ArgumentList IsNot Nothing Then
                    AN.Value = A.ArgumentList.Arguments.ToString()
                    For Each Ar As VBS.ArgumentSyntax In A.ArgumentList.Arguments
                        Dim SA = TryCast(Ar, VBS.SimpleArgumentSyntax)
                        If SA Is Nothing Then Continue For
                        Dim ArgName As String = If(SA.IsNamed, SA.NameColonEquals.Name.Identifier.ValueText, "")
                        Dim ArgN = Leaf(EnvDTE.vsCMElement.vsCMElementOther, ArgName, ArgName, Ar, AN)
                        ArgN.Value = SA.Expression.ToString()
                        AN.Members.Add(ArgN)
                    Next
                End If
                n.Attributes.Add(AN)
            Next
        Next
    End Sub

#End Region

#Region "C#"

    Private Function CsUsings(usings As SyntaxList(Of CSS.UsingDirectiveSyntax), scope As CodeScope) As List(Of CodeNode)
        Dim L As New List(Of CodeNode)
        For Each U As CSS.UsingDirectiveSyntax In usings
            If U.Alias Is Nothing AndAlso U.StaticKeyword.Span.Length = 0 AndAlso U.Name IsNot Nothing Then scope.Imports.Add(U.Name.ToString())
            L.Add(Leaf(EnvDTE.vsCMElement.vsCMElementImportStmt, If(U.Name Is Nothing, "", U.Name.ToString()), If(U.Name Is Nothing, "", U.Name.ToString()), U, Nothing))
        Next
        Return L
    End Function

    Private Function WalkCS(members As SyntaxList(Of CSS.MemberDeclarationSyntax), prefix As String, scope As CodeScope, parent As CodeNode) As List(Of CodeNode)
        Dim L As New List(Of CodeNode)
        For Each M As CSS.MemberDeclarationSyntax In members
            If TypeOf M Is CSS.BaseNamespaceDeclarationSyntax Then
                Dim NB = CType(M, CSS.BaseNamespaceDeclarationSyntax)
                Dim Full As String = Join(prefix, NB.Name.ToString())
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementNamespace, NB.Name.ToString(), Full, M, parent)
                SetName(N, NB.Name.GetLastToken())
                Dim NS = TryCast(M, CSS.NamespaceDeclarationSyntax)
                If NS IsNot Nothing Then CSBody(N, NS.OpenBraceToken, NS.CloseBraceToken)
                Dim Inner As CodeScope = scope.Nested(Full)
                L.AddRange(CsUsings(NB.Usings, Inner))
                N.Members = WalkCS(NB.Members, Full, Inner, N)
                L.Add(N)
            ElseIf TypeOf M Is CSS.TypeDeclarationSyntax Then
                Dim TD = CType(M, CSS.TypeDeclarationSyntax)
                Dim Kind As EnvDTE.vsCMElement = EnvDTE.vsCMElement.vsCMElementClass
                If TypeOf M Is CSS.StructDeclarationSyntax Then Kind = EnvDTE.vsCMElement.vsCMElementStruct
                If TypeOf M Is CSS.InterfaceDeclarationSyntax Then Kind = EnvDTE.vsCMElement.vsCMElementInterface
                Dim N = Leaf(Kind, TD.Identifier.ValueText, Join(prefix, TD.Identifier.ValueText), M, parent)
                N.Scope = scope
                SetName(N, TD.Identifier)
                CSBody(N, TD.OpenBraceToken, TD.CloseBraceToken)
                CSAttributes(N, TD.AttributeLists)
                If TD.BaseList IsNot Nothing Then
                    For Each B As CSS.BaseTypeSyntax In TD.BaseList.Types
                        N.BaseNames.Add(B.Type.ToString())
                    Next
                End If
                N.Members = WalkCS(TD.Members, N.FullName, scope.Nested(N.FullName), N)
                L.Add(N)
            ElseIf TypeOf M Is CSS.EnumDeclarationSyntax Then
                Dim ED = CType(M, CSS.EnumDeclarationSyntax)
                ' C# enums are left without members here as well, unlike Visual Studio, where each
                ' enum value appears as a member.
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementEnum, ED.Identifier.ValueText, Join(prefix, ED.Identifier.ValueText), M, parent)
                SetName(N, ED.Identifier)
                CSBody(N, ED.OpenBraceToken, ED.CloseBraceToken)
                L.Add(N)
            ElseIf TypeOf M Is CSS.BaseMethodDeclarationSyntax Then
                Dim MD = CType(M, CSS.BaseMethodDeclarationSyntax)
                Dim NameTok As SyntaxToken
                Dim TypeName As String = Nothing
                If TypeOf M Is CSS.MethodDeclarationSyntax Then
                    NameTok = CType(M, CSS.MethodDeclarationSyntax).Identifier
                    TypeName = CType(M, CSS.MethodDeclarationSyntax).ReturnType.ToString()
                ElseIf TypeOf M Is CSS.ConstructorDeclarationSyntax Then
                    NameTok = CType(M, CSS.ConstructorDeclarationSyntax).Identifier
                ElseIf TypeOf M Is CSS.DestructorDeclarationSyntax Then
                    NameTok = CType(M, CSS.DestructorDeclarationSyntax).Identifier
                ElseIf TypeOf M Is CSS.OperatorDeclarationSyntax Then
                    NameTok = CType(M, CSS.OperatorDeclarationSyntax).OperatorToken
                Else
                    NameTok = M.GetFirstToken()
                End If
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementFunction, NameTok.ValueText, Join(prefix, NameTok.ValueText), M, parent)
                N.Scope = scope
                N.TypeName = TypeName
                SetName(N, NameTok)
                N.IsShared = MD.Modifiers.Any(Function(t) t.ValueText = "static")
                CSAttributes(N, MD.AttributeLists)
                For Each Pa As CSS.ParameterSyntax In MD.ParameterList.Parameters
                    Dim PN = Leaf(EnvDTE.vsCMElement.vsCMElementParameter, Pa.Identifier.ValueText, Pa.Identifier.ValueText, Pa, N)
                    PN.Scope = scope
                    If Pa.Type IsNot Nothing Then PN.TypeName = Pa.Type.ToString()
                    N.Parameters.Add(PN)
                Next
                N.HeaderEnd = P(MD.ParameterList.Span.End)
                If MD.Body IsNot Nothing Then CSBody(N, MD.Body.OpenBraceToken, MD.Body.CloseBraceToken)
                L.Add(N)
            ElseIf TypeOf M Is CSS.BasePropertyDeclarationSyntax Then
                Dim PD = CType(M, CSS.BasePropertyDeclarationSyntax)
                Dim NameTok As SyntaxToken = M.GetFirstToken()
                If TypeOf M Is CSS.PropertyDeclarationSyntax Then NameTok = CType(M, CSS.PropertyDeclarationSyntax).Identifier
                If TypeOf M Is CSS.EventDeclarationSyntax Then NameTok = CType(M, CSS.EventDeclarationSyntax).Identifier
                If TypeOf M Is CSS.IndexerDeclarationSyntax Then NameTok = CType(M, CSS.IndexerDeclarationSyntax).ThisKeyword
                Dim Kind As EnvDTE.vsCMElement = If(TypeOf M Is CSS.EventDeclarationSyntax, EnvDTE.vsCMElement.vsCMElementEvent, EnvDTE.vsCMElement.vsCMElementProperty)
                Dim N = Leaf(Kind, NameTok.ValueText, Join(prefix, NameTok.ValueText), M, parent)
                N.Scope = scope
                N.TypeName = PD.Type.ToString()
                N.IsShared = PD.Modifiers.Any(Function(t) t.ValueText = "static")
                SetName(N, NameTok)
                CSAttributes(N, PD.AttributeLists)
                If PD.AccessorList IsNot Nothing Then CSBody(N, PD.AccessorList.OpenBraceToken, PD.AccessorList.CloseBraceToken)
                L.Add(N)
            ElseIf TypeOf M Is CSS.BaseFieldDeclarationSyntax Then
                Dim FD = CType(M, CSS.BaseFieldDeclarationSyntax)
                Dim Kind As EnvDTE.vsCMElement = If(TypeOf M Is CSS.EventFieldDeclarationSyntax, EnvDTE.vsCMElement.vsCMElementEvent, EnvDTE.vsCMElement.vsCMElementVariable)
                For Each V As CSS.VariableDeclaratorSyntax In FD.Declaration.Variables
                    Dim N = Leaf(Kind, V.Identifier.ValueText, Join(prefix, V.Identifier.ValueText), If(FD.Declaration.Variables.Count = 1, CType(M, SyntaxNode), V), parent)
                    N.Scope = scope
                    N.TypeName = FD.Declaration.Type.ToString()
                    N.IsShared = FD.Modifiers.Any(Function(t) t.ValueText = "static" OrElse t.ValueText = "const")
                    SetName(N, V.Identifier)
                    CSAttributes(N, FD.AttributeLists)
                    L.Add(N)
                Next
            ElseIf TypeOf M Is CSS.DelegateDeclarationSyntax Then
                Dim DD = CType(M, CSS.DelegateDeclarationSyntax)
                ' The C# delegate's parameter list and return type are not read into this node,
                ' unlike Visual Studio's CodeDelegate.
                Dim N = Leaf(EnvDTE.vsCMElement.vsCMElementDelegate, DD.Identifier.ValueText, Join(prefix, DD.Identifier.ValueText), M, parent)
                SetName(N, DD.Identifier)
                L.Add(N)
            End If
        Next
        Return L
    End Function

    ''' <summary>Body points of a C# block: after its "{" (the next line when the rest of the line is blank) to its "}" line.</summary>
    Private Sub CSBody(n As CodeNode, open As SyntaxToken, close As SyntaxToken)
        If open.Span.Length = 0 Then Return
        Dim BS As Integer = open.Span.End
        Dim LineEnd As Integer = NextLineStart(BS)
        If Buffer.GetText(BS, LineEnd).Trim().Length = 0 Then BS = LineEnd
        n.BodyStart = P(BS)
        n.BodyEnd = P(Math.Max(BS, If(close.Span.Length = 0, n.End.Pos, LineStartIfBlank(close.SpanStart))))
        n.HeaderEnd = P(open.SpanStart)
    End Sub

    Private Sub CSAttributes(n As CodeNode, lists As SyntaxList(Of CSS.AttributeListSyntax))
        For Each AL As CSS.AttributeListSyntax In lists
            For Each A As CSS.AttributeSyntax In AL.Attributes
                Dim AN = Leaf(EnvDTE.vsCMElement.vsCMElementAttribute, A.Name.ToString(), A.Name.ToString(), A, n)
                AN.Scope = n.Scope
                If A.ArgumentList IsNot Nothing Then
                    AN.Value = A.ArgumentList.Arguments.ToString()
                    For Each Ar As CSS.AttributeArgumentSyntax In A.ArgumentList.Arguments
                        Dim ArgName As String = ""
                        If Ar.NameEquals IsNot Nothing Then ArgName = Ar.NameEquals.Name.Identifier.ValueText
                        If Ar.NameColon IsNot Nothing Then ArgName = Ar.NameColon.Name.Identifier.ValueText
                        Dim ArgN = Leaf(EnvDTE.vsCMElement.vsCMElementOther, ArgName, ArgName, Ar, AN)
                        ArgN.Value = Ar.Expression.ToString()
                        AN.Members.Add(ArgN)
                    Next
                End If
                n.Attributes.Add(AN)
            Next
        Next
    End Sub

#End Region

End Class

''' <summary>Resolves type names as written to full names: the project's classes first, then loaded .NET types.</summary>
Public Class TypeNameResolver

    ''' <summary>
    ''' Only these keyword aliases are mapped to System names here; any other keyword type, such as
    ''' UInteger, ULong, uint or sbyte, goes through the container and import lookup as written,
    ''' whereas Visual Studio's code model maps every language keyword type to its System type.
    ''' </summary>
    Private Shared ReadOnly Keywords As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"String", "System.String"}, {"Integer", "System.Int32"}, {"Boolean", "System.Boolean"}, {"Object", "System.Object"},
        {"Long", "System.Int64"}, {"Short", "System.Int16"}, {"Byte", "System.Byte"}, {"Double", "System.Double"},
        {"Single", "System.Single"}, {"Decimal", "System.Decimal"}, {"Char", "System.Char"}, {"Date", "System.DateTime"},
        {"string", "System.String"}, {"int", "System.Int32"}, {"bool", "System.Boolean"}, {"object", "System.Object"},
        {"long", "System.Int64"}, {"short", "System.Int16"}, {"byte", "System.Byte"}, {"double", "System.Double"},
        {"float", "System.Single"}, {"decimal", "System.Decimal"}, {"char", "System.Char"}, {"void", "System.Void"}}

    Private Shared mAssemblies As List(Of Assembly)

    ''' <summary>The framework assemblies a Windows Forms or web project refers to, plus those loaded.</summary>
    Private Shared Function Assemblies() As List(Of Assembly)
        If mAssemblies Is Nothing Then
            Dim L As New List(Of Assembly)(AppDomain.CurrentDomain.GetAssemblies())
            For Each N As String In {"System", "System.Windows.Forms", "System.Drawing", "System.Design", "System.Data", "System.Xml", "System.Web", "System.ComponentModel.DataAnnotations", "System.Core"}
                Try
                    Dim A As Assembly = Assembly.Load(N & ", Version=4.0.0.0, Culture=neutral, PublicKeyToken=" & If(N = "System.Drawing" OrElse N = "System.Design" OrElse N = "System.Web" OrElse N = "System.ComponentModel.DataAnnotations", "b03f5f7f11d50a3a", "b7af326c314e5b47"))
                    If Not L.Contains(A) Then L.Add(A)
                Catch ex As Exception
                End Try
            Next
            mAssemblies = L
        End If
        Return mAssemblies
    End Function

    ''' <summary>A loaded .NET type by full name (generic arity with a backquote), or Nothing.</summary>
    Public Shared Function FindExternal(fullName As String) As Type
        For Each A As Assembly In Assemblies()
            Try
                Dim T As Type = A.GetType(fullName, False)
                If T IsNot Nothing Then Return T
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a type name written in a scope. Returns the full name; sets projectType to the
    ''' project's merged class node or externalType to the .NET type when found.
    ''' </summary>
    Public Shared Function Resolve(written As String, scope As CodeScope, ByRef projectType As CodeNode, ByRef externalType As Type) As String
        projectType = Nothing
        externalType = Nothing
        If written Is Nothing Then Return Nothing
        Dim Name As String = written.Trim()
        If Name.StartsWith("Global.", StringComparison.OrdinalIgnoreCase) Then Name = Name.Substring(7)
        If Name.StartsWith("global::") Then Name = Name.Substring(8)
        Dim K As String = Nothing
        If Keywords.TryGetValue(Name, K) Then
            externalType = FindExternal(K)
            Return K
        End If
        ' Generic: resolve the outer name with its arity, keep the arguments resolved as well.
        Dim Args As New List(Of String)
        Dim Outer As String = Name
        Dim IsVBGeneric As Boolean = False
        Dim Lt As Integer = Name.IndexOf("<"c)
        If Lt > 0 AndAlso Name.EndsWith(">") Then
            Outer = Name.Substring(0, Lt)
            Args.AddRange(SplitArgs(Name.Substring(Lt + 1, Name.Length - Lt - 2)))
        ElseIf Name.Contains("(Of ") AndAlso Name.EndsWith(")") Then
            Lt = Name.IndexOf("(Of ", StringComparison.Ordinal)
            Outer = Name.Substring(0, Lt)
            Args.AddRange(SplitArgs(Name.Substring(Lt + 4, Name.Length - Lt - 5)))
            IsVBGeneric = True
        End If
        Dim Arity As String = If(Args.Count > 0, "`" & Args.Count, "")
        Dim Candidates As New List(Of String)
        If scope IsNot Nothing Then
            For Each C As String In scope.Containers
                Candidates.Add(C & "." & Outer)
            Next
        End If
        Candidates.Add(Outer)
        If scope IsNot Nothing Then
            For Each I As String In scope.Imports
                Candidates.Add(I & "." & Outer)
            Next
        End If
        Dim Found As String = Nothing
        For Each C As String In Candidates
            If scope IsNot Nothing AndAlso scope.Model IsNot Nothing Then
                projectType = scope.Model.FindType(C)
                If projectType IsNot Nothing Then Found = C : Exit For
            End If
            externalType = FindExternal(C & Arity)
            If externalType IsNot Nothing Then Found = C : Exit For
        Next
        If Found Is Nothing Then Found = Outer
        If Args.Count = 0 Then Return Found
        Dim Resolved As New List(Of String)
        For Each A As String In Args
            Resolved.Add(Resolve(A, scope, Nothing, Nothing))
        Next
        If IsVBGeneric Then Return Found & "(Of " & String.Join(", ", Resolved) & ")"
        Return Found & "<" & String.Join(", ", Resolved) & ">"
    End Function

    Private Shared Function SplitArgs(s As String) As List(Of String)
        Dim L As New List(Of String)
        Dim Depth As Integer = 0
        Dim Start As Integer = 0
        For i As Integer = 0 To s.Length - 1
            Select Case s(i)
                Case "<"c, "("c : Depth += 1
                Case ">"c, ")"c : Depth -= 1
                Case ","c
                    If Depth = 0 Then L.Add(s.Substring(Start, i - Start).Trim()) : Start = i + 1
            End Select
        Next
        L.Add(s.Substring(Start).Trim())
        Return L
    End Function

End Class
