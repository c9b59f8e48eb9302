' Stands in for the Visual Studio Windows Forms designer: an IDesignerHost (with ISelectionService,
' IComponentChangeService and IResourceService) whose Container holds the root form or user
' control and the components that the form's InitializeComponent creates, read from the
' .Designer.vb/.cs (or the form's own file) by DesignerCodeReader, with the property values it
' sets (and, for a localizable form, those of its .resx). The root gets the designer's Localizable
' and Language properties; setting Language shows the form in that language (values of
' Form.<lang>.resx). Property values changed through the designer are written back on save: into
' the assignment in InitializeComponent (or a new one), or, for a localizable form or another
' language, into the .resx. Only text (String) properties are written back.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Globalization
Imports System.Xml.Linq

Public Class DesignerHostStandIn
    Implements IDesignerHost, ISelectionService, IComponentChangeService, IResourceService, IExtenderListService, IDisposable

    Public ReadOnly MainFile As String
    Public ReadOnly DesignerFile As String
    Public ReadOnly Pit As EnvDTE.ProjectItem
    Private ReadOnly mContainer As DesignerContainerStandIn
    Private mRoot As IComponent
    Private mRootClassName As String
    Private mReader As DesignerCodeReader
    Private mLanguage As CultureInfo = CultureInfo.InvariantCulture
    Private mSnapshot As New Dictionary(Of String, Object)
    Private mSelection As New List(Of Object)
    Private mLoading As Boolean
    Private mRootProvider As TypeDescriptionProvider

    Private Sub New(mainFile As String, designerFile As String, pit As EnvDTE.ProjectItem)
        Me.MainFile = mainFile
        Me.DesignerFile = designerFile
        Me.Pit = pit
        mContainer = New DesignerContainerStandIn(Me)
    End Sub

    ''' <summary>
    ''' The designer of a form or user control file, or Nothing when the file holds no class with an
    ''' InitializeComponent whose base is a component type that can be created here.
    ''' </summary>
    Public Shared Function Load(path As String, pit As EnvDTE.ProjectItem) As DesignerHostStandIn
        Dim Ext As String = IO.Path.GetExtension(path)
        Dim DesignerFile As String = IO.Path.ChangeExtension(path, ".Designer" & Ext)
        If Not IO.File.Exists(DesignerFile) Then DesignerFile = path
        Dim Host As New DesignerHostStandIn(path, DesignerFile, pit)
        Try
            If Not Host.Reload() Then Return Nothing
        Catch ex As Exception
            Console.WriteLine("Designer for {0} not loaded: {1}", path, ex.Message)
            Return Nothing
        End Try
        Return Host
    End Function

    ''' <summary>Runs InitializeComponent again (and the current language's resources) into a fresh container.</summary>
    Private Function Reload() As Boolean
        mLoading = True
        Try
            For Each C As IComponent In mContainer.Components.Cast(Of IComponent)().ToList()
                mContainer.Remove(C)
                If C IsNot mRoot Then C.Dispose()
            Next
            If mRoot IsNot Nothing Then
                TypeDescriptor.RemoveProvider(mRootProvider, mRoot)
                mRoot.Dispose()
            End If
            mRoot = Nothing
            mReader = New DesignerCodeReader(Me, TextBuffer.ForFile(DesignerFile), Pit)
            If Not mReader.Read() Then Return False
            mRoot = mReader.Root
            mRootClassName = mReader.ClassFullName
            mRootProvider = New RootPropertiesProvider(TypeDescriptor.GetProvider(mRoot), Me)
            TypeDescriptor.AddProvider(mRootProvider, mRoot)
            If Not mLanguage.Equals(CultureInfo.InvariantCulture) Then
                For Each Culture As CultureInfo In CultureChain(mLanguage)
                    For Each KV As KeyValuePair(Of String, Object) In ResxStandIn.Read(ResxPath(Culture))
                        mReader.ApplyResource(KV.Key, KV.Value)
                    Next
                Next
            End If
            mSnapshot = TakeSnapshot()
            mSelection.Clear()
            ' Reading the form raises no LoadComplete here; only SetLanguage posts one. The Visual
            ' Studio designer host raises LoadComplete at the end of every load.
            Return True
        Finally
            mLoading = False
        End Try
    End Function

    Friend Sub AddComponent(c As IComponent, name As String)
        ' Adding a component here raises neither ComponentAdding nor ComponentAdded, whereas the
        ' Visual Studio designer host raises both for each component that enters its container.
        mContainer.Add(c, name)
    End Sub

    Friend Function ResxPath(culture As CultureInfo) As String
        Dim Suffix As String = If(culture Is Nothing OrElse culture.Equals(CultureInfo.InvariantCulture), "", "." & culture.Name)
        Return IO.Path.ChangeExtension(MainFile, Nothing) & Suffix & ".resx"
    End Function

    ''' <summary>A culture and its parents up to (not including) the invariant culture, parents first.</summary>
    Private Shared Function CultureChain(c As CultureInfo) As List(Of CultureInfo)
        Dim L As New List(Of CultureInfo)
        While c IsNot Nothing AndAlso Not c.Equals(CultureInfo.InvariantCulture)
            L.Insert(0, c)
            c = c.Parent
        End While
        Return L
    End Function

#Region "Localizable, Language and write-back"

    ''' <summary>Whether the form keeps its values in its .resx ($this.Localizable, or ApplyResources in the code).</summary>
    Public ReadOnly Property IsLocalizable As Boolean
        Get
            Return mReader.UsesResources OrElse ResxStandIn.IsLocalizable(ResxPath(Nothing))
        End Get
    End Property

    Public ReadOnly Property Language As CultureInfo
        Get
            Return mLanguage
        End Get
    End Property

    ''' <summary>Shows the form in another language: what was changed so far is written, then the form is read again.</summary>
    Public Sub SetLanguage(value As CultureInfo)
        If value Is Nothing Then value = CultureInfo.InvariantCulture
        If value.Equals(mLanguage) Then Return
        Flush()
        Dim Old As CultureInfo = mLanguage
        mLanguage = value
        Reload()
        RaiseEvent ComponentChanged(Me, New ComponentChangedEventArgs(mRoot, TypeDescriptor.GetProperties(mRoot)("Language"), Old, value))
        ' As the designer does after it has reloaded, LoadComplete follows once the property set has
        ' returned: it is posted to the UI thread's message loop.
        Call New System.Windows.Forms.WindowsFormsSynchronizationContext().Post(Sub(s) RaiseEvent LoadComplete(Me, EventArgs.Empty), Nothing)
    End Sub

    ''' <summary>The text property values of every component ("Name.Property" / "$this.Property"), which the package changes.</summary>
    Private Function TakeSnapshot() As Dictionary(Of String, Object)
        Dim D As New Dictionary(Of String, Object)
        For Each C As IComponent In mContainer.Components
            Dim Prefix As String = If(C Is mRoot, "$this", C.Site.Name)
            For Each PD As PropertyDescriptor In TypeDescriptor.GetProperties(C)
                If Not IsSimple(PD.PropertyType) OrElse PD.IsReadOnly OrElse PD.Name = "Language" OrElse PD.Name = "Localizable" Then Continue For
                If PD.Attributes(GetType(ExtenderProvidedPropertyAttribute)) IsNot Nothing AndAlso CType(PD.Attributes(GetType(ExtenderProvidedPropertyAttribute)), ExtenderProvidedPropertyAttribute).Provider IsNot Nothing Then Continue For
                Try
                    D(Prefix & "." & PD.Name) = PD.GetValue(C)
                Catch ex As Exception
                End Try
            Next
        Next
        Return D
    End Function

    Private Shared Function IsSimple(t As Type) As Boolean
        Return t Is GetType(String)
    End Function

    ''' <summary>True when a component's value differs from what the files hold.</summary>
    Public ReadOnly Property Changed As Boolean
        Get
            Return mReader IsNot Nothing AndAlso Differences().Count > 0
        End Get
    End Property

    Private Function Differences() As Dictionary(Of String, Object)
        Dim D As New Dictionary(Of String, Object)
        For Each KV As KeyValuePair(Of String, Object) In TakeSnapshot()
            Dim Old As Object = Nothing
            If mSnapshot.TryGetValue(KV.Key, Old) AndAlso Not Object.Equals(Old, KV.Value) Then D.Add(KV.Key, KV.Value)
        Next
        Return D
    End Function

    ''' <summary>
    ''' Writes what changed since the form was read: in another language into Form.&lt;lang&gt;.resx;
    ''' otherwise into the .resx entry a localizable form reads it from, else into
    ''' InitializeComponent. The designer file is saved when it is not the document's own file.
    ''' </summary>
    Public Sub Flush()
        If mReader Is Nothing Then Return
        Dim D As Dictionary(Of String, Object) = Differences()
        If D.Count = 0 Then Return
        Dim Other As Boolean = Not mLanguage.Equals(CultureInfo.InvariantCulture)
        Dim ResxValues As New Dictionary(Of String, Object)
        For Each KV As KeyValuePair(Of String, Object) In D
            If Other OrElse (Not mReader.HasAssignment(KV.Key) AndAlso mReader.ResourceKeys.Contains(KV.Key)) Then
                ResxValues.Add(KV.Key, KV.Value)
            Else
                mReader.WriteAssignment(KV.Key, KV.Value)
            End If
        Next
        If ResxValues.Count > 0 Then ResxStandIn.Write(ResxPath(If(Other, mLanguage, Nothing)), ResxValues)
        Dim DB As TextBuffer = TextBuffer.ForFile(DesignerFile)
        If DB.Dirty AndAlso Not String.Equals(IO.Path.GetFullPath(DesignerFile), IO.Path.GetFullPath(MainFile), StringComparison.OrdinalIgnoreCase) Then DB.Save()
        mSnapshot = TakeSnapshot()
    End Sub

#End Region

#Region "IDesignerHost"

    Public ReadOnly Property Container As IContainer Implements IDesignerHost.Container
        Get
            Return mContainer
        End Get
    End Property
    Public ReadOnly Property RootComponent As IComponent Implements IDesignerHost.RootComponent
        Get
            Return mRoot
        End Get
    End Property
    Public ReadOnly Property RootComponentClassName As String Implements IDesignerHost.RootComponentClassName
        Get
            Return mRootClassName
        End Get
    End Property
    Public ReadOnly Property Loading As Boolean Implements IDesignerHost.Loading
        Get
            Return mLoading
        End Get
    End Property
    Public ReadOnly Property InTransaction As Boolean Implements IDesignerHost.InTransaction
        Get
            ' No transaction is ever open: InTransaction is always False and CreateTransaction
            ' throws. The Visual Studio designer host opens real transactions and raises
            ' TransactionOpening, TransactionOpened, TransactionClosing and TransactionClosed
            ' around them.
            Return False
        End Get
    End Property
    Public ReadOnly Property TransactionDescription As String Implements IDesignerHost.TransactionDescription
        Get
            Return Nothing
        End Get
    End Property
    Public Sub Activate() Implements IDesignerHost.Activate
        RaiseEvent Activated(Me, EventArgs.Empty)
    End Sub
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        ' Only the interfaces this class itself implements are served, and any other service type
        ' gives Nothing. The Visual Studio designer host offers many more services, such as
        ' IMenuCommandService and ITypeResolutionService.
        If serviceType.IsInstanceOfType(Me) Then Return Me
        Return Nothing
    End Function
    Public Function [GetType](typeName As String) As Type Implements IDesignerHost.GetType
        Return TypeNameResolver.FindExternal(typeName)
    End Function

    Public Event Activated As EventHandler Implements IDesignerHost.Activated
    Public Event Deactivated As EventHandler Implements IDesignerHost.Deactivated
    Public Event LoadComplete As EventHandler Implements IDesignerHost.LoadComplete
    Public Event TransactionClosed As DesignerTransactionCloseEventHandler Implements IDesignerHost.TransactionClosed
    Public Event TransactionClosing As DesignerTransactionCloseEventHandler Implements IDesignerHost.TransactionClosing
    Public Event TransactionOpened As EventHandler Implements IDesignerHost.TransactionOpened
    Public Event TransactionOpening As EventHandler Implements IDesignerHost.TransactionOpening

    ' Members the package does not call:
    Public Function CreateComponent(componentClass As Type) As IComponent Implements IDesignerHost.CreateComponent
        ' CreateComponent, CreateTransaction, DestroyComponent, GetDesigner, AddService and
        ' RemoveService all throw here. The Visual Studio designer host creates and destroys
        ' components, returns each component's designer and keeps the services added to it.
        Throw New NotImplementedException()
    End Function
    Public Function CreateComponent(componentClass As Type, name As String) As IComponent Implements IDesignerHost.CreateComponent
        Throw New NotImplementedException()
    End Function
    Public Function CreateTransaction() As DesignerTransaction Implements IDesignerHost.CreateTransaction
        Throw New NotImplementedException()
    End Function
    Public Function CreateTransaction(description As String) As DesignerTransaction Implements IDesignerHost.CreateTransaction
        Throw New NotImplementedException()
    End Function
    Public Sub DestroyComponent(component As IComponent) Implements IDesignerHost.DestroyComponent
        Throw New NotImplementedException()
    End Sub
    Public Function GetDesigner(component As IComponent) As IDesigner Implements IDesignerHost.GetDesigner
        Throw New NotImplementedException()
    End Function
    Public Sub AddService(serviceType As Type, serviceInstance As Object) Implements IServiceContainer.AddService
        Throw New NotImplementedException()
    End Sub
    Public Sub AddService(serviceType As Type, serviceInstance As Object, promote As Boolean) Implements IServiceContainer.AddService
        Throw New NotImplementedException()
    End Sub
    Public Sub AddService(serviceType As Type, callback As ServiceCreatorCallback) Implements IServiceContainer.AddService
        Throw New NotImplementedException()
    End Sub
    Public Sub AddService(serviceType As Type, callback As ServiceCreatorCallback, promote As Boolean) Implements IServiceContainer.AddService
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveService(serviceType As Type) Implements IServiceContainer.RemoveService
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveService(serviceType As Type, promote As Boolean) Implements IServiceContainer.RemoveService
        Throw New NotImplementedException()
    End Sub

#End Region

#Region "ISelectionService"

    Public Function GetComponentSelected(component As Object) As Boolean Implements ISelectionService.GetComponentSelected
        Return mSelection.Contains(component)
    End Function
    Public Function GetSelectedComponents() As ICollection Implements ISelectionService.GetSelectedComponents
        Return mSelection.ToArray()
    End Function
    Public Sub SetSelectedComponents(components As ICollection) Implements ISelectionService.SetSelectedComponents
        SetSelectedComponents(components, SelectionTypes.Replace)
    End Sub
    Public Sub SetSelectedComponents(components As ICollection, selectionType As SelectionTypes) Implements ISelectionService.SetSelectedComponents
        RaiseEvent SelectionChanging(Me, EventArgs.Empty)
        ' Only the Add flag is looked at. Remove, Toggle and the other flags clear the selection
        ' and then add the given components, whereas the Visual Studio selection service removes
        ' or toggles those components.
        If (selectionType And SelectionTypes.Add) = 0 Then mSelection.Clear()
        If components IsNot Nothing Then
            For Each C As Object In components
                If Not mSelection.Contains(C) Then mSelection.Add(C)
            Next
        End If
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub
    Public ReadOnly Property PrimarySelection As Object Implements ISelectionService.PrimarySelection
        Get
            Return If(mSelection.Count > 0, mSelection(0), Nothing)
        End Get
    End Property
    Public ReadOnly Property SelectionCount As Integer Implements ISelectionService.SelectionCount
        Get
            Return mSelection.Count
        End Get
    End Property
    Public Event SelectionChanged As EventHandler Implements ISelectionService.SelectionChanged
    Public Event SelectionChanging As EventHandler Implements ISelectionService.SelectionChanging

#End Region

#Region "IComponentChangeService, IResourceService"

    Public Event ComponentAdded As ComponentEventHandler Implements IComponentChangeService.ComponentAdded
    Public Event ComponentAdding As ComponentEventHandler Implements IComponentChangeService.ComponentAdding
    Public Event ComponentChanged As ComponentChangedEventHandler Implements IComponentChangeService.ComponentChanged
    Public Event ComponentChanging As ComponentChangingEventHandler Implements IComponentChangeService.ComponentChanging
    Public Event ComponentRemoved As ComponentEventHandler Implements IComponentChangeService.ComponentRemoved
    Public Event ComponentRemoving As ComponentEventHandler Implements IComponentChangeService.ComponentRemoving
    Public Event ComponentRename As ComponentRenameEventHandler Implements IComponentChangeService.ComponentRename

    Public Sub OnComponentChanged(component As Object, member As MemberDescriptor, oldValue As Object, newValue As Object) Implements IComponentChangeService.OnComponentChanged
        If Not mLoading Then RaiseEvent ComponentChanged(Me, New ComponentChangedEventArgs(component, member, oldValue, newValue))
    End Sub
    Public Sub OnComponentChanging(component As Object, member As MemberDescriptor) Implements IComponentChangeService.OnComponentChanging
        If Not mLoading Then RaiseEvent ComponentChanging(Me, New ComponentChangingEventArgs(component, member))
    End Sub

    ''' <summary>A reader of the form's .resx of a culture (empty when the file does not exist).</summary>
    Public Function GetResourceReader(info As CultureInfo) As Resources.IResourceReader Implements IResourceService.GetResourceReader
        Dim P As String = ResxPath(info)
        If IO.File.Exists(P) Then Return New Resources.ResXResourceReader(P)
        Return New Resources.ResXResourceReader(New IO.StringReader(ResxStandIn.EmptyResx))
    End Function
    Public Function GetResourceWriter(info As CultureInfo) As Resources.IResourceWriter Implements IResourceService.GetResourceWriter
        ' This always throws, whereas the Visual Studio designer's resource service returns a
        ' writer for the culture's resources.
        Throw New NotImplementedException()
    End Function

#End Region

    ''' <summary>The form's extender providers (ToolTip, ErrorProvider, HelpProvider): their properties show on the controls.</summary>
    Public Function GetExtenderProviders() As IExtenderProvider() Implements IExtenderListService.GetExtenderProviders
        Return mContainer.Components.OfType(Of IExtenderProvider)().ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each C As IComponent In mContainer.Components.Cast(Of IComponent)().ToList()
            mContainer.Remove(C)
            C.Dispose()
        Next
    End Sub

End Class

''' <summary>The designer's container: its sites give the host's services and report design mode.</summary>
Public Class DesignerContainerStandIn
    Inherits Container

    Private ReadOnly Host As DesignerHostStandIn

    Public Sub New(host As DesignerHostStandIn)
        Me.Host = host
    End Sub

    Protected Overrides Function GetService(service As Type) As Object
        Dim S As Object = Host.GetService(service)
        Return If(S, MyBase.GetService(service))
    End Function

    Protected Overrides Function CreateSite(component As IComponent, name As String) As ISite
        Return New DesignSite(Me, component, name)
    End Function

    Private Class DesignSite
        Implements ISite

        Private ReadOnly Owner As DesignerContainerStandIn
        Private ReadOnly mComponent As IComponent
        Private mName As String

        Public Sub New(owner As DesignerContainerStandIn, component As IComponent, name As String)
            Me.Owner = owner
            mComponent = component
            mName = name
        End Sub
        Public ReadOnly Property Component As IComponent Implements ISite.Component
            Get
                Return mComponent
            End Get
        End Property
        Public ReadOnly Property Container As IContainer Implements ISite.Container
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property DesignMode As Boolean Implements ISite.DesignMode
            Get
                Return True
            End Get
        End Property
        Public Property Name As String Implements ISite.Name
            Get
                Return mName
            End Get
            Set(value As String)
                ' A new name is only stored. There is no check that it is valid or unique and no
                ' ComponentRename event, both of which the Visual Studio designer's sites provide.
                mName = value
            End Set
        End Property
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(IContainer) Then Return Owner
            Return Owner.GetService(serviceType)
        End Function
    End Class
End Class

''' <summary>Gives the root component the designer's Localizable and Language properties.</summary>
Friend Class RootPropertiesProvider
    Inherits TypeDescriptionProvider

    Private ReadOnly Host As DesignerHostStandIn

    Public Sub New(parent As TypeDescriptionProvider, host As DesignerHostStandIn)
        MyBase.New(parent)
        Me.Host = host
    End Sub

    Public Overrides Function GetTypeDescriptor(objectType As Type, instance As Object) As ICustomTypeDescriptor
        Return New Descriptor(MyBase.GetTypeDescriptor(objectType, instance), Host)
    End Function

    Private Class Descriptor
        Inherits CustomTypeDescriptor
        Private ReadOnly Host As DesignerHostStandIn
        Public Sub New(parent As ICustomTypeDescriptor, host As DesignerHostStandIn)
            MyBase.New(parent)
            Me.Host = host
        End Sub
        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return GetProperties(Nothing)
        End Function
        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Dim L As New List(Of PropertyDescriptor)
            For Each P As PropertyDescriptor In MyBase.GetProperties(attributes)
                L.Add(P)
            Next
            L.Add(New HostProperty("Localizable", GetType(Boolean), Host))
            L.Add(New HostProperty("Language", GetType(CultureInfo), Host))
            Return New PropertyDescriptorCollection(L.ToArray())
        End Function
    End Class

    Private Class HostProperty
        Inherits PropertyDescriptor
        Private ReadOnly Host As DesignerHostStandIn
        Private ReadOnly mType As Type
        Public Sub New(name As String, type As Type, host As DesignerHostStandIn)
            MyBase.New(name, New Attribute() {New BrowsableAttribute(True), New DesignOnlyAttribute(True)})
            mType = type
            Me.Host = host
        End Sub
        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(IComponent)
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                ' Localizable is read-only here. In the Visual Studio designer, setting it on the
                ' root component is allowed and moves the form's values into its .resx.
                Return Name = "Localizable"
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return mType
            End Get
        End Property
        Public Overrides Function GetValue(component As Object) As Object
            If Name = "Localizable" Then Return Host.IsLocalizable
            Return Host.Language
        End Function
        Public Overrides Sub SetValue(component As Object, value As Object)
            If Name = "Language" Then Host.SetLanguage(CType(value, CultureInfo))
        End Sub
        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function
        Public Overrides Sub ResetValue(component As Object)
        End Sub
        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function
    End Class
End Class

''' <summary>Reads and writes the entries of a form's .resx file.</summary>
Public Module ResxStandIn

    ''' <summary>A .resx without entries.</summary>
    Public ReadOnly EmptyResx As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<root>" & vbCrLf &
        "  <resheader name=""resmimetype""><value>text/microsoft-resx</value></resheader>" & vbCrLf &
        "  <resheader name=""version""><value>2.0</value></resheader>" & vbCrLf &
        "  <resheader name=""reader""><value>System.Resources.ResXResourceReader, System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</value></resheader>" & vbCrLf &
        "  <resheader name=""writer""><value>System.Resources.ResXResourceWriter, System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</value></resheader>" & vbCrLf &
        "</root>" & vbCrLf

    ''' <summary>The resources of a .resx (none when it does not exist), "&gt;&gt;" entries left out.</summary>
    Public Function Read(path As String) As Dictionary(Of String, Object)
        Dim D As New Dictionary(Of String, Object)
        If Not IO.File.Exists(path) Then Return D
        Using R As New Resources.ResXResourceReader(path)
            R.BasePath = IO.Path.GetDirectoryName(path)
            For Each E As DictionaryEntry In R
                Dim K As String = CStr(E.Key)
                If Not K.StartsWith(">>") Then D(K) = E.Value
            Next
        End Using
        Return D
    End Function

    ''' <summary>Whether the .resx holds the metadata $this.Localizable = True.</summary>
    Public Function IsLocalizable(path As String) As Boolean
        If Not IO.File.Exists(path) Then Return False
        Dim X As XDocument = XDocument.Load(path)
        Return X.Root.Elements("metadata").Any(Function(m) CStr(m.Attribute("name")) = "$this.Localizable" AndAlso String.Equals(CStr(m.Element("value")), "True", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Sets entries of a .resx (made when missing); strings as plain values, others in their invariant text form with their type.</summary>
    Public Sub Write(path As String, values As Dictionary(Of String, Object))
        If Not IO.File.Exists(path) Then IO.File.WriteAllText(path, EmptyResx)
        Dim X As XDocument = XDocument.Load(path, LoadOptions.PreserveWhitespace)
        Dim XmlNs As XNamespace = "http://www.w3.org/XML/1998/namespace"
        For Each KV As KeyValuePair(Of String, Object) In values
            Dim Data As XElement = X.Root.Elements("data").FirstOrDefault(Function(d) CStr(d.Attribute("name")) = KV.Key)
            If Data Is Nothing Then
                Data = New XElement("data", New XAttribute("name", KV.Key), New XAttribute(XmlNs + "space", "preserve"), New XElement("value"))
                X.Root.Add(Data)
            End If
            If KV.Value IsNot Nothing AndAlso Not TypeOf KV.Value Is String Then
                Data.SetAttributeValue("type", KV.Value.GetType().AssemblyQualifiedName)
            End If
            Data.SetElementValue("value", If(KV.Value Is Nothing, "", TypeDescriptor.GetConverter(KV.Value).ConvertToInvariantString(KV.Value)))
        Next
        X.Save(path)
    End Sub

End Module
