' Builds and maintains the per-language text columns of the three tree grids (tgvControls,
' tgvSource, tgvResources), and edits comments on shared string IDs. InitLanguageColumns fills the
' shared ActiveLanguages collection from every active project's translation store. It then
' rebuilds every column after the first four in each grid, plus the optional comment column and
' the language combo. cmiChangeLanguageIdentification_Click swaps one language for another in
' place: first in the grid columns, then in ActiveLanguages, then in each project's resources.
' UpdateComment asks which usages of a string ID a new comment applies to, and may clone the ID
' and repoint the chosen rows through the UpdateStringIdsIn*ForNodes methods.
' UpdateStringIdsInSourceCodeForNodes does that repointing inside source files, one project and
' one file at a time.
Option Explicit On

Imports System.Resources
Imports EnvDTE
Imports System.ComponentModel
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports MultiLanguage
Imports MultiLanguage.clsProjectDocumentTrackingItemCollection
Imports Microsoft.Win32
Imports VSLangProj
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Collections.Generic
Imports Wintellect.PowerCollections
Imports MlResourceClasses
Imports System.Globalization
Imports Prodige.Data.SqlClient
Imports Prodige.Diagnostics.CodeAnalysis
Imports TreeGridViewVirtual

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Implementation"


#Region "local variables"

#End Region


#Region "Language Columns"

    ''' <summary>
    ''' Replaces the language taken from MouseClickLang with the one chosen in frmChangeLanguage.
    ''' OldLanguage is captured before the dialog runs, so the old tag stays available for matching
    ''' even if the dialog changes that object.
    ''' </summary>
    Private Sub cmiChangeLanguageIdentification_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiChangeLanguageIdentification.Click
        Try
            Dim NewMci As MyCultureInfo = Nothing
            Dim dr As System.Windows.Forms.DialogResult
            Dim OldLanguage As System.Globalization.CultureInfo

            OldLanguage = MouseClickLang.CultureInfo

            Using Form As New frmChangeLanguage
                dr = Form.ChangeLanguage(MouseClickLang, NewMci)
            End Using

            ' Only an OK result changes anything; any other result leaves the columns,
            ' ActiveLanguages and projects untouched.
            If dr = DialogResult.OK Then
                ' A column matches when its tag equals the old culture's Name. It is
                ' re-initialised in place, keeping its position, width and visibility, and
                ' InvalidateColumn repaints it with the new header and font.
                For Each LangCol As clsDgvLanguageTextColumn In tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)()
                    If LangCol.LanguageIetfTag = OldLanguage.Name Then
                        InitColumnForLanguage(LangCol, NewMci)
                        tgvControls.InvalidateColumn(LangCol.Index)
                    End If
                Next
                For Each LangCol As clsDgvLanguageTextColumn In tgvSource.Columns.OfType(Of clsDgvLanguageTextColumn)()
                    If LangCol.LanguageIetfTag = OldLanguage.Name Then
                        InitColumnForLanguage(LangCol, NewMci)
                        tgvSource.InvalidateColumn(LangCol.Index)
                    End If
                Next
                For Each LangCol As clsDgvLanguageTextColumn In tgvResources.Columns.OfType(Of clsDgvLanguageTextColumn)()
                    If LangCol.LanguageIetfTag = OldLanguage.Name Then
                        InitColumnForLanguage(LangCol, NewMci)
                        tgvResources.InvalidateColumn(LangCol.Index)
                    End If
                Next

                ' The old entry is removed by tag and the new one is appended, so after a swap the
                ' new language sits at the end of ActiveLanguages rather than at the old one's
                ' position.
                ActiveLanguages.RemoveByIetfTag(OldLanguage.Name)
                ActiveLanguages.Add(NewMci)
                ' For every active project the supported-culture list is regenerated and the old
                ' language's ResX is deleted; only named-resource projects also get their resource
                ' file rewritten for the new language.
                For Each Proj In ActiveProjects
                    Proj.GenerateSupportedCulturesList()
                    DeleteResX(Proj, OldLanguage.Name)
                    If Proj.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                        Dim fc As clsFormOrControl = Proj.FormsAndControls.FindByInternalName(Proj.FileForNamedResources)
                        ' If the named-resource file is not known yet it is created and looked up
                        ' again; the second lookup can still return Nothing, which the next check
                        ' guards.
                        If fc Is Nothing Then
                            Proj.ResXUtil.CreateNamedResourceFile()
                            fc = Proj.FormsAndControls.FindByInternalName(Proj.FileForNamedResources)
                        End If
                        If fc IsNot Nothing Then
                            fc.SetDirtyLanguage(NewMci.IetfTag)
                        End If

                        ' Runs even when fc stayed Nothing, so the store is attempted with no
                        ' language marked dirty.
                        StoreDirtyResources(Proj, True)
                    End If

                Next
            End If
        Catch ex As Exception
            ' Any failure anywhere in the swap, dialog included, is routed to ShowErrorAndCleanUp
            ' instead of propagating to the menu handler.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a language's identity to a column: tag, font, and a header from
    ''' CultureInfo.DisplayName. For "fr-FR" on an English UI the header reads "French (France)".
    ''' Visibility and sizing are left to the caller.
    ''' </summary>
    Private Sub InitColumnForLanguage(ByVal LangCol As clsDgvLanguageTextColumn, ByVal mci As MyCultureInfo)
        LangCol.LanguageIetfTag = mci.IetfTag
        LangCol.Font = mci.Font
        Dim sDisplayName As String = mci.CultureInfo.DisplayName
        Dim sColumnHeader As String = sDisplayName
        LangCol.LanguageName = sDisplayName
        LangCol.HeaderText = sColumnHeader
    End Sub

    ''' <summary>
    ''' Rebuilds ActiveLanguages and every language column from scratch; NewLanguage optionally adds
    ''' one more language that no project lists yet.
    ''' </summary>
    Private Sub InitLanguageColumns(Optional ByVal NewLanguage As MyCultureInfo = Nothing)
        'get ActiveLanguages form the language dictionaries of Active projects
        Dim LanguagesHash As New Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, String)(False)


        For Each Proj As clsProject In ActiveProjects
            For Each ld As ILanguage In Proj.TranslationStore.ProjectLanguages
                LanguagesHash.Add(ld.ColumnNumber, ld.IetfTag)
            Next
        Next

        'Create new language columns
        ActiveLanguages = New MyCultureInfoCollection
        ' Keys come back in ascending column-number order, which fixes the column order. Example:
        ' project A has "de" at 1; project B has "fr" at 2 and "de" at 3. Keys 1, 2, 3 yield de,
        ' fr, then skip the second de, so "de" keeps its lowest column number.
        For Each index As Integer In LanguagesHash.Keys
            For Each IetfTag As String In LanguagesHash(index)
                If Not ActiveLanguages.ExistsByIetfTag(IetfTag) Then
                    ' The CultureInfo constructor throws for a tag it cannot resolve; nothing here
                    ' catches that, so it reaches the caller.
                    Dim mci As New MyCultureInfo(New CultureInfo(IetfTag))
                    mci.AddSpecificAndNeutralToGDB()
                    ActiveLanguages.Add(mci)
                End If
            Next
        Next

        If (NewLanguage IsNot Nothing) Then
            If (Not ActiveLanguages.ExistsByIetfTag(NewLanguage.IetfTag)) Then
                ' Added only if its tag is new and, unless its LCID is 4096, no active language
                ' already has that LCID. An LCID of 4096 skips the LCID check, so several such
                ' languages can coexist.
                If NewLanguage.CultureInfo.LCID = 4096 OrElse Not ActiveLanguages.ExistsByLCID(NewLanguage.CultureInfo.LCID) Then
                    ActiveLanguages.Add(NewLanguage)
                End If
            End If
        End If

        ' Translator support is initialised for every active language, including ones carried over
        ' from the projects.
        For Each mct As MyCultureInfo In ActiveLanguages
            mct.InitMicrosoftTranslatorSupport()
            mct.InitGoogleTranslatorSupport()
        Next

        ' -1 means no comment column. Each grid below overwrites it, so it ends with the index
        ' from tgvResources; that matches the other grids only while their fixed columns have the
        ' same count.
        gCommentCol = -1

#Region "tgvControls"

        'Remove all language text columns except for the optional first few...
        Dim Columns As DataGridViewColumnCollection = tgvControls.Columns
        ' Removes from the end down to index 4, so columns 0 to 3 survive. With 9 columns, indexes
        ' 8, 7, 6, 5 and 4 go; with 4 or fewer, nothing is removed.
        For i As Integer = Columns.Count - 1 To 4 Step -1
            Columns.RemoveAt(i)
        Next

        Dim ccCmt As clsDgvCommentColumn = Nothing

        ' Without ShowCommentColumn, ccCmt stays Nothing, and both Add calls below are skipped by
        ' the same test.
        If AddInSettings.ShowCommentColumn Then
            ccCmt = New clsDgvCommentColumn
            ccCmt.FillWeight = 100
            ccCmt.Resizable = DataGridViewTriState.True
            ccCmt.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            ccCmt.HeaderText = MLString.ml_string(1103, "Comment")
            ccCmt.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
        End If

        ' The comment column goes either before all language columns or after them. Columns.Add
        ' returns the new index, which becomes gCommentCol.
        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = False Then
            gCommentCol = Columns.Add(ccCmt)
        End If

        ' One column per active language, in ActiveLanguages order. A hidden language still gets a
        ' column, with Visible taken from ColumnVisible, so it can be shown later without a
        ' rebuild.
        For Each mci As MyCultureInfo In ActiveLanguages
            Dim cc As New clsDgvLanguageTextColumn
            InitColumnForLanguage(cc, mci)
            cc.FillWeight = 100
            cc.Resizable = DataGridViewTriState.True
            cc.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            cc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft

            cc.Visible = mci.ColumnVisible
            Columns.Add(cc)
        Next

        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = clsAddInSettings.LeftOrRight.Right Then
            gCommentCol = Columns.Add(ccCmt)
        End If
        Columns = Nothing
#End Region

#Region "tgvSource"
        'Remove all language text columns except for the optional first few...
        Dim ColumnsS As DataGridViewColumnCollection = tgvSource.Columns
        ' tgvSource gets the same treatment as tgvControls: keep columns 0 to 3, then rebuild the
        ' comment and language columns.
        For i As Integer = ColumnsS.Count - 1 To 4 Step -1
            ColumnsS.RemoveAt(i)
        Next

        Dim ccCmtS As clsDgvCommentColumn = Nothing

        ' Each grid builds its own comment column because a DataGridViewColumn can belong to only
        ' one DataGridView at a time.
        If AddInSettings.ShowCommentColumn Then
            ccCmtS = New clsDgvCommentColumn
            ccCmtS.FillWeight = 100
            ccCmtS.Resizable = DataGridViewTriState.True
            ccCmtS.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            ccCmtS.HeaderText = MLString.ml_string(1103, "Comment")
            ccCmtS.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
        End If

        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = False Then
            gCommentCol = ColumnsS.Add(ccCmtS)
        End If

        ' The language column instances are likewise new per grid, though their settings match
        ' those in tgvControls.
        For Each mci As MyCultureInfo In ActiveLanguages
            Dim cc As New clsDgvLanguageTextColumn
            InitColumnForLanguage(cc, mci)
            cc.FillWeight = 100
            cc.Resizable = DataGridViewTriState.True
            cc.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            cc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft

            cc.Visible = mci.ColumnVisible
            ColumnsS.Add(cc)

        Next

        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = clsAddInSettings.LeftOrRight.Right Then
            gCommentCol = ColumnsS.Add(ccCmtS)
        End If
        ColumnsS = Nothing
#End Region

#Region "tgvResources"

        ' tgvResources is rebuilt the same way as the two grids above.
        Dim ColumnsR As DataGridViewColumnCollection = tgvResources.Columns
        'Remove all language text columns except for the optional first few...
        For i As Integer = ColumnsR.Count - 1 To 4 Step -1
            ColumnsR.RemoveAt(i)
        Next

        Dim ccCmtR As clsDgvCommentColumn = Nothing

        If AddInSettings.ShowCommentColumn Then
            ccCmtR = New clsDgvCommentColumn
            ccCmtR.FillWeight = 100
            ccCmtR.Resizable = DataGridViewTriState.True
            ccCmtR.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            ccCmtR.HeaderText = MLString.ml_string(1103, "Comment")
            ccCmtR.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
        End If

        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = False Then
            gCommentCol = ColumnsR.Add(ccCmtR)
        End If

        For Each mci As MyCultureInfo In ActiveLanguages
            Dim cc As New clsDgvLanguageTextColumn
            InitColumnForLanguage(cc, mci)
            cc.FillWeight = 100
            cc.Resizable = DataGridViewTriState.True
            cc.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            cc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft

            cc.Visible = mci.ColumnVisible
            ColumnsR.Add(cc)

        Next

        If AddInSettings.ShowCommentColumn AndAlso AddInSettings.CommentInLastColumn = clsAddInSettings.LeftOrRight.Right Then
            gCommentCol = ColumnsR.Add(ccCmtR)
        End If
        ColumnsR = Nothing
#End Region

        'Populate the Language Selection Combo
        Dim ComboItems As ComboBox.ObjectCollection = cboLangauges.Items
        ' The combo lists the active languages in column order, followed by one entry for the
        ' invariant culture.
        ComboItems.Clear()
        For Each mci As MyCultureInfo In ActiveLanguages
            ComboItems.Add(mci)
        Next
        Dim miCI As New MyCultureInfo(System.Globalization.CultureInfo.InvariantCulture)
        ComboItems.Add(miCI)
        ComboItems = Nothing

        ' Called last, once every grid holds its new columns.
        EnableDisableWordWrap()
    End Sub


#End Region


#Region "Comments"

    ''' <summary>
    ''' Applies a new comment to a string ID after asking which of its usages should get it. Returns
    ''' the rows the user picked, or Nothing when cancelled.
    ''' </summary>
    Private Function UpdateComment(Node As clsLanguageGridRow, NewComment As String) As List(Of clsLanguageGridRow)
        Dim ApplyToAll As Boolean = False
        Dim SelectedUsageScope As enumMultipleUsage = enumMultipleUsage.muCancel
        Dim SelectedNodes As List(Of clsLanguageGridRow) = Nothing
        Dim StringId As Integer = Node.StringId
        Dim AllStringIDNodes As List(Of clsLanguageGridRow) = Nothing
        ' Collects every row sharing the node's string ID, so the usage dialog can offer each
        ' location.
        GetNodesForStringIdWithLineCheck(Node.MLProject.TranslationStore, Node.StringId, Node, AllStringIDNodes)

        ' The dialog is kept in the UsageForm field only while it is shown, then disposed and
        ' cleared.
        UsageForm = New frmMultipleUsage2
        SelectedUsageScope = UsageForm.ShowMultipleUsage(Node, AllStringIDNodes, False, False, MLString.ml_string(1103, "Comment"), NewComment, SelectedNodes, ApplyToAll)
        UsageForm.Dispose()
        UsageForm = Nothing

        ' Nothing happens when the dialog was cancelled or returned no selection.
        If SelectedUsageScope <> enumMultipleUsage.muCancel AndAlso SelectedNodes IsNot Nothing Then
            ' For HereOnly and SelectedLocations the picked rows get a cloned string ID in every
            ' kind of location. The comment then lands on the clone and the unselected usages keep
            ' the old comment. Other scopes write the comment to the shared original ID.
            If SelectedUsageScope = enumMultipleUsage.muHereOnly OrElse SelectedUsageScope = enumMultipleUsage.muSelectedLocations Then
                StringId = Node.MLProject.CloneStringId(StringId)
                UpdateStringIdsInSourceCodeForNodes(SelectedNodes, StringId, Nothing, AllStringIDNodes)
                UpdateStringIdsInRazorForNodes(SelectedNodes, StringId, Nothing, AllStringIDNodes)
                UpdateStringIdsInAspScriptForNodes(SelectedNodes, StringId, Nothing, AllStringIDNodes)
                UpdateStringIdsInPropertiesForNodes(SelectedNodes, StringId)
                UpdateStringIdsInResourcesForNodes(SelectedNodes, StringId)
            End If

            ' StringId is either the clone or the untouched original, depending on the branch
            ' above.
            Node.MLProject.TranslationStore.SetComment(StringId, NewComment)

            For Each n As clsLanguageGridRow In SelectedNodes
                n.InvalidateRow()
            Next

            ' Only managed-code projects mark components dirty, and always in the project's
            ' original language, since the comment belongs to the source text. Control and ASP
            ' rows mark their own component. Named-resource rows mark the named-resource file of
            ' the clicked node's project.
            If Node.MLProject.ManagedCode Then
                For Each n As clsLanguageGridRow In SelectedNodes
                    If IsControls(n.NodeType) OrElse IsAsp(n.NodeType) Then
                        Dim fc As clsFormOrControl = n.MLProject.FormsAndControls.FindByInternalName(n.ComponentName)
                        If fc IsNot Nothing Then
                            fc.SetDirtyLanguage(n.MLProject.OriginalIetfTag)
                        End If
                    ElseIf IsNamedResource(n.NodeType) Then
                        Dim fc As clsFormOrControl = n.MLProject.FormsAndControls.FindByInternalName(Node.MLProject.FileForNamedResources)
                        If fc IsNot Nothing Then
                            fc.SetDirtyLanguage(n.MLProject.OriginalIetfTag)
                        End If
                    End If
                Next
            End If
        End If
        Return SelectedNodes
    End Function

    ''' <summary>
    ''' Rewrites source statements so the selected source-code rows refer to StringId.
    ''' NewNamedResource, when given, is the resource name that named-resource rows should point to.
    ''' </summary>
    Friend Sub UpdateStringIdsInSourceCodeForNodes(SelectedNodes As List(Of clsLanguageGridRow), StringId As Integer, NewNamedResource As String, AllNodesForStringID As List(Of clsLanguageGridRow))
        Dim NewNRForNodes As String = NewNamedResource
        ' A set, so each project is processed once however many of its rows are selected.
        Dim ProjsInSelectedNodes As New [Set](Of clsProject)

        For Each Node As clsLanguageGridRow In SelectedNodes
            If IsSourceCode(Node.NodeType) Then
                ProjsInSelectedNodes.Add(Node.MLProject)
            End If
        Next

        For Each Proj As clsProject In ProjsInSelectedNodes
            Dim AnyChanged As Boolean = False
            ' Named-resource rows for this string ID that are outside the selection. A selected
            ' row with the same resource name must not move that shared resource to the new ID.
            ' This list is not filtered by project, so it is the same for every project in the
            ' loop.
            Dim NodesThatWillNotBeChangedButShouldStay As New List(Of clsLanguageGridRow)

            If AllNodesForStringID IsNot Nothing Then
                For Each n As clsLanguageGridRow In AllNodesForStringID
                    If IsNamedResource(n.NodeType) AndAlso Not SelectedNodes.Contains(n) Then
                        NodesThatWillNotBeChangedButShouldStay.Add(n)
                    End If
                Next
            End If

            ' Deduplicates file paths, so each file is opened, edited and saved once even when
            ' several selected rows live in it.
            Dim FilesToUpdate As New OrderedSet(Of String)

            For Each Node As clsLanguageGridRow In SelectedNodes
                If IsSourceCode(Node.NodeType) AndAlso Proj Is Node.MLProject Then
                    FilesToUpdate.Add(Node.ComponentName)
                End If
            Next


            For Each FilePath As String In FilesToUpdate
                ' Paths not found in the project's file list are skipped silently.
                Dim fi As clsFile = Proj.FormsAndControls.Files.FindByInternalName(FilePath)
                If fi IsNot Nothing Then
                    Dim p As EnvDTE.ProjectItem = fi.Pit
                    Dim AttribMap As OrderedMultiDictionary(Of Integer, EnvDTE.CodeAttribute) = Nothing
                    Dim ICDict As OrderedMultiDictionary(Of Integer, InterpolatedStringInfo) = Nothing
                    Dim ChangesThisFile As Boolean = False
                    ' One parser per file, reused for every statement rewritten in it.
                    Dim s As New clsSourceParser(fi.ProgLang, Proj.MlHideCommentString)
                    Using txt As New TextViewWrapper(p, False)
                        ' Called once per file, before any statement in it is parsed, with the
                        ' same text wrapper the edits use.
                        LineNumberCorrectMultiple(SelectedNodes, Proj, FilePath, txt, fi, True, Nothing)

                        For Each Node As clsLanguageGridRow In SelectedNodes
                            If IsSourceCode(Node.NodeType) AndAlso Node.MLProject Is Proj AndAlso Node.ComponentName = FilePath Then
                                Dim SourceNode As clsSourceNode = TryCast(Node, clsSourceNode)
                                ' The old ID is kept so the languages of its translations can be
                                ' marked dirty in the named-resource branch.
                                Dim OldStringId As Integer = Node.StringId
                                Node.StringId = StringId

                                ' The attribute map and the interpolated-string dictionary are
                                ' built lazily, at most once per file and only if some row needs
                                ' them.
                                If AttribMap Is Nothing AndAlso IsAttribute(Node.NodeType) Then
                                    AttribMap = GetAttributesMap(p)
                                End If
                                If ICDict Is Nothing AndAlso SourceNode.IsInterpolatedString Then
                                    ICDict = GetICDict(txt)
                                End If
                                ' Only the one statement's span is parsed; IndexOnLine then picks
                                ' the string inside that statement.
                                Dim cb As New MyCodeBuffer(txt, SourceNode.ParserInfo.StartOfStatement, SourceNode.ParserInfo.EndOfStatement)

                                s.Parse(cb, Proj, fi, False, AttribMap)
                                If IsAttribute(Node.NodeType) Then
                                    s.item(SourceNode.IndexOnLine).QuickInsertAttribEncoding(StringId, txt)
                                ElseIf IsNamedResource(Node.NodeType) Then
                                    ' rewriteConst decides between giving the source line its own
                                    ' resource name (true) and moving the existing resource to the
                                    ' new ID (false). It is true when a name was supplied or when
                                    ' unselected rows still use the same resource.
                                    Dim rewriteConst As Boolean = False
                                    If Not String.IsNullOrEmpty(NewNamedResource) Then
                                        rewriteConst = True
                                    Else
                                        For Each n As clsLanguageGridRow In NodesThatWillNotBeChangedButShouldStay
                                            If n.FullName = Node.FullName Then
                                                rewriteConst = True
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If rewriteConst Then
                                        Dim NewOuterText As String

                                        'Add the constant name to the resources collection
                                        If String.IsNullOrEmpty(NewNRForNodes) Then
                                            NewNRForNodes = Proj.GetOrFabricateResourceName(StringId, Node.OriginalText)
                                        Else
                                            Dim ResourceComponent As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(Proj, Proj.FileForNamedResources)
                                            If ResourceComponent IsNot Nothing Then
                                                Dim ResourceNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourceComponent.Nodes, NewNRForNodes)
                                                If ResourceNode IsNot Nothing Then
                                                    ResourceNode.NodeType = enumNodeType.ntNamedResourceRequired
                                                    ResourceNode.InvalidateRow()
                                                End If
                                            End If
                                        End If
                                        Node.FullName = NewNRForNodes
                                        'Replace the outer string with the named resource for this StringID
                                        NewOuterText = Proj.OuterTextForNamedResources(NewNRForNodes)
                                        ' The string's outer text in the source is replaced by the
                                        ' project's expression for that resource name.
                                        s.item(SourceNode.IndexOnLine).QuickInsertOuterString(NewOuterText, txt)

                                        ' Only this path sets ChangesThisFile, which later
                                        ' triggers the resource-namespace check for the file.
                                        ChangesThisFile = True
                                    Else
                                        ' change the stringid for the existing named resource
                                        Proj.StoreStringIdForProperty(Proj.FileForNamedResources, Node.FullName, Node.FullName, StringId)
                                        ' show the new string id for the named resource in the Resource tree
                                        Dim ResourceComponent As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(Proj, Proj.FileForNamedResources)
                                        If ResourceComponent IsNot Nothing Then
                                            Dim ResourceNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourceComponent.Nodes, Node.FullName)
                                            If ResourceNode IsNot Nothing Then
                                                ResourceNode.StringId = StringId
                                                ResourceNode.NodeType = enumNodeType.ntNamedResourceRequired
                                                ResourceNode.InvalidateRow()
                                            End If
                                        End If
                                        ' Languages with translations under either the new or the
                                        ' old ID are marked dirty, so the named-resource file is
                                        ' rewritten for each of them.
                                        Dim fc As clsFormOrControl = Proj.FormsAndControls.FindByInternalName(Proj.FileForNamedResources)
                                        If fc IsNot Nothing Then
                                            For Each oldTran As ITranslation In Proj.TranslationStore.TranslationsForID(StringId)
                                                fc.SetDirtyLanguage(oldTran.IetfTag)
                                            Next
                                            For Each oldTran As ITranslation In Proj.TranslationStore.TranslationsForID(OldStringId)
                                                fc.SetDirtyLanguage(oldTran.IetfTag)
                                            Next
                                        End If
                                    End If
                                Else
                                    ' Ordinary strings get the new ID written into their
                                    ' multi-language call in the project's programming language.
                                    s.item(SourceNode.IndexOnLine).QuickInsertMlString(StringId, txt, Proj.ProgrammingLanguage)
                                End If


                                ' The scan cache is updated only when caching is enabled and a
                                ' cache row exists; AnyChanged then triggers one save per project
                                ' instead of one per row.
                                If AddInSettings.CacheAdditionalInformation Then
                                    Dim SCSRR As SourceScanResultsCache.SourceScanResultsRow = Proj.FindBySourceScanID(SourceNode.SourceScanID)
                                    If SCSRR IsNot Nothing Then
                                        SCSRR.StringID = StringId
                                        If IsNamedResource(Node.NodeType) Then
                                            SCSRR.NamedResource = NewNRForNodes
                                        End If
                                        AnyChanged = True
                                    End If
                                End If

                            End If
                        Next
                        ' Checked once per file, after all its rows are rewritten.
                        If ChangesThisFile Then
                            Proj.CheckForUsingResourceNamespace(fi)
                        End If
                        ' Runs once per file before the wrapper is disposed; it is skipped if an
                        ' edit throws first.
                        txt.SaveConditional()
                    End Using

                End If
            Next

            ' The source scan results are saved at most once per project, after all its files.
            If AnyChanged Then
                Proj.SaveSourceScanResults()
            End If
        Next
    End Sub


#End Region

#End Region

End Class
