Imports EnvDTE

''' <summary>
''' Alternative runtime support for the selected Windows Forms components: instead of the .NET
''' resource lookup at start-up, the texts are set by ml_UpdateControls, which is called from
''' the constructor, and the form is made not localizable. Add does the three steps, Remove undoes
''' them; the grid shows for each component what is present and what was done.
''' </summary>
Friend Class frmAlternativeRuntimeSupport

    ''' <summary>
    ''' The project whose components are listed and changed. AddSupport sets it before the dialog is
    ''' shown, and InitComponentList and both buttons read it.
    ''' </summary>
    Private mMLProject As clsProject
    ''' <summary>
    ''' One row per Windows Forms component that has a code-behind class, bound to the grid through
    ''' bsComponents. Rows are edited in place, so the grid is refreshed or invalidated after each
    ''' change. The list stays Nothing until the first Activated or Shown event fills it.
    ''' </summary>
    Private mComponentList As List(Of clsAltSupportCompListItem)
    ''' <summary>
    ''' Set on the first Activated or Shown event so the list is built only once, although both
    ''' events are handled and Activated repeats whenever the dialog regains focus.
    ''' </summary>
    Private mActivated As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Sets the texts in the current UI language; the handler added below repeats this whenever
        ' the language changes, and the Disposed handler removes it again, so the runtime event
        ' stops calling into the closed dialog.
        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The list is filled on the first Activated or Shown event (Mono without a window manager raises only Shown), after the empty dialog is painted.
    ''' </summary>
    Public Function AddSupport(ByVal MLProject As clsProject) As System.Windows.Forms.DialogResult
        ' Stored before ShowDialog because the list is built in the Activated or Shown handler,
        ' which runs only once the modal dialog is open.
        mMLProject = MLProject
        Return Me.ShowDialog(controlToolWindow)
    End Function

    Private Sub InitComponentList()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' A new list each time; the binding source and the grid are bound to it before it is
            ' filled, and ResetBindings after the loop makes the grid read the finished rows.
            mComponentList = New List(Of clsAltSupportCompListItem)
            bsComponents.DataSource = mComponentList
            ' The columns are defined in the designer; without this the grid would add a column
            ' for every public property of the item class.
            dgvComponents.AutoGenerateColumns = False
            dgvComponents.DataSource = bsComponents

            ' Of the components with a designer, only those with a user code file, a Windows Forms
            ' UI type and a form, control or page class in that file become rows; the others are
            ' skipped without a message.
            For Each foc As clsFormOrControl In mMLProject.FormsAndControls.WithDesigner
                If foc.UserCodeFile IsNot Nothing AndAlso IsWinForms(foc.UiType) Then
                    ' The class array is released at the end of each component.
                    Using ClassArray As New clsClassArray(foc.UserCodePit)
                        Dim ClassEl As CodeElement = ClassArray.FormControlPageClass
                        If ClassEl IsNot Nothing Then
                            Dim Item As New clsAltSupportCompListItem(foc, foc.InternalName)
                            Item.ClassName = ClassEl.FullName
                            ' First column: whether the class already has a member named
                            ' ml_UpdateControls.
                            If FindMemberFunction(ClassEl, "ml_UpdateControls") Is Nothing Then
                                Item.MlUpdateControlsStatus = enumTristate.IsFalse
                                Item.MlUpdateControlsText = ml_string(829, "Missing")
                            Else
                                Item.MlUpdateControlsStatus = enumTristate.IsTrue
                                Item.MlUpdateControlsText = ml_string(755, "Present")
                            End If
                            ' Second column: whether some line of the class starts with a call to
                            ' ml_UpdateControls, after optional spaces or tabs and an optional
                            ' Me., this-> or this. prefix. For example "
                            ' Me.ml_UpdateControls()" and "ml_UpdateControls ()" match, but "x =
                            ' ml_UpdateControls()" does not.
                            If FindPattern(ClassEl, "^[ \t]*(Me\.|this->|this\.)?ml_UpdateControls[ \t]*\(", vsFindOptions.vsFindOptionsRegularExpression) Then
                                Item.AddCallMlUpdateStatus = enumTristate.IsTrue
                                Item.AddCallMlUpdateText = ml_string(755, "Present")
                            Else
                                Item.AddCallMlUpdateStatus = enumTristate.IsFalse
                                Item.AddCallMlUpdateText = ml_string(829, "Missing")
                            End If
                            ' The third column is named for the target state Localizable = False,
                            ' so a localizable form shows IsFalse (not yet done) and a
                            ' non-localizable one shows IsTrue.
                            If mMLProject.ResXUtil.QuickIsLocalizable(foc) Then
                                Item.LocalizableFalseStatus = enumTristate.IsFalse
                                Item.LocalizableFalseText = ml_string(9281, "Localizable")
                            Else
                                Item.LocalizableFalseStatus = enumTristate.IsTrue
                                Item.LocalizableFalseText = ml_string(9282, "Not localizable")
                            End If
                            mComponentList.Add(Item)
                        End If
                    End Using
                End If
            Next
            ' Sorted by the item class's own comparison, so row index and list index stay the same
            ' from here on.
            mComponentList.Sort()
            bsComponents.ResetBindings(False)
            dgvComponents.Refresh()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Blanks all three status columns of the selected rows before Add or Remove. A row whose
    ''' processing stops on an exception then shows nothing, not the results of the earlier scan.
    ''' Unselected rows keep their values.
    ''' </summary>
    Private Sub ResetSelectedStatus()
        For Each Item As clsAltSupportCompListItem In mComponentList
            If Item.Selected Then
                Item.MlUpdateControlsStatus = enumTristate.Undefined
                Item.MlUpdateControlsText = ""
                Item.AddCallMlUpdateStatus = enumTristate.Undefined
                Item.AddCallMlUpdateText = ""
                Item.LocalizableFalseStatus = enumTristate.Undefined
                Item.LocalizableFalseText = ""
            End If
        Next
        dgvComponents.Refresh()
    End Sub

    ''' <summary>
    ''' Maps a step's Boolean result to IsTrue or IsFalse; it never yields Undefined.
    ''' </summary>
    Private Shared Function Tristate(ByVal Value As Boolean) As enumTristate
        If Value Then Return enumTristate.IsTrue
        Return enumTristate.IsFalse
    End Function

    Private Sub btAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAdd.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ResetSelectedStatus()
            ' Called once before the loop, even when no row is selected.
            mMLProject.AddMlWpfModule()
            ' An index loop, so that only the changed row is invalidated.
            For i As Integer = 0 To mComponentList.Count - 1
                Dim Item As clsAltSupportCompListItem = mComponentList(i)
                If Item.Selected Then
                    Dim foc As clsFormOrControl = Item.FormOrControl
                    Dim Pit As ProjectItem = foc.UserCodePit
                    Dim StatusText As String = Nothing
                    Dim StatusBool As Boolean = False
                    ' Each step reads the class again, since the step before changed the file.
                    Using ViewWrapper As New TextViewWrapper(Pit, False)
                        Using ClassArray As New clsClassArray(Pit)
                            AddMlUpdateControlsProjectItemEx(ViewWrapper, foc, ClassArray.FormControlPageClass)
                        End Using
                        ' The function step is marked Added without checking its outcome; only the
                        ' call step returns its own text and Boolean.
                        Item.MlUpdateControlsStatus = enumTristate.IsTrue
                        Item.MlUpdateControlsText = ml_string(846, "Added")
                        Using ClassArray As New clsClassArray(Pit)
                            AddCallToUpdateControlsProjectItem(ViewWrapper, Pit, ClassArray.FormControlPageClass, StatusText, StatusBool)
                        End Using
                        Item.AddCallMlUpdateText = StatusText
                        Item.AddCallMlUpdateStatus = Tristate(StatusBool)
                        ViewWrapper.SaveConditional()
                    End Using
                    ' SetLocalizableFoc returns whether the flag could be set. A failure shows
                    ' "Could not be set" with IsFalse but does not stop the loop.
                    If mMLProject.ResXUtil.SetLocalizableFoc(foc, False) Then
                        Item.LocalizableFalseStatus = enumTristate.IsTrue
                        Item.LocalizableFalseText = ml_string(9282, "Not localizable")
                    Else
                        Item.LocalizableFalseStatus = enumTristate.IsFalse
                        Item.LocalizableFalseText = ml_string(9283, "Could not be set")
                    End If
                    ' Repaints only this row with its new status values.
                    dgvComponents.InvalidateRow(i)
                End If
            Next
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRemove.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Remove runs the steps in the reverse order of Add: first the call, then the
            ' function, then the localizable flag. The class therefore never keeps a call to a
            ' function that is already gone.
            ResetSelectedStatus()
            For i As Integer = 0 To mComponentList.Count - 1
                Dim Item As clsAltSupportCompListItem = mComponentList(i)
                If Item.Selected Then
                    Dim foc As clsFormOrControl = Item.FormOrControl
                    Dim Pit As ProjectItem = foc.UserCodePit
                    Dim StatusText As String = Nothing
                    Dim StatusBool As Boolean = False
                    Using ViewWrapper As New TextViewWrapper(Pit, False)
                        Using ClassArray As New clsClassArray(Pit)
                            ' The class array is built again for each step, because the step
                            ' before has changed the code file.
                            RemoveCallToUpdateControlsProjectItem(ViewWrapper, ClassArray.FormControlPageClass, StatusText, StatusBool)
                        End Using
                        Item.AddCallMlUpdateText = StatusText
                        Item.AddCallMlUpdateStatus = Tristate(StatusBool)
                        ' The removal reports on a language-switching row; its result is copied.
                        Dim Report As New clsLanguageSwitchingCompListItem(foc, Item.ComponentName)
                        Using ClassArray As New clsClassArray(Pit)
                            RemoveMlUpdateControlsProjectItem(ViewWrapper, ClassArray.FormControlPageClass, Report)
                        End Using
                        Item.MlUpdateControlsText = Report.MlUpdateControlsText
                        Item.MlUpdateControlsStatus = Report.MlUpdateControlsStatus
                        ViewWrapper.Save()
                    End Using
                    ' Makes the form localizable again. Here IsTrue in the column means the flag
                    ' was set back to True, although the header reads Localizable = False.
                    If mMLProject.ResXUtil.SetLocalizableFoc(foc, True) Then
                        Item.LocalizableFalseStatus = enumTristate.IsTrue
                        Item.LocalizableFalseText = ml_string(9281, "Localizable")
                    Else
                        Item.LocalizableFalseStatus = enumTristate.IsFalse
                        Item.LocalizableFalseText = ml_string(9283, "Could not be set")
                    End If
                    dgvComponents.InvalidateRow(i)
                End If
            Next
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Applies Value to each row's current Selected flag: All passes a function returning True,
    ''' None one returning False, and Invert one returning the negation.
    ''' </summary>
    Private Sub SetSelected(ByVal Value As Func(Of Boolean, Boolean))
        Try
            For Each Item As clsAltSupportCompListItem In mComponentList
                ' The items are changed directly, not through the binding source, so the grid must
                ' be refreshed afterwards.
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
    ''' Handles both Activated and Shown; the flag lets only the first of them build the list.
    ''' </summary>
    Private Sub frmAlternativeRuntimeSupport_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown
        Try
            If Not mActivated Then
                mActivated = True
                ' Paints the still empty dialog before the slow scan of the project, which runs on
                ' the UI thread under a wait cursor.
                Me.Refresh()
                InitComponentList()
            End If
        Catch ex As System.Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub dgvComponents_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As DataGridViewCellToolTipTextNeededEventArgs) Handles dgvComponents.CellToolTipTextNeeded
        ' The header row has index -1 and is skipped. Only the name column gets a tooltip, with
        ' the internal name and the full class name on two lines. The row index doubles as list
        ' index because the grid shows the sorted list in order.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = colComponentName.Index Then
            Dim Item As clsAltSupportCompListItem = mComponentList(e.RowIndex)
            e.ToolTipText = Item.FormOrControl.InternalName & vbCrLf & Item.ClassName
        End If
    End Sub

    ''' <summary>
    ''' Also serves as the LanguageChanged handler. It sets only control texts; the status texts
    ''' already in the rows keep the language they were created in.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9280, "Alternative Runtime Support")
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
        colAddCallMlUpdate.HeaderText = ml_string(9284, "Add call to ml_UpdateControls")
        colLocalizableFalse.HeaderText = ml_string(9285, "Localizable = False")
        lblComponents.Text = ml_string(438, "Components")
    End Sub

    ''' <summary>
    ''' Removes the handler added in the constructor; a delegate built from the same method and
    ''' instance compares equal, so the removal finds it.
    ''' </summary>
    Private Sub frmAlternativeRuntimeSupport_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
