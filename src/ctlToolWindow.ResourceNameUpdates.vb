Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Text
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Web.Razor.Parser.SyntaxTree
Imports System.Web.Razor.Text
Imports System.Web.Razor.Parser
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Google.Cloud.Translation.V2
Imports MultiLangUtil
Imports Wintellect.PowerCollections
Imports TreeGridViewVirtual
Imports MlRuntime

''' <summary>
''' Partial class for the main user control to manage projects, forms, sources, resources, lineinfo.
''' </summary>
Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    Friend Sub UpdateResourceNameInSourceCode(MLProject As clsProject, OldResourceName As String, NewResourceName As String,
                                              SourceParser As clsSourceParser)

        ' This method only called when we are making changes to the resource file of our project, 
        ' in response to a change in the resource name as entered on the resource tab.
        ' We need check all files containing the old resource name, and replace the old
        ' with the new. That means changing the code model, and the resource entry line.

        ' Get a list of the components containing the resource name, from the components
        ' treeview.
        Dim ResList As New List(Of clsLanguageGridRow)
        GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, ResList, OldResourceName)

        ' Nothing uses the old name, so there are no edits, and SaveSourceScanResults is not
        ' called either.
        If ResList.Count <= 0 Then
            Exit Sub
        End If

        ' Also need the replacement for the resource ID in the inner code, based on the new name
        Dim ReplacementInnerText As String = MLProject.OuterTextForNamedResources(NewResourceName)

        ' We need to work on each file and update the resource name.
        Dim UpdateFilesSpListByInternalName As New OrderedSet(Of String)

        ' OrderedSet drops duplicate component names and keeps first-seen order, so each file is
        ' opened, edited and saved once however many times the name occurs in it.
        For Each Item As clsLanguageGridRow In ResList
            UpdateFilesSpListByInternalName.Add(Item.ComponentName)
        Next

        ' Work through the sp files list and process each instance file ur/sf. To reduce the Visual Studio events, 
        ' we treat one file project item at a time here (one or more).
        For Each strComponentName As String In UpdateFilesSpListByInternalName

            Dim FileToChange As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(strComponentName)
            ' A component with no matching file entry is skipped without changing its nodes.
            If FileToChange Is Nothing Then
                Continue For
            End If

            Dim URPit As ProjectItem = FileToChange.Pit

            Dim URNode As clsLanguageGridRow = FindComponentInSourceTreeByInternalName(MLProject, strComponentName)

            Dim ResListFile As New List(Of clsLanguageGridRow)
            ' The nodes are gathered again from this component's own node, so every position in
            ' ResListFile belongs to the file being edited.
            GetNodesForNamedResource(URNode.Nodes, ResListFile, OldResourceName)

            ' Done before the buffer is opened, since every edit below writes to this project
            ' item.
            CheckOutProjectItem(URPit)

            ' Open the file with linked text buffer and editpoint
            Using TextView As New TextViewWrapper(URPit, False)

                ' Only code files and Razor files get text replacements. Any other file still goes
                ' through the using check and the conditional save below.
                If FileToChange.CodeFile Then

                    ' We should only do a line number correct for the first affected node -
                    ' this method works on the associated editpoint as well as changing the line number,
                    ' and because the action of LineNumberCorrect is to start the scan
                    ' again at the starting edit point revealed by any changes non-relevant, avoiding it
                    ' here will leave a pointer in the original location for the first of the 
                    ' nodes to be altered, but this will cauuse the second to be at the
                    ' edit point after the first has been made.
                    If LineNumberCorrectMultiple(ResListFile, MLProject, FileToChange.InternalName, TextView, FileToChange, False, Nothing) Then

                        ' recalculate the list of nodes, because the original list has been adjusted
                        GetNodesForNamedResource(URNode.Nodes, ResListFile, OldResourceName)
                    End If

                    Dim AttributeMap As OrderedMultiDictionary(Of Integer, CodeAttribute) = Nothing

                    For Each Node As clsLanguageGridRow In ResListFile

                        Dim ThisSourceNode As clsSourceNode = TryCast(Node, clsSourceNode)

                        Node.FullName = NewResourceName

                        ' Only attribute nodes fetch the map. It is rebuilt for each such node, so
                        ' it reflects edits already made to this file in earlier iterations.
                        If IsAttribute(Node.NodeType) Then
                            ' We need an attributes map, and it must be created in this context.
                            AttributeMap = ModCodeModel.GetAttributesMap(URPit)
                        End If

                        ' The parse is limited to the node's own statement range, so the parser's
                        ' entries describe only that statement.
                        Dim CodeBuffer As New MyCodeBuffer(TextView, ThisSourceNode.ParserInfo.StartOfStatement, ThisSourceNode.ParserInfo.EndOfStatement)
                        ' Must run before the parser is indexed by the node's IndexOnLine in the
                        ' next step, because that index refers to the entries this parse produces.
                        SourceParser.Parse(CodeBuffer, MLProject, FileToChange, False, AttributeMap, Nothing)

                        ' We know that the .ml file consists of a single statement for a named resource.
                        ' Get the Parse object and replace the inner text with the resource Id.
                        ' See header remarks in procedure QuickInsertOuterString.
                        SourceParser(ThisSourceNode.IndexOnLine).QuickInsertOuterString(ReplacementInnerText, TextView)

                        ' When the cache setting is off, the stored scan record keeps the old
                        ' name; only the tree node is changed.
                        If AddInSettings.CacheAdditionalInformation Then
                            ' Now rather than perform another source scan, we can just update the Named Resource in the SourcrScanInfo
                            MLProject.FindBySourceScanID(ThisSourceNode.SourceScanID).NamedResource = NewResourceName
                        End If

                    Next

                ElseIf FileToChange.RazorFile Then
                    ' We are working on a razor file.

                    LineNumberCorrectRazorMultiple(ResListFile, MLProject, FileToChange.InternalName, TextView, FileToChange)

                    ' Walks the list from the end. When the nodes are in file order, each
                    ' replacement then only shifts text after nodes already handled, so the stored
                    ' positions of the nodes still to do stay valid.
                    For iListIndex As Integer = ResListFile.Count - 1 To 0 Step -1
                        Dim Node As clsLanguageGridRow = ResListFile(iListIndex)

                        ' We are working on a razor file.
                        Node.FullName = NewResourceName
                        Dim RazorNode As clsRazorNode = TryCast(Node, clsRazorNode)
                        Dim strNewOuterString As String
                        ' Nodes of this type sit in HTML markup, so the resource reference needs a
                        ' leading "@" for Razor to read it as a code expression.
                        If Node.NodeType = enumNodeType.ntRazorHtmlStringEnabled Then
                            strNewOuterString = "@" & ReplacementInnerText
                        Else
                            strNewOuterString = ReplacementInnerText
                        End If

                        ' The Node.StartPos is one based, but TextPoint offset is zero based.
                        Dim StartPoint As SourceLocation = RazorNode.OuterPos

                        ' The Node.EndPos is one based, but TextPoint offset is zero based.
                        Dim EndPoint As SourceLocation = RazorNode.OuterEnd

                        ' Replace the string.
                        Dim EditStartPoint As EditPoint = TextView.EditPointAtLineAndOffset(StartPoint.LineIndex + 1, StartPoint.CharacterIndex + 1)
                        Dim EditEndPoint As EditPoint = TextView.EditPointAtLineAndOffset(EndPoint.LineIndex + 1, EndPoint.CharacterIndex + 1)

                        ' Equal absolute indexes mean an empty span, so the new text is inserted
                        ' at that point instead of replacing a range.
                        If StartPoint.AbsoluteIndex = EndPoint.AbsoluteIndex Then
                            ' This can happen when a named resource follows a verbatim string at the beginning of a code statement.
                            TextView.Insert(EditEndPoint, strNewOuterString)
                        Else
                            TextView.ReplaceText(EditStartPoint, EditEndPoint, strNewOuterString, 0)
                        End If

                        ' Update the start and end points of the node.
                        StartPoint = New SourceLocation(EditStartPoint.AbsoluteCharOffset - 1, EditStartPoint.Line - 1, EditStartPoint.LineCharOffset - 1)
                        EndPoint = New SourceLocation(EditEndPoint.AbsoluteCharOffset - 1, EditEndPoint.Line - 1, EditEndPoint.LineCharOffset - 1)
                        RazorNode.SetPositions(StartPoint, EndPoint)

                    Next

                End If

                ' We must check if adding a using for the resource namespace or import for class is appropriate.
                MLProject.CheckForUsingResourceNamespace(FileToChange)

                ' Saves the editor buffer, using (to avoid marking the document dirty) if ReadyOnly and not dirty already.
                TextView.SaveConditional()

            End Using

        Next

        ' The following outside the loop for performance - a single update covers two changes to the database:
        '   - deleted the String IDs from the file 
        '   - added the new resources
        MLProject.SaveSourceScanResults()

    End Sub

    ''' <summary>
    ''' Updates a named resource in the resx file. We do not update the language resources here
    ''' because The GUI treeview is based on the ID rather than the resource name, 
    ''' so nothing changes in the GUI updating, in this sense.
    ''' </summary>
    Friend Sub UpdateResourceNameInAspCode(MLProject As clsProject, OldResourceName As String, NewResourceName As String,
                                           SourceParser As clsSourceParser)

        Dim ResList As New List(Of clsLanguageGridRow)

        GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, ResList, OldResourceName)

        If ResList.Count <= 0 Then
            Exit Sub
        End If

        ' Also need the replacement for the resource namein the code, based on the new name
        Dim ReplacementInnerText As String = MLProject.PrefixNamespaceForNamedResources(NewResourceName, False)

        Dim UpdateFilesSpListByInternalName As New OrderedSet(Of String)
        Dim AnyLineCorrection As Boolean = False

        ' Duplicates collapse here, so each ASP file is opened and saved only once.
        For Each Item As clsLanguageGridRow In ResList
            UpdateFilesSpListByInternalName.Add(Item.ComponentName)
        Next

        ' Work through the sp files list and process each instance file ur/sf. To reduce the Visual Studio events, 
        ' we treat one file project item at a time here (one or more).
        For Each strComponentName As String In UpdateFilesSpListByInternalName

            ' ASP components are looked up in FormsAndControls directly, not in its Files list as
            ' in the code path.
            Dim FileToChange As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(strComponentName)
            If FileToChange Is Nothing Then
                Continue For
            End If

            Dim URPit As ProjectItem = FileToChange.MainPit

            Dim URNode As clsLanguageGridRow = FindComponentInControlsTreeByInternalName(MLProject, strComponentName)

            Dim ResListFile As New List(Of clsLanguageGridRow)
            GetNodesForNamedResource(URNode.Nodes, ResListFile, OldResourceName)

            CheckOutProjectItem(URPit)

            ' Open the file with linked text buffer and editpoint
            Using TextView As New TextViewWrapper(URPit, False)

                ' We should only do a line number correct for the first affected node -
                ' this method works on the associated editpoint as well as changing the line number,
                ' anf because the action of LineNmberCorrect is to start the scan
                ' again at the starting edit point revealed by any changes non-relevant, avoiding it
                ' here will leave a pointer in the original location for the first of the 
                ' nodes to be altered, but this will cauuse the second to be at the
                ' edit point after the first has been made.
                Dim FileWasCorrected As Boolean = LineNumberCorrectHtmlMultiple(ResListFile, strComponentName, TextView, FileToChange, True)

                AnyLineCorrection = AnyLineCorrection OrElse FileWasCorrected
                ' Line correction moved nodes, so the list must be rebuilt before any position in
                ' it is used for editing.
                If FileWasCorrected Then
                    ' recalculate the list of nodes, because the original list has been adjusted
                    GetNodesForNamedResource(URNode.Nodes, ResListFile, OldResourceName)
                End If

                For Each Node As clsLanguageGridRow In ResListFile

                    ' Only two node kinds are rewritten: HTML string resources carry an
                    ' HtmlStringInfo, and named-resource-enabled nodes carry a SubStringInfo.
                    ' Nodes of any other type are left untouched.
                    If Node.NodeType = enumNodeType.ntHtmlStringResource Then

                        ' CType throws InvalidCastException if AssociatedObject holds some other
                        ' type.
                        Dim ThisHtmlStringInfo As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)

                        Node.FullName = NewResourceName
                        ' The HtmlStringInfo already exists for the node.
                        ThisHtmlStringInfo.LoadEditPositions(TextView)

                        ' Does the replacement. The replacement always goes between ' and '
                        ' with no need of re-adjustment. For ASP code the replacement is always
                        ' namespace.field and there is no question of adding a prefix.
                        ThisHtmlStringInfo.InsertText(ReplacementInnerText, TextView)

                        ' Rewrite the new edit positions.
                        ThisHtmlStringInfo.SaveEditPositions()

                    ElseIf IsNamedResourceEnabled(Node.NodeType) Then

                        Dim ThisSubStringInfo As SubStringInfo = CType(Node.AssociatedObject, SubStringInfo)

                        Node.FullName = NewResourceName
                        InsertAspScriptOuterString(TextView, ThisSubStringInfo, ReplacementInnerText, True)

                    End If

                Next

                ' Saves the editor buffer, using (to avoid marking the document dirty) if ReadyOnly and not dirty already.
                TextView.SaveConditional()

            End Using
        Next

        ' The following outside the loop for performance - a single update covers two changes to the database:
        '   - deleted the String IDs from the file
        '   - added the new resources 
        MLProject.SaveSourceScanResults()

    End Sub

#Region "Microsoft Translator Support"

    ''' <summary>
    ''' Runs on the worker thread. Exceptions are not rethrown; they are handed to
    ''' RunWorkerCompleted through e.Result, and MTStatus is left as mtNotAvailable.
    ''' </summary>
    Private Sub bwTestMicrosoftTranslator_DoWork( _
    ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles bwTestMicrosoftTranslator.DoWork
        ' This is not run on the main UI thread.

        e.Result = Nothing
        Try
            If AddInSettings.UseMicrosoftTranslator Then
                MTStatus = enumMtStatus.mtCheckInProgress
                Dim MTServiceUri As String = String.Format(GeneralSettings.MicrosoftTranslatorAddress & "/{0}?api-version=3.0",
                                                           "languages")
                ' Put all parameters into the service endpoint descriptor
                MTServiceUri &= "&scope=translation"

                Dim MTRequest As WebRequest = WebRequest.Create(MTServiceUri)
                MTRequest.Headers.Add("Ocp-Apim-Subscription-Key",
                                      "YOUR_TRANSLATOR_SUBSCRIPTION_KEY")
                MTRequest.Headers.Add("Accept-Language",
                                      "en")

                ' An HTTP error status from the service throws here. The outer handler then
                ' reports it and marks the translator not available.
                Dim MTResponse As WebResponse = MTRequest.GetResponse()
                Using responseReader As StreamReader = New StreamReader(MTResponse.GetResponseStream, System.Text.Encoding.UTF8)

                    Dim responseText As String = responseReader.ReadToEnd

                    ' The target type expects an object of objects whose leaf values are all
                    ' strings. Any other shape raises JsonSerializationException and is handled
                    ' below.
                    Try
                        ' responseText will contain JSON, and the languages are the keys
                        ' of the "translation" field.

                        Dim dictionaryArray As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))) =
                            JsonConvert.DeserializeObject(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))(responseText)

                        ' The keys array is now all IETF tags.
                        MTIetfTags = dictionaryArray("translation").Keys.ToArray
                        ' Reached only when a "translation" key exists. A missing key throws
                        ' KeyNotFoundException, which the outer handler turns into mtNotAvailable.
                        MTStatus = enumMtStatus.mtAvailable

                    Catch ex As JsonSerializationException
                        Log("JsonSerializationException with the following text")
                        Log(responseText)
                        Using theError As New frmError
                            theError.ShowError(ex, "Error deserializing json response from Microsoft Translator (languages request)")
                        End Using
                    End Try

                End Using

            Else
                ' When the setting is off, no request is made and the status is set directly.
                MTStatus = enumMtStatus.mtNotAvailable
            End If

        Catch ex As Exception
            MTStatus = enumMtStatus.mtNotAvailable
            e.Result = ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. On failure it logs and exits, so translator support is not
    ''' initialised for any project or language.
    ''' </summary>
    Private Sub bwTestMicrosoftTranslator_RunWorkerCompleted( _
    ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
    Handles bwTestMicrosoftTranslator.RunWorkerCompleted
        ' This is run on the main UI thread, and so we can use the statusbar, and also
        ' the project and language context menus.

        If e.Result IsNot Nothing Then
            Log("An exception occurred connecting to the Microsoft translator.")
            Dim ex As Exception = TryCast(e.Result, Exception)
            ' Walks the InnerException chain from the outermost exception inward and logs each one
            ' in turn.
            While ex IsNot Nothing
                Log(String.Format("Exception type           {0}", ex.GetType.ToString))
                Log(String.Format("Exception message        {0}", ex.Message))
                Log(String.Format("Exception source         {0}", ex.Source))
                Log(String.Format("Exception TargetSite     {0}", ex.TargetSite.ToString))
                Log(String.Format("TargetSite ReflectedType {0}", ex.TargetSite.ReflectedType.AssemblyQualifiedName))
                Log("Stack trace")
                Log(ex.StackTrace)
                ex = ex.InnerException
                If ex IsNot Nothing Then
                    Log("Inner exception")
                End If
            End While

            Exit Sub
        End If

        ' For the state of the resource language, we look at the context dictionary for each project. This contains
        ' the code page and the status of the microsoft translator support for the resource
        ' language in that project.
        If MTStatus = enumMtStatus.mtAvailable Then
            ' Projects and languages are initialised only once the language list has been loaded
            ' successfully.
            For Each MLProject As clsProject In ActiveProjects
                MLProject.InitMicrosoftTranslatorSupport()
            Next
            ' ActiveLanguages can be Nothing, and then only the projects are initialised.
            If ActiveLanguages IsNot Nothing Then
                For Each lang As MyCultureInfo In ActiveLanguages
                    lang.InitMicrosoftTranslatorSupport()
                Next
            End If
        End If

    End Sub

#End Region

#Region "Google Translator Support"

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached to a worker with AddHandler. The same
    ''' applies to the completion handler and the menu handlers below.
    ''' </summary>
    Private Sub bwTestGoogleTranslator_DoWork(
     ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwTestGoogleTranslator.DoWork

        e.Result = Nothing

        Try
            If AddInSettings.UseGoogleTranslator Then
                GTStatus = enumMtStatus.mtCheckInProgress
                ' Gives us the list of supported language tags.
                GTLanguages = GoogleTranslationClient().ListLanguages()
                ' Set only after ListLanguages returns; any exception from the client lands in the
                ' handler below.
                GTStatus = enumMtStatus.mtAvailable
            Else
                GTStatus = enumMtStatus.mtNotAvailable
            End If
        Catch ex As Exception
            GTStatus = enumMtStatus.mtNotAvailable
            e.Result = ex
        End Try

    End Sub

    Private Sub bwTestGoogleTranslator_RunWorkerCompleted(
    ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwTestGoogleTranslator.RunWorkerCompleted
        ' This is run on the main UI thread, and so we can use the statusbar, and also
        ' the project and language context menus.

        If e.Result IsNot Nothing Then
            Log("An exception occurred connecting to the google translator.")
            Dim ex As Exception = TryCast(e.Result, Exception)
            While ex IsNot Nothing
                Log(String.Format("Exception type           {0}", ex.GetType.ToString))
                Log(String.Format("Exception message        {0}", ex.Message))
                Log(String.Format("Exception source         {0}", ex.Source))
                Log(String.Format("Exception TargetSite     {0}", ex.TargetSite.ToString))
                Log(String.Format("TargetSite ReflectedType {0}", ex.TargetSite.ReflectedType.AssemblyQualifiedName))
                Log("Stack trace")
                Log(ex.StackTrace)
                ex = ex.InnerException
                If ex IsNot Nothing Then
                    Log("Inner exception")
                End If
            End While

            Exit Sub
        End If

        ' For the state of the resource language, we look at the context dictionary for each project. This contains
        ' the code page and the status of the google translator support for the resource
        ' language in that project.
        If GTStatus = enumMtStatus.mtAvailable Then
            For Each MLProject As clsProject In ActiveProjects
                MLProject.InitGoogleTranslatorSupport()
            Next
            ' ActiveLanguages can be Nothing, and then only the projects are initialised.
            If ActiveLanguages IsNot Nothing Then
                For Each lang As MyCultureInfo In ActiveLanguages
                    lang.InitGoogleTranslatorSupport()
                Next
            End If

        End If

    End Sub

#End Region

#Region " Debugging support "

    Private Sub LogNodeInformation(Node As clsLanguageGridRow)

        ' Any exception while gathering details is reduced to a single log line, so logging never
        ' throws into the caller.
        Try

            Log("Node properties ------------------------------")
            ' The type is logged both as hex and by name; for example, a value of 26 prints as
            ' 0x1A.
            Log("Node.NodeType          = 0x{0:X} = {1}", Node.NodeType, Node.NodeType.ToString)
            Log("Node.StringID          = {0}", Node.StringId)
            Log("Node.OriginalText      = {0}", Node.OriginalText)
            Log("Node.Name              = {0}", Node.Name)
            Log("Node.FullName          = {0}", Node.FullName)
            Log("Node.IsHidden          = {0}", Node.IsHidden)
            Log("Node.IsHiddenBlock     = {0}", Node.IsHiddenBlock)
            Log("Node.IsVerbatim        = {0}", Node.IsVerbatim)
            Log("Node.ContainsLineBreak = {0}", Node.ContainsLineBreak)
            Log("Node.ComponentName     = {0}", Node.ComponentName)
            Log("Node.Comment           = {0}", Node.Comment)
            Log("Node.TextForUpdate     = {0}", Node.TextForUpdate)

            Log("TreeGridNode properties")
            Log("Node._grid             = {0}", Node.Grid.Name)
            Log("Node.VirtualIndex      = {0}", Node.VirtualIndex)
            Log("Node.IsExpanded        = {0}", Node.IsExpanded)
            Log("Node.IsRoot            = {0}", Node.IsRoot)

            Log("Parent node properties")

            If Node.Parent Is Nothing Then
                Log("No Parent")
            Else
                Log("Parent._grid           = {0}", Node.Parent.Grid.Name)
                Log("Parent.VirtualIndex    = {0}", Node.Parent.VirtualIndex)
                Log("Parent.IsExpanded      = {0}", Node.Parent.IsExpanded)
                Log("Parent.IsRoot          = {0}", Node.Parent.IsRoot)
                If Node.Parent.IsSited Then
                    Log("Parent.DataGridView    = {0}", Node.Parent.Grid.Name)
                Else
                    Log("Parent.DataGridView    = (not sited)")
                End If
            End If

            Log("DataGridViewRow properties")
            If Node.IsSited Then
                Log("Node.DataGridView      = {0}", Node.Grid.Name)
            Else
                Log("Node.DataGridView      = (not sited)")
            End If

            Dim SourceNode As clsSourceNode = TryCast(Node, clsSourceNode)
            Dim ControlsNode As clsControlsNodeBase = TryCast(Node, clsControlsNodeBase)
            Dim AspNode As HtmlStringInfo = TryCast(Node.AssociatedObject, HtmlStringInfo)
            Dim XamlNode As clsXamlNode = TryCast(Node, clsXamlNode)
            Log("Node type specific properties")

            If ControlsNode IsNot Nothing Then
                Log("Controls node properties")
                Log("SimpleName             = {0}", ControlsNode.SimpleName)
                Log("ArrayIndexOrCount      = {0}", ControlsNode.ArrayIndexOrCount)
                Log("ResourceName           = {0}", ControlsNode.ResourceName)
                Log("ControlsScanID         = {0}", ControlsNode.ControlsScanID)
                Log("ProgID                 = {0}", ControlsNode.ProgID)
                Log("CompilerName           = {0}", ControlsNode.CompilerName)
            End If

            If SourceNode IsNot Nothing Then
                Log("Source node properties")
                Log("LineNumber             = {0}", SourceNode.LineNumber)
                Log("IndexOnLine            = {0}", SourceNode.IndexOnLine)
                Log("StartOfStatement       = {0}", SourceNode.ParserInfo.StartOfStatement)
                Log("EndOfStatement         = {0}", SourceNode.ParserInfo.EndOfStatement)
                Log("SourceScanID           = {0}", SourceNode.SourceScanID)
                Log("FunctionName           = {0}", SourceNode.FunctionName)
                Log("RelativeLineNumber     = {0}", SourceNode.RelativeLineNumber)
            End If

            If AspNode IsNot Nothing Then
                Log("ASP node properties")
                Log("AspNodeType            = {0}", AspNode.AspNodeType.ToString)
            End If

            If XamlNode IsNot Nothing Then
                Log("XPath                  = {0}", XamlNode.XPath)
            End If

            Dim Row As DataGridViewRow = Nothing
            ' Grid rows are read only for a sited node, since VirtualIndex indexes the rows of the
            ' node's grid.
            If Node.IsSited Then
                Row = Node.Grid.Rows(Node.VirtualIndex)
            End If

            Log("Cell properties")
            If Row Is Nothing OrElse Row.Cells Is Nothing Then
                Log("No cells collection")
            Else
                Log("Row.Cells.Count        = {0}", Row.Cells.Count)
                If Row.Cells.Count > 0 Then
                    If Row.Cells(0).DataGridView IsNot Nothing Then
                        Log("Row.Cells(0).DataGridView = {0}", Row.Cells(0).DataGridView.Name)
                    Else
                        Log("Row.Cells(0).DataGridView = NULL")
                    End If
                End If
            End If

            Log("----------------------------------------------")
        Catch ex As Exception
            Log("Exception in LogNodeInformation")
        End Try
    End Sub

#End Region

#Region "Menu item handlers"

    ''' <summary>
    ''' Finds what would be the current project if menu items were not disabled,
    ''' in the case where more than one project is active and there are no nodes or current selected window.
    ''' </summary>
    Private Function PseudoCurrentProject() As clsProject

        ' Left null if no projects, if multiple projects and no current project.
        Dim RetVal As clsProject = Nothing

        Select Case ActiveProjects.Count
            Case 0
                RetVal = Nothing
            Case 1
                RetVal = ActiveProjects(0)
            ' GetCurrentProjectItemAndProject falls back to the first active project. With two or
            ' more projects this branch therefore never leaves RetVal as Nothing, and Nothing is
            ' returned only when there are no projects.
            Case Else
                ' Uses the current selected node or selected window.
                Dim pitTest As ProjectItem = Nothing
                GetCurrentProjectItemAndProject(pitTest, RetVal)
        End Select

        Return RetVal

    End Function

    ''' <summary>
    ''' Sets CurrentPit to the currently selected project item, and CurrentMLProject to its project.
    ''' If the current document is not a project item or is not a project item of an 
    ''' MultiLanguage project, it is then set to the current selected tree node if there is one.
    ''' If not there is a current tree node selected, the first project is set as the 
    ''' current project. This last is really only useful in the treegridview, when
    ''' one clicks on the pin to keep the treegridview.
    ''' </summary>
    ''' <remarks>
    ''' The return values are the currently selected project item or nothing,
    ''' and the containing project of the active document's project project item if any, 
    ''' or the current project, or if there are no nodes or active document,
    ''' the project if there is only one ML project.
    ''' </remarks>
    Private Sub GetCurrentProjectItemAndProject(ByRef CurrentPit As ProjectItem, ByRef CurrentMLProject As clsProject)

        ' Both outputs are reset first, so the early exit returns Nothing for each.
        CurrentPit = Nothing
        CurrentMLProject = Nothing

        If ActiveProjects.Count <= 0 Then
            Exit Sub
        End If

        ' First look for the project item in the active projects.
        Dim ParentDocument As Document = Nothing
        ' The active document is read inside a Try because the read can throw when no document is
        ' active.
        Try
            ' If not document is active, accessing the oDTE.ActiveDocument will
            ' generate an excption.
            ParentDocument = oDte.ActiveDocument
        Catch ex As Exception
            ParentDocument = Nothing
        End Try

        If ParentDocument IsNot Nothing Then

            ' First look for the project item in the active projects.
            Dim CurrentTestPit As ProjectItem = ParentDocument.ProjectItem

            If CurrentTestPit IsNot Nothing Then

                ' Find the VBLangProj of this ProjectItem
                Dim TestProject As clsProject = Nothing

                For Each MLProject As clsProject In ActiveProjects
                    ' Is compares references, so the match requires the very same project object.
                    If MLProject.Project Is ContainingProjectOrNothing(CurrentTestPit) Then
                        TestProject = MLProject
                        Exit For
                    End If
                Next

                ' A document whose project is not an active project leaves both outputs Nothing,
                ' and the fallbacks below apply.
                If TestProject IsNot Nothing Then
                    ' CurrentMLProject will be set to nothing if the document item contains no
                    ' project item, or that project item is not in an active project.
                    CurrentPit = CurrentTestPit
                    CurrentMLProject = TestProject
                End If
            End If
        End If

        ' No project item selected pr project item in active project selected.
        If CurrentMLProject Is Nothing Then

            ' The fallback order is: the active document's project, then the only project, then
            ' the selected node on the visible tab, then the first project.
            If ActiveProjects.Count = 1 Then
                CurrentMLProject = ActiveProjects(0)
            Else
                ' Now, we find the current project from any current node. This overrides
                ' the any project set by clicking on the zoom panel buttons, 
                ' but a these also causese activation of a project item of a different
                ' project.
                Dim SelectedTab As enumTabNumbers = CType(Tabber.SelectedIndex, enumTabNumbers)
                Dim Node As clsLanguageGridRow = Nothing
                ' Only these three tabs supply a node; any other tab leaves Node as Nothing.
                Select Case SelectedTab
                    Case enumTabNumbers.tnControls
                        ' CType throws if CurrentNode is not a clsLanguageGridRow; a Nothing
                        ' current node passes through as Nothing.
                        Node = CType(tgvControls.CurrentNode, clsLanguageGridRow)
                    Case enumTabNumbers.tnSource
                        Node = CType(tgvSource.CurrentNode, clsLanguageGridRow)
                    Case enumTabNumbers.tnResources
                        Node = CType(tgvResources.CurrentNode, clsLanguageGridRow)
                End Select
                If Node IsNot Nothing Then
                    CurrentMLProject = Node.MLProject
                End If

                ' Finally, if all else fails, set the project to the first project.
                ' There must be at least one active project
                If CurrentMLProject Is Nothing Then
                    CurrentMLProject = ActiveProjects(0)
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Set menu item caption and enabled, based on whether we have more than one project, and 
    ''' </summary>
    Private Sub tsbRefreshMenu_DropDownOpening(sender As Object, e As EventArgs) Handles tsbRefreshMenu.DropDownOpening
        Try
            Dim pitTest As ProjectItem = Nothing
            ' Rescanning all projects is offered only when there is more than one project.
            tsmiFullRescanAllProjects.Enabled = ActiveProjects.Count > 1
            ' MenuCommandProject is captured when the menu opens, and every Click handler below
            ' uses it. A click therefore acts on the project found at opening time, not on
            ' whatever is current at click time.
            GetCurrentProjectItemAndProject(pitTest, MenuCommandProject)
            Dim strINSERT_TEXT_HERE As String
            If MenuCommandProject IsNot Nothing Then
                strINSERT_TEXT_HERE = "(" & MenuCommandProject.ProjectName & ")"
            Else
                strINSERT_TEXT_HERE = ml_string(1658, "(Current project)")
            End If
            ' The project name is shown in the shortcut position of each item, for example
            ' "(MyApp)".
            tsmiFullRescanCurrentProject.ShortcutKeyDisplayString = strINSERT_TEXT_HERE

            tsmiRescanControlsCurrentProject.ShortcutKeyDisplayString = strINSERT_TEXT_HERE
            tsmiRescanSourceCodeCurrentProject.ShortcutKeyDisplayString = strINSERT_TEXT_HERE
            tsmiRescanAdditionalResourcesCurrentProject.ShortcutKeyDisplayString = strINSERT_TEXT_HERE

            If MenuCommandProject IsNot Nothing Then

                If MenuCommandProject.WebProject Then
                    ' The label and image follow WebProject, matching the choice the Click handler
                    ' makes between HTML and controls scans.
                    tsmiRescanControlsCurrentProject.Text = ml_string(1527, "Rescan ASP/HTML")
                    tsmiRescanControlsCurrentProject.Image = My.Resources.ProjectResources.HtmlPage_2005
                Else
                    tsmiRescanControlsCurrentProject.Text = ml_string(417, "Rescan Controls")
                    tsmiRescanControlsCurrentProject.Image = My.Resources.ProjectResources.Control_2005
                End If

                ' Only rescan the additional resources current project, to avoid duplicating the additional resources.
                tsmiRescanAdditionalResourcesCurrentProject.Enabled = False
                tsmiRescanAdditionalResourcesCurrentProject.Enabled = True

                ' Stays disabled unless the active document maps to a component of this project.
                tsmiRescanCurrentComponent.Enabled = False
                If pitTest IsNot Nothing Then
                    Dim Fc As clsFormOrControl = MenuCommandProject.FormsAndControls.FindByProjectItem(pitTest, True)
                    If Fc IsNot Nothing Then
                        tsmiRescanCurrentComponent.Enabled = True
                        ' For example, a component named Form1 gives "Rescan Form1".
                        tsmiRescanCurrentComponent.Text = String.Format(ml_string(508, "Rescan {0}"), Fc.InternalName)
                    End If
                End If

                tsmiFullRescanCurrentProject.Enabled = True
                tsmiRescanControlsCurrentProject.Enabled = True
                tsmiRescanSourceCodeCurrentProject.Enabled = True
                tsmiRescanSelectedComponents.Enabled = True


            Else
                ' With no project found, every current-project item is disabled.
                tsmiFullRescanCurrentProject.Enabled = False
                tsmiRescanControlsCurrentProject.Enabled = False
                tsmiRescanSourceCodeCurrentProject.Enabled = False
                tsmiRescanAdditionalResourcesCurrentProject.Enabled = False
                tsmiRescanCurrentComponent.Enabled = False
                tsmiRescanSelectedComponents.Enabled = False
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Rescan all projects. Does not do a rescan for a project if multiple
    ''' changed resource files are detected (that means the user has belatedly
    ''' branched or has changed .ml files in some other way).
    ''' </summary>
    Private Sub tsmiFullRescanAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiFullRescanAllProjects.Click
        Try
            DoubleScanAllProjects(enumScanRestore.Rescan, enumScanRestore.Rescan, True, False)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Rescan current project
    ''' </summary>
    Private Sub tsmiFullRescanCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiFullRescanCurrentProject.Click
        Try
            If MenuCommandProject IsNot Nothing Then
                Try
                    ' Both stores are in bulk mode for the rescan. The Finally clause resets them
                    ' even if DoubleScan throws.
                    MenuCommandProject.TranslationStore.BulkUpdate = True
                    MenuCommandProject.ProjectInfo.BulkUpdate = True
                    DoubleScan(MenuCommandProject, enumScanRestore.Rescan, enumScanRestore.Rescan, True, False)
                Finally
                    MenuCommandProject.TranslationStore.BulkUpdate = False
                    MenuCommandProject.ProjectInfo.BulkUpdate = False
                End Try
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsmiRescanControlsCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiRescanControlsCurrentProject.Click
        Try
            ' This item is enabled only when DropDownOpening found a project, so
            ' MenuCommandProject is not tested here.
            If MenuCommandProject.WebProject Then
                HtmlScanOnly(MenuCommandProject)
            Else
                ControlsScanOnly(MenuCommandProject)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsmiRescanSourceCodeCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiRescanSourceCodeCurrentProject.Click
        Try
            SourceScanOnly(MenuCommandProject)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsmiRescanAdditionalResourcesCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiRescanAdditionalResourcesCurrentProject.Click
        Try
            AdditionalResourcesScanOnly(MenuCommandProject)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsmiRescanCurrentComponent_Click(sender As Object, e As EventArgs) Handles tsmiRescanCurrentComponent.Click
        Try
            RescanCurrentComponent()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsmiRescanSelectedComponents_Click(sender As Object, e As EventArgs) Handles tsmiRescanSelectedComponents.Click
        Try
            RescanSelectedComponents(MenuCommandProject)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region


End Class
