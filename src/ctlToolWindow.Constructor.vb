' Sets up the tool window control and responds to the IDE. The constructor builds the UI, fixes
' the z-order of several child controls and subscribes to language changes. SelectedViaAddInMenu
' shows either a project selection dialog or a rescan dialog, depending on whether any projects
' are active. ShowToolWindow brings the hosting frame into view. Solution events add projects or,
' for the listed project kinds, close the matching active project and drop it from the project
' combo box, sending any error to ShowErrorAndCleanUp.
Imports System.Text.RegularExpressions
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    Private mEditCancelled As Boolean = False
    ''' <summary>
    ''' The pattern is not anchored and its dot is unescaped, so a match can start anywhere in the
    ''' input.
    ''' </summary>
    Private RegExInfragisticsCol As New Regex("Infragistics.*Collection")
    Private RegExInfragistics As New Regex("Infragistics\..*")

    Private RegExKliksoftForms As New Regex("Klik\.Windows\.Forms.*")
    ''' <summary>
    ''' Matches an ASP.NET server comment such as "&lt;%-- MLHIDE --%&gt;", with any amount of
    ''' whitespace and in any letter case.
    ''' </summary>
    Private RegExServerSideMlHide As New Regex("<%--\s*MLHIDE\s*--%>", RegexOptions.IgnoreCase)

    Private bInternalUpdate As Boolean = False
    Private ReadOnly DelimiterDot() As Char = {"."c}
    Private ReadOnly DelimiterSquareBrackets() As Char = "[]".ToCharArray
    Private ReadOnly DelimiterRoundBrackets() As Char = "()".ToCharArray

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can attach to it; a System.Timers.Timer raises
    ''' Elapsed on a thread pool thread unless a SynchronizingObject is set.
    ''' </summary>
    Private WithEvents SearchTimer As System.Timers.Timer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ml_UpdateControls()
        ' Each call pushes a control to the back of the z-order, and WinForms also uses that order
        ' to lay out docked controls, so swapping these lines can change the layout.
        spProgress.SendToBack()
        cboProjects.SendToBack()
        lblTip.SendToBack()
        tsMain.SendToBack()
        ' This is a shared event, so it holds a reference to this control until the handler is
        ' removed.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf LanguageChangedHandler
    End Sub

    ''' <summary>
    '''  This function overrides InitializeLifetimeService in the base class object. 
    '''  Hosting make this add-in run inside Visual Studio IDE,so rather than overriding InitializeLifetimeService
    '''  function this add-in can be run as desktop process. 
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        ' Returning Nothing gives the object a remoting lease that never expires.
        Return Nothing
    End Function

    Public Sub SelectedViaAddInMenu()
        ' With no active projects, the select dialog appears only when the setting allows it and
        ' the solution has at least one project.
        If ActiveProjects.Count = 0 Then
            If AddInSettings.ShowSelectDialog AndAlso oDte.Solution.Projects.Count > 0 Then
                ShowSelectProjectDialog()
            End If
        Else
            If AddInSettings.ShowRescanDialog Then
                ' Builds a comma-separated list for the dialog; for example, projects A and B give
                ' "A,B".
                Dim ProjectNames As String = ""
                For Each p As clsProject In ActiveProjects
                    If ProjectNames.Length > 0 Then
                        ProjectNames &= ","
                    End If
                    ProjectNames &= p.Project.Name
                Next p

                Using dlg As New frmRescanProject
                    Select Case dlg.ShowRescanDialog(ProjectNames, oDte.Solution.Projects.Count)
                        Case frmRescanProject.enumRescanResponse.rrRescan
                            DoubleScanAllProjects(enumScanRestore.Rescan, enumScanRestore.Rescan, True, False)
                        Case frmRescanProject.enumRescanResponse.rrSelectProject
                            ShowSelectProjectDialog()
                    End Select
                End Using
            End If
        End If
    End Sub

    Public Sub ShowToolWindow()
        If mAddInWindowPane IsNot Nothing Then
            ' If the frame is not an IVsWindowFrame, the call does nothing.
            Dim vsWindowFrame As IVsWindowFrame = TryCast(mAddInWindowPane.Frame, IVsWindowFrame)
            If vsWindowFrame IsNot Nothing Then
                vsWindowFrame.Show()
            End If
        End If
    End Sub

    Private Sub SolutionEv_ProjectAdded(ByVal Proj As EnvDTE.Project) Handles SolutionEv.ProjectAdded
        Try
            AddProject(Proj)
        Catch ex As Exception
            ' Catching here keeps the exception from escaping into the IDE's event dispatch.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub SolutionEv_ProjectRemoved(ByVal Proj As EnvDTE.Project) Handles SolutionEv.ProjectRemoved
        Try
            Select Case Proj.Kind.ToUpper
                ' Any project whose kind GUID is not in this list is ignored.
                Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}", "{20D4826A-C6FA-45DB-90F4-C717570B9F32}", "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}", "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                    Dim P As clsProject = Nothing
                    For Each ActiveProj As clsProject In ActiveProjects
                        If ActiveProj.Project Is Proj Then
                            P = ActiveProj
                            Exit For
                        End If
                    Next ActiveProj
                    If P IsNot Nothing Then
                        ProjectClose(P)
                    End If
                    ' If no active project matched, P is Nothing, so this test compares the
                    ' selection with Nothing.
                    If cboProjects.SelectedItem Is P Then
                        cboProjects.SelectedItem = NoProject
                    End If
                    For Each o As Object In cboProjects.Items
                        If o IsNot NoProject Then
                            Dim P1 As clsProject = TryCast(o, clsProject)
                            If P1 IsNot Nothing Then
                                If P1.Project Is Proj Then
                                    cboProjects.Items.Remove(P1)
                                    P1.Dispose()
                                    ' Exit For must follow the removal, because continuing a For
                                    ' Each after its collection changes would throw.
                                    Exit For
                                End If
                            End If
                        End If
                    Next o
            End Select
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
End Class
