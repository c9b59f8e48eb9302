' Stand-in for the registration attributes of Visual Studio's managed package framework
' (Microsoft.VisualStudio.Shell.PackageRegistration, InstalledProductRegistration, ProvideMenuResource,
' ProvideToolWindow, ProvideOptionPage). Visual Studio writes them to its registry at install time; here
' the host reads ProvideOptionPage to list the package's options pages.
Namespace Microsoft.VisualStudio.Shell

    <AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=False)>
    Public NotInheritable Class PackageRegistrationAttribute
        Inherits Attribute
        Public Property UseManagedResourcesOnly As Boolean
    End Class

    <AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=False)>
    Public NotInheritable Class InstalledProductRegistrationAttribute
        Inherits Attribute
        Public Sub New(productName As String, productDetails As String, productId As String)
            Me.ProductName = productName
            Me.ProductDetails = productDetails
            Me.ProductId = productId
        End Sub
        Public ReadOnly Property ProductName As String
        Public ReadOnly Property ProductDetails As String
        Public ReadOnly Property ProductId As String
        Public Property IconResourceID As Short
    End Class

    <AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=False)>
    Public NotInheritable Class ProvideMenuResourceAttribute
        Inherits Attribute
        Public Sub New(resourceID As String, version As Integer)
            Me.ResourceID = resourceID
            Me.Version = version
        End Sub
        Public ReadOnly Property ResourceID As String
        Public ReadOnly Property Version As Integer
    End Class

    <AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=True)>
    Public NotInheritable Class ProvideToolWindowAttribute
        Inherits Attribute
        Public Sub New(toolType As Type)
            Me.ToolType = toolType
        End Sub
        Public ReadOnly Property ToolType As Type
        Public Property Transient As Boolean
    End Class

    <AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=True)>
    Public NotInheritable Class ProvideOptionPageAttribute
        Inherits Attribute
        ''' <summary>
        ''' The two resource IDs are dropped here, unlike Visual Studio's class, which keeps them as
        ''' CategoryResourceID and PageNameResourceID; nothing is written to any registry either.
        ''' </summary>
        Public Sub New(pageType As Type, categoryName As String, pageName As String, categoryResourceID As Short, pageNameResourceID As Short, supportsAutomation As Boolean)
            Me.PageType = pageType
            Me.CategoryName = categoryName
            Me.PageName = pageName
            Me.SupportsAutomation = supportsAutomation
        End Sub
        Public ReadOnly Property PageType As Type
        Public ReadOnly Property CategoryName As String
        Public ReadOnly Property PageName As String
        Public ReadOnly Property SupportsAutomation As Boolean
    End Class

End Namespace
