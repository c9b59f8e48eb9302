' Finds out-of-date entries in each active project's database and lets the user rename or remove
' them, through a wizard with four pages: an information page, missing components, missing
' controls, and unused string IDs. Wiz_AfterMovePage rebuilds a page's list each time that page
' becomes current and binds it to a binding source or grid. The button handlers act on the current
' row, save the project at once and drop the row from the list. Deleted string IDs collect in
' mRemoved across page visits. After the modal dialog closes, ShowCleanupDialog uses them to clear
' matching IDs from the global trees.
Imports WizardBase.WizardBase
Imports MlRuntime.MLString

Imports EnvDTE
Imports System.ComponentModel
Imports Wintellect.PowerCollections

Public Class frmCleanup
    ''' <summary>
    ''' Records whether Finish or Cancel closed the dialog; it is reset to Cancel before each
    ''' showing.
    ''' </summary>
    Dim Response As DialogResult = DialogResult.Cancel

    ''' <summary>
    ''' Blocks until Finish or Cancel sets DialogResult. The caller receives OK in every case.
    ''' Database edits from the buttons are saved as they happen, so the tree cleanup runs whichever
    ''' button closed the dialog.
    ''' </summary>
    Public Function ShowCleanupDialog() As DialogResult
        Response = DialogResult.Cancel
        Response = Me.ShowDialog(controlToolWindow)

        ' mRemoved stays Nothing until the string-ID page has been shown once, and no ID can be
        ' deleted before then.
        If mRemoved IsNot Nothing Then
            RemoveReferencesToRemovedIDs(mRemoved)
        End If

        Return DialogResult.OK
    End Function

    Private Sub Wiz_HelpButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wiz.HelpButtonClick
        Try
            ' The help topic comes from the keyword HelpProvider1 holds for this form. Any failure
            ' is shown in frmError so it does not escape the event handler.
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim Err As New frmError
            Err.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Neither Cancel nor PageMoveToNum is changed, so every page move goes ahead as requested.
    ''' </summary>
    Private Sub Wiz_BeforeMovePage(ByVal Direction As WizardBase.GHPWizNavMoveDirection, ByVal WizPageCurrent As WizardBase.WizardStep, ByVal WizPageMoveTo As WizardBase.WizardStep, ByVal PageCurrentNum As Integer, ByRef PageMoveToNum As Integer, ByRef Cancel As Boolean) Handles Wiz.BeforeMovePage

    End Sub

    ''' <summary>
    ''' Each page's data is rebuilt whenever that page becomes current. Going back and then forward
    ''' again rescans the projects, so the lists reflect renames and removals already made.
    ''' </summary>
    Private Sub Wiz_AfterMovePage(ByVal Direction As WizardBase.GHPWizNavMoveDirection, ByVal WizPageLast As WizardBase.WizardStep, ByVal WizPageCurrent As WizardBase.WizardStep, ByVal PageMoveFromNum As Integer, ByVal PageCurrentNum As Integer) Handles Wiz.AfterMovePage
        If WizPageCurrent Is stepInfo Then

            ' Each ml_string call supplies a text number and its default wording. The localized
            ' pieces are joined into one HTML fragment for the browser control.
            WebBrowser1.DocumentText = "<div style='font-family: Sans-serif;line-height:1.3em'>" &
             ml_string(1914, "The project database may contain information which is out of date:") & "<ul>" &
             ml_string(1915, "  <li>References to component which have been removed or renamed</li>") &
             ml_string(1916, "  <li>References to controls which have been removed or renamed</li>") &
             ml_string(1917, "  <li>String IDs and translations which are no longer used</li>") &
             "</ul>" &
             ml_string(1918, "This wizard shows these items in three steps.<br><br>") &
             ml_string(1919, "If a component or a control has been renamed, you can fix it by selecting the new name from a list.") &
            "</div>"
        ElseIf WizPageCurrent Is stepComponents Then
            ' Scan all projects
            MissingComponents = New BindingList(Of clsProjectAndComponent)

            For Each Project In ActiveProjects
                ' The component names this project's database holds entries for.
                Dim ComponentsInDB As ICollection(Of String) = Project.ProjectInfo.Components

                ' The internal names of the forms and controls the project has now. One list per
                ' project is shared by all of that project's missing entries as their rename
                ' choices.
                Dim FormsInProject As New List(Of String)
                For Each FormOrControl In Project.FormsAndControls
                    FormsInProject.Add(FormOrControl.InternalName)
                Next

                For Each Component As String In ComponentsInDB
                    ' A component is missing when the database names it but the project has no
                    ' form or control with that internal name, nor an .rc file a dialog or menu
                    ' of that name in the controls tree. The project's current names are passed
                    ' along as the choices for a rename.
                    Dim Node As clsLanguageGridRow = FindComponentInControlsTreeByInternalName(Project, Component)
                    ' Example: the database names FormA and FormB, the project has only FormA, and
                    ' FormB has no .rc node. One row is added, for FormB.
                    If Not FormsInProject.Contains(Component) AndAlso Not (Node IsNot Nothing AndAlso Node.File IsNot Nothing AndAlso Node.File.InternalName.EndsWith(".rc", StringComparison.OrdinalIgnoreCase)) Then
                        MissingComponents.Add(New clsProjectAndComponent(Project, Component, FormsInProject))
                    End If
                Next
            Next

            ' Clearing the remembered project afterwards makes the next selection change reload
            ' the list of existing names.
            bsMissingComponents.DataSource = MissingComponents
            mSelectedProject = Nothing

        ElseIf WizPageCurrent Is stepControls Then

            ' Only components still present in the project are checked here. Components missing as
            ' a whole belong to the previous page.
            MissingControls = New BindingList(Of clsProjectAndComponent)

            For Each Project In ActiveProjects
                Dim ProjectInfo As IProjectInfo = Project.ProjectInfo
                Dim ComponentsInProject As New List(Of String)
                For Each FormOrControl In Project.FormsAndControls
                    ComponentsInProject.Add(FormOrControl.InternalName)
                Next

                For Each Component As String In ComponentsInProject
                    Dim Properties = ProjectInfo.PropertiesForComponent(Component)
                    ' A component with no stored properties has no controls to compare, so it is
                    ' skipped.
                    If Properties.Count > 0 Then
                        ' The PowerCollections Set ignores duplicate adds, so a control name found
                        ' in both trees is held once.
                        Dim ControlsInTree As New [Set](Of String)

                        ' Get the controls in the tree
                        Dim Ctrl As clsLanguageGridRow = FindComponentInControlsTreeByInternalName(Project, Component)
                        If Ctrl IsNot Nothing Then
                            GetControlNames(Ctrl.Nodes, ControlsInTree)
                        End If
                        ' Names from the resources tree join those from the controls tree. A
                        ' control counts as present if either tree has it.
                        Ctrl = FindComponentInResourcesTreeByInternalName(Project, Component)
                        If Ctrl IsNot Nothing Then
                            GetControlNames(Ctrl.Nodes, ControlsInTree)
                        End If

                        ' Fill controls in DB
                        Dim ControlsInDB As New [Set](Of String)
                        For Each ControlProperty As IControlProperty In Properties
                            Dim RawCName As String = ControlProperty.Name
                            ' The control name is the part of the property name before the first
                            ' dot. For example, "Label1.Text" gives "Label1". A name with no dot,
                            ' or with a dot at index 0, adds nothing.
                            Dim FirstDot As Integer = RawCName.IndexOf("."c)
                            If FirstDot > 0 Then
                                RawCName = RawCName.Substring(0, FirstDot)
                                ControlsInDB.Add(RawCName)
                            End If
                        Next

                        ' Compare controls in tree to controls in DB
                        For Each FormOrControl In ControlsInDB
                            ' Each database control absent from the merged tree set becomes a row.
                            ' The set itself is passed as that row's rename choices.
                            If Not ControlsInTree.Contains(FormOrControl) Then
                                MissingControls.Add(New clsProjectAndComponent(Project, Component, FormOrControl, ControlsInTree))
                            End If
                        Next
                    End If
                Next
            Next

            ' As on the components page, the remembered project is cleared after binding.
            bsMissingControls.DataSource = MissingControls
            mSelectedProject = Nothing

        ElseIf WizPageCurrent Is stepStringIDs Then
            ' The state for this step is rebuilt each time the step is shown, except the record of
            ' deleted IDs, which is kept until the dialog closes.
            mMapOfUsedIDs = New Dictionary(Of ITranslationStore, UsedIDsInStore)
            ' The list is created only once, so IDs deleted on earlier visits to this page still
            ' reach ShowCleanupDialog.
            If mRemoved Is Nothing Then mRemoved = New List(Of UnusedID)
            mBlTranslations = New SortableBindingList(Of clsBooleanAndTranslation)
            ' ArrayOfUsedStringIDs fills the map. Each value supplies the store, the projects
            ' using it and a per-ID used flag, all of which are read below.
            ArrayOfUsedStringIDs(Nothing, mMapOfUsedIDs)
            For Each UsedInfoForLang In mMapOfUsedIDs.Values
                ' The language tag comes from the first project of the store, so the code requires
                ' ProjectList to be non-empty. Every project sharing the store is read in that one
                ' language.
                Dim IetfLanguage As String = UsedInfoForLang.ProjectList(0).OriginalIetfTag
                Dim ts As ITranslationStore = UsedInfoForLang.TransStore
                Dim OriginalTranslations As ICollection(Of ITranslation) = ts.TranslationsForLang(IetfLanguage, ITranslationStore.SortTranslations.stStringIDAscending)
                ' The names of the projects sharing the store, joined with commas without spaces,
                ' for example "App,Lib".
                Dim ProjectString As String = ""
                For Each Proj In UsedInfoForLang.ProjectList
                    If ProjectString.Length = 0 Then
                        ProjectString = Proj.ProjectName
                    Else
                        ProjectString &= "," & Proj.ProjectName
                    End If
                Next

                For Each Translation As ITranslation In OriginalTranslations
                    ' A translation becomes a row only if its ID is not flagged as used in this
                    ' store.
                    If Not UsedInfoForLang.UsedIDs(Translation.ID) Then
                        mBlTranslations.Add(New clsBooleanAndTranslation(Translation, ts, ProjectString))
                    End If
                Next
            Next
            ' The grid keeps its designer columns instead of generating them, and the rows start
            ' sorted by string ID, ascending.
            dgvStrings.AutoGenerateColumns = False
            dgvStrings.DataSource = mBlTranslations
            dgvStrings.Sort(colStringID, System.ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Setting the form's DialogResult ends the modal ShowDialog call and gives the owner back.
    ''' </summary>
    Private Sub Wiz_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wiz.FinishButtonClick
        Response = DialogResult.OK
        Me.DialogResult = Response
    End Sub

    ''' <summary>
    ''' Setting the form's DialogResult ends the modal ShowDialog call and gives the owner back.
    ''' </summary>
    Private Sub Wiz_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wiz.CancelButtonClick
        Response = DialogResult.Cancel
        Me.DialogResult = Response
    End Sub

    ''' <summary>
    ''' Rows for the two missing-item pages. They are replaced whenever their page is shown.
    ''' </summary>
    Private MissingComponents As BindingList(Of clsProjectAndComponent)
    Private MissingControls As BindingList(Of clsProjectAndComponent)

    ''' <summary>
    ''' The project whose name list is currently bound as rename choices. Moving between rows of the
    ''' same project then does not rebind.
    ''' </summary>
    Private mSelectedProject As clsProject = Nothing

    ''' <summary>
    ''' Keeps the existing-components list in step with the selected missing component. It rebinds
    ''' only when the project changes, because rows of one project share one name list.
    ''' </summary>
    Private Sub bsProjectAndComponent_CurrentItemChanged(sender As Object, e As EventArgs) Handles bsMissingComponents.CurrentItemChanged
        Dim PAC As clsProjectAndComponent = TryCast(bsMissingComponents.Current, clsProjectAndComponent)
        If PAC Is Nothing Then
            mSelectedProject = Nothing
            bsExistingComponents.DataSource = Nothing
        Else
            If mSelectedProject IsNot PAC.Project Then
                mSelectedProject = PAC.Project
                bsExistingComponents.DataSource = PAC.ExistingItems
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the rename choices of the selected missing-control row, and clears them when no row is
    ''' current.
    ''' </summary>
    Private Sub bsMissingControls_CurrentItemChanged(sender As Object, e As EventArgs) Handles bsMissingControls.CurrentItemChanged
        Dim PAC As clsProjectAndComponent = TryCast(bsMissingControls.Current, clsProjectAndComponent)
        If PAC Is Nothing Then
            bsExistingControls.DataSource = Nothing
        Else
            If mSelectedProject IsNot PAC.Project Then
                bsExistingControls.DataSource = PAC.ExistingItems
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs both a selected missing component and a selected existing name; a null or empty name
    ''' counts as no choice. The rename is saved immediately, and removing the row from the
    ''' BindingList updates the grid.
    ''' </summary>
    Private Sub btRenamed_Click(sender As Object, e As EventArgs) Handles btComponentRenamed.Click
        Try
            Dim PAC As clsProjectAndComponent = TryCast(bsMissingComponents.Current, clsProjectAndComponent)
            If PAC Is Nothing Then
                clsMessage.ShowMessage(ml_string(1920, "Nothing seleted in the list of missing components"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim newName As String = TryCast(bsExistingComponents.Current, String)
            If String.IsNullOrEmpty(newName) Then
                clsMessage.ShowMessage(ml_string(1921, "Nothing seleted in the list of existing components"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim MLProject As clsProject = PAC.Project
            Dim ProjectInfo As IProjectInfo = MLProject.ProjectInfo

            MLProject.ProjectInfo.RenameComponent(PAC.ComponentName, newName)
            MLProject.ProjectInfo.SaveProperties()
            MissingComponents.Remove(PAC)

        Catch ex As Exception
            Using Err As New frmError
                Err.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Drops every database reference to the selected component and saves at once. Cancel does not
    ''' undo this.
    ''' </summary>
    Private Sub btRemove_Click(sender As Object, e As EventArgs) Handles btRemoveComponent.Click
        Try
            Dim PAC As clsProjectAndComponent = TryCast(bsMissingComponents.Current, clsProjectAndComponent)
            If PAC Is Nothing Then
                clsMessage.ShowMessage(ml_string(1920, "Nothing seleted in the list of missing components"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim MLProject As clsProject = PAC.Project
            Dim ProjectInfo As IProjectInfo = MLProject.ProjectInfo

            MLProject.ProjectInfo.RemoveComponent(PAC.ComponentName)
            MLProject.ProjectInfo.SaveProperties()
            MissingComponents.Remove(PAC)

        Catch ex As Exception
            Using Err As New frmError
                Err.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Renames the control inside its own component only. Other components' controls with the same
    ''' name are untouched.
    ''' </summary>
    Private Sub btControlRenamed_Click(sender As Object, e As EventArgs) Handles btControlRenamed.Click
        Try
            Dim PAC As clsProjectAndComponent = TryCast(bsMissingControls.Current, clsProjectAndComponent)
            If PAC Is Nothing Then
                clsMessage.ShowMessage(ml_string(1922, "Nothing seleted in the list of missing controls"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim newCName As String = TryCast(bsExistingControls.Current, String)
            If String.IsNullOrEmpty(newCName) Then
                clsMessage.ShowMessage(ml_string(1923, "Nothing seleted in the list of existing controls"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim MLProject As clsProject = PAC.Project
            Dim ProjectInfo As IProjectInfo = MLProject.ProjectInfo

            MLProject.ProjectInfo.RenameControl(PAC.ComponentName, PAC.ControlName, newCName)
            MLProject.ProjectInfo.SaveProperties()
            MissingControls.Remove(PAC)

        Catch ex As Exception
            Using Err As New frmError
                Err.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Removes all stored properties of the selected control within its component, then saves.
    ''' </summary>
    Private Sub btRemoveControl_Click(sender As Object, e As EventArgs) Handles brRemoveControl.Click
        Try
            Dim PAC As clsProjectAndComponent = TryCast(bsMissingControls.Current, clsProjectAndComponent)
            If PAC Is Nothing Then
                clsMessage.ShowMessage(ml_string(1922, "Nothing seleted in the list of missing controls"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim MLProject As clsProject = PAC.Project
            Dim ProjectInfo As IProjectInfo = MLProject.ProjectInfo

            MLProject.ProjectInfo.RemoveProperties(PAC.ComponentName, PAC.ControlName)
            MLProject.ProjectInfo.SaveProperties()
            MissingControls.Remove(PAC)

        Catch ex As Exception
            Using Err As New frmError
                Err.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every selected unused ID. BulkUpdate is on for all stores during the loop, and the
    ''' Finally block turns it off again even when an error stops the loop.
    ''' </summary>
    Private Sub btDelete_Click(sender As Object, e As EventArgs) Handles btDelete.Click
        Try
            For Each TransStore In mMapOfUsedIDs.Keys
                TransStore.BulkUpdate = True
            Next
            ' The loop runs backwards so RemoveAt does not shift rows not yet visited. With rows 0
            ' to 4 and rows 1 and 3 selected, removing 3 first leaves row 1 at index 1.
            For I As Integer = mBlTranslations.Count - 1 To 0 Step -1
                Dim bt As clsBooleanAndTranslation = mBlTranslations(I)
                If bt.Selected Then
                    Dim stringID As Integer = bt.ID
                    Dim Store As ITranslationStore = bt.TranslationStore
                    ' With cached scan results, every cached source row that refers to this ID has
                    ' its ID cleared. The cache is saved for each project using the store.
                    If AddInSettings.CacheAdditionalInformation Then
                        Dim UsedInfo As UsedIDsInStore = mMapOfUsedIDs(bt.TranslationStore)
                        For Each Project In UsedInfo.ProjectList
                            ' A DataTable.Select filter such as "StringID = 42" returns the
                            ' matching rows, which are cast to the typed row array.
                            Dim SSRs = CType(Project.GetSourceScanResults.Select("StringID = " & stringID), SourceScanResultsCache.SourceScanResultsRow())
                            For J As Integer = 0 To SSRs.Length - 1
                                SSRs(J).SetStringIDNull()
                            Next
                            Project.SaveSourceScanResults()
                        Next
                    End If
                    ' The ID is removed from the store only if the store still has it. It is
                    ' recorded in mRemoved either way, so the trees are cleared of it later.
                    Dim sid As IStringID = Store.GetStringID(stringID)
                    If sid IsNot Nothing Then
                        Store.RemoveStringID(sid)
                    End If
                    mRemoved.Add(New UnusedID(Store, stringID))
                    mBlTranslations.RemoveAt(I)
                End If
            Next
            ' Redraws the grid after rows were removed.
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim Err As New frmError
            Err.ShowError(ex, "Unhandled error")
        Finally
            For Each TransStore In mMapOfUsedIDs.Keys
                TransStore.BulkUpdate = False
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Marks every listed ID for deletion, then redraws the grid.
    ''' </summary>
    Private Sub btAll_Click(sender As Object, e As EventArgs) Handles btAll.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                bt.Selected = True
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim Err As New frmError
            Err.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the deletion mark on every listed ID.
    ''' </summary>
    Private Sub btNone_Click(sender As Object, e As EventArgs) Handles btNone.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                bt.Selected = False
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim Err As New frmError
            Err.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Flips each row's mark, so selected rows become unselected and the reverse.
    ''' </summary>
    Private Sub btInvert_Click(sender As Object, e As EventArgs) Handles btInvert.Click
        Try
            For Each bt As clsBooleanAndTranslation In mBlTranslations
                bt.Selected = Not bt.Selected
            Next
            dgvStrings.Refresh()
        Catch ex As Exception
            Dim Err As New frmError
            Err.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the translatable rows of the three global trees and compares each with every removed
    ''' store and ID pair. A matching row loses its ID and is repainted, so nothing still shows a
    ''' deleted string.
    ''' </summary>
    Private Sub RemoveReferencesToRemovedIDs(lr As List(Of UnusedID))

        ' Remove references to these IDs from other parts of the dialog
        Dim CtrlTreeRows As New List(Of clsLanguageGridRow)

        GetTranslatableNodes(tgvControlsGlobal.Nodes, CtrlTreeRows)
        GetTranslatableNodes(tgvSourceGlobal.Nodes, CtrlTreeRows)
        GetTranslatableNodes(tgvResourcesGlobal.Nodes, CtrlTreeRows)

        For Each TranslatableRow In CtrlTreeRows
            ' -1 marks a row without a string ID; such rows are skipped.
            If IsNotEnabled(TranslatableRow.NodeType) AndAlso TranslatableRow.StringId <> -1 Then
                Dim psTranslationStore As ITranslationStore = TranslatableRow.MLProject.TranslationStore

                For Each ur In lr
                    ' Stores are compared by reference. The same ID number in another project's
                    ' store is left alone.
                    If ur.TransStore Is psTranslationStore AndAlso
                        ur.StringID = TranslatableRow.StringId Then

                        TranslatableRow.StringId = -1
                        TranslatableRow.InvalidateRow()
                    End If
                Next

            End If
        Next
    End Sub

    Private Enum enumUpDownImages
        imageUp
        imageDown
    End Enum

    Private Enum enumCheckBoxImages
        cbiChecked
        cbiUnchecked
    End Enum

    ''' <summary>
    ''' Keys are the translation stores met on the string-ID page. btDelete toggles BulkUpdate on
    ''' them and looks up which projects use each one.
    ''' </summary>
    Private mMapOfUsedIDs As Dictionary(Of ITranslationStore, UsedIDsInStore)
    ''' <summary>
    ''' IDs are numbered per store, so a deleted ID is kept together with the store it came from.
    ''' </summary>
    Private Class UnusedID
        Public TransStore As ITranslationStore
        Public StringID As Integer
        Public Sub New(ts As ITranslationStore, id As Integer)
            Me.TransStore = ts
            Me.StringID = id
        End Sub
    End Class
    ''' <summary>
    ''' Stays Nothing until the string-ID page is first shown.
    ''' </summary>
    Private mRemoved As List(Of UnusedID) = Nothing
    ''' <summary>
    ''' The rows of the unused string-ID grid, each with its selection flag, store and project
    ''' names.
    ''' </summary>
    Private mBlTranslations As SortableBindingList(Of clsBooleanAndTranslation)

    ''' <summary>
    ''' Sets every caption from ml_string. It runs at construction and again on each language
    ''' change, so an open dialog switches language in place.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(1885, "Clean up project database")
        brRemoveControl.Text = ml_string(1891, "Remove references to this control")
        btAll.Text = ml_string(123, "All")
        btComponentRenamed.Text = ml_string(1890, "Component has been renamed to...")
        btControlRenamed.Text = ml_string(1892, "Control has been renamed to...")
        btDelete.Text = ml_string(493, "Delete selected String IDs")
        btInvert.Text = ml_string(125, "Invert")
        btNone.Text = ml_string(124, "None")
        btRemoveComponent.Text = ml_string(1889, "Remove references to this component")
        colComponent.HeaderText = ml_string(190, "Component")
        colControl.HeaderText = ml_string(1893, "Control")
        colProject.HeaderText = ml_string(1610, "Project")
        colStringID.HeaderText = ml_string(1172, "String ID")
        colText.HeaderText = ml_string(984, "Text")
        DataGridViewTextBoxColumn1.HeaderText = ml_string(1610, "Project")
        DataGridViewTextBoxColumn2.HeaderText = ml_string(190, "Component")
        Projects.HeaderText = ml_string(1606, "Projects")
        stepComponents.Subtitle = ml_string(3794, "The following list shows components which are no longer present")
        stepComponents.Title = ml_string(3795, "Missing components")
        stepControls.Subtitle = ml_string(3796, "The following list shows controls which are no longer present")
        stepControls.Title = ml_string(3797, "Missing controls")
        stepInfo.Title = ml_string(3793, "Clean up the project database")
        stepStringIDs.Subtitle = ml_string(3798, "The following list shows String IDs which are no longer used")
        stepStringIDs.Title = ml_string(494, "Unused String IDs")
        Wiz.BackCaption = ml_string(1857, "< Back")
        Wiz.CancelCaption = ml_string(43, "Cancel")
        Wiz.FinishCaption = ml_string(112, "Finish")
        Wiz.HelpCaption = ml_string(44, "Help")
        Wiz.NextCaption = ml_string(1858, "Next >")
        Wiz.PageInformationMask = ml_string(1859, "Page {0} of {1}")
    End Sub
    Public Sub New()
        InitializeComponent()
        ' Captions are set before the form is shown, and the help file is attached to the
        ' HelpProvider.
        ml_UpdateControls()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        ' The handler is attached to a shared runtime event, which holds a reference to this form
        ' until it is removed.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Detaching on Disposed stops the runtime from calling ml_UpdateControls on a disposed form,
    ''' and from keeping that form alive.
    ''' </summary>
    Private Sub frmCleanup_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
