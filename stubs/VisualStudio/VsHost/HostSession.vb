' Part of the Visual Studio stand-in (VsHost): one run of the host without its window: the DTE over the
' opened solution, the package created from MultiLang.dll by its class name, the services the package is
' sited with, its menu commands and options pages. The main window and the tests both start from here.
Imports System.ComponentModel.Design
Imports System.Reflection
Imports Microsoft.VisualStudio.Shell

Public Class HostSession
    Implements IServiceProvider, IStandInHost, IDisposable

    ''' <summary>The package class the host loads, and the assembly it is in.</summary>
    Public Const PackageTypeName As String = "MultiLang.MultiLanguagePackage"
    Public Const PackageAssemblyName As String = "MultiLang"

    Public ReadOnly Dte As DteStandIn
    Private mPackage As Package
    Private mClosed As Boolean
    Private ReadOnly mSolutionService As SolutionServiceStandIn
    Private ReadOnly mRunningDocuments As RunningDocumentTableStandIn

    ''' <summary>Raised when a tool window's frame is shown: the host puts the pane's Window into its main window.</summary>
    Public Event ToolWindowShown(pane As ToolWindowPane)
    ''' <summary>Raised when the package asks for the options dialog at one of its pages.</summary>
    Public Event OptionPageRequested(pageType As Type)

    ''' <summary>The tool windows shown so far, in order.</summary>
    Public ReadOnly ShownToolWindows As New List(Of ToolWindowPane)

    ''' <summary>Opens the solution through the DTE stand-in.</summary>
    Public Sub New(solutionPath As String)
        Dte = New DteStandIn()
        Dte.SolutionStandIn.Open(solutionPath)
        mSolutionService = New SolutionServiceStandIn(Dte.SolutionStandIn)
        mRunningDocuments = New RunningDocumentTableStandIn(Dte)
    End Sub

    Public ReadOnly Property Package As Package
        Get
            Return mPackage
        End Get
    End Property

    ''' <summary>
    ''' Creates the package, sites it with this session's services and so runs its Initialize. Returns Nothing,
    ''' or why there is no package (its class not in MultiLang.dll yet, or its start failing).
    ''' </summary>
    Public Function LoadPackage() As String
        Dim packageType As Type
        Try
            packageType = Assembly.Load(PackageAssemblyName).GetType(PackageTypeName)
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is BadImageFormatException
            Return "The package assembly " & PackageAssemblyName & ".dll could not be loaded: " & ex.Message
        End Try
        If packageType Is Nothing Then
            Return "The package class " & PackageTypeName & " is not in " & PackageAssemblyName & ".dll (it is still out of the package's build)."
        End If
        mPackage = CType(Activator.CreateInstance(packageType), Package)
        mPackage.SetSite(Me)
        Return Nothing
    End Function

    ''' <summary>The commands the package registered, in the order it added them.</summary>
    Public Function PackageCommands() As IList(Of MenuCommand)
        If mPackage Is Nothing Then Return New MenuCommand() {}
        Dim service = TryCast(CType(mPackage, IServiceProvider).GetService(GetType(IMenuCommandService)), OleMenuCommandService)
        If service Is Nothing Then Return New MenuCommand() {}
        Return service.Commands
    End Function

    ''' <summary>The package's options pages as its ProvideOptionPage attributes list them.</summary>
    Public Function OptionPages() As List(Of ProvideOptionPageAttribute)
        If mPackage Is Nothing Then Return New List(Of ProvideOptionPageAttribute)
        Return mPackage.GetType().GetCustomAttributes(GetType(ProvideOptionPageAttribute), True).Cast(Of ProvideOptionPageAttribute)().ToList()
    End Function

    ''' <summary>The services the package asks its site for.</summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(EnvDTE.DTE) OrElse serviceType Is GetType(EnvDTE._DTE) OrElse serviceType Is GetType(EnvDTE80.DTE2) Then Return Dte
        If serviceType Is GetType(IStandInHost) Then Return Me
        If serviceType Is GetType(Microsoft.VisualStudio.Shell.Design.DynamicTypeService) Then Return New Microsoft.VisualStudio.Shell.Design.DynamicTypeService()
        If serviceType Is GetType(Microsoft.VisualStudio.Shell.Interop.SVsSolution) Then Return mSolutionService
        If serviceType Is GetType(Microsoft.VisualStudio.Shell.Interop.SVsRunningDocumentTable) Then Return mRunningDocuments
        Return Nothing
    End Function

    Public Sub ShowToolWindow(pane As ToolWindowPane) Implements IStandInHost.ShowToolWindow
        If Not ShownToolWindows.Contains(pane) Then ShownToolWindows.Add(pane)
        Dte.ToolWindowShown(pane.Caption, pane.GetType().GUID.ToString("B"), pane.Window)
        RaiseEvent ToolWindowShown(pane)
    End Sub

    Public Sub ShowOptionPage(package As Package, pageType As Type) Implements IStandInHost.ShowOptionPage
        RaiseEvent OptionPageRequested(pageType)
    End Sub

    ''' <summary>Closes the solution once: its BeforeClosing and AfterClosing events run.</summary>
    Public Sub CloseSolution()
        If mClosed Then Return
        mClosed = True
        Dte.EventSource.RaiseSolutionClosing()
    End Sub

    ''' <summary>Closes the solution (if still open) and disposes the package.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseSolution()
        If mPackage IsNot Nothing Then mPackage.Dispose()
        mPackage = Nothing
    End Sub
End Class
