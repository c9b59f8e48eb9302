Imports System.IO
Imports System.Reflection

''' <summary>
''' Type and property information for the XAML parser, read by reflection from the assemblies the
''' project references (loaded for reflection only). It maps XAML prefixes to CLR namespaces: from
''' clr-namespace/using declarations, and from XML namespace URIs through the assemblies'
''' XmlnsDefinition attributes.
''' </summary>
Friend Class clsMetaData
    Implements IDisposable

    Private Class ClrNamespace
        Public ReadOnly Name As String
        Public ReadOnly AssemblyName As String
        Public Sub New(ByVal Name As String, ByVal AssemblyName As String)
            Me.Name = Name
            Me.AssemblyName = AssemblyName
        End Sub
    End Class

    Private mAssemblies As New List(Of Assembly)
    Private mDirectories As New List(Of String)
    ' XML namespace URI -> CLR namespaces, from XmlnsDefinitionAttribute
    Private mXmlClrMap As New Dictionary(Of String, List(Of ClrNamespace))(StringComparer.OrdinalIgnoreCase)
    Private mPrefixClrMap As New Dictionary(Of String, List(Of ClrNamespace))
    Private mTypeCache As New Dictionary(Of String, Type)
    Private mWindowsStore As Boolean

    Public Sub New(ByVal Proj As EnvDTE.Project, ByVal WindowsStore As Boolean)
        mWindowsStore = WindowsStore
        AddHandler AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve, AddressOf ResolveReflectionOnly
        For Each RefPath As String In ReferencePaths(Proj)
            Dim Dir As String = Path.GetDirectoryName(RefPath)
            If Not mDirectories.Contains(Dir) Then mDirectories.Add(Dir)
        Next
        For Each RefPath As String In ReferencePaths(Proj)
            Dim Asm As Assembly = LoadReflectionOnly(RefPath)
            If Asm IsNot Nothing AndAlso Not mAssemblies.Contains(Asm) Then
                mAssemblies.Add(Asm)
                ReadXmlnsDefinitions(Asm)
            End If
        Next
    End Sub

    Private Shared Function ReferencePaths(ByVal Proj As EnvDTE.Project) As List(Of String)
        Dim Paths As New List(Of String)
        Try
            Dim VsProj As VSLangProj.VSProject = TryCast(Proj.Object, VSLangProj.VSProject)
            If VsProj IsNot Nothing Then
                For Each Ref As VSLangProj.Reference In VsProj.References
                    If HasContent(Ref.Path) AndAlso File.Exists(Ref.Path) Then Paths.Add(Ref.Path)
                Next
            End If
        Catch ex As Exception
            Log("clsMetaData: references not readable: {0}", ex.Message)
        End Try
        Return Paths
    End Function

    Private Function LoadReflectionOnly(ByVal FilePath As String) As Assembly
        Try
            Dim Name As AssemblyName = AssemblyName.GetAssemblyName(FilePath)
            For Each Loaded As Assembly In AppDomain.CurrentDomain.ReflectionOnlyGetAssemblies()
                If Loaded.GetName().Name = Name.Name Then Return Loaded
            Next
            Return Assembly.ReflectionOnlyLoadFrom(FilePath)
        Catch ex As Exception
            Log("clsMetaData: cannot load {0}: {1}", FilePath, ex.Message)
            Return Nothing
        End Try
    End Function

    Private Function ResolveReflectionOnly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim Name As New AssemblyName(args.Name)
        For Each Loaded As Assembly In AppDomain.CurrentDomain.ReflectionOnlyGetAssemblies()
            If Loaded.GetName().Name = Name.Name Then Return Loaded
        Next
        For Each Dir As String In mDirectories
            For Each Ext As String In {".dll", ".winmd", ".exe"}
                Dim Candidate As String = Path.Combine(Dir, Name.Name & Ext)
                If File.Exists(Candidate) Then Return Assembly.ReflectionOnlyLoadFrom(Candidate)
            Next
        Next
        Try
            Return Assembly.ReflectionOnlyLoad(args.Name)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub ReadXmlnsDefinitions(ByVal Asm As Assembly)
        Try
            For Each Attr As CustomAttributeData In CustomAttributeData.GetCustomAttributes(Asm)
                If Attr.Constructor.DeclaringType.Name = "XmlnsDefinitionAttribute" AndAlso Attr.ConstructorArguments.Count = 2 Then
                    Dim Uri As String = CStr(Attr.ConstructorArguments(0).Value)
                    Dim ClrNs As String = CStr(Attr.ConstructorArguments(1).Value)
                    Dim AsmName As String = Asm.GetName().Name
                    For Each Named As CustomAttributeNamedArgument In Attr.NamedArguments
                        If Named.MemberInfo.Name = "AssemblyName" Then AsmName = CStr(Named.TypedValue.Value)
                    Next
                    If Not mXmlClrMap.ContainsKey(Uri) Then mXmlClrMap.Add(Uri, New List(Of ClrNamespace))
                    mXmlClrMap(Uri).Add(New ClrNamespace(ClrNs, AsmName))
                End If
            Next
        Catch ex As Exception
            Log("clsMetaData: no XmlnsDefinitions read from {0}: {1}", Asm.FullName, ex.Message)
        End Try
    End Sub

    Public Sub CreatePrefixClrMap()
        mPrefixClrMap = New Dictionary(Of String, List(Of ClrNamespace))
    End Sub

    Public Sub AddToPrefixClrMap(ByVal Prefix As String, ByVal ClrNamespaceName As String, Optional ByVal AssemblyName As String = Nothing)
        If Not mPrefixClrMap.ContainsKey(Prefix) Then mPrefixClrMap.Add(Prefix, New List(Of ClrNamespace))
        mPrefixClrMap(Prefix).Add(New ClrNamespace(ClrNamespaceName, AssemblyName))
    End Sub

    ''' <summary>
    ''' Maps Prefix to the CLR namespaces that the referenced assemblies declare for the XML
    ''' namespace Uri. An unknown Uri adds nothing.
    ''' </summary>
    Public Sub CopyFromXmlClrMapToPrefixClrMap(ByVal Prefix As String, ByVal Uri As String, ByVal WindowsStore As Boolean)
        Dim Namespaces As List(Of ClrNamespace) = Nothing
        If mXmlClrMap.TryGetValue(Uri, Namespaces) Then
            For Each Ns As ClrNamespace In Namespaces
                AddToPrefixClrMap(Prefix, Ns.Name, Ns.AssemblyName)
            Next
        End If
    End Sub

    Public Function PrefixClrMapContainsKey(ByVal Prefix As String) As Boolean
        Return mPrefixClrMap.ContainsKey(Prefix)
    End Function

    Public Function GetFirstClrNamespace(ByVal Prefix As String) As String
        Return mPrefixClrMap(Prefix)(0).Name
    End Function

    ''' <summary>
    ''' The full name of the type TypeName in one of the CLR namespaces mapped to Prefix, or an
    ''' empty string.
    ''' </summary>
    Public Function GetTypeFullNameForPrefixAndTypeName(ByVal Prefix As String, ByVal TypeName As String) As String
        Dim Namespaces As List(Of ClrNamespace) = Nothing
        If mPrefixClrMap.TryGetValue(Prefix, Namespaces) Then
            For Each Ns As ClrNamespace In Namespaces
                Dim t As Type = FindType(Ns.Name & "." & TypeName)
                If t IsNot Nothing Then Return t.FullName
            Next
        End If
        Return ""
    End Function

    Private Function FindType(ByVal FullName As String) As Type
        Dim t As Type = Nothing
        If mTypeCache.TryGetValue(FullName, t) Then Return t
        For Each Asm As Assembly In mAssemblies
            Try
                t = Asm.GetType(FullName, False)
            Catch ex As Exception
                t = Nothing
            End Try
            If t IsNot Nothing Then Exit For
        Next
        mTypeCache(FullName) = t
        Return t
    End Function

    ''' <summary>
    ''' The content property (ContentPropertyAttribute) of the type or its base types, or an empty
    ''' string.
    ''' </summary>
    Public Function DefaultPropertyName(ByVal TypeFullName As String) As String
        Dim t As Type = FindType(TypeFullName)
        Do While t IsNot Nothing
            Try
                For Each Attr As CustomAttributeData In CustomAttributeData.GetCustomAttributes(t)
                    If Attr.Constructor.DeclaringType.Name = "ContentPropertyAttribute" AndAlso Attr.ConstructorArguments.Count = 1 Then
                        Return CStr(Attr.ConstructorArguments(0).Value)
                    End If
                Next
                t = t.BaseType
            Catch ex As Exception
                Exit Do
            End Try
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' Whether the type has the property (or attached property, through a static SetName method)
    ''' and whether it takes a text: CanWrite for a writable String, IsObject for a writable
    ''' Object, Bindable for a collection that takes elements.
    ''' </summary>
    Public Sub PropertyInfo(ByVal TypeFullName As String, ByVal PropertyName As String, ByRef IsPropertyFound As Boolean, ByRef CanWrite As Boolean, ByRef IsObject As Boolean, ByRef Bindable As Boolean)
        IsPropertyFound = False
        CanWrite = False
        IsObject = False
        Bindable = False
        If String.IsNullOrEmpty(TypeFullName) OrElse String.IsNullOrEmpty(PropertyName) Then Exit Sub
        Dim t As Type = FindType(TypeFullName)
        If t Is Nothing Then Exit Sub
        Try
            Dim PropType As Type = Nothing
            Dim Writable As Boolean = False
            Dim Probe As Type = t
            Do While Probe IsNot Nothing AndAlso PropType Is Nothing
                For Each p As System.Reflection.PropertyInfo In Probe.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    If p.Name = PropertyName AndAlso p.GetIndexParameters().Length = 0 Then
                        PropType = p.PropertyType
                        Writable = p.CanWrite AndAlso p.GetSetMethod() IsNot Nothing
                        Exit For
                    End If
                Next
                If PropType Is Nothing Then
                    Dim Setter As MethodInfo = Probe.GetMethod("Set" & PropertyName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                    If Setter IsNot Nothing AndAlso Setter.GetParameters().Length = 2 Then
                        PropType = Setter.GetParameters()(1).ParameterType
                        Writable = True
                    End If
                End If
                Probe = Probe.BaseType
            Loop
            If PropType IsNot Nothing Then
                IsPropertyFound = True
                CanWrite = Writable AndAlso PropType.FullName = "System.String"
                IsObject = Writable AndAlso PropType.FullName = "System.Object"
                Bindable = Not CanWrite AndAlso Not IsObject AndAlso PropType.GetInterfaces().Any(Function(i) i.FullName = "System.Collections.IList")
            End If
        Catch ex As Exception
            Log("clsMetaData: property {0}.{1}: {2}", TypeFullName, PropertyName, ex.Message)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve, AddressOf ResolveReflectionOnly
        mPrefixClrMap.Clear()
        mXmlClrMap.Clear()
        mTypeCache.Clear()
        mAssemblies.Clear()
    End Sub
End Class
