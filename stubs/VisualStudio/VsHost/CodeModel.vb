' Stands in for Visual Studio's code model (EnvDTE.FileCodeModel/FileCodeModel2, CodeModel and the
' code elements: CodeNamespace, CodeClass2, CodeFunction, CodeVariable, CodeAttribute, attribute
' arguments, CodeParameter, CodeTypeRef). Elements come from CodeNodes read with Roslyn; their
' points are points of the file's TextBuffer, the same text the file's document edits. A file is
' read again after its text changed. The project's code model merges namespaces and the partial
' declarations of a class (CodeClass2.Parts) across the project's files. Nothing is added or
' removed through the code model (the package edits the text through edit points).
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

''' <summary>
''' Answers code-model reads from nodes parsed out of the text, but never changes the source: every
''' Name, Access, IsShared, Type and Value setter throws NotSupportedException, whereas in Visual
''' Studio assigning them rewrites the declaration. Many members that Visual Studio answers throw
''' NotImplementedException here instead. Properties, events, interfaces, structures, enums and
''' delegates expose only CodeElement2, not their own interfaces. File models are kept one per full
''' path and project models one per project file name. A project model rebuilds its merged
''' namespaces and classes whenever the list of file names and buffer versions differs from the last
''' build.
''' </summary>
Public Module CodeElementFactory

    ''' <summary>The element of a node (one object per node, so elements compare by identity).</summary>
    Public Function Make(n As CodeNode) As EnvDTE.CodeElement
        If n.Element Is Nothing Then
            Select Case n.Kind
                Case EnvDTE.vsCMElement.vsCMElementNamespace
                    n.Element = New CodeNamespaceStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementClass, EnvDTE.vsCMElement.vsCMElementModule
                    n.Element = New CodeClassStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementFunction
                    n.Element = New CodeFunctionStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementVariable
                    n.Element = New CodeVariableStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementAttribute
                    n.Element = New CodeAttributeStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementOther
                    n.Element = New CodeAttributeArgumentStandIn(n)
                Case EnvDTE.vsCMElement.vsCMElementParameter
                    n.Element = New CodeParameterStandIn(n)
                Case Else
                    ' Properties, events, interfaces, structures, enums and delegates all get this
                    ' plain element. Casting one of them to CodeProperty, CodeInterface, CodeEnum
                    ' and the like therefore fails in this stub, whereas Visual Studio's elements
                    ' of those kinds implement those interfaces.
                    n.Element = New CodeElementStandIn(n)
            End Select
        End If
        Return n.Element
    End Function

    ''' <summary>The class node of an external .NET type (InfoLocation External).</summary>
    Public Function ExternalNode(t As Type, fullName As String) As CodeNode
        Return New CodeNode With {
            .Kind = If(t IsNot Nothing AndAlso t.IsInterface, EnvDTE.vsCMElement.vsCMElementInterface, EnvDTE.vsCMElement.vsCMElementClass),
            .Name = If(t IsNot Nothing, t.Name, fullName.Substring(fullName.LastIndexOf("."c) + 1)),
            .FullName = fullName, .ExternalType = t, .InfoLocation = EnvDTE.vsCMInfoLocation.vsCMInfoLocationExternal}
    End Function

End Module

''' <summary>What every element does with its node.</summary>
Public MustInherit Class CodeElementBase

    Public ReadOnly Node As CodeNode

    Protected Sub New(node As CodeNode)
        Me.Node = node
    End Sub

    Protected Function PointFor(part As EnvDTE.vsCMPart, start As Boolean) As EnvDTE.TextPoint
        Dim P As TextPointStandIn
        Select Case part
            Case EnvDTE.vsCMPart.vsCMPartWholeWithAttributes
                P = If(start, Node.AttrStart, Node.End)
            Case EnvDTE.vsCMPart.vsCMPartBody, EnvDTE.vsCMPart.vsCMPartBodyWithDelimiter
                P = If(start, Node.BodyStart, Node.BodyEnd)
            Case EnvDTE.vsCMPart.vsCMPartNavigate
                P = If(start, If(Node.BodyStart, Node.Start), Node.End)
            Case EnvDTE.vsCMPart.vsCMPartHeader, EnvDTE.vsCMPart.vsCMPartHeaderWithAttributes
                P = If(start, If(part = EnvDTE.vsCMPart.vsCMPartHeader, Node.Start, Node.AttrStart), Node.HeaderEnd)
            Case EnvDTE.vsCMPart.vsCMPartName
                P = If(start, Node.NameStart, Node.NameEnd)
            Case EnvDTE.vsCMPart.vsCMPartAttributes, EnvDTE.vsCMPart.vsCMPartAttributesWithDelimiter
                P = If(start, Node.AttrStart, Node.Start)
            Case Else
                P = If(start, Node.Start, Node.End)
        End Select
        If P Is Nothing Then
            If Node.InfoLocation <> EnvDTE.vsCMInfoLocation.vsCMInfoLocationProject Then Return Nothing
            Throw New COMException("The element has no such part", -2147467259)
        End If
        Return New TextPointStandIn(P.Buffer, P.Pos)
    End Function

    Protected Function ChildElements() As EnvDTE.CodeElements
        Dim L As New List(Of CodeNode)(Node.Attributes)
        L.AddRange(Node.Parameters)
        L.AddRange(Node.Members)
        Return New CodeElementsStandIn(L, Me)
    End Function

    Protected Function MemberElements() As EnvDTE.CodeElements
        Return New CodeElementsStandIn(Node.Members, Me)
    End Function

    Protected Function AttributeElements() As EnvDTE.CodeElements
        Return New CodeElementsStandIn(Node.Attributes, Me)
    End Function

    Protected Function ParameterElements() As EnvDTE.CodeElements
        Return New CodeElementsStandIn(Node.Parameters, Me)
    End Function

    Private Function ResolvedBases() As List(Of CodeNode)
        Dim L As New List(Of CodeNode)
        If Node.ExternalType IsNot Nothing Then Return L
        For Each B As String In Node.BaseNames
            Dim PT As CodeNode = Nothing
            Dim ET As Type = Nothing
            Dim Full As String = TypeNameResolver.Resolve(B, Node.Scope, PT, ET)
            L.Add(If(PT, ExternalNode(ET, Full)))
        Next
        ' A class without Inherits derives from System.Object in Visual Studio's code model.
        If L.Count = 0 AndAlso (Node.Kind = EnvDTE.vsCMElement.vsCMElementClass) AndAlso Not HasBasesInOtherParts() Then
            L.Add(ExternalNode(GetType(Object), "System.Object"))
        End If
        Return L
    End Function

    Private Function HasBasesInOtherParts() As Boolean
        Dim Parts As List(Of CodeNode) = AllParts()
        Return Parts.Exists(Function(p) p.BaseNames.Count > 0)
    End Function

    ''' <summary>The declarations of this class in the whole project (itself when the project is unknown).</summary>
    Private Function AllParts() As List(Of CodeNode)
        If Node.Parts IsNot Nothing Then Return Node.Parts
        If Node.Scope IsNot Nothing AndAlso Node.Scope.Model IsNot Nothing Then
            Dim M As CodeNode = Node.Scope.Model.FindType(Node.FullName)
            If M IsNot Nothing AndAlso M.Parts IsNot Nothing Then Return M.Parts
        End If
        Return New List(Of CodeNode) From {Node}
    End Function

    Protected Function BaseElements() As EnvDTE.CodeElements
        Dim L As New List(Of CodeNode)
        For Each P As CodeNode In AllParts()
            Dim E As CodeElementBase = CType(CObj(CodeElementFactory.Make(P)), CodeElementBase)
            For Each B As CodeNode In E.ResolvedBases()
                If Not L.Exists(Function(x) x.FullName = B.FullName) Then L.Add(B)
            Next
        Next
        If L.Count > 1 Then L.RemoveAll(Function(x) x.FullName = "System.Object")
        Return New CodeElementsStandIn(L, Me)
    End Function

    Protected Function PartElements() As EnvDTE.CodeElements
        Return New CodeElementsStandIn(AllParts(), Me)
    End Function

    ''' <summary>Whether the class is, or derives from or implements, the type of a full name.</summary>
    Protected Function DerivedFrom(fullName As String) As Boolean
        If Node.FullName = fullName Then Return True
        If Node.ExternalType IsNot Nothing Then
            Dim T As Type = Node.ExternalType
            While T IsNot Nothing
                If T.FullName = fullName Then Return True
                T = T.BaseType
            End While
            Return Node.ExternalType.GetInterfaces().Any(Function(i) i.FullName = fullName)
        End If
        For Each B As CodeElementBase In BaseElements()
            If B.DerivedFrom(fullName) Then Return True
        Next
        Return False
    End Function

    Protected Function TypeRef() As EnvDTE.CodeTypeRef
        If Node.TypeName Is Nothing Then Return Nothing
        Return New CodeTypeRefStandIn(Node)
    End Function

    ''' <summary>An attribute's full name is its resolved type (with the Attribute suffix); others keep theirs.</summary>
    Protected Function AttributeFullName() As String
        Dim PT As CodeNode = Nothing
        Dim ET As Type = Nothing
        Dim Name As String = Node.Name
        If Not Name.EndsWith("Attribute") Then
            Dim Full As String = TypeNameResolver.Resolve(Name & "Attribute", Node.Scope, PT, ET)
            If PT IsNot Nothing OrElse ET IsNot Nothing Then Return Full
        End If
        Return TypeNameResolver.Resolve(Name, Node.Scope, PT, ET)
    End Function

End Class

''' <summary>A namespace (Members: what it declares, merged over the project in CodeModel).</summary>
Public Class CodeNamespaceStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE.CodeNamespace
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE.CodeNamespace.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE.CodeNamespace.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE.CodeNamespace.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE.CodeNamespace.Collection
        Get
            ' Visual Studio returns the collection that holds the element. Here this getter throws
            ' in every element class, so code must reach siblings through the parent's Members or
            ' Children instead.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE.CodeNamespace.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            ' In Visual Studio, assigning Name renames the declaration in the source text. The
            ' same setter throws in every element class of this stub.
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE.CodeNamespace.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE.CodeNamespace.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE.CodeNamespace.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE.CodeNamespace.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE.CodeNamespace.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE.CodeNamespace.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE.CodeNamespace.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE.CodeNamespace.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE.CodeNamespace.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE.CodeNamespace.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE.CodeNamespace.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE.CodeNamespace.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddNamespace(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeNamespace Implements EnvDTE.CodeNamespace.AddNamespace
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeClass Implements EnvDTE.CodeNamespace.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddInterface(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeInterface Implements EnvDTE.CodeNamespace.AddInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeStruct Implements EnvDTE.CodeNamespace.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeEnum Implements EnvDTE.CodeNamespace.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeDelegate Implements EnvDTE.CodeNamespace.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(ByVal [Element] As Object) Implements EnvDTE.CodeNamespace.Remove
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property Parent As Object Implements EnvDTE.CodeNamespace.Parent
        Get
            Return Node.ParentElement
        End Get
    End Property
    Public ReadOnly Property Members As EnvDTE.CodeElements Implements EnvDTE.CodeNamespace.Members
        Get
            Return MemberElements()
        End Get
    End Property
    Public Property DocComment As String Implements EnvDTE.CodeNamespace.DocComment
        Get
            ' Visual Studio returns the element's documentation comment as XML. Here DocComment
            ' and Comment throw on both get and set, in every element class that has them.
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements EnvDTE.CodeNamespace.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

''' <summary>A class or module (Bases resolved, IsDerivedFrom, Parts over the project).</summary>
Public Class CodeClassStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeClass2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeClass2.GetStartPoint, EnvDTE.CodeClass.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeClass2.GetEndPoint, EnvDTE.CodeClass.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeClass2.DTE, EnvDTE.CodeClass.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeClass2.Collection, EnvDTE.CodeClass.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeClass2.Name, EnvDTE.CodeClass.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeClass2.FullName, EnvDTE.CodeClass.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeClass2.ProjectItem, EnvDTE.CodeClass.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeClass2.Kind, EnvDTE.CodeClass.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeClass2.IsCodeType, EnvDTE.CodeClass.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeClass2.InfoLocation, EnvDTE.CodeClass.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeClass2.Children, EnvDTE.CodeClass.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeClass2.Language, EnvDTE.CodeClass.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeClass2.StartPoint, EnvDTE.CodeClass.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeClass2.EndPoint, EnvDTE.CodeClass.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeClass2.ExtenderNames, EnvDTE.CodeClass.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeClass2.Extender, EnvDTE.CodeClass.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeClass2.ExtenderCATID, EnvDTE.CodeClass.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddBase(ByVal [Base] As Object, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeElement Implements EnvDTE80.CodeClass2.AddBase, EnvDTE.CodeClass.AddBase
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE80.CodeClass2.AddAttribute, EnvDTE.CodeClass.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveBase(ByVal [Element] As Object) Implements EnvDTE80.CodeClass2.RemoveBase, EnvDTE.CodeClass.RemoveBase
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveMember(ByVal [Element] As Object) Implements EnvDTE80.CodeClass2.RemoveMember, EnvDTE.CodeClass.RemoveMember
        Throw New NotImplementedException()
    End Sub
    Public Function AddImplementedInterface(ByVal [Base] As Object, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeInterface Implements EnvDTE80.CodeClass2.AddImplementedInterface, EnvDTE.CodeClass.AddImplementedInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal [Kind] As EnvDTE.vsCMFunction, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault, Optional ByVal [Location] As Object = Nothing) As EnvDTE.CodeFunction Implements EnvDTE80.CodeClass2.AddFunction, EnvDTE.CodeClass.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault, Optional ByVal [Location] As Object = Nothing) As EnvDTE.CodeVariable Implements EnvDTE80.CodeClass2.AddVariable, EnvDTE.CodeClass.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddProperty(ByVal [GetterName] As String, ByVal [PutterName] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault, Optional ByVal [Location] As Object = Nothing) As EnvDTE.CodeProperty Implements EnvDTE80.CodeClass2.AddProperty, EnvDTE.CodeClass.AddProperty
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeClass Implements EnvDTE80.CodeClass2.AddClass, EnvDTE.CodeClass.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeStruct Implements EnvDTE80.CodeClass2.AddStruct, EnvDTE.CodeClass.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeEnum Implements EnvDTE80.CodeClass2.AddEnum, EnvDTE.CodeClass.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeDelegate Implements EnvDTE80.CodeClass2.AddDelegate, EnvDTE.CodeClass.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveInterface(ByVal [Element] As Object) Implements EnvDTE80.CodeClass2.RemoveInterface, EnvDTE.CodeClass.RemoveInterface
        Throw New NotImplementedException()
    End Sub
    Public Function AddEvent(ByVal [Name] As String, ByVal [FullDelegateName] As String, Optional ByVal [CreatePropertyStyleEvent] As Boolean = False, Optional ByVal [Location] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE80.CodeEvent Implements EnvDTE80.CodeClass2.AddEvent
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Parent As Object Implements EnvDTE80.CodeClass2.Parent, EnvDTE.CodeClass.Parent
        Get
            Return Node.ParentElement
        End Get
    End Property
    Public ReadOnly Property [Namespace] As EnvDTE.CodeNamespace Implements EnvDTE80.CodeClass2.Namespace, EnvDTE.CodeClass.Namespace
        Get
            ' Visual Studio returns the CodeNamespace that contains the class. Here it throws, and
            ' only Parent (the node's parent element) leads upward.
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Bases As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.Bases, EnvDTE.CodeClass.Bases
        Get
            Return BaseElements()
        End Get
    End Property
    Public ReadOnly Property Members As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.Members, EnvDTE.CodeClass.Members
        Get
            Return MemberElements()
        End Get
    End Property
    Public Property Access As EnvDTE.vsCMAccess Implements EnvDTE80.CodeClass2.Access, EnvDTE.CodeClass.Access
        Get
            Return Node.Access
        End Get
        Set(value As EnvDTE.vsCMAccess)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.Attributes, EnvDTE.CodeClass.Attributes
        Get
            Return AttributeElements()
        End Get
    End Property
    Public Property DocComment As String Implements EnvDTE80.CodeClass2.DocComment, EnvDTE.CodeClass.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements EnvDTE80.CodeClass2.Comment, EnvDTE.CodeClass.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsDerivedFrom(ByVal [FullName] As String) As Boolean Implements EnvDTE80.CodeClass2.IsDerivedFrom, EnvDTE.CodeClass.IsDerivedFrom
        Get
            Return DerivedFrom(FullName)
        End Get
    End Property
    Public ReadOnly Property DerivedTypes As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.DerivedTypes, EnvDTE.CodeClass.DerivedTypes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ImplementedInterfaces As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.ImplementedInterfaces, EnvDTE.CodeClass.ImplementedInterfaces
        Get
            ' Visual Studio lists the implemented interfaces separately from Bases. Here this
            ' throws, and only Bases is answered, through the resolved base names.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsAbstract As Boolean Implements EnvDTE80.CodeClass2.IsAbstract, EnvDTE.CodeClass.IsAbstract
        Get
            ' Visual Studio reports whether the class is declared abstract (MustInherit). Here
            ' reading or setting it throws.
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property ClassKind As EnvDTE80.vsCMClassKind Implements EnvDTE80.CodeClass2.ClassKind
        Get
            ' Visual Studio reports whether this is the main or a partial declaration. Here it
            ' throws.
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMClassKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property PartialClasses As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.PartialClasses
        Get
            ' Visual Studio returns the partial declarations here as well. In this stub only Parts
            ' answers with them, and PartialClasses throws.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DataTypeKind As EnvDTE80.vsCMDataTypeKind Implements EnvDTE80.CodeClass2.DataTypeKind
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMDataTypeKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Parts As EnvDTE.CodeElements Implements EnvDTE80.CodeClass2.Parts
        Get
            Return PartElements()
        End Get
    End Property
    Public Property InheritanceKind As EnvDTE80.vsCMInheritanceKind Implements EnvDTE80.CodeClass2.InheritanceKind
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMInheritanceKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsGeneric As Boolean Implements EnvDTE80.CodeClass2.IsGeneric
        Get
            ' Visual Studio reports whether the class is generic. Here it throws, as IsGeneric
            ' does on functions and variables.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsShared As Boolean Implements EnvDTE80.CodeClass2.IsShared
        Get
            Return Node.IsShared
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property
End Class

Public Class CodeFunctionStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeFunction2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeFunction2.GetStartPoint, EnvDTE.CodeFunction.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeFunction2.GetEndPoint, EnvDTE.CodeFunction.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeFunction2.DTE, EnvDTE.CodeFunction.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeFunction2.Collection, EnvDTE.CodeFunction.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeFunction2.Name, EnvDTE.CodeFunction.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeFunction2.FullName, EnvDTE.CodeFunction.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeFunction2.ProjectItem, EnvDTE.CodeFunction.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeFunction2.Kind, EnvDTE.CodeFunction.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeFunction2.IsCodeType, EnvDTE.CodeFunction.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeFunction2.InfoLocation, EnvDTE.CodeFunction.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeFunction2.Children, EnvDTE.CodeFunction.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeFunction2.Language, EnvDTE.CodeFunction.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeFunction2.StartPoint, EnvDTE.CodeFunction.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeFunction2.EndPoint, EnvDTE.CodeFunction.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeFunction2.ExtenderNames, EnvDTE.CodeFunction.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeFunction2.Extender, EnvDTE.CodeFunction.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeFunction2.ExtenderCATID, EnvDTE.CodeFunction.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddParameter(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeParameter Implements EnvDTE80.CodeFunction2.AddParameter, EnvDTE.CodeFunction.AddParameter
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE80.CodeFunction2.AddAttribute, EnvDTE.CodeFunction.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveParameter(ByVal [Element] As Object) Implements EnvDTE80.CodeFunction2.RemoveParameter, EnvDTE.CodeFunction.RemoveParameter
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property Parent As Object Implements EnvDTE80.CodeFunction2.Parent, EnvDTE.CodeFunction.Parent
        Get
            Return Node.ParentElement
        End Get
    End Property
    Public ReadOnly Property FunctionKind As EnvDTE.vsCMFunction Implements EnvDTE80.CodeFunction2.FunctionKind, EnvDTE.CodeFunction.FunctionKind
        Get
            ' Visual Studio reports whether the function is a constructor, Sub, Function, property
            ' accessor and so on. Here it throws, so a caller cannot tell these apart through this
            ' property.
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Prototype(Optional ByVal [Flags] As Integer = 0) As String Implements EnvDTE80.CodeFunction2.Prototype, EnvDTE.CodeFunction.Prototype
        Get
            ' Visual Studio builds the signature text according to the flags. Here it throws for
            ' functions and variables alike.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Type As EnvDTE.CodeTypeRef Implements EnvDTE80.CodeFunction2.Type, EnvDTE.CodeFunction.Type
        Get
            Return TypeRef()
        End Get
        Set(value As EnvDTE.CodeTypeRef)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property Parameters As EnvDTE.CodeElements Implements EnvDTE80.CodeFunction2.Parameters, EnvDTE.CodeFunction.Parameters
        Get
            Return ParameterElements()
        End Get
    End Property
    Public Property Access As EnvDTE.vsCMAccess Implements EnvDTE80.CodeFunction2.Access, EnvDTE.CodeFunction.Access
        Get
            Return Node.Access
        End Get
        Set(value As EnvDTE.vsCMAccess)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property IsOverloaded As Boolean Implements EnvDTE80.CodeFunction2.IsOverloaded, EnvDTE.CodeFunction.IsOverloaded
        Get
            ' Visual Studio reports whether other overloads of the same name exist, and Overloads
            ' lists them. Both throw here.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsShared As Boolean Implements EnvDTE80.CodeFunction2.IsShared, EnvDTE.CodeFunction.IsShared
        Get
            Return Node.IsShared
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property MustImplement As Boolean Implements EnvDTE80.CodeFunction2.MustImplement, EnvDTE.CodeFunction.MustImplement
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Overloads] As EnvDTE.CodeElements Implements EnvDTE80.CodeFunction2.Overloads, EnvDTE.CodeFunction.Overloads
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Attributes As EnvDTE.CodeElements Implements EnvDTE80.CodeFunction2.Attributes, EnvDTE.CodeFunction.Attributes
        Get
            Return AttributeElements()
        End Get
    End Property
    Public Property DocComment As String Implements EnvDTE80.CodeFunction2.DocComment, EnvDTE.CodeFunction.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements EnvDTE80.CodeFunction2.Comment, EnvDTE.CodeFunction.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property CanOverride As Boolean Implements EnvDTE80.CodeFunction2.CanOverride, EnvDTE.CodeFunction.CanOverride
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property OverrideKind As EnvDTE80.vsCMOverrideKind Implements EnvDTE80.CodeFunction2.OverrideKind
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMOverrideKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsGeneric As Boolean Implements EnvDTE80.CodeFunction2.IsGeneric
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class CodeVariableStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeVariable2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeVariable2.GetStartPoint, EnvDTE.CodeVariable.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeVariable2.GetEndPoint, EnvDTE.CodeVariable.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeVariable2.DTE, EnvDTE.CodeVariable.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeVariable2.Collection, EnvDTE.CodeVariable.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeVariable2.Name, EnvDTE.CodeVariable.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeVariable2.FullName, EnvDTE.CodeVariable.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeVariable2.ProjectItem, EnvDTE.CodeVariable.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeVariable2.Kind, EnvDTE.CodeVariable.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeVariable2.IsCodeType, EnvDTE.CodeVariable.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeVariable2.InfoLocation, EnvDTE.CodeVariable.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeVariable2.Children, EnvDTE.CodeVariable.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeVariable2.Language, EnvDTE.CodeVariable.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeVariable2.StartPoint, EnvDTE.CodeVariable.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeVariable2.EndPoint, EnvDTE.CodeVariable.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeVariable2.ExtenderNames, EnvDTE.CodeVariable.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeVariable2.Extender, EnvDTE.CodeVariable.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeVariable2.ExtenderCATID, EnvDTE.CodeVariable.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE80.CodeVariable2.AddAttribute, EnvDTE.CodeVariable.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Parent As Object Implements EnvDTE80.CodeVariable2.Parent, EnvDTE.CodeVariable.Parent
        Get
            Return Node.ParentElement
        End Get
    End Property
    Public Property InitExpression As Object Implements EnvDTE80.CodeVariable2.InitExpression, EnvDTE.CodeVariable.InitExpression
        Get
            ' Visual Studio returns the initializer expression of the variable and rewrites it on
            ' set. Here both throw.
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Prototype(Optional ByVal [Flags] As Integer = 0) As String Implements EnvDTE80.CodeVariable2.Prototype, EnvDTE.CodeVariable.Prototype
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Type As EnvDTE.CodeTypeRef Implements EnvDTE80.CodeVariable2.Type, EnvDTE.CodeVariable.Type
        Get
            Return TypeRef()
        End Get
        Set(value As EnvDTE.CodeTypeRef)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property Access As EnvDTE.vsCMAccess Implements EnvDTE80.CodeVariable2.Access, EnvDTE.CodeVariable.Access
        Get
            Return Node.Access
        End Get
        Set(value As EnvDTE.vsCMAccess)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property IsConstant As Boolean Implements EnvDTE80.CodeVariable2.IsConstant, EnvDTE.CodeVariable.IsConstant
        Get
            ' Visual Studio reports whether the variable is a constant, and ConstKind says which
            ' kind. Both throw here.
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As EnvDTE.CodeElements Implements EnvDTE80.CodeVariable2.Attributes, EnvDTE.CodeVariable.Attributes
        Get
            Return AttributeElements()
        End Get
    End Property
    Public Property DocComment As String Implements EnvDTE80.CodeVariable2.DocComment, EnvDTE.CodeVariable.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements EnvDTE80.CodeVariable2.Comment, EnvDTE.CodeVariable.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property IsShared As Boolean Implements EnvDTE80.CodeVariable2.IsShared, EnvDTE.CodeVariable.IsShared
        Get
            Return Node.IsShared
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property ConstKind As EnvDTE80.vsCMConstKind Implements EnvDTE80.CodeVariable2.ConstKind
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMConstKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsGeneric As Boolean Implements EnvDTE80.CodeVariable2.IsGeneric
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class CodeAttributeStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeAttribute2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeAttribute2.FullName, EnvDTE.CodeAttribute.FullName
        Get
            Return AttributeFullName()
        End Get
    End Property

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeAttribute2.GetStartPoint, EnvDTE.CodeAttribute.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeAttribute2.GetEndPoint, EnvDTE.CodeAttribute.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeAttribute2.DTE, EnvDTE.CodeAttribute.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeAttribute2.Collection, EnvDTE.CodeAttribute.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeAttribute2.Name, EnvDTE.CodeAttribute.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeAttribute2.ProjectItem, EnvDTE.CodeAttribute.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeAttribute2.Kind, EnvDTE.CodeAttribute.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeAttribute2.IsCodeType, EnvDTE.CodeAttribute.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeAttribute2.InfoLocation, EnvDTE.CodeAttribute.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeAttribute2.Children, EnvDTE.CodeAttribute.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeAttribute2.Language, EnvDTE.CodeAttribute.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeAttribute2.StartPoint, EnvDTE.CodeAttribute.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeAttribute2.EndPoint, EnvDTE.CodeAttribute.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeAttribute2.ExtenderNames, EnvDTE.CodeAttribute.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeAttribute2.Extender, EnvDTE.CodeAttribute.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeAttribute2.ExtenderCATID, EnvDTE.CodeAttribute.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub Delete() Implements EnvDTE80.CodeAttribute2.Delete, EnvDTE.CodeAttribute.Delete
        Throw New NotImplementedException()
    End Sub
    Public Function AddArgument(ByVal [Value] As String, Optional ByVal [Name] As Object = Nothing, Optional ByVal [Position] As Object = Nothing) As EnvDTE80.CodeAttributeArgument Implements EnvDTE80.CodeAttribute2.AddArgument
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Parent As Object Implements EnvDTE80.CodeAttribute2.Parent, EnvDTE.CodeAttribute.Parent
        Get
            Return Node.ParentElement
        End Get
    End Property
    Public Property Value As String Implements EnvDTE80.CodeAttribute2.Value, EnvDTE.CodeAttribute.Value
        Get
            Return Node.Value
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property Target As String Implements EnvDTE80.CodeAttribute2.Target
        Get
            ' Visual Studio returns the attribute's target, for example an assembly target. Here
            ' it throws.
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Arguments As EnvDTE.CodeElements Implements EnvDTE80.CodeAttribute2.Arguments
        Get
            Return ChildElements()
        End Get
    End Property
End Class

''' <summary>An argument of an attribute: Name (empty when positional) and Value (its expression).</summary>
Public Class CodeAttributeArgumentStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeAttributeArgument
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeAttributeArgument.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeAttributeArgument.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeAttributeArgument.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeAttributeArgument.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeAttributeArgument.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeAttributeArgument.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeAttributeArgument.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeAttributeArgument.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeAttributeArgument.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeAttributeArgument.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeAttributeArgument.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeAttributeArgument.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeAttributeArgument.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeAttributeArgument.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeAttributeArgument.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeAttributeArgument.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeAttributeArgument.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub Delete() Implements EnvDTE80.CodeAttributeArgument.Delete
        Throw New NotImplementedException()
    End Sub
    Public Property Value As String Implements EnvDTE80.CodeAttributeArgument.Value
        Get
            Return Node.Value
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
End Class

Public Class CodeParameterStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeParameter2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeParameter2.GetStartPoint, EnvDTE.CodeParameter.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeParameter2.GetEndPoint, EnvDTE.CodeParameter.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeParameter2.DTE, EnvDTE.CodeParameter.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeParameter2.Collection, EnvDTE.CodeParameter.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeParameter2.Name, EnvDTE.CodeParameter.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeParameter2.FullName, EnvDTE.CodeParameter.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeParameter2.ProjectItem, EnvDTE.CodeParameter.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeParameter2.Kind, EnvDTE.CodeParameter.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeParameter2.IsCodeType, EnvDTE.CodeParameter.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeParameter2.InfoLocation, EnvDTE.CodeParameter.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeParameter2.Children, EnvDTE.CodeParameter.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeParameter2.Language, EnvDTE.CodeParameter.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeParameter2.StartPoint, EnvDTE.CodeParameter.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeParameter2.EndPoint, EnvDTE.CodeParameter.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeParameter2.ExtenderNames, EnvDTE.CodeParameter.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeParameter2.Extender, EnvDTE.CodeParameter.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeParameter2.ExtenderCATID, EnvDTE.CodeParameter.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE80.CodeParameter2.AddAttribute, EnvDTE.CodeParameter.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Parent As EnvDTE.CodeElement Implements EnvDTE80.CodeParameter2.Parent, EnvDTE.CodeParameter.Parent
        Get
            Return CType(Node.ParentElement, EnvDTE.CodeElement)
        End Get
    End Property
    Public Property Type As EnvDTE.CodeTypeRef Implements EnvDTE80.CodeParameter2.Type, EnvDTE.CodeParameter.Type
        Get
            Return TypeRef()
        End Get
        Set(value As EnvDTE.CodeTypeRef)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As EnvDTE.CodeElements Implements EnvDTE80.CodeParameter2.Attributes, EnvDTE.CodeParameter.Attributes
        Get
            Return AttributeElements()
        End Get
    End Property
    Public Property DocComment As String Implements EnvDTE80.CodeParameter2.DocComment, EnvDTE.CodeParameter.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property ParameterKind As EnvDTE80.vsCMParameterKind Implements EnvDTE80.CodeParameter2.ParameterKind
        Get
            ' Visual Studio reports whether the parameter is ByRef, Optional, ParamArray and so
            ' on. Here it throws, as DefaultValue does.
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE80.vsCMParameterKind)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property DefaultValue As String Implements EnvDTE80.CodeParameter2.DefaultValue
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

''' <summary>Any other element (property, event, interface, structure, enum, delegate, import).</summary>
Public Class CodeElementStandIn
    Inherits CodeElementBase
    Implements EnvDTE.CodeElement, EnvDTE80.CodeElement2
    ' (code element)
    Public Sub New(n As CodeNode)
        MyBase.New(n)
    End Sub

    ' Members the package does not call:
    Public Function GetStartPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetStartPoint, EnvDTE80.CodeElement2.GetStartPoint
        Return PointFor(Part, True)
    End Function
    Public Function GetEndPoint(Optional ByVal [Part] As EnvDTE.vsCMPart = EnvDTE.vsCMPart.vsCMPartWholeWithAttributes) As EnvDTE.TextPoint Implements EnvDTE.CodeElement.GetEndPoint, EnvDTE80.CodeElement2.GetEndPoint
        Return PointFor(Part, False)
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElement.DTE, EnvDTE80.CodeElement2.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Collection, EnvDTE80.CodeElement2.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Name As String Implements EnvDTE.CodeElement.Name, EnvDTE80.CodeElement2.Name
        Get
            Return Node.Name
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.CodeElement.FullName, EnvDTE80.CodeElement2.FullName
        Get
            Return Node.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.CodeElement.ProjectItem, EnvDTE80.CodeElement2.ProjectItem
        Get
            Return Node.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Kind As EnvDTE.vsCMElement Implements EnvDTE.CodeElement.Kind, EnvDTE80.CodeElement2.Kind
        Get
            Return Node.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements EnvDTE.CodeElement.IsCodeType, EnvDTE80.CodeElement2.IsCodeType
        Get
            Return Node.IsType
        End Get
    End Property
    Public ReadOnly Property InfoLocation As EnvDTE.vsCMInfoLocation Implements EnvDTE.CodeElement.InfoLocation, EnvDTE80.CodeElement2.InfoLocation
        Get
            Return Node.InfoLocation
        End Get
    End Property
    Public ReadOnly Property Children As EnvDTE.CodeElements Implements EnvDTE.CodeElement.Children, EnvDTE80.CodeElement2.Children
        Get
            Return ChildElements()
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeElement.Language, EnvDTE80.CodeElement2.Language
        Get
            Return Node.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.StartPoint, EnvDTE80.CodeElement2.StartPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, True)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.CodeElement.EndPoint, EnvDTE80.CodeElement2.EndPoint
        Get
            Return PointFor(EnvDTE.vsCMPart.vsCMPartWhole, False)
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.CodeElement.ExtenderNames, EnvDTE80.CodeElement2.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.CodeElement.Extender, EnvDTE80.CodeElement2.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.CodeElement.ExtenderCATID, EnvDTE80.CodeElement2.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub RenameSymbol(ByVal [NewName] As String) Implements EnvDTE80.CodeElement2.RenameSymbol
        ' Visual Studio renames the symbol together with its references. Here it throws, and
        ' ElementID throws as well.
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property ElementID As String Implements EnvDTE80.CodeElement2.ElementID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>The type of a variable, function or parameter, resolved to its full name.</summary>
Public Class CodeTypeRefStandIn
    Implements EnvDTE.CodeTypeRef

    Private ReadOnly Node As CodeNode

    Public Sub New(node As CodeNode)
        Me.Node = node
    End Sub

    Public ReadOnly Property AsFullName As String Implements EnvDTE.CodeTypeRef.AsFullName
        Get
            Return TypeNameResolver.Resolve(Node.TypeName, Node.Scope, Nothing, Nothing)
        End Get
    End Property
    Public ReadOnly Property AsString As String Implements EnvDTE.CodeTypeRef.AsString
        Get
            Return Node.TypeName
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeTypeRef.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Parent As Object Implements EnvDTE.CodeTypeRef.Parent
        Get
            Return CodeElementFactory.Make(Node)
        End Get
    End Property

    ' Members the package does not call:
    Public Function CreateArrayType(Optional ByVal [Rank] As Integer = 1) As EnvDTE.CodeTypeRef Implements EnvDTE.CodeTypeRef.CreateArrayType
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property TypeKind As EnvDTE.vsCMTypeRef Implements EnvDTE.CodeTypeRef.TypeKind
        Get
            ' Visual Studio reports the basic type kind (for example a class, array or intrinsic
            ' type). Here it throws; only AsString and AsFullName are answered.
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property CodeType As EnvDTE.CodeType Implements EnvDTE.CodeTypeRef.CodeType
        Get
            ' Visual Studio returns the CodeType that the reference names. Here get and set throw,
            ' so a type must be looked up through its full name instead.
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.CodeType)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property ElementType As EnvDTE.CodeTypeRef Implements EnvDTE.CodeTypeRef.ElementType
        Get
            ' Visual Studio gives the element type of an array reference, and Rank gives its rank.
            ' Both throw here.
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.CodeTypeRef)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Rank As Integer Implements EnvDTE.CodeTypeRef.Rank
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

''' <summary>A list of elements: 1-based Item by index or name, Count, For Each.</summary>
Public Class CodeElementsStandIn
    Implements EnvDTE.CodeElements

    Private ReadOnly Nodes As List(Of CodeNode)
    Private ReadOnly mParent As Object

    Public Sub New(nodes As List(Of CodeNode), parent As Object)
        Me.Nodes = nodes
        mParent = parent
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements EnvDTE.CodeElements.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return Nodes.Select(Function(n) CodeElementFactory.Make(n)).ToList().GetEnumerator()
    End Function
    Public Function Item(ByVal [index] As Object) As EnvDTE.CodeElement Implements EnvDTE.CodeElements.Item
        If TypeOf index Is String Then
            Dim N As CodeNode = Nodes.Find(Function(x) x.Name = CStr(index))
            If N Is Nothing Then Throw New ArgumentException("No element named " & CStr(index))
            Return CodeElementFactory.Make(N)
        End If
        Return CodeElementFactory.Make(Nodes(CInt(index) - 1))
    End Function
    Public ReadOnly Property Count As Integer Implements EnvDTE.CodeElements.Count
        Get
            Return Nodes.Count
        End Get
    End Property
    Public ReadOnly Property Parent As Object Implements EnvDTE.CodeElements.Parent
        Get
            Return mParent
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeElements.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property

    ' Members the package does not call:
    Public Sub Reserved1(ByVal [Element] As Object) Implements EnvDTE.CodeElements.Reserved1
        Throw New NotImplementedException()
    End Sub
    Public Function CreateUniqueID(ByVal [Prefix] As String, ByRef [NewName] As String) As Boolean Implements EnvDTE.CodeElements.CreateUniqueID
        ' Visual Studio proposes a name that is unused in this collection. Here it throws.
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>The code model of one .vb or .cs file, read again when its text changed.</summary>
Public Class FileCodeModelStandIn
    Implements EnvDTE.FileCodeModel, EnvDTE80.FileCodeModel2

    Private Shared ReadOnly Models As New Dictionary(Of String, FileCodeModelStandIn)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Buffer As TextBuffer
    Public ReadOnly Pit As EnvDTE.ProjectItem
    Private ReadOnly mLanguage As String
    Private mNodes As List(Of CodeNode)
    Private mVersion As Integer = -1

    Private Sub New(buffer As TextBuffer, pit As EnvDTE.ProjectItem, language As String)
        Me.Buffer = buffer
        Me.Pit = pit
        mLanguage = language
    End Sub

    ''' <summary>The language GUID of a source file by its extension, or Nothing.</summary>
    Public Shared Function LanguageOf(path As String) As String
        Select Case IO.Path.GetExtension(path).ToLowerInvariant()
            Case ".vb" : Return EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB
            Case ".cs" : Return EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp
        End Select
        Return Nothing
    End Function

    ''' <summary>The code model of a project item's file (ProjectItem.FileCodeModel); Nothing for files that are no VB/C# source.</summary>
    Public Shared Function ForItem(pit As EnvDTE.ProjectItem, path As String) As FileCodeModelStandIn
        Dim Lang As String = LanguageOf(path)
        If Lang Is Nothing Then Return Nothing
        Dim Full As String = IO.Path.GetFullPath(path)
        Dim M As FileCodeModelStandIn = Nothing
        SyncLock Models
            If Not Models.TryGetValue(Full, M) Then
                Dim B As TextBuffer = TextBuffer.ForFile(Full)
                If B.ProjectItem Is Nothing Then B.ProjectItem = pit
                M = New FileCodeModelStandIn(B, pit, Lang)
                Models.Add(Full, M)
            End If
        End SyncLock
        Return M
    End Function

    Private Function Project() As EnvDTE.Project
        Try
            Return If(Pit Is Nothing, Nothing, Pit.ContainingProject)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>The top-level nodes, read again when the text changed.</summary>
    Public Function Nodes() As List(Of CodeNode)
        Dim Current As TextBuffer = TextBuffer.ForFile(Buffer.FullName) ' reloads a file changed on disk
        If mNodes Is Nothing OrElse mVersion <> Current.Version Then
            mVersion = Current.Version
            mNodes = New CodeModelBuilder(Buffer, Pit, mLanguage, ProjectCodeModelStandIn.ForProject(Project())).Build()
        End If
        Return mNodes
    End Function

    Public ReadOnly Property CodeElements As EnvDTE.CodeElements Implements EnvDTE.FileCodeModel.CodeElements, EnvDTE80.FileCodeModel2.CodeElements
        Get
            Return New CodeElementsStandIn(Nodes(), Me)
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.FileCodeModel.Language, EnvDTE80.FileCodeModel2.Language
        Get
            Return mLanguage
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.ProjectItem Implements EnvDTE.FileCodeModel.Parent, EnvDTE80.FileCodeModel2.Parent
        Get
            Return Pit
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.FileCodeModel.DTE, EnvDTE80.FileCodeModel2.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    ''' <summary>The innermost element of a kind that holds the point; throws when there is none.</summary>
    Public Function CodeElementFromPoint(ByVal [Point] As EnvDTE.TextPoint, ByVal [Scope] As EnvDTE.vsCMElement) As EnvDTE.CodeElement Implements EnvDTE.FileCodeModel.CodeElementFromPoint, EnvDTE80.FileCodeModel2.CodeElementFromPoint
        Dim Pos As Integer = Buffer.OffsetOf(Point.Line, Point.LineCharOffset)
        Dim Found As CodeNode = Nothing
        Dim Search As Action(Of List(Of CodeNode)) = Nothing
        Search = Sub(list As List(Of CodeNode))
                     For Each N As CodeNode In list
                         If N.AttrStart IsNot Nothing AndAlso N.AttrStart.Pos <= Pos AndAlso Pos <= N.End.Pos Then
                             If N.Kind = Scope Then Found = N
                             Search(N.Members)
                             Search(N.Parameters)
                         End If
                     Next
                 End Sub
        Search(Nodes())
        If Found Is Nothing Then Throw New COMException("No code element of that kind at the point", -2147467259)
        Return CodeElementFactory.Make(Found)
    End Function
    Public ReadOnly Property ParseStatus As EnvDTE80.vsCMParseStatus Implements EnvDTE80.FileCodeModel2.ParseStatus
        Get
            ' Fixed value: Visual Studio reports an error status when the file does not parse.
            ' This stub always reports a complete parse, whatever the text holds.
            Return EnvDTE80.vsCMParseStatus.vsCMParseStatusComplete
        End Get
    End Property
    ''' <summary>
    ''' Empty body: Visual Studio brings the model up to date with the current text here. This stub
    ''' needs no such step, because Nodes compares the buffer version on every read and parses again
    ''' when it changed.
    ''' </summary>
    Public Sub Synchronize() Implements EnvDTE80.FileCodeModel2.Synchronize
    End Sub

    ' Members the package does not call:
    Public Function AddNamespace(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeNamespace Implements EnvDTE.FileCodeModel.AddNamespace, EnvDTE80.FileCodeModel2.AddNamespace
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeClass Implements EnvDTE.FileCodeModel.AddClass, EnvDTE80.FileCodeModel2.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddInterface(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeInterface Implements EnvDTE.FileCodeModel.AddInterface, EnvDTE80.FileCodeModel2.AddInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal [Kind] As EnvDTE.vsCMFunction, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeFunction Implements EnvDTE.FileCodeModel.AddFunction, EnvDTE80.FileCodeModel2.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeVariable Implements EnvDTE.FileCodeModel.AddVariable, EnvDTE80.FileCodeModel2.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE.FileCodeModel.AddAttribute, EnvDTE80.FileCodeModel2.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeStruct Implements EnvDTE.FileCodeModel.AddStruct, EnvDTE80.FileCodeModel2.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeEnum Implements EnvDTE.FileCodeModel.AddEnum, EnvDTE80.FileCodeModel2.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeDelegate Implements EnvDTE.FileCodeModel.AddDelegate, EnvDTE80.FileCodeModel2.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(ByVal [Element] As Object) Implements EnvDTE.FileCodeModel.Remove, EnvDTE80.FileCodeModel2.Remove
        Throw New NotImplementedException()
    End Sub
    Public Function AddImport(ByVal [Name] As String, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Alias] As String = "") As EnvDTE80.CodeImport Implements EnvDTE80.FileCodeModel2.AddImport
        Throw New NotImplementedException()
    End Function
    Public Sub BeginBatch() Implements EnvDTE80.FileCodeModel2.BeginBatch
        ' Visual Studio lets edits be grouped between BeginBatch and EndBatch, and IsBatchOpen
        ' tells whether a batch is open. All three throw here.
        Throw New NotImplementedException()
    End Sub
    Public Sub EndBatch() Implements EnvDTE80.FileCodeModel2.EndBatch
        Throw New NotImplementedException()
    End Sub
    Public Function ElementFromID(ByVal [ID] As String) As EnvDTE.CodeElement Implements EnvDTE80.FileCodeModel2.ElementFromID
        ' Visual Studio finds an element by the ID that ElementID gives. Here it throws, as
        ' ElementID does.
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property IsBatchOpen As Boolean Implements EnvDTE80.FileCodeModel2.IsBatchOpen
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>
''' The code model of a project (Project.CodeModel): the elements of all its VB/C# files, with
''' namespaces and partial classes merged.
''' </summary>
Public Class ProjectCodeModelStandIn
    Implements EnvDTE.CodeModel

    Private Shared ReadOnly Models As New Dictionary(Of String, ProjectCodeModelStandIn)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Project As EnvDTE.Project
    Private mMerged As List(Of CodeNode)
    Private mTypes As Dictionary(Of String, CodeNode)
    Private mStamp As String
    Private mImports As List(Of String)
    Private mRootNamespace As String
    Private mBuilding As Boolean

    Private Sub New(project As EnvDTE.Project)
        Me.Project = project
    End Sub

    ''' <summary>The code model of a project (one per project file); Nothing for Nothing.</summary>
    Public Shared Function ForProject(project As EnvDTE.Project) As ProjectCodeModelStandIn
        If project Is Nothing Then Return Nothing
        Dim Key As String
        Try
            Key = project.FullName
        Catch ex As Exception
            Return Nothing
        End Try
        If String.IsNullOrEmpty(Key) Then Return Nothing
        Dim M As ProjectCodeModelStandIn = Nothing
        SyncLock Models
            If Not Models.TryGetValue(Key, M) Then
                M = New ProjectCodeModelStandIn(project)
                Models.Add(Key, M)
            End If
        End SyncLock
        Return M
    End Function

    ''' <summary>The project's RootNamespace (prefix of VB full names).</summary>
    Public ReadOnly Property RootNamespace As String
        Get
            If mRootNamespace Is Nothing Then
                Try
                    mRootNamespace = CStr(Project.Properties.Item("RootNamespace").Value)
                Catch ex As Exception
                    mRootNamespace = ""
                End Try
            End If
            Return mRootNamespace
        End Get
    End Property

    ''' <summary>The project-wide imports of a VB project (its Import items, or the SDK's defaults).</summary>
    Public ReadOnly Property ProjectImports As List(Of String)
        Get
            If mImports Is Nothing Then
                mImports = New List(Of String)
                Try
                    Dim X As XDocument = XDocument.Load(Project.FullName)
                    For Each E As XElement In X.Descendants().Where(Function(d) d.Name.LocalName = "Import" AndAlso d.Attribute("Include") IsNot Nothing)
                        mImports.Add(E.Attribute("Include").Value)
                    Next
                    If mImports.Count = 0 AndAlso X.Root.Attribute("Sdk") IsNot Nothing Then
                        mImports.AddRange({"Microsoft.VisualBasic", "System", "System.Collections", "System.Collections.Generic", "System.Data", "System.Diagnostics", "System.Linq", "System.Xml.Linq", "System.Threading.Tasks", "System.Drawing", "System.Windows.Forms"})
                    End If
                Catch ex As Exception
                End Try
            End If
            Return mImports
        End Get
    End Property

    Private Function SourceModels() As List(Of FileCodeModelStandIn)
        Dim L As New List(Of FileCodeModelStandIn)
        Dim Walk As Action(Of EnvDTE.ProjectItems) = Nothing
        Walk = Sub(items As EnvDTE.ProjectItems)
                   If items Is Nothing Then Return
                   For Each I As EnvDTE.ProjectItem In items
                       Dim F As FileCodeModelStandIn = Nothing
                       Try
                           F = TryCast(I.FileCodeModel, FileCodeModelStandIn)
                       Catch ex As Exception
                       End Try
                       If F IsNot Nothing Then L.Add(F)
                       Walk(I.ProjectItems)
                   Next
               End Sub
        Walk(Project.ProjectItems)
        Return L
    End Function

    ''' <summary>The merged top-level nodes, rebuilt when a file changed.</summary>
    Public Function Merged() As List(Of CodeNode)
        If mBuilding Then Return If(mMerged, New List(Of CodeNode))
        mBuilding = True
        Try
            Dim Files As List(Of FileCodeModelStandIn) = SourceModels()
            Dim PerFile As New List(Of List(Of CodeNode))
            Dim Stamp As New System.Text.StringBuilder()
            ' Class names are known before any file's bases are resolved: types are looked up lazily.
            For Each F As FileCodeModelStandIn In Files
                Dim N As List(Of CodeNode) = F.Nodes()
                PerFile.Add(N)
                Stamp.Append(F.Buffer.FullName).Append(":"c).Append(F.Buffer.Version).Append(";"c)
            Next
            If mMerged Is Nothing OrElse Stamp.ToString() <> mStamp Then
                mStamp = Stamp.ToString()
                mMerged = Merge(PerFile.SelectMany(Function(l) l))
                mTypes = New Dictionary(Of String, CodeNode)(StringComparer.Ordinal)
                IndexTypes(mMerged)
            End If
        Finally
            mBuilding = False
        End Try
        Return mMerged
    End Function

    Private Sub IndexTypes(nodes As List(Of CodeNode))
        For Each N As CodeNode In nodes
            If N.IsType AndAlso Not mTypes.ContainsKey(N.FullName) Then mTypes.Add(N.FullName, N)
            IndexTypes(N.Members)
        Next
    End Sub

    ''' <summary>A project type (merged over its parts) by full name, or Nothing.</summary>
    Public Function FindType(fullName As String) As CodeNode
        Merged()
        Dim N As CodeNode = Nothing
        If mTypes IsNot Nothing Then mTypes.TryGetValue(fullName, N)
        Return N
    End Function

    ''' <summary>Namespaces and classes of the same full name become one node whose Parts are the declarations.</summary>
    Private Shared Function Merge(nodes As IEnumerable(Of CodeNode)) As List(Of CodeNode)
        Dim Result As New List(Of CodeNode)
        Dim Groups As New Dictionary(Of String, CodeNode)(StringComparer.Ordinal)
        For Each N As CodeNode In nodes
            If N.Kind = EnvDTE.vsCMElement.vsCMElementImportStmt Then Continue For
            If Not N.IsMergeable Then
                Result.Add(N)
                Continue For
            End If
            Dim Key As String = If(N.Kind = EnvDTE.vsCMElement.vsCMElementNamespace, "N:", "T:") & N.FullName
            Dim G As CodeNode = Nothing
            If Not Groups.TryGetValue(Key, G) Then
                G = New CodeNode With {.Kind = N.Kind, .Name = N.Name, .FullName = N.FullName, .Language = N.Language, .Scope = N.Scope,
                                       .Parts = New List(Of CodeNode)}
                Groups.Add(Key, G)
                Result.Add(G)
            End If
            G.Parts.Add(N)
        Next
        For Each G As CodeNode In Groups.Values
            Dim Primary As CodeNode = G.Parts.Find(Function(p) p.ProjectItem IsNot Nothing AndAlso String.Equals(IO.Path.GetFileNameWithoutExtension(SafeName(p.ProjectItem)), G.Name, StringComparison.OrdinalIgnoreCase))
            If Primary Is Nothing Then Primary = G.Parts.Find(Function(p) Not SafeName(p.ProjectItem).ToLowerInvariant().Contains(".designer."))
            If Primary Is Nothing Then Primary = G.Parts(0)
            G.ProjectItem = Primary.ProjectItem
            G.AttrStart = Primary.AttrStart : G.Start = Primary.Start : G.End = Primary.End
            G.BodyStart = Primary.BodyStart : G.BodyEnd = Primary.BodyEnd
            G.NameStart = Primary.NameStart : G.NameEnd = Primary.NameEnd : G.HeaderEnd = Primary.HeaderEnd
            For Each P As CodeNode In G.Parts
                G.Attributes.AddRange(P.Attributes)
                G.BaseNames.AddRange(P.BaseNames.Where(Function(b) Not G.BaseNames.Contains(b)))
            Next
            G.Members = Merge(G.Parts.SelectMany(Function(p) p.Members))
            For Each M As CodeNode In G.Members
                If M.Parts IsNot Nothing Then M.ParentNode = G
            Next
        Next
        Return Result
    End Function

    Private Shared Function SafeName(pit As EnvDTE.ProjectItem) As String
        Try
            Return If(pit Is Nothing, "", pit.Name)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public ReadOnly Property CodeElements As EnvDTE.CodeElements Implements EnvDTE.CodeModel.CodeElements
        Get
            Return New CodeElementsStandIn(Merged(), Me)
        End Get
    End Property
    Public ReadOnly Property Language As String Implements EnvDTE.CodeModel.Language
        Get
            Try
                Return If(Project.Kind.ToUpperInvariant() = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp, EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB)
            Catch ex As Exception
                Return EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB
            End Try
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.Project Implements EnvDTE.CodeModel.Parent
        Get
            Return Project
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.CodeModel.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property IsCaseSensitive As Boolean Implements EnvDTE.CodeModel.IsCaseSensitive
        Get
            Return Language = EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp
        End Get
    End Property

    ' Members the package does not call:
    Public Function CodeTypeFromFullName(ByVal [Name] As String) As EnvDTE.CodeType Implements EnvDTE.CodeModel.CodeTypeFromFullName
        ' Visual Studio looks a type up by its full name. Here it throws; FindType performs the
        ' lookup for project types, but it is no member of the CodeModel interface.
        Throw New NotImplementedException()
    End Function
    Public Function AddNamespace(ByVal [Name] As String, ByVal [Location] As Object, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeNamespace Implements EnvDTE.CodeModel.AddNamespace
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, ByVal [Location] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeClass Implements EnvDTE.CodeModel.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddInterface(ByVal [Name] As String, ByVal [Location] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeInterface Implements EnvDTE.CodeModel.AddInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal [Location] As Object, ByVal [Kind] As EnvDTE.vsCMFunction, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeFunction Implements EnvDTE.CodeModel.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Location] As Object, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeVariable Implements EnvDTE.CodeModel.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, ByVal [Location] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [ImplementedInterfaces] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeStruct Implements EnvDTE.CodeModel.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, ByVal [Location] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Bases] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeEnum Implements EnvDTE.CodeModel.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Location] As Object, ByVal [Type] As Object, Optional ByVal [Position] As Object = Nothing, Optional ByVal [Access] As EnvDTE.vsCMAccess = EnvDTE.vsCMAccess.vsCMAccessDefault) As EnvDTE.CodeDelegate Implements EnvDTE.CodeModel.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal [Location] As Object, ByVal [Value] As String, Optional ByVal [Position] As Object = Nothing) As EnvDTE.CodeAttribute Implements EnvDTE.CodeModel.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(ByVal [Element] As Object) Implements EnvDTE.CodeModel.Remove
        Throw New NotImplementedException()
    End Sub
    Public Function IsValidID(ByVal [Name] As String) As Boolean Implements EnvDTE.CodeModel.IsValidID
        ' Visual Studio checks whether the name is a valid identifier in the project's language.
        ' Here it throws.
        Throw New NotImplementedException()
    End Function
    Public Function CreateCodeTypeRef(ByVal [Type] As Object) As EnvDTE.CodeTypeRef Implements EnvDTE.CodeModel.CreateCodeTypeRef
        ' Visual Studio builds a CodeTypeRef from a type kind or a type name. Here it throws; type
        ' references exist only as the Type of functions, variables and parameters.
        Throw New NotImplementedException()
    End Function
End Class
