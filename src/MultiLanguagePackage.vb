Imports EnvDTE
Imports EnvDTE80
Imports MultiLangAddInUtil
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Transient:=True keeps the tool window from being reopened automatically when Visual Studio
''' restarts. All option pages share the "Multi-Language" category.
''' </summary>
<PackageRegistration(UseManagedResourcesOnly:=True)>
<InstalledProductRegistration("#110", "#112", "6.03.0.0013", IconResourceID:=302)>
<ProvideMenuResource("Menus.ctmenu", 1)>
<ProvideToolWindow(GetType(MyToolWindow), Transient:=True)>
<ProvideOptionPage(GetType(GeneralOptions), "Multi-Language", "General", 0, 0, True)>
<ProvideOptionPage(GetType(TranslationMemoryOptions), "Multi-Language", "Translation Memory", 0, 0, True)>
<ProvideOptionPage(GetType(WindowsFormsOptions), "Multi-Language", "Windows Forms", 0, 0, True)>
<ProvideOptionPage(GetType(WebProjectOptions), "Multi-Language", "Web Projects", 0, 0, True)>
<ProvideOptionPage(GetType(WindowsStoreOptions), "Multi-Language", "Windows Store Apps", 0, 0, True)>
<ProvideOptionPage(GetType(WPFProjectOptions), "Multi-Language", "WPF Projects", 0, 0, True)>
<ProvideOptionPage(GetType(CppMfcOptions), "Multi-Language", "C++/MFC", 0, 0, True)>
<ProvideOptionPage(GetType(SmartDeviceOptions), "Multi-Language", "Smart Device", 0, 0, True)>
<Guid("aada7072-1e79-4e3f-9cef-44fb70496fe0")>
Public NotInheritable Class MultiLanguagePackage
    Inherits Package
    ''' <summary>
    ''' Constructor for the package.
    ''' </summary>
    Public Sub New()
        ' These are set in the constructor, so they exist before Initialize or any command runs.
        MultiLangRoot = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        MultilangAppData = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\MultiLang.Net"
        ' CreateDirectory does nothing if the folder already exists, so every load can call it.
        System.IO.Directory.CreateDirectory(MultilangAppData)
    End Sub

    '''<summary>
    ''' This function is called when the user clicks the menu item that shows the 
    ''' tool window. See the Initialize method to see how the menu item is associated to 
    ''' this function using the OleMenuCommandService service and the MenuCommand class.
    ''' </summary>
    Private Sub ShowToolWindow(ByVal sender As Object, ByVal e As EventArgs)
        ' Get the instance number 0 of this tool window. This window is single instance so this instance
        '  is actually the only one.
        ' The last flag is set to true so that if the tool window does not exists it will be created.
        Dim window As ToolWindowPane = Me.FindToolWindow(GetType(MyToolWindow), 0, True)
        ' FindToolWindow was asked to create the window. Nothing here means creation failed, so
        ' the command reports an error instead of failing on a null frame.
        If (window Is Nothing) OrElse (window.Frame Is Nothing) Then
            Throw New NotSupportedException(ProjectResources.CanNotCreateWindow)
        End If
        Dim windowFrame As IVsWindowFrame = TryCast(window.Frame, IVsWindowFrame)
        ' ThrowOnFailure turns a failing HRESULT from Show into an exception.
        ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub

    ''' <summary>
    ''' Initialization of the package; this method is called right after the package is sited, so this is the place
    ''' where you can put all the initialization code that rely on services provided by VisualStudio.
    ''' </summary>
    Protected Overrides Sub Initialize()
        ' Base initialization runs before any service is requested below.
        MyBase.Initialize()

        '**************************************************************************
        ' Make SDK objects available to the rest of the Multi-Language code
        '**************************************************************************
        oDte = DirectCast(Me.GetService(GetType(DTE)), DTE)
        ' oDte2 refers to the same DTE object as oDte.
        oDte2 = oDte
        ' Lets other code reach this package and its Friend GetService.
        MLPackage = Me

        '**************************************************************************
        ' Add our command handlers for menu (commands must exist in the .vsct file)
        '**************************************************************************
        Dim mcs As OleMenuCommandService = TryCast(Me.GetService(GetType(IMenuCommandService)), OleMenuCommandService)
        ' Without the menu service no commands are registered, but the settings below still load.
        If Not mcs Is Nothing Then
            ' Create the command for the menu item.
            Dim menuCommandID As New CommandID(GuidList.guidMultiLanguageCmdSet, CInt(PkgCmdIDList.cmdidMultiLanguage))
            ' Both commands end in ShowToolWindow, so the menu item and the tool window command
            ' open the same single window.
            Dim menuItem As New MenuCommand(AddressOf MenuItemCallback, menuCommandID)
            mcs.AddCommand(menuItem)
            ' Create the command for the tool window
            Dim toolwndCommandID As New CommandID(GuidList.guidMultiLanguageCmdSet, CInt(PkgCmdIDList.cmdidMultiLanguageWindow))
            Dim menuToolWin As New MenuCommand(AddressOf ShowToolWindow, toolwndCommandID)
            mcs.AddCommand(menuToolWin)
        End If

        ' Each page is fetched once and kept in shared fields. InitializeForUnitTests builds the
        ' same set without Visual Studio.
        GeneralSettings = GetDialogPage(GetType(GeneralOptions))
        TranslationMemorySettings = GetDialogPage(GetType(TranslationMemoryOptions))
        WindowsFormsSettings = GetDialogPage(GetType(WindowsFormsOptions))
        WebProjectSettings = GetDialogPage(GetType(WebProjectOptions))
        WindowsStoreSettings = GetDialogPage(GetType(WindowsStoreOptions))
        WPFProjectSettings = GetDialogPage(GetType(WPFProjectOptions))
        CppMfcSettings = GetDialogPage(GetType(CppMfcOptions))
        SmartDeviceSettings = GetDialogPage(GetType(SmartDeviceOptions))

        AddInSettings = New clsAddInSettings

        ' Runs last, after oDte and all settings are assigned.
        CheckForMultiLanguageAddIn()

    End Sub

    Private Sub MenuItemCallback(sender As Object, e As EventArgs)
        'Show the Multi-Language Tool Window
        ShowToolWindow(sender, e)
    End Sub

#Region "Check for legacy version of Multi-Language installed"
    ''' <summary>
    ''' Only the add-in's named command is deleted, not the add-in itself, and the user is told to
    ''' uninstall it. Any failure is swallowed so the package still loads.
    ''' </summary>
    Private Sub CheckForMultiLanguageAddIn()
        'If the legacy version is installed, warn the user, then delete it
        Try
            For Each objAddin As AddIn In oDte.AddIns
                If objAddin.ProgID = "MultiLang.Connect" Then
                    Dim UninstallCommand As Command = Nothing

                    Dim AddInCommandName = "MultiLang.Connect.MultiLang"

                    Dim CommandFound As Boolean = False
                    ' UninstallCommand is left at the last command checked. CommandFound stops an
                    ' unrelated command from being deleted when no name matches.
                    For Each iCmd As Command In oDte.Commands
                        UninstallCommand = iCmd
                        If UninstallCommand.Name = AddInCommandName Then 'AddInCommandName contains the value you need.
                            CommandFound = True
                            Exit For
                        End If
                    Next

                    If CommandFound Then
                        UninstallCommand.Delete()
                    End If

                    MessageBox.Show(ml_string(2204, "You have installed the Multi-Language Visual Studio Package.") & Environment.NewLine & Environment.NewLine & ml_string(2205, "It is recommended that you uninstall the Multi-Language Add-In"), ml_string(94, "Multi-Language for Visual Studio"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                    ' Stop after the first legacy add-in so the warning appears only once.
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Allow a descendant (such as clsGetTarget to access protected GetService function
    ''' </summary>
    ''' <param name="serviceType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overloads Function GetService(ByVal serviceType As Type) As Object
        ' Exposes the protected Package.GetService with Friend access.
        Return MyBase.GetService(serviceType)
    End Function

    ''' <summary>
    ''' Initialize settings objects so that unit tests will work
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InitializeForUnitTests()

        ' Option objects are created with their defaults instead of coming from GetDialogPage.
        ' oDte is not set here.
        MLPackage = Me

        GeneralSettings = New GeneralOptions
        TranslationMemorySettings = New TranslationMemoryOptions
        WindowsFormsSettings = New WindowsFormsOptions
        WebProjectSettings = New WebProjectOptions
        WindowsStoreSettings = New WindowsStoreOptions
        WPFProjectSettings = New WPFProjectOptions
        CppMfcSettings = New CppMfcOptions
        SmartDeviceSettings = New SmartDeviceOptions

        AddInSettings = New clsAddInSettings

    End Sub
End Class
