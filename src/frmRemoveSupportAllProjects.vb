' Shows a dialog that removes multi-language support from every active project, or from one given
' project, and reports the outcome per project. RemoveSupport chooses which removal actions apply
' from the kinds of projects found and adds one grid column per project before showing the form
' modally. The grid runs in virtual mode: rows are the entries of mActionList in order, column 0
' holds the action name, column 1 its Selected flag, and column N+2 holds the result for project N
' of mProjectsInThisDialog. btOK_Click then runs each selected action project by project and
' repaints the matching cell. RemoveSupport must run first, because both lists are built there.
Imports EnvDTE
Imports MultiLangUtil

''' <summary>
''' This dialog was separated because most actions are called with true parameter to process the action for all projects.
''' The "Selection" columns get another meaning here.
''' </summary>
''' <remarks></remarks>
Friend Class frmRemoveSupportAllProjects

    ''' <summary>
    ''' One field per action, so btOK_Click can test each action directly. The unconditional actions
    ''' are always created in RemoveSupport; the others stay Nothing when no project needs them, so
    ''' btOK_Click checks them with IsNot Nothing first.
    ''' </summary>
    Private ActionRemoveMlStringModule As clsSupportActionAllProjects
    Private ActionDeleteMlStringModule As clsSupportActionAllProjects
    Private ActionRemoveMlStringCalls As clsSupportActionAllProjects
    Private ActionRemoveUsingMultiLang As clsSupportActionAllProjects
    Private ActionRemoveMlHideComments As clsSupportActionAllProjects
    Private ActionRemoveProjectDatabase As clsSupportActionAllProjects
    Private ActionDeleteProjectDatabase As clsSupportActionAllProjects
    Private ActionRemoveMultiLangResx As clsSupportActionAllProjects
    Private ActionRemoveLocalResxSpecific As clsSupportActionAllProjects
    Private ActionSetLocalizableFalse As clsSupportActionAllProjects
    Private ActionRemoveMetaResourcekey As clsSupportActionAllProjects
    Private ActionRemoveMLNamespace As clsSupportActionAllProjects
    Private ActionRemoveStaticReferences As clsSupportActionAllProjects


    ''' <summary>
    ''' Row order of the grid: the row of an action is its index here, which btOK_Click finds with
    ''' IndexOf when it repaints a cell.
    ''' </summary>
    Private mActionList As List(Of clsSupportActionAllProjects)

    ''' <summary>
    ''' Keeps the projects that have a column in this form.
    ''' </summary>
    ''' <remarks></remarks>
    Private mProjectsInThisDialog As List(Of clsProject)

    ''' <summary>
    ''' Builds the project list, the action rows and the project columns, then shows the form
    ''' modally with controlToolWindow as owner and returns its DialogResult. Without SingleProject
    ''' all ActiveProjects get a column; otherwise only the given project does.
    ''' </summary>
    Public Function RemoveSupport(Optional ByVal SingleProject As clsProject = Nothing) As DialogResult
        Dim aWebProjectFound As Boolean
        Dim aManagedCodeProjectFound As Boolean
        Dim aNativeCodeProjectFound As Boolean
        Dim aWPFProjectFound As Boolean
        Dim aWinAppProjectFound As Boolean
        Dim aCSharpProjectFound As Boolean

        mProjectsInThisDialog = New List(Of clsProject)
        If SingleProject Is Nothing Then
            mProjectsInThisDialog.AddRange(ActiveProjects)
        Else
            mProjectsInThisDialog.Add(SingleProject)
        End If

        'With current projects collect data for Actions and Columns to add:

        For Each aProject As clsProject In mProjectsInThisDialog
            ' Flags decide which optional actions are offered. A managed project is either web or
            ' a WinApp, and only a non-web project with at least one WPF component sets the WPF
            ' flag. C# is only checked among managed projects.
            If aProject.ManagedCode Then
                aManagedCodeProjectFound = True
                If aProject.WebProject Then
                    aWebProjectFound = True
                Else
                    aWinAppProjectFound = True
                    If aProject.FormsAndControls.WpfCount > 0 Then
                        aWPFProjectFound = True
                    End If
                End If
                If aProject.ProgrammingLanguage = enumProgrammingLanguage.clCSharp Then
                    aCSharpProjectFound = True
                End If
            Else
                aNativeCodeProjectFound = True
            End If
        Next

        ' Rows appear in the order they are added. For example, one C# WinForms project without
        ' WPF gives ten rows: the four ml_string and MLString module actions, the using action,
        ' both resource actions, Set Localizable, and both database actions. A native-code-only
        ' selection gives just the six unconditional rows.
        mActionList = New List(Of clsSupportActionAllProjects)

        ActionRemoveMlStringCalls = New clsSupportActionAllProjects(ml_string(1325, "Remove ml_string() function calls"))
        mActionList.Add(ActionRemoveMlStringCalls)
        ActionRemoveMlHideComments = New clsSupportActionAllProjects(ml_string(1324, "Remove MLHIDE comments"))
        ' Starts unchecked, so MLHIDE comments are kept unless the user ticks this row.
        ActionRemoveMlHideComments.Selected = False
        mActionList.Add(ActionRemoveMlHideComments)
        ActionRemoveMlStringModule = New clsSupportActionAllProjects(ml_string(1323, "Remove MLString module"))
        mActionList.Add(ActionRemoveMlStringModule)
        ActionDeleteMlStringModule = New clsSupportActionAllProjects(ml_string(1322, "Delete MLString module"))
        mActionList.Add(ActionDeleteMlStringModule)
        If aCSharpProjectFound Then
            ActionRemoveUsingMultiLang = New clsSupportActionAllProjects(ml_string(3674, "Remove using Multilang;"))
            mActionList.Add(ActionRemoveUsingMultiLang)
        End If
        If aWebProjectFound Then
            ActionRemoveMetaResourcekey = New clsSupportActionAllProjects(ml_string(1321, "Remove meta:resourcekey attributes"))
            mActionList.Add(ActionRemoveMetaResourcekey)
        End If
        If aWPFProjectFound Then
            ActionRemoveStaticReferences = New clsSupportActionAllProjects(ml_string(1319, "Remove x:static references"))
            mActionList.Add(ActionRemoveStaticReferences)
            ActionRemoveMLNamespace = New clsSupportActionAllProjects(ml_string(1320, "Remove xmlns attribute for ml_resources namespace"))
            mActionList.Add(ActionRemoveMLNamespace)
        End If
        If aManagedCodeProjectFound Then
            ActionRemoveMultiLangResx = New clsSupportActionAllProjects(ml_string(1317, "Remove Multilang (global) resources"))
            mActionList.Add(ActionRemoveMultiLangResx)
            ActionRemoveLocalResxSpecific = New clsSupportActionAllProjects(ml_string(1318, "Remove local resources (specific languages)"))
            mActionList.Add(ActionRemoveLocalResxSpecific)
        End If
        If aWinAppProjectFound Then
            ActionSetLocalizableFalse = New clsSupportActionAllProjects(ml_string(838, "Set Localizable=False"))
            mActionList.Add(ActionSetLocalizableFalse)
        End If
        ActionRemoveProjectDatabase = New clsSupportActionAllProjects(ml_string(1316, "Remove project database"))
        mActionList.Add(ActionRemoveProjectDatabase)
        ActionDeleteProjectDatabase = New clsSupportActionAllProjects(ml_string(1315, "Delete project database"))
        ' Starts unchecked, so database files are kept on disk unless the user opts in. With only
        ' Remove ticked, matching items are just taken out of the project.
        ActionDeleteProjectDatabase.Selected = False
        mActionList.Add(ActionDeleteProjectDatabase)

        For Each aProject As clsProject In mProjectsInThisDialog
            ' Each project gets its own boolean column, added after the two fixed columns. Its
            ' position therefore matches the project's index plus 2, which CellValueNeeded depends
            ' on.
            Dim aColumn As New clsDgvBooleanColumn
            aColumn.FillWeight = 25
            aColumn.Resizable = DataGridViewTriState.[False]
            aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            aColumn.HeaderText = aProject.ProjectName
            aColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
            Me.dgvActions.Columns.Add(aColumn)
        Next
        ' Setting RowCount makes the virtual grid ask CellValueNeeded for every cell, so
        ' mActionList must be complete before this line.
        dgvActions.RowCount = mActionList.Count

        Me.ShowDialog(controlToolWindow)

        Return Me.DialogResult

    End Function

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        Try
            ' Clears every result for every project, so a second OK click starts from empty
            ' columns. Invalidate then repaints the whole grid.
            For Each anAction As clsSupportActionAllProjects In mActionList
                For Each aProject As clsProject In mProjectsInThisDialog
                    anAction.Result(aProject) = False
                Next
            Next
            dgvActions.Invalidate()
            For Each AProject As clsProject In mProjectsInThisDialog
                'Do the Actions for the project

                Dim aGridRowIndex As Integer = mProjectsInThisDialog.IndexOf(AProject) + 2

                ' Gathers the project's enabled nodes from the global source tree and passes them
                ' to SelectOrDeselectSourceNodes with False. The result is marked True without
                ' checking any outcome. Update repaints the cell at once, so progress shows while
                ' later actions run.
                If ActionRemoveMlStringCalls.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveMlStringCalls)
                    Dim aLanguageList = New List(Of clsLanguageGridRow)
                    GetEnabledNodesForProject(AProject, tgvSourceGlobal.Nodes, aLanguageList)

                    controlToolWindow.SelectOrDeselectSourceNodes(False, aLanguageList, False, False)

                    ActionRemoveMlStringCalls.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                If ActionRemoveMlHideComments.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveMlHideComments)
                    Dim aLanguageList = New List(Of clsLanguageGridRow)
                    ' Uses the project's hidden source nodes and passes them to
                    ' ShowOrHideSourceNodes with False, forwarding the HideInSourceCode setting.
                    GetHiddenNodesForProject(AProject, tgvSourceGlobal.Nodes, aLanguageList)

                    controlToolWindow.ShowOrHideSourceNodes(False, aLanguageList, False, AddInSettings.HideInSourceCode)

                    ActionRemoveMlHideComments.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' One call serves both module rows; its argument tells RemoveMlStringModule
                ' whether to delete as well. Deleted ticks both rows. Removed ticks only the
                ' Remove row. NotFound leaves Remove False with status "Not found".
                If ActionRemoveMlStringModule.Selected OrElse ActionDeleteMlStringModule.Selected Then
                    Dim aRemoveIdx As Integer = mActionList.IndexOf(ActionRemoveMlStringModule)
                    Dim aDeleteIdx = mActionList.IndexOf(ActionDeleteMlStringModule)
                    Select Case AProject.RemoveMlStringModule(ActionDeleteMlStringModule.Selected)
                        Case enumRemoveItemResult.Deleted
                            ActionDeleteMlStringModule.Result(AProject) = True
                            ActionDeleteMlStringModule.StatusText = ml_string(1326, "Deleted")
                            dgvActions.InvalidateCell(aGridRowIndex, aDeleteIdx)

                            ActionRemoveMlStringModule.Result(AProject) = True
                            ActionRemoveMlStringModule.StatusText = ml_string(798, "Removed")
                            dgvActions.InvalidateCell(aGridRowIndex, aRemoveIdx)

                        Case enumRemoveItemResult.Removed
                            ActionRemoveMlStringModule.Result(AProject) = True
                            ActionRemoveMlStringModule.StatusText = ml_string(798, "Removed")
                            dgvActions.InvalidateCell(aGridRowIndex, aRemoveIdx)

                        Case enumRemoveItemResult.NotFound
                            ActionRemoveMlStringModule.Result(AProject) = False
                            ActionRemoveMlStringModule.StatusText = ml_string(847, "Not found")
                            dgvActions.InvalidateCell(aGridRowIndex, aRemoveIdx)

                    End Select
                    dgvActions.Update()
                End If
                ' Runs after the block above as a second pass on disk. If
                ' CodeDirectory\MlStringModuleName still exists, it is deleted and the Delete row
                ' is ticked. Without a file the row keeps whatever the block above set.
                If ActionDeleteMlStringModule.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionDeleteMlStringModule)
                    Dim aModulename = AProject.CodeDirectory & "\" & AProject.MlStringModuleName
                    If System.IO.File.Exists(aModulename) Then
                        System.IO.File.Delete(aModulename)

                        ActionDeleteMlStringModule.Result(AProject) = True
                        ActionDeleteMlStringModule.StatusText = ml_string(1326, "Deleted")
                    End If
                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()

                End If
                ' Strips the using line from each project item that has a code model, designer
                ' files excluded by the filter.
                If ActionRemoveUsingMultiLang IsNot Nothing AndAlso ActionRemoveUsingMultiLang.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveUsingMultiLang)

                    Dim itemArray As New clsProjectItemArray(AProject.Project, clsProjectItemArray.enumFilter.WithFileCodeModelExceptDesigner)
                    For Each FileCodeModel2Item As ProjectItem In itemArray
                        RemoveUsingMultiLang(FileCodeModel2Item)
                    Next

                    ActionRemoveUsingMultiLang.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' theNodeList is reused. The enabled control nodes are deselected first, then the
                ' same list is passed to GetHiddenNodesForProject, and whatever it then holds goes
                ' to ShowOrHideControlsAndHtmlNodes with False.
                If ActionRemoveMetaResourcekey IsNot Nothing AndAlso ActionRemoveMetaResourcekey.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveMetaResourcekey)
                    Dim theNodeList As New List(Of clsLanguageGridRow)
                    GetEnabledNodesForProject(AProject, tgvControlsGlobal.Nodes, theNodeList)
                    controlToolWindow.SelectOrDeselectHtmlNodes(AProject, False, theNodeList)
                    GetHiddenNodesForProject(AProject, tgvControlsGlobal.Nodes, theNodeList)

                    controlToolWindow.ShowOrHideControlsAndHtmlNodes(False, theNodeList)

                    ActionRemoveMetaResourcekey.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' Collects enabled nodes of every WPF component of the project in the controls
                ' tree. A web project deselects them through the HTML path, any other project
                ' through the controls path.
                If ActionRemoveStaticReferences IsNot Nothing AndAlso ActionRemoveStaticReferences.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveStaticReferences)

                    Dim theNodeList As New List(Of clsLanguageGridRow)
                    For Each aComponent In AProject.FormsAndControls.Wpf
                        GetEnabledNodesForComponentInControlsTree(aComponent.MLProject, aComponent.InternalName, theNodeList)
                    Next
                    If AProject.WebProject Then
                        controlToolWindow.SelectOrDeselectHtmlNodes(AProject, False, theNodeList)
                    Else
                        controlToolWindow.SelectOrDeselectControlsNodes(AProject, False, theNodeList)
                    End If

                    ActionRemoveStaticReferences.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                If ActionRemoveMLNamespace IsNot Nothing AndAlso ActionRemoveMLNamespace.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveMLNamespace)
                    ' One parser instance is reused for all WPF components of the project.
                    Dim aXamlFile As New clsXamlParser

                    For Each aComponent As clsFormOrControl In AProject.FormsAndControls.Wpf
                        aXamlFile.RemoveMultiLangNamespace(aComponent)
                    Next

                    ActionRemoveMLNamespace.Result(AProject) = True

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' Two passes. The first deletes project items whose name starts with "MultiLang."
                ' in any case (e.g. MultiLang.resx, MultiLang.de.resx). The second deletes every
                ' MultiLang*.resx file left anywhere under BaseDirectory, including files not in
                ' the project. The result is only ticked if something was deleted.
                If ActionRemoveMultiLangResx IsNot Nothing AndAlso ActionRemoveMultiLangResx.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveMultiLangResx)
                    Dim itemArray As New clsProjectItemArray(AProject.Project, clsProjectItemArray.enumFilter.OnlyResX)
                    For Each aProjectItem As ProjectItem In itemArray
                        If aProjectItem.Name.StartsWith("MultiLang.", StringComparison.CurrentCultureIgnoreCase) Then
                            aProjectItem.Delete()
                            ActionRemoveMultiLangResx.Result(AProject) = True
                            ActionRemoveMultiLangResx.StatusText = ml_string(1326, "Deleted")
                        End If
                    Next
                    Dim aFoundFiles As String() = System.IO.Directory.GetFiles(AProject.BaseDirectory, "MultiLang*.resx", IO.SearchOption.AllDirectories)
                    For Each aFileName As String In aFoundFiles
                        IO.File.Delete(aFileName)
                        ActionRemoveMultiLangResx.Result(AProject) = True
                        ActionRemoveMultiLangResx.StatusText = ml_string(1326, "Deleted")
                    Next

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                If ActionRemoveLocalResxSpecific IsNot Nothing AndAlso ActionRemoveLocalResxSpecific.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveLocalResxSpecific)
                    Dim itemArray As New clsProjectItemArray(AProject.Project, clsProjectItemArray.enumFilter.OnlyResX)
                    ' Matches names with at least two dots whose middle part is only letters and
                    ' hyphens. "Form1.de-DE.resx" matches; "Form1.resx" does not, since it has one
                    ' dot.
                    Dim aRegEx As New System.Text.RegularExpressions.Regex("^.*\.[a-z\-]*\.resx$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    For Each aProjectItem As ProjectItem In itemArray
                        If aRegEx.IsMatch(aProjectItem.Name) Then
                            aProjectItem.Delete()
                            ActionRemoveLocalResxSpecific.Result(AProject) = True
                            ActionRemoveLocalResxSpecific.StatusText = ml_string(1326, "Deleted")
                        End If
                    Next
                    ' The disk pass matches any name with a further dot before .resx, including
                    ' middle parts with digits that the regex above would reject.
                    Dim aFoundFiles As String() = System.IO.Directory.GetFiles(AProject.BaseDirectory, "*.*.resx", IO.SearchOption.AllDirectories)
                    For Each aFileName As String In aFoundFiles
                        IO.File.Delete(aFileName)
                        ActionRemoveLocalResxSpecific.Result(AProject) = True
                        ActionRemoveLocalResxSpecific.StatusText = ml_string(1326, "Deleted")

                    Next

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                If ActionSetLocalizableFalse IsNot Nothing AndAlso ActionSetLocalizableFalse.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionSetLocalizableFalse)

                    ' Ticks the result if SetLocalizableFoc returns True for at least one
                    ' component with a designer. If none returns True, the cell stays False.
                    For Each aComponent As clsFormOrControl In AProject.FormsAndControls.WithDesigner
                        If AProject.ResXUtil.SetLocalizableFoc(aComponent, False) Then
                            ActionSetLocalizableFalse.Result(AProject) = True
                            ActionSetLocalizableFalse.StatusText = ml_string(1327, "Done")
                        End If
                    Next

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' Scans non-resx items by the lowercased first file name against the five _ml
                ' database endings. With Delete ticked the item is deleted, otherwise only removed
                ' from the project; either way the Remove row is ticked.
                If ActionRemoveProjectDatabase.Selected OrElse ActionDeleteProjectDatabase.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionRemoveProjectDatabase)
                    Dim itemArray As New clsProjectItemArray(AProject.Project, clsProjectItemArray.enumFilter.AllExceptResX)
                    For Each aProjectItem As ProjectItem In itemArray
                        Dim aItemFilename As String = aProjectItem.FileNames(0).ToLower
                        If aItemFilename.EndsWith("_ml.mlb") OrElse aItemFilename.EndsWith("_ml.mdb") OrElse
                            aItemFilename.EndsWith("_ml.xml") OrElse aItemFilename.EndsWith("_ml.sdf") OrElse aItemFilename.EndsWith("_ml.mlsdf") Then
                            If ActionDeleteProjectDatabase.Selected Then
                                ActionDeleteProjectDatabase.Result(AProject) = True
                                ActionDeleteProjectDatabase.StatusText = ml_string(1326, "Deleted")
                                aProjectItem.Delete()
                            Else
                                aProjectItem.Remove()
                            End If
                            ActionRemoveProjectDatabase.Result(AProject) = True
                            ActionRemoveProjectDatabase.StatusText = ml_string(798, "Removed")
                        End If
                    Next

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
                ' Runs after the project-item pass and sweeps all subfolders of BaseDirectory for
                ' the same five endings, so files not in the project, or left behind by Remove,
                ' are deleted too.
                If ActionDeleteProjectDatabase.Selected Then
                    Dim aColIndex As Integer = mActionList.IndexOf(ActionDeleteProjectDatabase)
                    Dim extMask() As String = {"*_ml.mlb", "*_ml.mdb", "*_ml.xml", "*_ml.sdf", "*_ml.mlsdf"}
                    For Each anExtension In extMask
                        Dim aRemoveFoundFiles As String() = System.IO.Directory.GetFiles(AProject.BaseDirectory, anExtension, IO.SearchOption.AllDirectories)
                        For Each aFileName As String In aRemoveFoundFiles
                            IO.File.Delete(aFileName)
                            ActionDeleteProjectDatabase.Result(AProject) = True
                            ActionDeleteProjectDatabase.StatusText = ml_string(1326, "Deleted")
                        Next
                    Next

                    dgvActions.InvalidateCell(aGridRowIndex, aColIndex)
                    dgvActions.Update()
                End If
            Next
        Catch ex As Exception

            ' Any exception stops all remaining actions and projects. Cells already ticked keep
            ' their state, and the error is shown in frmError.
            Using aErrorFrm As New frmError : aErrorFrm.ShowError(ex, "Unhandled error") : End Using

        End Try

    End Sub


#Region "Form Controls code"

    ''' <summary>
    ''' [Optional] Add code here to update controls of a form at runtime, e.g. tab texts, menux. 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub ml_UpdateControls()
        ' Reapplies all captions from ml_string. It runs once from the constructor and again on
        ' every LanguageChanged event.
        Me.Text = MLString.ml_string(1667, "Remove Multi-Language Support - All Projects")
        Me.ActionName.HeaderText = MLString.ml_string(1237, "Action")
        Me.btCancel.Text = MLString.ml_string(43, "Cancel")
        Me.btOK.Text = MLString.ml_string(40, "OK")
        Me.ClsDgvCheckboxColumn1.HeaderText = MLString.ml_string(1133, "Selected")
        Me.DataGridViewTextBoxColumn1.HeaderText = MLString.ml_string(1237, "Action")
        Me.Selected.HeaderText = MLString.ml_string(1133, "Selected")
    End Sub
#End Region

#Region "Form Controls code"
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ml_UpdateControls()

        ' Subscribed after the first caption update so later language switches relabel an open
        ' form; the Disposed handler below detaches it again.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    Private Sub frmRemoveSupport_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches from the LanguageChanged event so it no longer calls ml_UpdateControls on a
        ' disposed form or keeps a reference to it.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
#End Region

#Region "Grid stuff"
    ''' <summary>
    ''' Supplies each virtual cell: the row picks the action, and the column picks name, Selected
    ''' flag, or the project at column minus 2. Exceptions are swallowed, so a cell requested before
    ''' RemoveSupport has built the lists just shows no value.
    ''' </summary>
    Private Sub dgvActions_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles dgvActions.CellValueNeeded
        Try
            'Determine the Action from the RowIndex
            Dim TheAction As clsSupportActionAllProjects = mActionList(e.RowIndex)

            'Determine the Project from the ColumnIndex:
            Select Case e.ColumnIndex
                Case 0
                    e.Value = TheAction.ActionName
                Case 1
                    e.Value = TheAction.Selected
                Case Else
                    Dim TheProject As clsProject = mProjectsInThisDialog(e.ColumnIndex - 2)
                    e.Value = TheAction.Result(TheProject)
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only edits in column 1 are stored, changing the action's Selected flag. The project result
    ''' columns are set solely by btOK_Click, so user edits there are discarded.
    ''' </summary>
    Private Sub dgvActions_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles dgvActions.CellValuePushed
        Try
            Dim TheAction As clsSupportActionAllProjects = mActionList(e.RowIndex)
            Select Case e.ColumnIndex
                Case 1
                    TheAction.Selected = CBool(e.Value)
            End Select
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
