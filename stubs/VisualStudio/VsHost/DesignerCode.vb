' Stands in for the Visual Studio Windows Forms designer's code reader and writer: runs the
' statements of a form's InitializeComponent (Visual Basic or C#, read with Roslyn) against real
' Windows Forms objects: component creations (Me.X = New T(...)), property assignments (literals,
' enums and their Or, Point/Size/Font... creations, casts, arrays), method calls such as
' Controls.Add / Items.AddRange / SuspendLayout, and ComponentResourceManager calls (GetString,
' GetObject, ApplyResources) answered from the form's .resx. A statement it cannot run is skipped.
' It remembers where each "Me.X.Prop = value" stands, to write a changed value back there.
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.CodeAnalysis
Imports VB = Microsoft.CodeAnalysis.VisualBasic
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports CS = Microsoft.CodeAnalysis.CSharp
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax

''' <summary>
''' Read must run first: it parses the buffer with Roslyn, finds the root's .NET base type through
''' the code model, creates and registers the root, loads the .resx, and then passes each
''' InitializeComponent statement to Run, which logs any failure in Skipped. Run and Eval share
''' Fields (components stored as fields) and Locals, so a statement can use only names set by
''' earlier statements. While assignments run, their value spans and each component's last statement
''' end are recorded. WriteAssignment later reads those points, so only properties assigned during
''' Read, or added by WriteAssignment, can be replaced in place.
''' </summary>
Public Class DesignerCodeReader

    Private ReadOnly Host As DesignerHostStandIn
    Private ReadOnly Buffer As TextBuffer
    Private ReadOnly Pit As EnvDTE.ProjectItem
    Private ReadOnly IsVB As Boolean
    Private Scope As CodeScope
    Private ReadOnly Fields As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly FieldNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Locals As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Assignments As New Dictionary(Of String, TextPointStandIn())
    Private ReadOnly LastStatementOf As New Dictionary(Of String, TextPointStandIn)
    Private BodyEnd As TextPointStandIn
    Private Resources As Dictionary(Of String, Object)

    Public Root As IComponent
    Public ClassFullName As String
    ''' <summary>True when InitializeComponent reads its values from the .resx (ApplyResources/GetObject).</summary>
    Public UsesResources As Boolean
    ''' <summary>The entries of the form's neutral .resx.</summary>
    Public ReadOnly ResourceKeys As New HashSet(Of String)
    ''' <summary>What could not be run (statement and reason), for the log.</summary>
    Public ReadOnly Skipped As New List(Of String)

    Public Sub New(host As DesignerHostStandIn, buffer As TextBuffer, pit As EnvDTE.ProjectItem)
        Me.Host = host
        Me.Buffer = buffer
        Me.Pit = pit
        IsVB = buffer.FullName.EndsWith(".vb", StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>Finds InitializeComponent and its class, creates the root and runs the statements.</summary>
    Public Function Read() As Boolean
        Dim Tree As SyntaxTree = If(IsVB, VB.VisualBasicSyntaxTree.ParseText(Buffer.Text), CS.CSharpSyntaxTree.ParseText(Buffer.Text))
        Dim Method As SyntaxNode = Nothing
        Dim Statements As IEnumerable(Of SyntaxNode) = Nothing
        Dim ClassNode As SyntaxNode = Nothing
        If IsVB Then
            Dim MB = Tree.GetRoot().DescendantNodes().OfType(Of VBS.MethodBlockSyntax)().FirstOrDefault(Function(m) String.Equals(m.SubOrFunctionStatement.Identifier.ValueText, "InitializeComponent", StringComparison.OrdinalIgnoreCase))
            If MB Is Nothing Then Return False
            Method = MB
            Statements = MB.Statements
            ClassNode = MB.Ancestors().OfType(Of VBS.TypeBlockSyntax)().FirstOrDefault()
            BodyEnd = Buffer.PointAt(Buffer.LineStart(Buffer.LineOf(MB.EndSubOrFunctionStatement.SpanStart)))
            For Each F As VBS.FieldDeclarationSyntax In ClassNode.ChildNodes().OfType(Of VBS.FieldDeclarationSyntax)()
                For Each D As VBS.VariableDeclaratorSyntax In F.Declarators
                    For Each N As VBS.ModifiedIdentifierSyntax In D.Names
                        FieldNames.Add(N.Identifier.ValueText)
                    Next
                Next
            Next
        Else
            Dim MD = Tree.GetRoot().DescendantNodes().OfType(Of CSS.MethodDeclarationSyntax)().FirstOrDefault(Function(m) m.Identifier.ValueText = "InitializeComponent" AndAlso m.Body IsNot Nothing)
            If MD Is Nothing Then Return False
            Method = MD
            Statements = MD.Body.Statements
            ClassNode = MD.Ancestors().OfType(Of CSS.ClassDeclarationSyntax)().FirstOrDefault()
            BodyEnd = Buffer.PointAt(Buffer.LineStart(Buffer.LineOf(MD.Body.CloseBraceToken.SpanStart)))
            For Each F As CSS.FieldDeclarationSyntax In ClassNode.ChildNodes().OfType(Of CSS.FieldDeclarationSyntax)()
                For Each V As CSS.VariableDeclaratorSyntax In F.Declaration.Variables
                    FieldNames.Add(V.Identifier.ValueText)
                Next
            Next
        End If
        If ClassNode Is Nothing Then Return False
        Dim RootType As Type = FindRootType(ClassNode)
        If RootType Is Nothing OrElse RootType.IsAbstract OrElse Not GetType(IComponent).IsAssignableFrom(RootType) Then Return False
        Root = CType(Activator.CreateInstance(RootType), IComponent)
        Host.AddComponent(Root, ClassFullName.Substring(ClassFullName.LastIndexOf("."c) + 1))
        Resources = ResxStandIn.Read(Host.ResxPath(Nothing))
        ResourceKeys.UnionWith(Resources.Keys)
        For Each S As SyntaxNode In Statements
            Try
                Run(S)
            Catch ex As Exception
                Skipped.Add(S.ToString().Trim() & ": " & If(ex.InnerException, ex).Message)
            End Try
        Next
        Return True
    End Function

    ''' <summary>The class's full name and scope from the code model, and the first base that is a loaded .NET type.</summary>
    Private Function FindRootType(classNode As SyntaxNode) As Type
        Dim Name As String = If(IsVB, CType(classNode, VBS.TypeBlockSyntax).BlockStatement.Identifier.ValueText, CType(classNode, CSS.ClassDeclarationSyntax).Identifier.ValueText)
        Dim FCM As FileCodeModelStandIn = FileCodeModelStandIn.ForItem(Pit, Buffer.FullName)
        Dim Node As CodeNode = FindClass(FCM.Nodes(), Name, classNode.SpanStart)
        If Node Is Nothing Then Return Nothing
        ClassFullName = Node.FullName
        Scope = Node.Scope
        Dim Cls As EnvDTE.CodeClass = TryCast(CodeElementFactory.Make(Node), EnvDTE.CodeClass)
        For Depth As Integer = 0 To 20
            If Cls Is Nothing OrElse Cls.Bases.Count = 0 Then Return Nothing
            Dim B As CodeElementBase = CType(CObj(Cls.Bases.Item(1)), CodeElementBase)
            If B.Node.ExternalType IsNot Nothing Then Return B.Node.ExternalType
            Cls = TryCast(B, EnvDTE.CodeClass)
        Next
        Return Nothing
    End Function

    Private Shared Function FindClass(nodes As List(Of CodeNode), name As String, pos As Integer) As CodeNode
        For Each N As CodeNode In nodes
            If N.Kind = EnvDTE.vsCMElement.vsCMElementClass AndAlso N.Name = name AndAlso N.AttrStart.Pos <= pos AndAlso pos <= N.End.Pos Then Return N
            Dim F As CodeNode = FindClass(N.Members, name, pos)
            If F IsNot Nothing Then Return F
        Next
        Return Nothing
    End Function

#Region "Statements"

    Private Sub Run(s As SyntaxNode)
        If TypeOf s Is VBS.AssignmentStatementSyntax AndAlso s.IsKind(VB.SyntaxKind.SimpleAssignmentStatement) Then
            Dim A = CType(s, VBS.AssignmentStatementSyntax)
            Assign(A.Left, A.Right, s)
        ElseIf TypeOf s Is VBS.ExpressionStatementSyntax Then
            Eval(CType(s, VBS.ExpressionStatementSyntax).Expression)
        ElseIf TypeOf s Is VBS.CallStatementSyntax Then
            Eval(CType(s, VBS.CallStatementSyntax).Invocation)
        ElseIf TypeOf s Is VBS.LocalDeclarationStatementSyntax Then
            For Each D As VBS.VariableDeclaratorSyntax In CType(s, VBS.LocalDeclarationStatementSyntax).Declarators
                Dim Init As SyntaxNode = Nothing
                If D.Initializer IsNot Nothing Then Init = D.Initializer.Value
                If TypeOf D.AsClause Is VBS.AsNewClauseSyntax Then Init = CType(D.AsClause, VBS.AsNewClauseSyntax).NewExpression
                If Init IsNot Nothing Then Locals(D.Names(0).Identifier.ValueText) = Eval(Init)
            Next
        ElseIf TypeOf s Is CSS.ExpressionStatementSyntax Then
            Dim E As CSS.ExpressionSyntax = CType(s, CSS.ExpressionStatementSyntax).Expression
            If E.IsKind(CS.SyntaxKind.SimpleAssignmentExpression) Then
                Dim A = CType(E, CSS.AssignmentExpressionSyntax)
                Assign(A.Left, A.Right, s)
            ElseIf Not TypeOf E Is CSS.AssignmentExpressionSyntax Then
                Eval(E)
            End If
        ElseIf TypeOf s Is CSS.LocalDeclarationStatementSyntax Then
            For Each V As CSS.VariableDeclaratorSyntax In CType(s, CSS.LocalDeclarationStatementSyntax).Declaration.Variables
                If V.Initializer IsNot Nothing Then Locals(V.Identifier.ValueText) = Eval(V.Initializer.Value)
            Next
        End If
    End Sub

    Private Shared Function IsSelf(e As SyntaxNode) As Boolean
        Return TypeOf e Is VBS.MeExpressionSyntax OrElse TypeOf e Is VBS.MyClassExpressionSyntax OrElse TypeOf e Is VBS.MyBaseExpressionSyntax OrElse
               TypeOf e Is CSS.ThisExpressionSyntax OrElse TypeOf e Is CSS.BaseExpressionSyntax
    End Function

    ''' <summary>Splits "target.Name" into its target expression and member name.</summary>
    Private Shared Function SplitMember(e As SyntaxNode, ByRef target As SyntaxNode, ByRef name As String) As Boolean
        If TypeOf e Is VBS.MemberAccessExpressionSyntax AndAlso CType(e, VBS.MemberAccessExpressionSyntax).Expression IsNot Nothing Then
            target = CType(e, VBS.MemberAccessExpressionSyntax).Expression
            name = CType(e, VBS.MemberAccessExpressionSyntax).Name.Identifier.ValueText
            Return True
        ElseIf TypeOf e Is CSS.MemberAccessExpressionSyntax Then
            target = CType(e, CSS.MemberAccessExpressionSyntax).Expression
            name = CType(e, CSS.MemberAccessExpressionSyntax).Name.Identifier.ValueText
            Return True
        End If
        Return False
    End Function

    ''' <summary>The component name a target expression stands for ("$this" for the root, "X" for Me.X / this.X / X).</summary>
    Private Function ComponentKey(target As SyntaxNode) As String
        If IsSelf(target) Then Return "$this"
        Dim T As SyntaxNode = Nothing
        Dim N As String = Nothing
        If SplitMember(target, T, N) AndAlso IsSelf(T) AndAlso Fields.ContainsKey(N) Then Return N
        If (TypeOf target Is VBS.IdentifierNameSyntax OrElse TypeOf target Is CSS.IdentifierNameSyntax) AndAlso Fields.ContainsKey(target.ToString()) Then Return target.ToString()
        Return Nothing
    End Function

    Private Sub Assign(left As SyntaxNode, right As SyntaxNode, statement As SyntaxNode)
        Dim Target As SyntaxNode = Nothing
        Dim Name As String = Nothing
        If Not SplitMember(left, Target, Name) Then
            Dim Id As String = left.ToString()
            If FieldNames.Contains(Id) Then SetField(Id, Eval(right))
            Return
        End If
        If IsSelf(Target) AndAlso (FieldNames.Contains(Name) OrElse FindProperty(Root.GetType(), Name) Is Nothing) Then
            SetField(Name, Eval(right))
            Return
        End If
        Dim Obj As Object = Eval(Target)
        SetMember(Obj, Name, Eval(right))
        Dim Key As String = ComponentKey(Target)
        If Key IsNot Nothing Then
            Assignments(Key & "." & Name) = {Buffer.PointAt(right.SpanStart), Buffer.PointAt(right.Span.End)}
            LastStatementOf(Key) = Buffer.PointAt(statement.Span.End)
        End If
    End Sub

    Private Sub SetField(name As String, value As Object)
        Fields(name) = value
        Dim C As IComponent = TryCast(value, IComponent)
        If C IsNot Nothing AndAlso C.Site Is Nothing Then Host.AddComponent(C, name)
    End Sub

    Private Shared Function FindProperty(t As Type, name As String) As PropertyInfo
        Return t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.Name = name AndAlso p.GetIndexParameters().Length = 0).OrderBy(Function(p) If(p.DeclaringType Is t, 0, 1)).FirstOrDefault()
    End Function

    Private Shared Sub SetMember(obj As Object, name As String, value As Object)
        Dim P As PropertyInfo = FindProperty(obj.GetType(), name)
        If P IsNot Nothing Then
            P.SetValue(obj, ConvertTo(value, P.PropertyType), Nothing)
            Return
        End If
        Dim F As FieldInfo = obj.GetType().GetField(name, BindingFlags.Public Or BindingFlags.Instance)
        If F Is Nothing Then Throw New MissingMemberException(obj.GetType().FullName, name)
        F.SetValue(obj, ConvertTo(value, F.FieldType))
    End Sub

    Private Shared Function ConvertTo(value As Object, t As Type) As Object
        If value Is Nothing OrElse t.IsInstanceOfType(value) Then Return value
        If t.IsEnum Then Return [Enum].ToObject(t, value)
        If TypeOf value Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(t) Then Return Convert.ChangeType(value, t, Globalization.CultureInfo.InvariantCulture)
        Dim TC As TypeConverter = TypeDescriptor.GetConverter(t)
        If TC.CanConvertFrom(value.GetType()) Then Return TC.ConvertFrom(Nothing, Globalization.CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function CanConvert(value As Object, t As Type) As Boolean
        If value Is Nothing Then Return Not t.IsValueType
        If t.IsInstanceOfType(value) Then Return True
        If t.IsEnum Then Return TypeOf value Is [Enum] OrElse TypeOf value Is Integer OrElse TypeOf value Is Long
        Return t.IsPrimitive AndAlso TypeOf value Is IConvertible AndAlso value.GetType().IsPrimitive
    End Function

#End Region

#Region "Expressions"

    Private Function ResolveType(written As String) As Type
        Dim T As Type = Nothing
        TypeNameResolver.Resolve(written, Scope, Nothing, T)
        If T Is Nothing Then Throw New TypeLoadException("Type not found: " & written)
        Return T
    End Function

    ''' <summary>Whether an expression is a value (starts at Me/this, a local or a field) rather than a type name.</summary>
    Private Function IsValuePath(e As SyntaxNode) As Boolean
        Dim T As SyntaxNode = Nothing
        Dim N As String = Nothing
        If SplitMember(e, T, N) Then Return IsValuePath(T)
        If TypeOf e Is VBS.IdentifierNameSyntax OrElse TypeOf e Is CSS.IdentifierNameSyntax Then
            Dim Id As String = e.ToString()
            Return Locals.ContainsKey(Id) OrElse Fields.ContainsKey(Id)
        End If
        If TypeOf e Is VBS.GlobalNameSyntax OrElse TypeOf e Is CSS.AliasQualifiedNameSyntax Then Return False
        Return True
    End Function

    Private Function Args(list As IEnumerable(Of SyntaxNode)) As Object()
        Return list.Select(Function(a) Eval(a)).ToArray()
    End Function

    Private Function VBArgs(al As VBS.ArgumentListSyntax) As Object()
        If al Is Nothing Then Return New Object() {}
        Return Args(al.Arguments.Select(Function(a) CType(CType(a, VBS.SimpleArgumentSyntax).Expression, SyntaxNode)))
    End Function

    Private Function CSArgs(al As CSS.BaseArgumentListSyntax) As Object()
        If al Is Nothing Then Return New Object() {}
        Return Args(al.Arguments.Select(Function(a) CType(a.Expression, SyntaxNode)))
    End Function

    Public Function Eval(e As SyntaxNode) As Object
        If IsSelf(e) Then Return Root
        If TypeOf e Is VBS.LiteralExpressionSyntax Then Return CType(e, VBS.LiteralExpressionSyntax).Token.Value
        If TypeOf e Is CSS.LiteralExpressionSyntax Then Return CType(e, CSS.LiteralExpressionSyntax).Token.Value
        If TypeOf e Is VBS.ParenthesizedExpressionSyntax Then Return Eval(CType(e, VBS.ParenthesizedExpressionSyntax).Expression)
        If TypeOf e Is CSS.ParenthesizedExpressionSyntax Then Return Eval(CType(e, CSS.ParenthesizedExpressionSyntax).Expression)
        If TypeOf e Is VBS.IdentifierNameSyntax OrElse TypeOf e Is CSS.IdentifierNameSyntax Then
            Dim Id As String = e.ToString()
            If Locals.ContainsKey(Id) Then Return Locals(Id)
            If Fields.ContainsKey(Id) Then Return Fields(Id)
            Throw New MissingMemberException("Unknown name " & Id)
        End If
        Dim Target As SyntaxNode = Nothing
        Dim Name As String = Nothing
        If SplitMember(e, Target, Name) Then
            If IsSelf(Target) AndAlso Fields.ContainsKey(Name) Then Return Fields(Name)
            If IsValuePath(Target) Then
                Dim Obj As Object = Eval(Target)
                Dim P As PropertyInfo = FindProperty(Obj.GetType(), Name)
                If P IsNot Nothing Then Return P.GetValue(Obj, Nothing)
                Return Obj.GetType().GetField(Name).GetValue(Obj)
            End If
            Dim T As Type = ResolveType(Target.ToString())
            Dim F As FieldInfo = T.GetField(Name, BindingFlags.Public Or BindingFlags.Static)
            If F IsNot Nothing Then Return F.GetValue(Nothing)
            Return T.GetProperty(Name, BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing, Nothing)
        End If
        If TypeOf e Is VBS.ObjectCreationExpressionSyntax Then
            Dim OC = CType(e, VBS.ObjectCreationExpressionSyntax)
            Return Create(ResolveType(OC.Type.ToString()), VBArgs(OC.ArgumentList))
        End If
        If TypeOf e Is CSS.ObjectCreationExpressionSyntax Then
            Dim OC = CType(e, CSS.ObjectCreationExpressionSyntax)
            Return Create(ResolveType(OC.Type.ToString()), CSArgs(OC.ArgumentList))
        End If
        If TypeOf e Is VBS.ArrayCreationExpressionSyntax Then
            Dim AC = CType(e, VBS.ArrayCreationExpressionSyntax)
            Return MakeArray(ResolveType(AC.Type.ToString()), AC.Initializer.Initializers)
        End If
        If TypeOf e Is CSS.ArrayCreationExpressionSyntax Then
            Dim AC = CType(e, CSS.ArrayCreationExpressionSyntax)
            Return MakeArray(ResolveType(AC.Type.ElementType.ToString()), AC.Initializer.Expressions)
        End If
        If TypeOf e Is VBS.CastExpressionSyntax Then
            Dim CE = CType(e, VBS.CastExpressionSyntax)
            Return ConvertTo(Eval(CE.Expression), ResolveType(CE.Type.ToString()))
        End If
        If TypeOf e Is CSS.CastExpressionSyntax Then
            Dim CE = CType(e, CSS.CastExpressionSyntax)
            Return ConvertTo(Eval(CE.Expression), ResolveType(CE.Type.ToString()))
        End If
        ' GetType(X) and typeof(X) evaluate to Nothing here, whereas both languages give the
        ' System.Type object. This is harmless only because Create ignores the argument that
        ' InitializeComponent passes to the ComponentResourceManager constructor.
        If TypeOf e Is VBS.GetTypeExpressionSyntax OrElse TypeOf e Is CSS.TypeOfExpressionSyntax Then Return Nothing
        If TypeOf e Is VBS.UnaryExpressionSyntax AndAlso e.IsKind(VB.SyntaxKind.UnaryMinusExpression) Then
            Return Microsoft.VisualBasic.CompilerServices.Operators.NegateObject(Eval(CType(e, VBS.UnaryExpressionSyntax).Operand))
        End If
        If TypeOf e Is CSS.PrefixUnaryExpressionSyntax AndAlso e.IsKind(CS.SyntaxKind.UnaryMinusExpression) Then
            Return Microsoft.VisualBasic.CompilerServices.Operators.NegateObject(Eval(CType(e, CSS.PrefixUnaryExpressionSyntax).Operand))
        End If
        If TypeOf e Is VBS.BinaryExpressionSyntax Then
            Dim BE = CType(e, VBS.BinaryExpressionSyntax)
            Return Binary(Eval(BE.Left), Eval(BE.Right), BE.OperatorToken.ValueText)
        End If
        If TypeOf e Is CSS.BinaryExpressionSyntax Then
            Dim BE = CType(e, CSS.BinaryExpressionSyntax)
            Return Binary(Eval(BE.Left), Eval(BE.Right), BE.OperatorToken.ValueText)
        End If
        If TypeOf e Is VBS.InvocationExpressionSyntax Then
            Dim IE = CType(e, VBS.InvocationExpressionSyntax)
            Return Invoke(IE.Expression, VBArgs(IE.ArgumentList))
        End If
        If TypeOf e Is CSS.InvocationExpressionSyntax Then
            Dim IE = CType(e, CSS.InvocationExpressionSyntax)
            Return Invoke(IE.Expression, CSArgs(IE.ArgumentList))
        End If
        Throw New NotSupportedException("Expression not handled: " & e.GetType().Name)
    End Function

    Private Function Binary(l As Object, r As Object, op As String) As Object
        If op = "&" AndAlso Not IsVB Then op = "And"
        Select Case op
            Case "Or", "|", "And", "&&", "AndAlso", "OrElse"
                Dim V As Long = If(op = "Or" OrElse op = "|", Convert.ToInt64(l) Or Convert.ToInt64(r), Convert.ToInt64(l) And Convert.ToInt64(r))
                If TypeOf l Is [Enum] Then Return [Enum].ToObject(l.GetType(), V)
                Return Convert.ChangeType(V, l.GetType())
            Case "&"
                If TypeOf l Is [Enum] AndAlso TypeOf r Is [Enum] Then Return [Enum].ToObject(l.GetType(), Convert.ToInt64(l) And Convert.ToInt64(r))
                Return CStr(l) & CStr(r)
            Case "+"
                If TypeOf l Is String OrElse TypeOf r Is String Then Return CStr(l) & CStr(r)
                Return Microsoft.VisualBasic.CompilerServices.Operators.AddObject(l, r)
        End Select
        Throw New NotSupportedException("Operator " & op)
    End Function

    Private Shared Function Create(t As Type, a As Object()) As Object
        ' Unlike the real ComponentResourceManager(Type), which reads the resources embedded for
        ' that type, this ignores its argument. Calls on the resulting object never reach the
        ' class: Invoke sends them to FromResources, which answers from the form's .resx.
        If t Is GetType(ComponentResourceManager) Then Return New ComponentResourceManager()
        For Each C As ConstructorInfo In t.GetConstructors().Where(Function(x) x.GetParameters().Length = a.Length)
            Dim Ps As ParameterInfo() = C.GetParameters()
            If Enumerable.Range(0, a.Length).All(Function(i) CanConvert(a(i), Ps(i).ParameterType)) Then
                Return C.Invoke(Enumerable.Range(0, a.Length).Select(Function(i) ConvertTo(a(i), Ps(i).ParameterType)).ToArray())
            End If
        Next
        Return Activator.CreateInstance(t, a)
    End Function

    Private Function MakeArray(elementType As Type, items As IEnumerable(Of SyntaxNode)) As Array
        Dim Values As Object() = Args(items)
        Dim A As Array = Array.CreateInstance(elementType, Values.Length)
        For i As Integer = 0 To Values.Length - 1
            A.SetValue(ConvertTo(Values(i), elementType), i)
        Next
        Return A
    End Function

    ''' <summary>A method call on an object (Me.X.Controls.Add(...)), a type, or the resource manager.</summary>
    Private Function Invoke(callee As SyntaxNode, a As Object()) As Object
        Dim Target As SyntaxNode = Nothing
        Dim Name As String = Nothing
        If Not SplitMember(callee, Target, Name) Then
            Name = callee.ToString()
            If Name = "ChrW" OrElse Name = "Chr" Then Return ChrW(CInt(a(0)))
            Return Invoke(Root, Root.GetType(), Name, a)
        End If
        If Name = "ChrW" OrElse Name = "Chr" Then Return ChrW(CInt(a(0)))
        If IsValuePath(Target) Then
            Dim Obj As Object = Eval(Target)
            If TypeOf Obj Is ComponentResourceManager Then Return FromResources(Name, a)
            Dim StaticType As Type = Nothing
            If TypeOf Target Is VBS.CastExpressionSyntax Then StaticType = ResolveType(CType(Target, VBS.CastExpressionSyntax).Type.ToString())
            If TypeOf Target Is CSS.CastExpressionSyntax Then StaticType = ResolveType(CType(Target, CSS.CastExpressionSyntax).Type.ToString())
            If TypeOf Target Is CSS.ParenthesizedExpressionSyntax AndAlso TypeOf CType(Target, CSS.ParenthesizedExpressionSyntax).Expression Is CSS.CastExpressionSyntax Then
                StaticType = ResolveType(CType(CType(Target, CSS.ParenthesizedExpressionSyntax).Expression, CSS.CastExpressionSyntax).Type.ToString())
            End If
            Return Invoke(Obj, If(StaticType, Obj.GetType()), Name, a)
        End If
        Return Invoke(Nothing, ResolveType(Target.ToString()), Name, a)
    End Function

    Private Shared Function Invoke(obj As Object, t As Type, name As String, a As Object()) As Object
        Dim Methods As New List(Of MethodInfo)(t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy))
        If t.IsInterface Then
            For Each I As Type In t.GetInterfaces()
                Methods.AddRange(I.GetMethods())
            Next
        End If
        For Each M As MethodInfo In Methods.Where(Function(x) x.Name = name AndAlso x.GetParameters().Length = a.Length)
            Dim Ps As ParameterInfo() = M.GetParameters()
            If Enumerable.Range(0, a.Length).All(Function(i) CanConvert(a(i), Ps(i).ParameterType)) Then
                Return M.Invoke(obj, Enumerable.Range(0, a.Length).Select(Function(i) ConvertTo(a(i), Ps(i).ParameterType)).ToArray())
            End If
        Next
        Throw New MissingMethodException(t.FullName, name)
    End Function

#End Region

#Region "Resources"

    ''' <summary>ComponentResourceManager.GetString/GetObject/ApplyResources over the form's .resx.</summary>
    Private Function FromResources(name As String, a As Object()) As Object
        ' GetString and GetObject give Nothing for a missing key, as ResourceManager does.
        ' However, they look only at the neutral .resx, whereas the real manager uses the current
        ' UI culture and falls back through parent cultures.
        UsesResources = True
        Select Case name
            Case "GetString", "GetObject"
                Dim V As Object = Nothing
                Resources.TryGetValue(CStr(a(0)), V)
                Return V
            ' Unlike the real ApplyResources, this ignores any culture argument and reads only the
            ' neutral .resx. It sets a property only for keys of the form "name.Property" with no
            ' further dot, and it drops any key that fails to set without reporting it.
            Case "ApplyResources"
                Dim Obj As Object = a(0)
                Dim Prefix As String = CStr(a(1)) & "."
                For Each KV As KeyValuePair(Of String, Object) In Resources
                    If KV.Key.StartsWith(Prefix, StringComparison.Ordinal) AndAlso KV.Key.IndexOf("."c, Prefix.Length) < 0 Then
                        Try
                            SetMember(Obj, KV.Key.Substring(Prefix.Length), KV.Value)
                        Catch ex As Exception
                        End Try
                    End If
                Next
        End Select
        Return Nothing
    End Function

    ''' <summary>Applies a resource entry "Name.Property" (or "$this.Property") to its component.</summary>
    Public Sub ApplyResource(key As String, value As Object)
        Dim Dot As Integer = key.IndexOf("."c)
        If Dot <= 0 OrElse key.IndexOf("."c, Dot + 1) >= 0 Then Return
        Dim Comp As String = key.Substring(0, Dot)
        Dim Obj As Object = Nothing
        If Comp = "$this" Then
            Obj = Root
        ElseIf Not Fields.TryGetValue(Comp, Obj) Then
            Return
        End If
        Try
            SetMember(Obj, key.Substring(Dot + 1), value)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Writing back"

    Public Function HasAssignment(key As String) As Boolean
        Return Assignments.ContainsKey(key)
    End Function

    ''' <summary>Writes a value into its assignment in InitializeComponent, or adds the assignment after the component's last one.</summary>
    Public Sub WriteAssignment(key As String, value As Object)
        Dim Lit As String = Literal(value)
        Dim Range As TextPointStandIn() = Nothing
        If Assignments.TryGetValue(key, Range) Then
            Buffer.Replace(Range(0).Pos, Range(1).Pos, Lit)
            Range(1).Pos = Range(0).Pos + Lit.Length
            Return
        End If
        Dim Dot As Integer = key.IndexOf("."c)
        Dim Comp As String = key.Substring(0, Dot)
        Dim Prop As String = key.Substring(Dot + 1)
        Dim Self As String = If(IsVB, "Me", "this")
        Dim Target As String = If(Comp = "$this", Self, Self & "." & Comp)
        Dim Anchor As TextPointStandIn = Nothing
        If Not LastStatementOf.TryGetValue(Comp, Anchor) Then Anchor = Nothing
        Dim Line As Integer = If(Anchor Is Nothing, Math.Max(1, Buffer.LineOf(BodyEnd.Pos) - 1), Buffer.LineOf(Anchor.Pos))
        Dim LineText As String = Buffer.GetText(Buffer.LineStart(Line), Buffer.LineStart(Line) + Buffer.LineLength(Line))
        Dim Indent As String = LineText.Substring(0, LineText.Length - LineText.TrimStart().Length)
        If Anchor Is Nothing AndAlso Indent.Length = 0 Then Indent = "        "
        Dim Prefix As String = vbLf & Indent & Target & "." & Prop & " = "
        Dim At As Integer = Buffer.LineStart(Line) + Buffer.LineLength(Line)
        Buffer.Replace(At, At, Prefix & Lit & If(IsVB, "", ";"))
        Assignments(key) = {Buffer.PointAt(At + Prefix.Length), Buffer.PointAt(At + Prefix.Length + Lit.Length)}
        LastStatementOf(Comp) = Buffer.PointAt(At + Prefix.Length + Lit.Length + If(IsVB, 0, 1))
    End Sub

    ''' <summary>The value as a Visual Basic or C# literal (strings, booleans, numbers, enums).</summary>
    Private Function Literal(value As Object) As String
        If value Is Nothing Then Return If(IsVB, "Nothing", "null")
        If TypeOf value Is String Then
            Dim S As String = CStr(value)
            If IsVB Then
                Dim Parts As String() = S.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
                Return String.Join(" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & ", Parts.Select(Function(p) """" & p.Replace("""", """""") & """"))
            End If
            Return """" & S.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t") & """"
        End If
        If TypeOf value Is Boolean Then Return If(CBool(value), If(IsVB, "True", "true"), If(IsVB, "False", "false"))
        If TypeOf value Is [Enum] Then
            Dim T As Type = value.GetType()
            If [Enum].IsDefined(T, value) Then Return T.FullName.Replace("+", ".") & "." & value.ToString()
            Return If(IsVB, "CType(" & Convert.ToInt64(value) & ", " & T.FullName & ")", "((" & T.FullName & ")(" & Convert.ToInt64(value) & "))")
        End If
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

End Class
