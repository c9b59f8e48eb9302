' Drives language work in the tool window: PreviewLanguageByCopy copies one language's text into
' the designer preview, and DoNextAction walks a queued ActionList of primitive steps (open a
' designer, set its language, save and close, advance progress) against live Visual Studio
' designers. When a step changes a designer's Language property, DoNextAction pauses and resumes
' when ActionList raises LoadComplete. WatchdogTimer ends the run if that event does not arrive
' within 20 seconds. CleanupActionList is the shared exit for completion, errors and timeouts. It
' re-enables the UI and drops ActionList. ScanInitializeComponents separately scans every
' designer-backed form or control of a project.
Imports EnvDTE
Imports EnvDTE80
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports MultiLanguage
Imports System.Resources
Imports System.ComponentModel

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Properties"

#End Region 'Properties

#Region "Actions"
    ''' <summary>
    ''' Fills the shared CopyInfo, which DoCopyOperation reads, then records the previewed language
    ''' as the active form or control's current language.
    ''' </summary>
    Private Sub PreviewLanguageByCopy(mci As MyCultureInfo)

        With CopyInfo
            .Scope1 = enumCopyScope.csComponent
            .ComponentName = ActiveComponentName
            .MLProject = ActiveFoc.MLProject
            ' The invariant culture stands for the default language, so the source is the
            ' component's current text rather than a stored language.
            If mci.CultureInfo.Equals(CultureInfo.InvariantCulture) Then
                .SourceSelect = enumCopySelect.ctCurrentText
            Else
                .SourceSelect = enumCopySelect.ctSelectedLang
                .SourceLang = mci
            End If
            .DestSelect = enumCopySelect.ctCopyToPreview
            .Scope2 = enumSearchMode.smControls
        End With

        DoCopyOperation()
        ActiveFoc.CurrentLanguage = mci

        ' Failures while checking or switching the window are ignored, so the preview and
        ' CurrentLanguage stand even if the view cannot be changed.
        Try
            If TypeOf ActiveFoc.MainPit.Document.ActiveWindow.Object Is HTMLWindow Then
                oDte.ExecuteCommand("View.ViewDesigner", "")
            End If

        Catch ex As Exception
        End Try
    End Sub



    Public Sub DoNextAction()
        'Execute next primitive action in list.
        'The actions always operate on the active (current) form or control is passed
        'This ensures that each action is independent of the previous action.

        Try
            Dim Abort As Boolean = False
            ' Any watchdog left running by an earlier language switch is stopped, since arriving
            ' here means the awaited load came or a new run is starting.
            WatchdogTimer.Enabled = False

            If ActionList Is Nothing Then
                Exit Sub
            End If

            With ActionList
                ' oPit, oHost, oWnd, HasDesigner and WasOpen live on ActionList and carry from
                ' step to step, so set-language and save steps act on whatever designer the last
                ' open step found.
                Do While ActionList.NextStep() AndAlso Abort = False

                    Dim ActionType As enumActionType = .Current().ActionType
                    Log("DoNextAction: " & System.Enum.GetName(GetType(enumActionType), ActionType))

                    Select Case .Current().ActionType
                        Case enumActionType.atOpenDesignerForPit
                            .oPit = .Current().Pit
                            Log("Open the designer window for " & .oPit.Name)
                            GetDesignerWindow(.oPit, False, .oHost, .oDoc, .oWnd, .HasDesigner, .WasOpen, .ResxWasOpen)
                            If .HasDesigner Then
                                .CompCount = .oHost.Container.Components.Count
                            Else
                                .CompCount = 0
                            End If

                        Case enumActionType.atSetDesignerLanguage
                            .Language = .Current().Language
                            ' Skipped unless a designer was opened and its root is a form, control
                            ' or web page.
                            If .HasDesigner AndAlso RootIsFormControlWebPage(.oHost) Then
                                Dim Sel As Object = .oHost.RootComponent
                                Dim pd As PropertyDescriptor

                                pd = TypeDescriptor.GetProperties(Sel)("Language")
                                Dim CurrentLang As CultureInfo = CType(pd.GetValue(Sel), CultureInfo)
                                Dim DestLang As CultureInfo
                                Dim PropertyDoesNotHaveCorrectValue As Boolean

                                ' A Nothing language stands for the default, which the property
                                ' reports as the invariant culture; despite its name, the flag is
                                ' True when the current value already matches the target.
                                If .Current().Language Is Nothing Then
                                    DestLang = Nothing
                                    PropertyDoesNotHaveCorrectValue = CurrentLang.Equals(CultureInfo.InvariantCulture)
                                Else
                                    DestLang = .Language.CultureInfo
                                    PropertyDoesNotHaveCorrectValue = CurrentLang.Equals(DestLang)
                                End If

                                ' Example: designer at German, target French gives False, so the
                                ' property is set, the list steps back so the next NextStep lands
                                ' on this action again, and the loop exits to wait; when
                                ' LoadComplete reruns DoNextAction the languages match and the
                                ' list moves on.
                                If Not PropertyDoesNotHaveCorrectValue Then
                                    .oWnd.Activate()
                                    If DestLang Is Nothing Then
                                        Log("Set language of " & .oPit.Name & " to Default ")
                                        pd.SetValue(Sel, Nothing)
                                    Else
                                        pd.SetValue(Sel, DestLang)
                                        Log("Set language of " & .oPit.Name & " to " & .Language.CultureInfo.DisplayName)
                                    End If
                                    .WaitForLoad = True
                                    Log("Enabling watchdog timer (20s)")
                                    ' 20000 ms is 20 seconds; if LoadComplete has not come by
                                    ' then, WatchdogTimer_Tick ends the whole run.
                                    WatchdogTimer.Interval = 20000
                                    WatchdogTimer.Enabled = True
                                    ActionList.PrevStep()
                                    Exit Do
                                End If
                            End If

                        Case enumActionType.atSaveConditional
                            ' Only designers this run opened are closed, saving changes; ones the
                            ' user already had open stay open, and the references are cleared
                            ' either way.
                            If .HasDesigner AndAlso Not .WasOpen Then
                                .oWnd.Close(vsSaveChanges.vsSaveChangesYes)
                            End If
                            .oPit = Nothing
                            .oHost = Nothing
                            .oDoc = Nothing
                            .oWnd = Nothing
                        Case enumActionType.atIncrementProgress
                            modProgress.IncrementProgressBar()
                    End Select
                Loop

            End With

            ' Also reached when the loop exited to wait for a load; in that case the list is not
            ' finished, so ActionList stays alive for the resume.
            If ActionList.Finished Or Abort Then
                CleanupActionList()
            End If
        Catch ex As Exception
            ' Any exception ends the run as well.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
            CleanupActionList()
        End Try
    End Sub

    ''' <summary>
    ''' Setting ActionList to Nothing makes any later DoNextAction call return at once.
    ''' </summary>
    Private Sub CleanupActionList()
        If spProgress.Visible = True Then
            ShowProjectsList()
        End If
        EnableUserInterface(True)
        ' Must run before ActionList is cleared, since the tab to restore is kept on it.
        SetTabIndex(ActionList.OriginalTabIndex)

        ActionList = Nothing
    End Sub

    Private Sub WatchdogTimer_Tick(sender As System.Object, e As System.EventArgs) Handles WatchdogTimer.Tick

        Try
            Log("Event: WatchdogTimer_Tick -------------------- Watchdog --------------------")



            ' Disabled first so the timeout is reported only once.
            WatchdogTimer.Enabled = False
            Dim sMsg As String
            With ActionList.Current()

                If .Pit Is Nothing Then
                    sMsg = String.Format("Timeout during action {0}", .ActionType.ToString())
                Else
                    sMsg = String.Format("Timeout during action {0} with project item {1}", .ActionType.ToString, .Pit.Name)
                End If
            End With

            ' The message names the action type and, when there is one, the project item, then
            ' suggests the InitializeComponent scanning option.
            sMsg &= vbNewLine & vbNewLine & "If this problem persists, try selecting the option" & vbNewLine & "Scan controls by scanning InitializeComponent()" & vbNewLine & "in the project properties dialog."

            clsMessage.ShowMessage(sMsg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            CleanupActionList()

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Resumes the list after a designer load, continuing from where the set-language step paused.
    ''' </summary>
    Private Sub ActionList_LoadComplete() Handles ActionList.LoadComplete

        Log("Event: LoadComplete")
        DoNextAction()
    End Sub
#End Region 'Actions    

#Region "ActionList"
    ''' <summary>
    ''' Records the state in mUIEnabled and applies it; the language combo additionally needs an
    ''' active project, an active form or control, the IDE in design mode and no build in progress.
    ''' </summary>
    Private Sub EnableUserInterface(UiEnabled As Boolean, Optional RestorePreviousTab As Boolean = True)
        Dim OriginalTabIndex As enumTabNumbers = Tabber.SelectedIndex

        mUIEnabled = UiEnabled

        tsMain.Enabled = UiEnabled

        cboProjects.Enabled = UiEnabled
        cboLangauges.Enabled = UiEnabled AndAlso ActiveProjects.Count > 0 AndAlso Not ActiveFoc Is Nothing AndAlso oDte.Mode = vsIDEMode.vsIDEModeDesign AndAlso oDte.Solution.SolutionBuild.BuildState <> vsBuildState.vsBuildStateInProgress

        ' Only the grid on the selected tab is changed.
        Select Case Tabber.SelectedIndex
            Case enumTabNumbers.tnControls
                tgvControls.Enabled = mUIEnabled
            Case enumTabNumbers.tnSource
                tgvSource.Enabled = mUIEnabled
            Case enumTabNumbers.tnResources
                tgvResources.Enabled = mUIEnabled
        End Select

    End Sub


#End Region
#Region "Helper methods"


    ''' <summary>
    ''' Progress is sized to the designer-backed item count, and each such item is routed to one of
    ''' three scans.
    ''' </summary>
    Private Sub ScanInitializeComponents(MLProject As clsProject)

        Log("ScanInitializeComponents()")
        ' Open editors are saved to disk before scanning starts.
        oDte.ExecuteCommand("File.SaveAll", "")

        InitProgressBar(MLProject.FormsAndControls.WithDesignerCount, String.Format(ml_string(1638, "Scanning InitializeComponent(): {0}"), MLProject.ProjectName))

        ActionPreScanProperties(MLProject)
        ActionPreScanControlsClearGrid(MLProject)

        ' The third-party control flags are reset before the per-component loop.
        MLProject.UsesInfragistics = False
        MLProject.UsesTelerik = False

        GetMaxMLIdForXaml(MLProject)

        For Each foc As clsFormOrControl In MLProject.FormsAndControls.WithDesigner
            ' Ignored modules take precedence over WPF; WPF items are read from XAML, all others
            ' from InitializeComponent.
            If MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
                IgnoreControlsSingleComponent(foc)
            ElseIf IsWPF(foc.UiType) Then
                ScanSingleXamlFile(foc)
            Else

                ScanInitializeComponentsSingleComponent(foc)
            End If
        Next
        ' Post-processing runs once after every item has been handled.
        ActionPostScanControls(MLProject)
    End Sub

#End Region

End Class
