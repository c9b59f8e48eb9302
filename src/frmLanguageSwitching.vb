Imports EnvDTE

''' <summary>
''' Adds or removes, in the selected forms and controls of a (non-web) project, the code that lets
''' the program switch its language at run time: the function ml_UpdateControls, the AddHandler of
''' MlRuntime's LanguageChanged event in the constructor, and its RemoveHandler when the component
''' goes away. The grid shows for each component what is present and what was done. The web twin
''' is frmLanguageSwitchingWeb.
''' </summary>
Friend Class frmLanguageSwitching

    ''' <summary>
    ''' Set by AddSupport before ShowDialog, because InitComponentList runs from the first Activated
    ''' or Shown event and reads it there.
    ''' </summary>
    Private mMLProject As clsProject
    ''' <summary>
    ''' Bound to the grid through bsComponents. It is sorted before the bindings are reset, so grid
    ''' row i is list item i, which the tooltip handler and InvalidateRow(i) rely on.
    ''' </summary>
    Private mComponentList As List(Of clsLanguageSwitchingCompListItem)
    ''' <summary>
    ''' Activated fires again whenever the dialog regains focus, and Shown fires as well. This flag
    ''' makes the scan run once.
    ''' </summary>
    Private mActivated As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The list is filled on the first Activated or Shown event (Mono without a window manager raises only Shown), after the empty dialog is painted.
    ''' </summary>
    Public Function AddSupport(ByVal MLProject As clsProject) As System.Windows.Forms.DialogResult
        mMLProject = MLProject
        Return Me.ShowDialog(controlToolWindow)
    End Function

    ''' <summary>
    ''' Returns True at the first pattern that FindPattern reports as a regular-expression match in
    ''' the class. The callers pass a VB form (AddHandler ... LanguageChanged) and a C# form
    ''' (LanguageChanged ... +=), so either language is recognized.
    ''' </summary>
    Private Shared Function PatternInClass(ByVal ClassEl As CodeElement, ByVal ParamArray Patterns() As String) As Boolean
        For Each Pattern As String In Patterns
            If FindPattern(ClassEl, Pattern, vsFindOptions.vsFindOptionsRegularExpression) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads the current state of every designer component and shows it before the user changes
    ''' anything. It is called once per dialog, from the Activated/Shown handler.
    ''' </summary>
    Private Sub InitComponentList()
        Try
            ' The Finally restores the cursor even when the scan throws. The exception then
            ' reaches the catch of the Activated handler.
            Me.Cursor = Cursors.WaitCursor
            mComponentList = New List(Of clsLanguageSwitchingCompListItem)
            bsComponents.DataSource = mComponentList
            ' With column generation off, only the designer's columns appear, bound to the item
            ' properties they name.
            dgvComponents.AutoGenerateColumns = False
            dgvComponents.DataSource = bsComponents

            For Each foc As clsFormOrControl In mMLProject.FormsAndControls.WithDesigner
                ' Only components with a user code file and a Windows Forms or WPF UI are listed.
                ' A component whose class FormControlPageClass cannot find is skipped as well.
                If foc.UserCodeFile IsNot Nothing AndAlso (IsWinForms(foc.UiType) OrElse IsWPF(foc.UiType)) Then
                    Using ClassArray As New clsClassArray(foc.UserCodePit)
                        Dim ClassEl As CodeElement = ClassArray.FormControlPageClass
                        If ClassEl IsNot Nothing Then
                            Dim Item As New clsLanguageSwitchingCompListItem(foc, foc.InternalName)
                            Item.ClassName = ClassEl.FullName
                            If IsWPF(foc.UiType) Then
                                ' WPF components are updated through their bindings, not ml_UpdateControls.
                                Item.MlUpdateControlsStatus = enumTristate.Undefined
                                Item.MlUpdateControlsText = ml_string(9271, "Not needed")
                            ElseIf FindMemberFunction(ClassEl, "ml_UpdateControls") Is Nothing Then
                                Item.MlUpdateControlsStatus = enumTristate.IsFalse
                                Item.MlUpdateControlsText = ml_string(829, "Missing")
                            Else
                                Item.MlUpdateControlsStatus = enumTristate.IsTrue
                                Item.MlUpdateControlsText = ml_string(755, "Present")
                            End If
                            ' Present means one of the two patterns matched somewhere in the
                            ' class, e.g. "AddHandler MlRuntime.LanguageChanged, ..." or
                            ' "MlRuntime.LanguageChanged += ...".
                            If PatternInClass(ClassEl, "AddHandler.*LanguageChanged", "LanguageChanged.*\+=") Then
                                Item.AddHandlerStatus = enumTristate.IsTrue
                                Item.AddHandlerText = ml_string(755, "Present")
                            Else
                                Item.AddHandlerStatus = enumTristate.IsFalse
                                Item.AddHandlerText = ml_string(829, "Missing")
                            End If
                            If PatternInClass(ClassEl, "RemoveHandler.*LanguageChanged", "LanguageChanged.*-=") Then
                                Item.RemoveHandlerStatus = enumTristate.IsTrue
                                Item.RemoveHandlerText = ml_string(755, "Present")
                            Else
                                Item.RemoveHandlerStatus = enumTristate.IsFalse
                                Item.RemoveHandlerText = ml_string(829, "Missing")
                            End If
                            mComponentList.Add(Item)
                        End If
                    End Using
                End If
            Next
            ' Sorted once all are added, so the grid row index is the list index.
            mComponentList.Sort()
            ' The list was filled after it became the DataSource, so the binding source is reset;
            ' False means the item values changed, not the schema.
            bsComponents.ResetBindings(False)
            dgvComponents.Refresh()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Blanks all three status columns of the selected rows so they show only what this Add or
    ''' Remove run reports. Unselected rows keep their scan results.
    ''' </summary>
    Private Sub ResetSelectedStatus()
        For Each Item As clsLanguageSwitchingCompListItem In mComponentList
            If Item.Selected Then
                Item.MlUpdateControlsStatus = enumTristate.Undefined
                Item.MlUpdateControlsText = ""
                Item.AddHandlerStatus = enumTristate.Undefined
                Item.AddHandlerText = ""
                Item.RemoveHandlerStatus = enumTristate.Undefined
                Item.RemoveHandlerText = ""
            End If
        Next
        dgvComponents.Refresh()
    End Sub

    Private Sub btAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAdd.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Runs before the loop, so a row whose processing throws is left blank rather than
            ' showing its old state.
            ResetSelectedStatus()
            For i As Integer = 0 To mComponentList.Count - 1
                Dim Item As clsLanguageSwitchingCompListItem = mComponentList(i)
                If Item.Selected Then
                    Dim foc As clsFormOrControl = Item.FormOrControl
                    Dim Pit As ProjectItem = foc.UserCodePit
                    ' Each step reads the class again, since the step before changed the file.
                    Using ViewWrapper As New TextViewWrapper(Pit, False)
                        ' WPF classes get no ml_UpdateControls. Their status stays Undefined from
                        ' ResetSelectedStatus, and only the text is set.
                        If IsWPF(foc.UiType) Then
                            Item.MlUpdateControlsText = ml_string(9271, "Not needed")
                        Else
                            Using ClassArray As New clsClassArray(Pit)
                                AddMlUpdateControlsProjectItemEx(ViewWrapper, foc, ClassArray.FormControlPageClass)
                            End Using
                            Item.MlUpdateControlsStatus = enumTristate.IsTrue
                            Item.MlUpdateControlsText = ml_string(846, "Added")
                        End If
                        Using ClassArray As New clsClassArray(Pit)
                            ' The row item and the WPF flag are handed on, so the handler steps
                            ' receive the same row this loop updates.
                            AddAddHandlerStatementProjectItem(mMLProject, ViewWrapper, Pit, ClassArray.FormControlPageClass, Item, IsWPF(foc.UiType))
                        End Using
                        Using ClassArray As New clsClassArray(Pit)
                            AddRemoveHandlerStatementProjectItem(mMLProject, ViewWrapper, Pit, ClassArray.FormControlPageClass, Item, foc.UiType)
                        End Using
                        ViewWrapper.SaveConditional()
                    End Using
                    ' Only this row is redrawn. Its index is valid because list order equals grid
                    ' order.
                    dgvComponents.InvalidateRow(i)
                End If
            Next
            ' These steps run only when the loop finished without an exception. After a failure,
            ' rows already processed keep their changes, but the project flag and the reference
            ' are not set.
            mMLProject.RuntimeSwitching = True
            AddMlRuntimeReference()
            UpdateConditionInSelectLanguageForm(mMLProject)
            mMLProject.Dirty = False
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The handlers added above use MlRuntime: the project gets a reference to the solution's MLRuntime
    ''' project, which is first added from the template of the options (copied beside the solution) when
    ''' the solution has none.
    ''' </summary>
    Private Sub AddMlRuntimeReference()
        Dim VsProj As VSLangProj.VSProject = TryCast(mMLProject.Project.Object, VSLangProj.VSProject)
        ' Nothing is done for a project whose Object is not a VSProject, or one that already
        ' references MLRuntime, so repeated Add runs add no second reference.
        If VsProj Is Nothing OrElse VsProj.References.Find("MLRuntime") IsNot Nothing Then Exit Sub
        Dim Sln As EnvDTE.Solution = mMLProject.Project.DTE.Solution
        ' The solution's projects are searched for one whose Name is exactly MLRuntime. Only when
        ' none exists is a copy of the template added.
        Dim Runtime As EnvDTE.Project = Sln.Projects.Cast(Of EnvDTE.Project)().FirstOrDefault(Function(p) p.Name = "MLRuntime")
        If Runtime Is Nothing Then
            ' The C# template is used for C# projects; every other language gets the VB template.
            Dim Template As String = If(mMLProject.ProgrammingLanguage = enumProgrammingLanguage.clCSharp, AddInSettings.CSMLRuntimeTemplate, AddInSettings.VBMLRuntimeTemplate)
            ' Example: with the solution file in folder X, the runtime goes to X\MLRuntime.
            ' CreateDirectory does nothing when the folder already exists.
            Dim Target As String = IO.Path.Combine(IO.Path.GetDirectoryName(Sln.FullName), "MLRuntime")
            IO.Directory.CreateDirectory(Target)
            ' Every file directly in the template's folder is copied, overwriting files of the
            ' same name; subfolders are not copied.
            For Each TemplateFile As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(Template))
                IO.File.Copy(TemplateFile, IO.Path.Combine(Target, IO.Path.GetFileName(TemplateFile)), True)
            Next
            ' The project file is opened under the template's own file name inside the copied
            ' folder.
            Runtime = Sln.AddFromFile(IO.Path.Combine(Target, IO.Path.GetFileName(Template)))
        End If
        VsProj.References.AddProject(Runtime)
    End Sub

    ''' <summary>
    ''' Mirrors btAdd_Click, but all three removals run for WPF components too. The project's flag
    ''' is cleared once the loop completes without an exception.
    ''' </summary>
    Private Sub btRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRemove.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ResetSelectedStatus()
            For i As Integer = 0 To mComponentList.Count - 1
                Dim Item As clsLanguageSwitchingCompListItem = mComponentList(i)
                If Item.Selected Then
                    Dim Pit As ProjectItem = Item.FormOrControl.UserCodePit
                    Using ViewWrapper As New TextViewWrapper(Pit, False)
                        Using ClassArray As New clsClassArray(Pit)
                            RemoveMlUpdateControlsProjectItem(ViewWrapper, ClassArray.FormControlPageClass, Item)
                        End Using
                        Using ClassArray As New clsClassArray(Pit)
                            RemoveAddHandlerStatementProjectItem(mMLProject, ViewWrapper, ClassArray.FormControlPageClass, Item)
                        End Using
                        Using ClassArray As New clsClassArray(Pit)
                            RemoveRemoveHandlerStatementProjectItem(mMLProject, ViewWrapper, ClassArray.FormControlPageClass, Item)
                        End Using
                        ViewWrapper.Save()
                    End Using
                    dgvComponents.InvalidateRow(i)
                End If
            Next
            mMLProject.RuntimeSwitching = False
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Value maps each row's current Selected to its new one: All returns True, None False, Invert
    ''' the negation. The grid is then refreshed by hand because the list was changed directly.
    ''' </summary>
    Private Sub SetSelected(ByVal Value As Func(Of Boolean, Boolean))
        Try
            For Each Item As clsLanguageSwitchingCompListItem In mComponentList
                Item.Selected = Value(Item.Selected)
            Next
            dgvComponents.Refresh()
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        SetSelected(Function(b) True)
    End Sub

    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        SetSelected(Function(b) False)
    End Sub

    Private Sub btInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInvert.Click
        SetSelected(Function(b) Not b)
    End Sub

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            System.Windows.Forms.Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' mActivated is set before the scan, so a failing scan is not retried on the next activation.
    ''' Refresh paints the empty dialog first, so it is visible while the scan runs.
    ''' </summary>
    Private Sub frmLanguageSwitching_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown
        Try
            If Not mActivated Then
                mActivated = True
                Me.Refresh()
                InitComponentList()
            End If
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub dgvComponents_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As DataGridViewCellToolTipTextNeededEventArgs) Handles dgvComponents.CellToolTipTextNeeded
        ' RowIndex -1 is the header row, which has no list item.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = colComponentName.Index Then
            Dim Item As clsLanguageSwitchingCompListItem = mComponentList(e.RowIndex)
            e.ToolTipText = Item.FormOrControl.InternalName & vbCrLf & Item.ClassName
        End If
    End Sub

    ''' <summary>
    ''' Called from the constructor and on every LanguageChanged event, so captions follow the
    ''' current language.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9270, "Language Switching")
        btAdd.Text = ml_string(439, "Add Support")
        btAll.Text = ml_string(123, "All")
        btClose.Text = ml_string(63, "Close")
        btHelp.Text = ml_string(44, "Help")
        btInvert.Text = ml_string(125, "Invert")
        btNone.Text = ml_string(124, "None")
        btRemove.Text = ml_string(440, "Remove Support")
        colComponentName.HeaderText = ml_string(1146, "Component Name")
        colComponentSelected.HeaderText = ml_string(1133, "Selected")
        colMlUpdateControls.HeaderText = ml_string(9272, "Add function ml_UpdateControls")
        colAddHandler.HeaderText = ml_string(9273, "AddHandler LanguageChanged")
        colRemoveHandler.HeaderText = ml_string(9274, "RemoveHandler LanguageChanged")
        lblComponents.Text = ml_string(438, "Components")
    End Sub

    Private Sub frmLanguageSwitching_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
