' Dialog that adds or removes runtime language switching in a project's web pages and master pages
' by editing their code-behind classes through the Visual Studio code model. AddSupport stores the
' project and shows the dialog. On the first Activated or Shown event, InitComponentList scans the
' project and binds one list item per page to the grid, recording whether ml_InitCulture exists
' and whether InitializeCulture calls it. The Add and Remove buttons then walk the selected items,
' open each designer item once in a TextViewWrapper, and run their two insert or two delete steps
' on it in order. mComponentList is shared by the selection, Add, Remove and tooltip handlers, and
' its indexes double as grid row indexes.
Imports System.Windows.Forms.DataGridView
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports EnvDTE
Imports System.Text
Imports MultiLangUtil
Imports MlRuntime

Friend Class frmLanguageSwitchingWeb

  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Project whose FormsAndControls are scanned. It is Nothing until AddSupport sets it, so
  ''' InitComponentList must not run before that.
  ''' </summary>
  Private mMLProject As clsProject
  ''' <summary>
  ''' Items shown in dgvComponents through bsClsWebLangSwitchingCompListItem. The grid shows them in
  ''' list order, so a list index is used directly as a grid row index in the Add, Remove and
  ''' tooltip code.
  ''' </summary>
  Private mComponentList As List(Of clsWebLangSwitchingCompListItem)

  ''' <summary>
  ''' Set on the first Activated or Shown event so that the component scan runs once per dialog
  ''' instance.
  ''' </summary>
  Private mActivated As Boolean = False

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' Applies translated captions before the form is first shown.
    ml_UpdateControls()

    ' Help file used both by the F1 help provider and by the Help button.
    Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

    ' Re-applies the captions whenever the runtime language changes, even while the dialog is
    ' open.
    AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
  End Sub

  ''' <summary>
  ''' mMLProject must be set before ShowDialog, because the list is filled from it on the first
  ''' Activated or Shown event.
  ''' </summary>
  Public Function AddSupport(ByVal MLProject As clsProject) As System.Windows.Forms.DialogResult
    mMLProject = MLProject
    ' Modal over controlToolWindow; the call returns only after the user closes the dialog, and
    ' the list is built in between.
    Return Me.ShowDialog(controlToolWindow)
  End Function

  ''' <summary>
  ''' Rebuilds the grid content from mMLProject. Each project entry that qualifies becomes one list
  ''' item with both status columns filled in: it needs a designer and a user code file, a main item
  ''' ending in .aspx or .master, and a page class that the code model classifies as a web page or
  ''' master page. The wait cursor is reset in Finally even when the scan throws; exceptions reach
  ''' the caller.
  ''' </summary>
  Private Sub InitComponentList()
    Try

      Me.Cursor = Cursors.WaitCursor

      mComponentList = New List(Of clsWebLangSwitchingCompListItem)
      ' Items added through the binding source at the end of the loop land in mComponentList, so
      ' sorting that list afterwards reorders what the grid shows.
      Me.bsClsWebLangSwitchingCompListItem.DataSource = mComponentList

      ' Columns come from the designer; automatic generation is off so that item properties get no
      ' extra columns.
      dgvComponents.AutoGenerateColumns = False
      dgvComponents.DataSource = bsClsWebLangSwitchingCompListItem
      dgvComponents.Refresh()

      ' Fill the components-list
      Dim FormOrControl As clsFormOrControl
      For i As Integer = 0 To mMLProject.FormsAndControls.Count - 1
        FormOrControl = mMLProject.FormsAndControls(i)

        If FormOrControl.HasDesigner AndAlso _
             FormOrControl.UserCodeFile IsNot Nothing Then

          Dim ComponentClass As CodeElement
          Dim ClassName As String
          Dim StartSelectionPoint As TextPoint
          Dim EndSelectionPoint As TextPoint
          Dim InitCultureFunction As CodeElement
          Dim ComponentListItem As clsWebLangSwitchingCompListItem
          ' Only .aspx and .master main items are listed; any other extension falls through the
          ' Select and is skipped.
          Select Case DotExtension(FormOrControl.MainPit)
            Case ".aspx", ".master"
              ' The class array is disposed after each item, whether or not its page class is
              ' found.
              Using ClassArray As New clsClassArray(FormOrControl.DesignerPit)
              ComponentClass = ClassArray.FormControlPageClass
              If ComponentClass IsNot Nothing Then

                Select Case CodeElementFormOrControl(ComponentClass)
                  Case enumFormOrControl.WebPage, enumFormOrControl.MasterPage

                    ' ClassName starts as the element's name and is replaced by the name from
                    ' whichever code-model class interface the element implements.
                    ClassName = ComponentClass.Name
                    With ComponentClass
                      If TypeOf ComponentClass Is CodeClass Then
                        With CType(ComponentClass, CodeClass)
                          ClassName = .Name
                          StartSelectionPoint = .StartPoint
                          EndSelectionPoint = .EndPoint
                        End With
                      ElseIf TypeOf (ComponentClass) Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
                        With CType(ComponentClass, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
                          ClassName = .Name
                          StartSelectionPoint = .StartPoint
                          EndSelectionPoint = .EndPoint
                        End With
                      End If
                    End With
                    ' Add to the internal component list in the dialog.
                    ComponentListItem = New clsWebLangSwitchingCompListItem(FormOrControl, ClassName)
                    ' The constructor receives the short class name; ClassName is then set to the
                    ' full name, which the tooltip shows under the internal name.
                    ComponentListItem.ClassName = ComponentClass.FullName

                    ' Both status columns are computed from the existing code, so reopening the
                    ' dialog shows what earlier Add or Remove runs left behind.
                    InitCultureFunction = FindMemberFunction(ComponentClass, "ml_InitCulture")
                    If InitCultureFunction Is Nothing Then
                      ComponentListItem.MlInitCultureStatus = enumTristate.IsFalse
                      ComponentListItem.MlInitCultureText = ml_string(829, "Missing")
                    Else
                      ComponentListItem.MlInitCultureStatus = enumTristate.IsTrue
                      ComponentListItem.MlInitCultureText = ml_string(755, "Present")
                    End If

                    InitCultureFunction = FindMemberFunction(ComponentClass, "InitializeCulture")
                    If InitCultureFunction Is Nothing Then
                      ComponentListItem.AddCallInitCultStatus = enumTristate.IsFalse
                      ComponentListItem.AddCallInitCultText = ml_string(1065, "InitializeCulture not found")
                    Else
                      ' The call counts only when ml_InitCulture starts a line after optional
                      ' spaces or tabs. For example, "    ml_InitCulture()" matches, while a line
                      ' with a comment sign before the name does not.
                      If FindPattern(InitCultureFunction, "^[ \t]*ml_InitCulture", vsFindOptions.vsFindOptionsRegularExpression) Then
                        ComponentListItem.AddCallInitCultStatus = enumTristate.IsTrue
                        ComponentListItem.AddCallInitCultText = ml_string(755, "Present")
                      Else
                        ComponentListItem.AddCallInitCultStatus = enumTristate.IsFalse
                        ComponentListItem.AddCallInitCultText = ml_string(829, "Missing")
                      End If
                    End If

                    ' Adding through the binding source also appends to mComponentList, which is
                    ' its data source.
                    Me.bsClsWebLangSwitchingCompListItem.Add(ComponentListItem)

                End Select

              End If
              End Using

          End Select

        End If
      Next i

      ' Sorts the underlying list and repaints so the rows follow the list's own ordering.
      mComponentList.Sort()
      dgvComponents.Refresh()

    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' For each selected item, resets its status, then inserts the ml_InitCulture function and a call
  ''' to it from InitializeCulture into the page's designer code item. Master pages are only marked
  ''' as not changed. Any exception shows the error form, and the project flags at the end are then
  ''' left untouched.
  ''' </summary>
  Private Sub btAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btAdd.Click
    Dim i As Integer
    Dim FormOrCtl As clsFormOrControl
    Dim CodeClass As CodeElement
    Try

      Me.Cursor = Cursors.WaitCursor

      ' Reset the status info in the gui and list
      For Each ListItem As clsWebLangSwitchingCompListItem In mComponentList
        If ListItem.Selected Then
          ListItem.MlInitCultureStatus = enumTristate.Undefined
          ListItem.AddCallInitCultStatus = enumTristate.Undefined
          ListItem.MlInitCultureText = ""
          ListItem.AddCallInitCultText = ""
        End If
      Next ListItem
      dgvComponents.Refresh()
      CodeClass = Nothing

      ' Do all the actually work by looping throu the components and
      ' call the AddMlInitCultureFunction Function and then the 
      ' AddCallToInitCultureFunction Function
      With mComponentList
        For i = 0 To .Count - 1
          With .Item(i)
            If .Selected Then
              FormOrCtl = .FormOrControl
              ' The lowercased comparison catches ".master" in any letter case; both status cells
              ' get the same message and no code is edited.
              If FormOrCtl.InternalName.ToLower.EndsWith(".master") Then
                .MlInitCultureText = ml_string(1554, "Not added to 'master' page")
                .MlInitCultureStatus = enumTristate.IsFalse
                .AddCallInitCultText = ml_string(1554, "Not added to 'master' page")
                .AddCallInitCultStatus = enumTristate.IsFalse
                dgvComponents.InvalidateRow(i)
              Else
                Dim DesignerPit As ProjectItem = FormOrCtl.DesignerPit
                ' One wrapper serves both edits so they apply to the same open text.
                ' ml_InitCulture is added first, then the call to it.
                Using Viewwrapper As New TextViewWrapper(DesignerPit, False)
                  Using ClassArray As New clsClassArray(DesignerPit)
                    CodeClass = ClassArray.FormControlPageClass
                    ' The row index i travels with the item so that each step can repaint its own
                    ' cell.
                    AddMlInitCulture(Viewwrapper, DesignerPit, CodeClass, i, mComponentList(i))
                    AddCallToInitCultureProjectItem(Viewwrapper, DesignerPit, CodeClass, i, mComponentList(i))
                  End Using
                  ' SaveConditional runs after the class array is disposed and after both steps,
                  ' each of which may already have called Save.
                  Viewwrapper.SaveConditional()
                End Using
              End If
            End If
          End With
        Next i
      End With
      ' Reached only when every selected item was processed without an exception; the project is
      ' then marked as using runtime switching and its Dirty flag is cleared.
      mMLProject.RuntimeSwitching = True
      mMLProject.Dirty = False
      ' Exit Sub still runs the Finally block, so the cursor is restored.
      Exit Sub

    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")

    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Mirror of the Add button. For each selected item, it deletes the ml_InitCulture function and
  ''' then the call line inside InitializeCulture, and finally marks the project as not using
  ''' runtime switching. Master pages are not skipped here, and the InitializeCulture override
  ''' itself stays in place.
  ''' </summary>
  Private Sub btRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btRemove.Click
    Dim i As Integer
    Dim CodeClass As CodeElement
    Try

      Me.Cursor = Cursors.WaitCursor

      ' Reset the status info in the gui and list
      For Each ListItem As clsWebLangSwitchingCompListItem In mComponentList
        If ListItem.Selected Then
          ListItem.MlInitCultureStatus = enumTristate.Undefined
          ListItem.AddCallInitCultStatus = enumTristate.Undefined
          ListItem.MlInitCultureText = ""
          ListItem.AddCallInitCultText = ""
        End If
      Next ListItem
      dgvComponents.Refresh()

      ' Do all the actually work by looping throu the components and
      ' call the RemoveMlInitCultureProjectItem Function and then the 
      ' RemoveCallToInitCultureProjectItem Function
      With mComponentList
        For i = 0 To .Count - 1
          With .Item(i)
            If .Selected Then
              Dim DesignerPit As ProjectItem = .FormOrControl.DesignerPit
              Using Viewwrapper As New TextViewWrapper(DesignerPit, False)
                Using ClassArray As New clsClassArray(DesignerPit)
                  CodeClass = ClassArray.FormControlPageClass
                  RemoveMlInitCultureProjectItem(Viewwrapper, CodeClass, i, mComponentList(i))
                  RemoveCallToInitCultureProjectItem(Viewwrapper, CodeClass, i, mComponentList(i))
                End Using
                Viewwrapper.SaveConditional()
              End Using
            End If
          End With
        Next i
      End With
      mMLProject.RuntimeSwitching = False

    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")

    Finally
      Me.Cursor = Cursors.Default
    End Try

  End Sub
  Private Sub RemoveMlInitCultureProjectItem(ByVal ViewWrapper As TextViewWrapper, ByVal ClassEl As CodeElement, ByVal Index As Integer, ByVal ListItem As clsWebLangSwitchingCompListItem)

    ' With no page class, the row keeps the Undefined status set by the caller and its cell is not
    ' repainted here.
    If ClassEl Is Nothing Then Exit Sub

    Dim ClassName As String
    If TypeOf (ClassEl) Is CodeClass Then
      With CType(ClassEl, CodeClass)
        ClassName = .Name
      End With
    ElseIf TypeOf (ClassEl) Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
      With CType(ClassEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
        ClassName = .Name
      End With
    End If
    Dim ml_InitCulture As CodeElement
    Dim EndEP As EditPoint
    ml_InitCulture = FindMemberFunction(ClassEl, "ml_InitCulture")
    If ml_InitCulture Is Nothing Then
      ListItem.MlInitCultureText = ml_string(829, "Missing")
      ListItem.MlInitCultureStatus = enumTristate.IsTrue
    Else
      Dim StartEP As EditPoint
      StartEP = ml_InitCulture.StartPoint.CreateEditPoint
      StartEP.StartOfLine()
      EndEP = ml_InitCulture.EndPoint.CreateEditPoint
      EndEP.StartOfLine()
      EndEP.LineDown()
      ' Remove the whole function
      ViewWrapper.Delete(StartEP, EndEP)
      ListItem.MlInitCultureText = ml_string(798, "Removed")
      ListItem.MlInitCultureStatus = enumTristate.IsTrue
    End If

    dgvComponents.InvalidateCell(colComponentMlInitCulture.Index, Index)

  End Sub

  Private Sub btHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btHelp.Click
    Try
      ' The topic is the help keyword set for this form in HelpProvider1.
      System.Windows.Forms.Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' Each caption comes from ml_string with a numeric key and an English default. The method is
  ''' Overridable and is also wired to LanguageChanged in the constructor.
  ''' </summary>
  Protected Overridable Sub ml_UpdateControls()
    Me.Text = ml_string(806, "Language Switching for Web Projects")
    Me.btAdd.Text = ml_string(439, "Add Support")
    Me.btAll.Text = ml_string(123, "All")
    Me.btClose.Text = ml_string(63, "Close")
    Me.btHelp.Text = ml_string(44, "Help")
    Me.btInvert.Text = ml_string(125, "Invert")
    Me.btNone.Text = ml_string(124, "None")
    Me.btRemove.Text = ml_string(440, "Remove Support")
    Me.ClsDgvCheckboxColumn1.HeaderText = ml_string(1133, "Selected")
    Me.colComponentAddCallStatement.HeaderText = ml_string(1174, _
        "Add call to ml_InitCulture")
    Me.colComponentMlInitCulture.HeaderText = ml_string(1173, _
        "Add function ml_InitCulture")
    Me.colComponentName.HeaderText = ml_string(1146, "Component Name")
    Me.colComponentSelected.HeaderText = ml_string(1133, "Selected")
    Me.DataGridViewTextBoxColumn1.HeaderText = ml_string(1146, "Component Name")
    Me.lblComponents.Text = ml_string(438, "Components")

  End Sub
  ''' <summary>
  ''' The selection buttons change item properties directly rather than through the binding source,
  ''' so each one repaints the grid with Refresh afterwards.
  ''' </summary>
  Private Sub btAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btAll.Click
    Try
      For Each Item As clsWebLangSwitchingCompListItem In mComponentList
        Item.Selected = True
      Next Item
      dgvComponents.Refresh()
    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub btNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btNone.Click
    Try
      For Each Item As clsWebLangSwitchingCompListItem In mComponentList
        Item.Selected = False
      Next Item
      dgvComponents.Refresh()
    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub btInvert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btInvert.Click
    Try
      For Each Item As clsWebLangSwitchingCompListItem In mComponentList
        Item.Selected = Not Item.Selected
      Next Item
      dgvComponents.Refresh()
    Catch ex As System.Exception
      Dim ErrForm As New frmError
      ErrForm.ShowError(ex, "Unhandled error")
    End Try
  End Sub
  ''' <summary>
  ''' Inserts a private ml_InitCulture method, in VB or C# syntax depending on the file's code model
  ''' language, just before the line that closes the designer class, unless a member of that name
  ''' already exists. The generated method reads the MLCulture and MLUICulture session values and
  ''' assigns Page.Culture and Page.UICulture only when each value is non-empty, so an unset session
  ''' leaves the page's culture as it was.
  ''' </summary>
  Public Sub AddMlInitCulture(ByVal ViewWrapper As TextViewWrapper, _
                              ByVal DesignerPit As ProjectItem, _
                              ByVal DesignerClass As CodeElement, _
                              ByVal Index As Integer, _
                              ByVal ListItem As clsWebLangSwitchingCompListItem)
    ' Matches the leading whitespace of a line; the match indents generated code to fit the class.
    Dim BaseRegex As New System.Text.RegularExpressions.Regex("^\s*")
    ' Exits before the cell invalidation at the end, so the row shows this text once the grid next
    ' repaints.
    If DesignerClass Is Nothing Then
      ListItem.MlInitCultureText = ml_string(857, "Designer class not found")
      ListItem.MlInitCultureStatus = enumTristate.IsFalse
      Exit Sub
    End If

    Dim DesignerClassName As String
    If TypeOf (DesignerClass) Is CodeClass Then
      With CType(DesignerClass, CodeClass)
        DesignerClassName = .Name
      End With
    ElseIf TypeOf (DesignerClass) Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
      With CType(DesignerClass, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
        DesignerClassName = .Name
      End With
    End If
    If FindMemberFunction(DesignerClass, "ml_InitCulture") Is Nothing Then
      ' EP sits at the start of the class's closing line, and that line's indentation plus two
      ' spaces gives the member indent. For example, a closing line indented by 2 spaces yields a
      ' 4-space BaseString, and inserting at EP puts the new method directly above that line.
      Dim EP As EditPoint = DesignerClass.EndPoint.CreateEditPoint
      EP.StartOfLine()
      Dim LineText As String = EP.GetText(EP.LineLength)
      Dim BaseString As String = BaseRegex.Match(LineText).Value & "  "

      Dim SB As StringBuilder
      Select Case DesignerPit.FileCodeModel.Language
        Case CodeModelLanguageConstants.vsCMLanguageVB
          SB = New StringBuilder
          SB.AppendLine(BaseString & "Private Sub ml_InitCulture")
          SB.AppendLine()
          SB.AppendLine(BaseString & "  Dim MLCultureName     As String = Session(""MLCulture"")            'MLHIDE")
          SB.AppendLine(BaseString & "  Dim MLUICultureName   As String = Session(""MLUICulture"")          'MLHIDE")
          SB.AppendLine()
          SB.AppendLine(BaseString & "  if MLCultureName IsNot Nothing AndAlso MLCultureName.Length > 0 Then")
          SB.AppendLine(BaseString & "    Page.Culture = MLCultureName")
          SB.AppendLine(BaseString & "  End If")
          SB.AppendLine()
          SB.AppendLine(BaseString & "  if MLUICultureName IsNot Nothing AndAlso MLUICultureName.Length > 0 Then")
          SB.AppendLine(BaseString & "    Page.UICulture = MLUICultureName")
          SB.AppendLine(BaseString & "  End If")
          SB.AppendLine()
          SB.AppendLine(BaseString & "End Sub")
          ' Add the function
          ViewWrapper.Insert(EP, SB.ToString)
        Case CodeModelLanguageConstants.vsCMLanguageCSharp
          SB = New StringBuilder
          SB.AppendLine(BaseString & "private void ml_InitCulture()")
          SB.AppendLine(BaseString & "{")
          SB.AppendLine(BaseString & "  String MLCultureName   = (String)Session[""MLCulture""] ;")
          SB.AppendLine(BaseString & "  String MLUICultureName = (String)Session[""MLUICulture""] ;")
          SB.AppendLine()
          SB.AppendLine(BaseString & "  if ((MLCultureName != null) && (MLCultureName.Length > 0))")
          SB.AppendLine(BaseString & "  {")
          SB.AppendLine(BaseString & "    Page.Culture = MLCultureName;")
          SB.AppendLine(BaseString & "  }")
          SB.AppendLine()
          SB.AppendLine(BaseString & "  if ((MLUICultureName != null) && (MLUICultureName.Length > 0))")
          SB.AppendLine(BaseString & "  {")
          SB.AppendLine(BaseString & "    Page.UICulture = MLUICultureName;")
          SB.AppendLine(BaseString & "  }")
          SB.AppendLine(BaseString & "}")
          ' Add the function
          ViewWrapper.Insert(EP, SB.ToString)
      End Select
      ' Saved through the wrapper before the InitializeCulture step runs on the same item.
      ViewWrapper.Save()
      ListItem.MlInitCultureText = ml_string(846, "Added")
      ListItem.MlInitCultureStatus = enumTristate.IsTrue
    Else
      ' Message, already present.
      ListItem.MlInitCultureText = ml_string(845, "Already present")
      ListItem.MlInitCultureStatus = enumTristate.IsTrue
    End If
    dgvComponents.InvalidateCell(colComponentMlInitCulture.Index, Index)
  End Sub
  ''' <summary>
  ''' Makes InitializeCulture call ml_InitCulture in one of three ways. When the class has no
  ''' InitializeCulture, it adds a whole override that calls it. When a line there already starts
  ''' with the call, it reports the call as present. Otherwise it inserts a call line into the
  ''' existing method. VB gets VB syntax; C# and VC get C-style syntax.
  ''' </summary>
  Private Sub AddCallToInitCultureProjectItem(ByVal ViewWrapper As TextViewWrapper, ByVal Pit As ProjectItem, ByVal ClassEl As CodeElement, ByVal Index As Integer, ByVal ListItem As clsWebLangSwitchingCompListItem)

    Dim InitCultureFunction As CodeElement = Nothing
    Dim StartEP As EditPoint = Nothing
    Dim BaseString As String = Nothing
    Dim BaseRegex As New System.Text.RegularExpressions.Regex("^\s*")

    If ClassEl IsNot Nothing Then
      InitCultureFunction = FindMemberFunction(ClassEl, "InitializeCulture")

      If InitCultureFunction Is Nothing Then

        ' Find a line too add a new function after, use the last one in the class.
        StartEP = ClassEl.EndPoint.CreateEditPoint
        StartEP.StartOfLine()
        Dim LineText As String = StartEP.GetText(StartEP.LineLength)
        ' Same indentation rule as in AddMlInitCulture: the closing line's leading whitespace plus
        ' two spaces.
        BaseString = BaseRegex.Match(LineText).Value & "  "
        Dim SB As StringBuilder
        Select Case Pit.FileCodeModel.Language
          Case CodeModelLanguageConstants.vsCMLanguageVB
            SB = New StringBuilder
            ' The leading blank line separates the new override from the member above it.
            SB.AppendLine()
            SB.AppendLine(BaseString & "Protected Overrides Sub InitializeCulture()")
            SB.AppendLine(BaseString & "  ml_InitCulture()")
            SB.AppendLine(BaseString & "End Sub")
            ViewWrapper.Insert(StartEP, SB.ToString)
            ListItem.AddCallInitCultText = ml_string(1066, "InitializeCulture() Added")
          Case CodeModelLanguageConstants.vsCMLanguageCSharp, CodeModelLanguageConstants.vsCMLanguageVC
            SB = New StringBuilder
            SB.AppendLine()
            SB.AppendLine(BaseString & "protected override void InitializeCulture()")
            SB.AppendLine(BaseString & "{")
            SB.AppendLine(BaseString & "  ml_InitCulture() ;")
            SB.AppendLine(BaseString & "}")
            ViewWrapper.Insert(StartEP, SB.ToString)
            ListItem.AddCallInitCultText = ml_string(1066, "InitializeCulture() Added")
        End Select
        ListItem.AddCallInitCultStatus = enumTristate.IsTrue
        ViewWrapper.Save()

      Else

        ' The function exists. Check if it contains the call or not.
        If FindPattern(InitCultureFunction, "^[ \t]*ml_InitCulture", vsFindOptions.vsFindOptionsRegularExpression) Then
          ' At least one call exists...
          ListItem.AddCallInitCultText = ml_string(845, "Already present")
          ListItem.AddCallInitCultStatus = enumTristate.IsTrue
        Else

          ' The call don't exists. Add a call to the ml_InitCulture function
          StartEP = InitCultureFunction.StartPoint.CreateEditPoint

          ' This test is only checking for a call to ml_UpdateControls that should be present in the InitializeCulture function. Should be updated with a later rewrite.
          If Not StartEP.FindPattern("ml_UpdateControls") OrElse StartEP.GreaterThan(InitCultureFunction.EndPoint) Then
            GetEditPointAtStartOfFunction(ViewWrapper, _
                                          InitCultureFunction, _
                                          Pit.FileCodeModel.Language, _
                                          StartEP, _
                                          BaseString _
                                                    )
          Else
            ' Otherwise the call goes in at the start of the ml_UpdateControls line, with that
            ' line's own indentation and no extra spaces, so the two calls line up.
            StartEP.StartOfLine()
            ' Use the indentation of the ml_UpdateControls method.
            Dim LineText As String = StartEP.GetText(StartEP.LineLength)
            BaseString = BaseRegex.Match(LineText).Value
          End If

          Select Case Pit.FileCodeModel.Language
            Case CodeModelLanguageConstants.vsCMLanguageVB
              ViewWrapper.InsertLine(StartEP, _
                                     BaseString & _
                                     "ml_InitCulture()" _
                                    )
            Case CodeModelLanguageConstants.vsCMLanguageCSharp, CodeModelLanguageConstants.vsCMLanguageVC
              ViewWrapper.InsertLine(StartEP, _
                                     BaseString & _
                                     "ml_InitCulture() ;" _
                                    )
          End Select

          ViewWrapper.Save()
          ' Message, added
          ListItem.AddCallInitCultText = ml_string(846, "Added")
          ListItem.AddCallInitCultStatus = enumTristate.IsTrue
        End If
      End If
      ' Only reached with a class; without one, the row keeps its reset, empty status.
      dgvComponents.InvalidateCell(colComponentAddCallStatement.Index, Index)
    End If

  End Sub

  ''' <summary>
  ''' Removes only the first line inside InitializeCulture that starts with ml_InitCulture; the
  ''' override itself stays. FindPattern leaves StartEP at the match start and sets EP to the match
  ''' end, which must lie before the method's end so that a match in a later member is ignored.
  ''' </summary>
  Private Sub RemoveCallToInitCultureProjectItem(ByVal ViewWrapper As TextViewWrapper, ByVal ClassEl As CodeElement, ByVal Index As Integer, ByVal ListItem As clsWebLangSwitchingCompListItem)

    Dim InitCultureFunction As CodeElement = Nothing
    If ClassEl IsNot Nothing Then
      InitCultureFunction = FindMemberFunction(ClassEl, "InitializeCulture")
      Dim FoundCall As Boolean = False
      Dim EP As EditPoint = Nothing
      If InitCultureFunction IsNot Nothing Then
        Dim StartEP As EditPoint = InitCultureFunction.StartPoint.CreateEditPoint
        If StartEP.FindPattern("^[ \t]*ml_InitCulture", vsFindOptions.vsFindOptionsRegularExpression, EP) AndAlso EP.LessThan(InitCultureFunction.EndPoint) Then
          FoundCall = True
        End If
      End If

      If FoundCall Then
        ' Deleting from the start of the matched line to the start of the next line removes
        ' exactly that line together with its line break.
        EP.StartOfLine()
        Dim EndEP As EditPoint = EP.CreateEditPoint
        EndEP.LineDown()
        ViewWrapper.Delete(EP, EndEP)
        ListItem.AddCallInitCultText = ml_string(798, "Removed")
        ListItem.AddCallInitCultStatus = enumTristate.IsTrue
      Else
        ListItem.AddCallInitCultText = ml_string(847, "Not found")
        ListItem.AddCallInitCultStatus = enumTristate.IsFalse
      End If
      dgvComponents.InvalidateCell(colComponentAddCallStatement.Index, Index)
    End If
  End Sub

  Private Sub frmLanguageSwitchingWeb_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated, MyBase.Shown
    Try

      ' Activated fires every time the form regains focus (Mono without a window manager raises
      ' only Shown); the flag keeps the slow code-model scan to the first of them, after Refresh
      ' has painted the empty dialog.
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

  ''' <summary>
  ''' Name cells show the internal name and, on a second line, the full class name. RowIndex -1 is
  ''' the header row and is skipped, and the row index is used directly as the list index.
  ''' </summary>
  Private Sub dgvComponents_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellToolTipTextNeededEventArgs) Handles dgvComponents.CellToolTipTextNeeded
    If e.RowIndex >= 0 AndAlso e.ColumnIndex = colComponentName.Index Then
      Dim Item As clsWebLangSwitchingCompListItem = mComponentList(e.RowIndex)
      If Item IsNot Nothing Then
        Dim FormOrCtl As clsFormOrControl = Item.FormOrControl
        If FormOrCtl IsNot Nothing Then
          e.ToolTipText = FormOrCtl.InternalName & Chr(13) & Chr(10) & _
                          Item.ClassName
        End If
      End If
    End If
  End Sub

End Class
