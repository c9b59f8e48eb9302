Option Strict On
Option Explicit On
Option Infer Off
Imports EnvDTE
Imports EnvDTE80
Imports ML
Imports System.ComponentModel.Design
Imports System.Globalization

Partial Public Class ctlToolWindow
   Inherits System.Windows.Forms.UserControl

#Region "SolutionEvents"

   Private Sub SolutionEv_ProjectRenamed(ByVal Proj As EnvDTE.Project, ByVal OldName As String) Handles SolutionEv.ProjectRenamed
      ' Dispatches the call depending on the project type
      Try
         ' Only handle the supported project types
         Select Case Proj.Kind.ToUpper()
            ' Only these project kinds are renamed here. These are the kinds AddProject
            ' accepts, so any other kind falls to Case Else and keeps its entry as it was.
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", _
                 "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", _
                 "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}", _
                 "{20D4826A-C6FA-45DB-90F4-C717570B9F32}", _
                 "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}", _
                 "{E24C65DC-7377-472B-9ABA-BC803B73C61A}", _
                 "{D954291E-2A0B-460D-934E-DC6B0785DB48}", _
                 "{8BB2217D-0F2D-49D1-97BC-3654ED321F3B}", _
                 "{9A19103F-16F7-4668-BE54-9A1E7A4F7556}"
               ' If the project is already known then update its name
               ' and refresh the project properties
               For Each oProject As Object In cboProjects.Items
                  ' NoProject is compared by reference, not by text. The combo must hold the very
                  ' string instance stored in the field, which the solution open and close
                  ' handlers both add.
                  If oProject IsNot NoProject Then
                     Dim MLProject As clsProject = TryCast(oProject, clsProject)
                     If MLProject IsNot Nothing AndAlso MLProject.Project Is Proj Then
                        Dim bIsActive As Boolean = cboProjects.SelectedItem Is MLProject
                        ' Removing and re-adding the project makes the combo re-read its display
                        ' text after ReinitialiseProjectName. The item moves to the end of the
                        ' list.
                        cboProjects.Items.Remove(MLProject)
                        MLProject.ReinitialiseProjectName()
                        cboProjects.Items.Add(MLProject)
                        ' Removing the selected item loses the selection, so it is restored here.
                        ' Selecting it again makes the single active project the selected item
                        ' once more.
                        If bIsActive Then
                           cboProjects.SelectedItem = MLProject
                        End If
                        ' A DTE project appears at most once in the list, so the search stops at
                        ' the first match.
                        Exit For
                     End If
                  End If
               Next oProject
            Case Else
               ' Ignore
         End Select
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

   Private Sub SolutionEv_Opened() Handles SolutionEv.Opened
      ' find all projects in the active solution
      Try
         ' Close all projects
         CloseAllProjects()
         ' Every clsProject still in the list is disposed before Clear drops the reference to it.
         ' The sentinel strings are skipped by TryCast.
         For Each o As Object In cboProjects.Items
            Dim MLProject As clsProject = TryCast(o, clsProject)
            If MLProject IsNot Nothing Then MLProject.Dispose()
         Next
         cboProjects.Items.Clear()
         NoProject = MLString.ml_string(1017, "<No project selected>")
         cboProjects.Items.Add(NoProject)
         cboProjects.SelectedItem = NoProject
         SelectProjects = MLString.ml_string(2189, "<Select projects>")
         cboProjects.Items.Add(SelectProjects)
         ' Solution.Projects is a COM collection indexed from 1 to Count.
         For i As Integer = 1 To oDte.Solution.Projects.Count
            Dim foundProj As EnvDTE.Project = oDte.Solution.Projects.Item(i)
            If foundProj IsNot Nothing Then
               AddProject(foundProj)
            End If
         Next i
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

   Private Sub SolutionEv_AfterClosing() Handles SolutionEv.AfterClosing
      Try
         ' An edit still open in the grid is ended before the projects go away.
         If LangEdit IsNot Nothing Then
            Dim tg As TreeGridViewVirtual.TreeGridView = CType(LangEdit.EditingControlDataGridView, TreeGridViewVirtual.TreeGridView)
            ' The flag is set before CurrentCell moves. Moving the current cell ends the edit, and
            ' whatever runs at that point must already see the edit as cancelled.
            mEditCancelled = True
            tg.CurrentCell = tg.Rows(LangEdit.EditingControlRowIndex).Cells(0)
         End If
         ' Projects are closed before their clsProject objects are disposed and the list is
         ' cleared.
         CloseAllProjects()

         For Each o As Object In cboProjects.Items
            Dim MLProject As clsProject = TryCast(o, clsProject)
            If MLProject IsNot Nothing Then MLProject.Dispose()
         Next
         cboProjects.Items.Clear()
         ' New sentinel strings are stored each time and added as the only two items, NoProject
         ' first. Every later comparison by reference must use these current fields.
         NoProject = MLString.ml_string(1017, "<No project selected>")
         cboProjects.Items.Add(NoProject)
         cboProjects.SelectedItem = NoProject
         SelectProjects = MLString.ml_string(2189, "<Select projects>")
         cboProjects.Items.Add(SelectProjects)
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

#End Region

#Region "Events of ProjectItems"

   Private Sub ProjectItemsEv_ItemAdded(ByVal ProjectItem As EnvDTE.ProjectItem) Handles ProjectItemsEv.ItemAdded
   End Sub

   Private Sub ProjectItemsEv_ItemRemoved(ByVal ProjectItem As EnvDTE.ProjectItem) Handles ProjectItemsEv.ItemRemoved
      ' Dissociate the file from forms and the project
      Try
         ' Only active projects are looked at. Items removed from inactive projects leave their
         ' records untouched.
         For Each MLProject As clsProject In ActiveProjects
            If MLProject.Project Is ContainingProjectOrNothing(ProjectItem) Then
               ' Remove the form if either the .resx- or .designer-file was removed
               With MLProject.FormsAndControls
                  ' The loop runs backwards so RemoveAt does not shift items that are still to be
                  ' checked.
                  For i As Integer = .Count - 1 To 0 Step -1
                     If .Item(i).MainPit Is ProjectItem OrElse .Item(i).DesignerPit Is ProjectItem Then
                        .RemoveAt(i)
                     End If
                  Next i
               End With

               ' Remove the resource-file
               With MLProject.FormsAndControls.Files
                  ' Backwards for the same reason as the loop above.
                  For i As Integer = .Count - 1 To 0 Step -1
                     If .Item(i).Pit Is ProjectItem Then
                        .RemoveAt(i)
                     End If
                  Next i
               End With

               ' Nothing more to do
               Exit For
            End If
         Next MLProject
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

   Private Sub ProjectItemsEv_ItemRenamed(ByVal ProjectItem As EnvDTE.ProjectItem, ByVal OldName As String) Handles ProjectItemsEv.ItemRenamed
      Try
         For Each MLProject As clsProject In ActiveProjects
            If MLProject.Project Is ContainingProjectOrNothing(ProjectItem) Then
               ' Remove old translations from the file record because the file has changed
               Dim File As clsFile

               ' The file record is still keyed by the old name, so it is looked up by OldName
               ' before the component is renamed.
               File = MLProject.FormsAndControls.Files.FindByInternalName(OldName)
               If File IsNot Nothing Then
                  File.Reinit()
               End If

               ' Check that this is with a form or control in the ProgrammingProject.properties file
               ' and if identified replace the current name in the record with the new name.

               MLProject.ProjectInfo.RenameComponent(OldName, ProjectItem.Name)

               ' Saves ProgrammingProject.properties
               MLProject.ProjectInfo.SaveProperties()

               ' Nothing more to do
               Exit For
            End If
         Next MLProject
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

#End Region

#Region "Events of CodeModel"

   Private Sub CodeModelEv_ElementChanged(ByVal Element As CodeElement, ByVal Change As vsCMChangeKind) Handles CodeModelEv.ElementChanged
   End Sub

#End Region

#Region "Events of Windows"
   '
   '  Find the MLProject of the window's project, and select the active form
   '  It is called when the window is activated or the Language field is clicked by the user
   '
   Private Sub WindowEv_WindowActivated(ByVal GotFocus As EnvDTE.Window, ByVal LostFocus As EnvDTE.Window) Handles WindowEv.WindowActivated
      ' A window is now active
      Try
         ' Work out if the user has moved the Activation within Language field
         ' because they have clicked the Language field.  If the user has just 
         ' clicked the Active Lanugage field then bInternalUpdate is True
         If Not bInternalUpdate AndAlso GotFocus.Project IsNot Nothing Then
            Dim ci As CultureInfo
            Dim mi As MyCultureInfo
            ' Find the project associated with this project. Because this project 
            ' has just had some activity.
            Dim MLProject As clsProject = Nothing
            For Each p As clsProject In ActiveProjects
               If p.Project Is GotFocus.Project Then
                  MLProject = p
                  Exit For
               End If
            Next p

            ' First thing is to see if we want to goto a specific line in the current active window
            ' to do this we will see if the active window can be converted to a Text Window and if
            ' it can then as long as the project being worked on is a project that is supported
            ' then we permit the control
            If TypeOf GotFocus.Object Is TextWindow OrElse TypeOf GotFocus.Object Is HTMLWindow Then
               ' Go to line is only offered for text or HTML windows that belong to an active
               ' project.
               If MLProject IsNot Nothing Then
                  ' Active window is a text widow i.e. .VB or ASP file.
                  tsbGotoLine.Enabled = True
               Else
                  tsbGotoLine.Enabled = False
               End If
            Else
               tsbGotoLine.Enabled = False
            End If
            '
            ' now work out the language active
            '
            ' Stop listening to the component changes of the previous designer
            If iCCS IsNot Nothing Then
               RemoveHandler iCCS.ComponentChanged, AddressOf OnComponentChanged
               iCCS = Nothing
            End If

            ' See if the ActiveLanguage field cbo Languages and light up the control
            ' and activate the event when the users changes the field
            If TypeOf GotFocus.Object Is IDesignerHost OrElse TypeOf GotFocus.Object Is HTMLWindow Then
               If MLProject IsNot Nothing Then
                  Dim pit As EnvDTE.ProjectItem = GotFocus.Document.ProjectItem
                  ' A .resx window is not mapped to a form or control, so the language combo is
                  ' disabled for it.
                  If String.Compare(DotExtension(pit), ".resx") = 0 Then
                     ActiveFoc = Nothing
                  Else
                     ActiveFoc = MLProject.FormsAndControls.FindByProjectItem(pit, mUIEnabled)
                  End If
                  If ActiveFoc IsNot Nothing Then
                     ActiveComponentName = ActiveFoc.InternalName
                     Dim bLangFound As Boolean
                     ' Web projects and projects with alternative support take the language from
                     ' ActiveFoc.CurrentLanguage, not from a designer property. iActiveDesigner is
                     ' therefore cleared.
                     If MLProject.WebProject OrElse MLProject.AlternativeSupport Then
                        ' The language combo is only usable when the UI is enabled, the IDE is in
                        ' design mode and no build is running. The designer branch below uses the
                        ' same rule.
                        cboLangauges.Enabled = mUIEnabled AndAlso oDte.Mode = vsIDEMode.vsIDEModeDesign AndAlso Not (oDte.Solution.SolutionBuild.BuildState = vsBuildState.vsBuildStateInProgress)
                        iActiveDesigner = Nothing
                        If ActiveFoc.CurrentLanguage Is Nothing Then
                           ci = CultureInfo.InvariantCulture
                        Else
                           ci = ActiveFoc.CurrentLanguage.CultureInfo
                        End If
                        bLangFound = False
                        For Each mi In cboLangauges.Items
                           If mi.CultureInfo.Equals(ci) Then
                              bInternalUpdate = True
                              cboLangauges.SelectedItem = mi
                              bInternalUpdate = False
                              bLangFound = True
                              Exit For
                           End If
                        Next mi
                        ' If the form's language is not in the combo, the invariant entry is
                        ' shown. If that is missing as well, the selection stays as it was.
                        If Not bLangFound Then
                           ' Show the invariant language instead
                           ci = CultureInfo.InvariantCulture
                           For Each mi In cboLangauges.Items
                              If mi.CultureInfo.Equals(ci) Then
                                 bInternalUpdate = True
                                 cboLangauges.SelectedItem = mi
                                 bInternalUpdate = False
                                 bLangFound = True
                                 Exit For
                              End If
                           Next mi
                        End If
                     ElseIf TypeOf GotFocus.Object Is IDesignerHost Then
                        iActiveDesigner = CType(GotFocus.Object, IDesignerHost)
                        Dim oRoot As Object = iActiveDesigner.RootComponent
                        If oRoot IsNot Nothing Then
                           ' The designer's Language property holds a CultureInfo. A value of
                           ' Nothing means the invariant language.
                           ci = CType(System.ComponentModel.TypeDescriptor.GetProperties(oRoot)("Language").GetValue(oRoot), CultureInfo)
                           If ci Is Nothing Then
                              ci = CultureInfo.InvariantCulture
                           End If
                           ' The language is shown before iCCS is hooked up. ShowDesignerLanguage
                           ' may set the designer's Language, and no handler is attached while
                           ' that happens.
                           ShowDesignerLanguage(MLProject, ci)
                           cboLangauges.Enabled = mUIEnabled AndAlso oDte.Mode = vsIDEMode.vsIDEModeDesign AndAlso Not (oDte.Solution.SolutionBuild.BuildState = vsBuildState.vsBuildStateInProgress)
                           iCCS = CType(iActiveDesigner.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                           AddHandler iCCS.ComponentChanged, AddressOf OnComponentChanged
                        Else
                           cboLangauges.Enabled = False
                        End If
                     End If
                  Else
                     cboLangauges.Enabled = False
                  End If
               Else
                  cboLangauges.Enabled = False
               End If
            Else
               cboLangauges.Enabled = False
            End If
         Else
            ' Change of Active Language was result of user click on field or Internal update
         End If
      Catch ex As System.Exception
         ' Errors here are only written to the output pane. No message box is shown and nothing is
         ' cleaned up.
         oOutputPane.OutputString("Unhandled error WindowEv_WindowActivated()" & vbCrLf)
         oOutputPane.OutputString(ex.GetType().ToString & vbCrLf)
         oOutputPane.OutputString(ex.Message & vbCrLf)
         oOutputPane.OutputString(ex.StackTrace & vbCrLf)
      End Try
   End Sub

   Private Sub WindowEv_WindowClosing(ByVal Window As EnvDTE.Window) Handles WindowEv.WindowClosing
      Dim adoc As EnvDTE.Document
      Dim aWin As EnvDTE.Window
      ' A window has been closed
      If tsbGotoLine.Enabled Then
         adoc = oDte.ActiveDocument()
         If adoc Is Nothing Then
            tsbGotoLine.Enabled = False
         Else
            aWin = adoc.ActiveWindow()
            If aWin Is Nothing Then
               tsbGotoLine.Enabled = False
            Else
               If Window Is aWin Then
                  tsbGotoLine.Enabled = False
               End If
            End If
         End If
      End If
      If cboLangauges.Enabled Then
         adoc = oDte.ActiveDocument()
         If adoc Is Nothing Then
            ' No active window so turn of the Language field
            cboLangauges.Enabled = False
         Else
            aWin = adoc.ActiveWindow()
            If aWin Is Nothing Then
               cboLangauges.Enabled = False
            Else
               If Window Is aWin Then
                  cboLangauges.Enabled = False
               End If
            End If
         End If
      End If
   End Sub

#End Region

#Region "Events of Build"

   Private Sub BuildEv_OnBuildBegin(ByVal Scope As EnvDTE.vsBuildScope, ByVal Action As EnvDTE.vsBuildAction) Handles BuildEv.OnBuildBegin
      ' A build action has started, so disable the Language controls
      Try
         ' Free all the control's and forms meta data
         For Each MLProject As clsProject In ActiveProjects
            ' Metadata of every active project is freed when any build begins.
            MLProject.FreeMetaData()
         Next MLProject

         cboLangauges.Enabled = False
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

   Private Sub BuildEv_OnBuildDone(ByVal Scope As EnvDTE.vsBuildScope, ByVal Action As EnvDTE.vsBuildAction) Handles BuildEv.OnBuildDone
      ' A build action has finished, so check the condition of the Language field and enable it if appropriate
      Try
         ' The activation logic is re-run for the current window with LostFocus as Nothing. With
         ' no active window it throws, and the error is ignored.
         WindowEv_WindowActivated(oDte.ActiveWindow, Nothing)
      Catch ex As System.Exception
         ' Ignore the error since there is NO active window
      End Try
   End Sub

#End Region

#Region "Events of Debugger"

   Private Sub DebuggerEv_OnEnterDesignMode(ByVal Reason As EnvDTE.dbgEventReason) Handles DebuggerEv.OnEnterDesignMode
      ' The debugger has entered design mode, so check the condition of the Language field and enable it if appropriate
      Try
         WindowEv_WindowActivated(oDte.ActiveWindow, Nothing)
      Catch ex As System.Exception
         ' Ignore the error since there is NO active window
      End Try
   End Sub

   Private Sub DebuggerEv_OnEnterRunMode(ByVal Reason As EnvDTE.dbgEventReason) Handles DebuggerEv.OnEnterRunMode
      ' The debugger has entered run mode, so disable the language controls
      Try
         cboLangauges.Enabled = False
      Catch ex As System.Exception
         ' Ignore the error since it IS (should always be) OK
      End Try
   End Sub

#End Region

#Region "Events of Command Bar Buttons"

   Private Sub GotoLineEv_Click(ByVal CommandBarControl As Object, ByRef Handled As Boolean, ByRef CancelDefault As Boolean) Handles GotoLineEv.Click
      ' A command bar button that's associated with this event handler has been clicked, so execute the action
      Try
         GotoLine()
         ' Handled tells the IDE the command was carried out here.
         Handled = True
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

#End Region

#Region "Helper Functions"

   Private Function getImage(ByVal newIcon As System.Drawing.Icon) As stdole.IPictureDisp
      Dim newImage As stdole.IPictureDisp = Nothing
      Try
         Dim ilst As New ImageList
         ilst.Images.Add(newIcon)
         ' On any failure Nothing is returned, so callers must accept a missing image.
         newImage = OLECvt.Convert(ilst.Images(0))
      Catch ex As System.Exception
         'ignore
      End Try
      Return newImage
   End Function

   Private Sub AddProject(ByVal Proj As EnvDTE.Project)
      Select Case Proj.Kind.ToUpper()
         Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", _
              "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", _
              "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}", _
              "{20D4826A-C6FA-45DB-90F4-C717570B9F32}", _
              "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}", _
              "{E24C65DC-7377-472B-9ABA-BC803B73C61A}", _
              "{D954291E-2A0B-460D-934E-DC6B0785DB48}", _
              "{8BB2217D-0F2D-49D1-97BC-3654ED321F3B}", _
              "{9A19103F-16F7-4668-BE54-9A1E7A4F7556}"

            ' New project instantiated. The constructor initialises it from its first read of the project's Programming.Properties file
            Dim NewProject As New clsProject(Proj)

            ' Condition added because adding MLRuntime project to a solution causes the AfterOpening and AfterClosing events to fire
            If Not NewProject.ResourceDll AndAlso String.Compare(NewProject.ProjectName, "MLRuntime", True) <> 0 Then
               ' Add project to the project list
               cboProjects.Items.Add(NewProject)
            Else
               NewProject.Dispose()
            End If

            ' Not necessary to add information to the OtherProjects sub-structure
            ' because that happens when the resource Dll project file references and using statments are initialised

         Case "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}"
            ' Note the solution does not have a ProjectItems property
            ' must add all the projects contained in a solution folder of the Solution
            ' Note. A solution folder can have sub-projects of its own.
            AddProjectsInSolutionFolder(Proj)
         Case Else
            ' Projects of other types are not handled
      End Select
   End Sub

   Private Sub AddProjectsInSolutionFolder(ByVal Folder As EnvDTE.Project)
      For Each PrjItem As ProjectItem In Folder.ProjectItems
         ' Folder items that are plain files have no SubProject and are skipped.
         If PrjItem.SubProject IsNot Nothing AndAlso TypeOf PrjItem.SubProject Is EnvDTE.Project Then
            Dim SubProject As Project = PrjItem.SubProject
            AddProject(SubProject)
         End If
      Next PrjItem
   End Sub

   Private Sub ShowDesignerLanguage(ByVal MLProject As clsProject, ByVal ci As CultureInfo)
      Dim mi As MyCultureInfo
      Dim bLangAdded As Boolean

      ' Displays the language of the current designer
      If ci Is Nothing Then ci = CultureInfo.InvariantCulture

      ' If the designer language is not part of the Tranlation table then ask whether to add it
      bLangAdded = False
      For Each mi In cboLangauges.Items
         If mi.CultureInfo.Equals(ci) Then
            bInternalUpdate = True
            cboLangauges.SelectedItem = mi
            bInternalUpdate = False
            bLangAdded = True
            Exit For
         End If
      Next mi

      ' A designer language that is not in the combo leads to a question whether to add it to the
      ' project.
      If Not bLangAdded Then
         Dim res As System.Windows.Forms.DialogResult
         ' The message box changes window activation. The flag keeps WindowActivated from
         ' re-entering while the question is shown.
         bInternalUpdate = True
         res = clsMessage.ShowMessage(MLString.ml_string(224, "Do you want to add") & vbNewLine & ci.DisplayName & vbNewLine & MLString.ml_string(225, "to the Multi-Language project?"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
         bInternalUpdate = False
         If res = System.Windows.Forms.DialogResult.Yes Then
            AddLanguageToProject(MLProject, ci)
            ' iActiveDesigner is set on every path that reaches here: the designer branch of
            ' WindowActivated and the handler that branch attaches.
            Dim oRoot As Object = iActiveDesigner.RootComponent
            ' If OnComponentChanged is attached, this SetValue raises it again for Language. The
            ' repeat ends only once ci is found in cboLangauges.
            System.ComponentModel.TypeDescriptor.GetProperties(oRoot)("Language").SetValue(oRoot, ci)
         Else
            ' Change designer language to Invariant
            ci = CultureInfo.InvariantCulture
            For Each mi In cboLangauges.Items
               If mi.CultureInfo.Equals(ci) Then
                  bInternalUpdate = True
                  cboLangauges.SelectedItem = mi
                  bInternalUpdate = False
                  Exit For
               End If
            Next mi
         End If
      End If
   End Sub

   Private Sub AddLanguageToProject(ByVal MLProject As clsProject, ByVal ci As CultureInfo)
      ' Add a new language
      Dim NewCIWithSupport As New MyCultureInfo(ci)

      ' Now we know we have support for the language to be added
      NewCIWithSupport.InitMicrosoftTranslatorSupport()
      ' InitGoogleTranslatorSupport
      NewCIWithSupport.InitGoogleTranslatorSupport()

      ' Add to the Project Language table
      ' This add the language to the Project language table, add columns for the
      ' resource dll and resources
      MLProject.Languages.AddToPdb(NewCIWithSupport, MLProject.TranslationStore)

      ' The Project Language table has been changed by adding one language
      ReinitAfterAddingLanguage(MLProject, True)
   End Sub

   Private Sub OnComponentChanged(ByVal sender As Object, ByVal ce As System.ComponentModel.Design.ComponentChangedEventArgs)
      Try
         ' Only changes to the Language member are handled. Other component edits are ignored.
         If ce.Member IsNot Nothing AndAlso ce.Member.Name = "Language" Then
            Dim MLProject As clsProject = Nothing
            ' MLProject stays Nothing when no form or control is active.
            If ActiveFoc IsNot Nothing Then
               MLProject = ActiveFoc.MLProject
            End If
            ShowDesignerLanguage(MLProject, CType(ce.NewValue, System.Globalization.CultureInfo))
         End If
      Catch ex As System.Exception
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

#End Region

   Private Sub cboProjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProjects.SelectedIndexChanged
      Try
         Dim ProjectsGF As System.ComponentModel.BindingList(Of clsProject)
         Dim NewActiveProjects As List(Of clsProject)
         Dim dr As System.Windows.Forms.DialogResult
         Dim Init As Boolean

         ' Choosing the SelectProjects entry opens the multi-select dialog instead of making one
         ' project active.
         If cboProjects.SelectedItem Is SelectProjects Then
            ' Create the parameter for frmSelectProject
            ProjectsGF = New System.ComponentModel.BindingList(Of clsProject)
            For Each o As Object In cboProjects.Items
               If TypeOf o Is clsProject Then
                  Dim MLProject As clsProject = CType(o, clsProject)
                  ' All listed projects are reset and unselected first. Only the currently active
                  ' ones are then marked Selected, so the dialog starts from the present state.
                  MLProject.InitInactive()
                  MLProject.Selected = False
                  ProjectsGF.Add(CType(o, clsProject))
               End If
            Next
            For Each MLProject As clsProject In ActiveProjects
               MLProject.Selected = True
            Next MLProject

            ' Open the dialog to select projects
            Using sp As New frmSelectProjects
               dr = sp.SelectProjects(ProjectsGF)
            End Using
            If dr = System.Windows.Forms.DialogResult.OK Then
               ' Initialisation of new active projects in the result of dialog
               ' Populate the list of new active projects
               NewActiveProjects = New List(Of clsProject)
               ' Close the project which are in the ActiveProjects list 
               ' and not in the NewActiveProjects list
               For Each MLProject As clsProject In ActiveProjects
                  If Not MLProject.Selected Then
                     NewActiveProjects.Add(MLProject)
                  End If
               Next MLProject
               For Each MLProject As clsProject In NewActiveProjects
                  ' Close before initialsing new projects
                  ProjectClose(MLProject)
               Next MLProject
               ' Initialise the projects which are not in the ActiveProjects list 
               ' and are in the NewActiveProjects list
               For Each MLProject As clsProject In ProjectsGF
                  ' Projects that are already active are not initialised again.
                  If MLProject.Selected AndAlso Not ActiveProjects.Contains(MLProject) Then
                     ' Init project silently
                     ProjectInit(MLProject, True)
                  End If
               Next MLProject
            End If
         Else
            ' the user has changed the active project in the dropdown list of projects
            If ActiveProjects.Count = 1 AndAlso ActiveProjects(0) Is cboProjects.SelectedItem Then
               Init = False
            Else
               Init = True
            End If

            If Init Then
               ' Close all projects
               CloseAllProjects()

               ' Choosing NoProject only closes all projects.
               If cboProjects.SelectedItem IsNot Nothing AndAlso cboProjects.SelectedItem IsNot NoProject Then
                  ' The user has selected a new project to be active

                  ' Initialise the project but notify that the initialisation is on demand
                  ProjectInit(CType(cboProjects.SelectedItem, clsProject), False)
               End If
            End If
         End If
      Catch ex As System.Exception
         ' Catch all errors which may occur (hopefully) after ProjectReinit exits in which case the project's Language field will have a valid
         ' value if the original value was selected by the user.
         ShowErrorAndCleanUp(ex, "Unhandled error", True)
      End Try
   End Sub

End Class
