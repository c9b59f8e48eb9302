' Part of the Visual Studio stand-in (VsHost): the main window: File > Open Item (a project item's designer
' or code window, whose activation the output pane reports) and Save All, a Tools menu (the package's command and
' its options pages), the area where a tool window's pane is shown, and the output pane.
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell

Public Class MainForm

    Private WithEvents mSession As HostSession
    Private WithEvents mOutput As OutputWindowStandIn
    Private WithEvents mWindowEvents As WindowEventsStandIn

    Public Sub New(session As HostSession)
        InitializeComponent()
        mSession = session
        mOutput = session.Dte.OutputWindow
        mWindowEvents = CType(session.Dte.Events.WindowEvents, WindowEventsStandIn)
        Text = "VsHost - " & IO.Path.GetFileName(session.Dte.Solution.FullName)
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        HostMessage("Solution " & mSession.Dte.Solution.FullName & ": " & mSession.Dte.SolutionStandIn.AllProjects.Count & " project(s)." & vbCrLf)
        Dim problem As String
        Try
            problem = mSession.LoadPackage()
        Catch ex As Exception
            problem = "The package failed to start: " & ex.ToString()
        End Try
        If problem IsNot Nothing Then
            HostMessage(problem & vbCrLf)
            Console.Error.WriteLine("VsHost: " & problem)
        Else
            HostMessage("Package " & HostSession.PackageTypeName & " loaded; " & mSession.PackageCommands().Count & " command(s)." & vbCrLf)
        End If
        mnuToolsMultiLanguage.Enabled = mSession.PackageCommands().Count > 0
        mnuToolsOptions.Enabled = mSession.OptionPages().Count > 0
    End Sub

    ''' <summary>The host's own messages: to the output pane and standard output, as the package's output panes.</summary>
    Private Sub HostMessage(text As String)
        Console.Write(text)
        WriteOutput(text)
    End Sub

    Private Sub WriteOutput(text As String)
        txtOutput.AppendText(text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
    End Sub

    Private Sub mOutput_TextWritten(paneName As String, text As String) Handles mOutput.TextWritten
        WriteOutput(text)
    End Sub

    ''' <summary>Tools > Multi-Language: the first command the package registered (the menu item's).</summary>
    Private Sub mnuToolsMultiLanguage_Click(sender As Object, e As EventArgs) Handles mnuToolsMultiLanguage.Click
        Try
            mSession.PackageCommands()(0).Invoke()
        Catch ex As Exception
            HostMessage("The command failed: " & ex.ToString() & vbCrLf)
            Console.Error.WriteLine("VsHost: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>Visual Studio's Tools > Options command (VSStd97 ToolsOptions): its command events run around the dialog.</summary>
    Private Sub mnuToolsOptions_Click(sender As Object, e As EventArgs) Handles mnuToolsOptions.Click
        mSession.Dte.EventSource.RunCommand("{5EFC7975-14BC-11CF-9B2B-00AA00573819}", 264, Sub() ShowOptions(Nothing))
    End Sub

    Private Sub mSession_OptionPageRequested(pageType As Type) Handles mSession.OptionPageRequested
        ShowOptions(pageType)
    End Sub

    Private Sub ShowOptions(pageType As Type)
        Using frm As New OptionsForm(mSession, pageType)
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Puts the tool window's pane into the main window.</summary>
    Private Sub mSession_ToolWindowShown(pane As ToolWindowPane) Handles mSession.ToolWindowShown
        Dim control = TryCast(pane.Window, Control)
        If control Is Nothing Then
            HostMessage("The tool window " & pane.Caption & " has no window." & vbCrLf)
            Return
        End If
        lblToolWindow.Text = pane.Caption
        If Not pnlToolWindow.Controls.Contains(control) Then
            pnlToolWindow.Controls.Clear()
            control.Dock = DockStyle.Fill
            pnlToolWindow.Controls.Add(control)
        End If
        control.Show()
        control.BringToFront()
    End Sub

    ''' <summary>The solution closes while the tool window still exists, as in Visual Studio.</summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        mSession.CloseSolution()
    End Sub

    ''' <summary>File > Open Item: the chosen item of the solution opens in its designer or code window, as a double click in the Solution Explorer.</summary>
    Private Sub mnuFileOpenItem_Click(sender As Object, e As EventArgs) Handles mnuFileOpenItem.Click
        Using frm As New OpenItemForm(mSession.Dte.SolutionStandIn.AllProjects)
            If frm.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                DocumentsStandIn.Instance.OpenForUser(frm.SelectedItem, frm.ViewKind)
            Catch ex As Exception
                HostMessage("Opening " & frm.SelectedItem.Name & " failed: " & ex.Message & vbCrLf)
            End Try
        End Using
    End Sub

    Private Sub mWindowEvents_WindowActivated(gotFocus As EnvDTE.Window, lostFocus As EnvDTE.Window) Handles mWindowEvents.WindowActivated
        HostMessage("Active document: " & gotFocus.Caption & vbCrLf)
    End Sub

    ''' <summary>File > Save All: Visual Studio's File.SaveAll, which writes the documents the package edited and left open.</summary>
    Private Sub mnuFileSaveAll_Click(sender As Object, e As EventArgs) Handles mnuFileSaveAll.Click
        mSession.Dte.ExecuteCommand("File.SaveAll")
    End Sub

    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        Close()
    End Sub

End Class
