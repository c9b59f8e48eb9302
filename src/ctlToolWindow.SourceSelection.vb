' Enables or disables localization of selected source-code strings, and hides or shows them in the
' editor. SelectOrDeselectSourceNodes groups the selected grid rows by project and then by file,
' and opens one text view per file. For code files it passes each node to
' SelectOrDeselectSourceNodeCore, carrying a cumulative line offset so that each node is re-parsed
' at the position left by the edits made before it. Razor files go through a separate two-pass
' route. The core routine re-parses the node's statement, finds or creates a string ID, and
' rewrites the text according to the support mode: MLString, named resources or string localizer.
' Attributes and plain strings are rewritten differently. Bulk-update flags are set for each
' project during the batch and cleared in a Finally block before dirty resources are stored and
' scan results are saved. The hide/show routines re-parse a statement and then either mark the
' whole line hidden or wrap one string.
Imports EnvDTE
Imports EnvDTE80
Imports TreeGridViewVirtual
Imports System.Runtime.InteropServices

Imports MultiLanguage
Imports Wintellect.PowerCollections

Imports VB = Microsoft.VisualBasic
Imports MlRuntime
Imports System.Web.Razor.Text
Imports System.Web.Razor.Parser.SyntaxTree
Imports System.Web.Razor
Imports System.Linq.Expressions

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Select/Deselect Source Nodes"
    ''' <summary>
    ''' Switches one source node between enabled and disabled and rewrites its source text to match.
    ''' It returns False only when enabling needs a new string ID but the translation store is
    ''' read-only. CumulativeLineOffset is ByRef: it arrives holding the lines that earlier edits in
    ''' this file have added, and this method adds any lines it inserts itself, so the caller's next
    ''' node is parsed at its shifted position.
    ''' </summary>
    Private Function SelectOrDeselectSourceNodeCore(NewState As Boolean, SourceNode As clsSourceNode,
                                                ViewWrapper As TextViewWrapper, cf As clsFile,
                                                CodeInfo As clsFileCodeInfo,
                                                ByRef CumulativeLineOffset As Integer) As Boolean
        Dim pi As ProjectItem = cf.Pit
        Dim SourceScanID As Integer = SourceNode.StringId
        Dim pr As clsProject = SourceNode.MLProject

        ' The current state is derived from the node type, not from SourceNode.Enabled. All the
        ' work below runs only when it differs from NewState; otherwise the method just returns
        ' True.
        Dim CurrentState As Boolean = IsEnabled(SourceNode.NodeType)
        Dim NamedResourceName As String = Nothing
        Dim LocalizerObjectName As String = Nothing

        'Just to make it more elegant
        Dim SupportMode As enumSourceCodeSupport = pr.SourceCodeSupport

        If (NewState <> CurrentState) Then
            'Find and store all Custom attributes
            Dim LineMap As OrderedMultiDictionary(Of Integer, CodeAttribute) = Nothing
            ' Only attribute nodes need the attribute map. For other nodes LineMap stays Nothing
            ' and is passed to the parser as Nothing.
            If IsAttribute(SourceNode.NodeType) Then
                LineMap = GetAttributesMap(pi)
            End If

            If NewState Then
                '------------------------------------------------------------------------------
                ' Need to enable the item.  
                ' Find or Add a string ID for the node.
                ' Activate the node.
                '------------------------------------------------------------------------------
                If (pr.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer AndAlso _
                      Not SourceNode.IsController AndAlso Not IsAttribute(SourceNode.NodeType)) Then
                    ' In a string-localizer project, plain strings that are neither controller nor
                    ' attribute nodes use a per-class support mode. It is cached in
                    ' SuppportModeInClass, so QuerySupportMode runs once per class name. For
                    ' example, a class for which QuerySupportMode returns MLString gets MLString
                    ' encoding even though the project uses the localizer.
                    If (pr.SuppportModeInClass.ContainsKey(SourceNode.ClassName)) Then
                        SupportMode = pr.SuppportModeInClass.Item(SourceNode.ClassName)
                    Else
                        SupportMode = modWpfWindows.QuerySupportMode(SourceNode.ClassName)
                        pr.SuppportModeInClass.Add(SourceNode.ClassName, SupportMode)
                    End If
                End If
                ' In localizer mode, localization services are checked first. For non-attribute
                ' nodes, CheckForLocalizerObject also handles the class's localizer object: the
                ' line count it returns is added to the offset, and LocalizerObjectName is the
                ' name later used to build the outer text.
                If SupportMode = enumSourceCodeSupport.StringLocalizer Then
                    CheckForLocalisationServices(pr)

                    If Not IsAttribute(SourceNode.NodeType) Then
                        CumulativeLineOffset += pr.CheckForLocalizerObject(cf, SourceNode.ClassName, ViewWrapper, LocalizerObjectName)
                    End If
                End If
            End If

            ' Only the node's own statement range is re-parsed, shifted by CumulativeLineOffset
            ' because earlier edits in this file may have moved it. The fresh SubStringInfo at
            ' IndexOnLine replaces the stale ParserInfo, so the insertions below work on current
            ' positions.
            Dim Parser As New clsSourceParser(cf.ProgLang, cf.MLProject.MlHideCommentString)

            Dim buf As New MyCodeBuffer(ViewWrapper,
                SourceNode.ParserInfo.StartOfStatement + CumulativeLineOffset,
                SourceNode.ParserInfo.EndOfStatement + CumulativeLineOffset)

            Parser.Parse(buf, pr, cf, False, LineMap, CodeInfo)
            Dim si As SubStringInfo = Parser.Item(SourceNode.IndexOnLine)
            SourceNode.ParserInfo = si

            If NewState Then
                ' An interpolated string is converted once, and its converted text becomes the
                ' original text. Clearing the flag stops a later enable from converting it again.
                If SourceNode.IsInterpolatedString Then
                    SourceNode.OriginalText = si.ConvertInterpolatedString(ViewWrapper)
                    SourceNode.IsInterpolatedString = False
                End If

                Dim strText As String = SourceNode.OriginalText
                Dim bStringWasAdded As Boolean = False

                ' An existing ID is reused when the same text is already in the store; -1 means no
                ' match, so a new ID is needed.
                SourceScanID = GetExistingStringIdForText(pr, strText)

                If SourceScanID = -1 Then
                    ' Returning False here makes the caller abandon the whole batch, not just this
                    ' node.
                    If pr.TranslationStore.IsReadOnly Then
                        clsMessage.ShowMessage(ml_string(272, "Project database is Read-Only.") & vbCrLf _
                            & ml_string(273, "A new StringID cannot be created"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        Return False
                    End If
                    'No existing entry can be reused for this text
                    'Find a new StringID.
                    SourceScanID = pr.GetNewStringIDValue(Nothing)
                    ' The text is stored under the original language only when one is defined.
                    ' Without one, the new ID is still assigned but no text is stored, and the
                    ' global scan below is not triggered.
                    If pr.OriginalLanguageDefined Then
                        pr.StoreText(SourceScanID, pr.OriginalLanguage, strText, ITranslation.enumTranslationStatus.tsOriginalText)
                        bStringWasAdded = True
                    End If
                End If

                SourceNode.StringId = SourceScanID
                SourceNode.Enabled = True
                SourceNode.IsHiddenString = False

                ' Attribute nodes skip these flags because their encoding is chosen further down.
                ' MLString needs no extra flag.
                If Not IsAttribute(SourceNode.NodeType) Then
                    Select Case SupportMode
                        Case enumSourceCodeSupport.MLString
                        Case enumSourceCodeSupport.NamedResources
                            SetNamedResource(SourceNode.NodeType)
                        Case enumSourceCodeSupport.StringLocalizer
                            SetLocalizer(SourceNode.NodeType)
                    End Select
                End If

                ' A global-database scan runs only for text that this call newly added, and only
                ' when the setting is on.
                If bStringWasAdded AndAlso AddInSettings.GlobalDBAlwaysScan Then
                    FindGlobalTextsNewStringID(SourceNode)
                End If

                ' Every language that already has a translation for this ID is added to
                ' DirtyAspCoreLanguages under the node's class name.
                If SupportMode = enumSourceCodeSupport.StringLocalizer Then
                    For Each ts In pr.TranslationStore.TranslationsForID(SourceScanID)
                        pr.DirtyAspCoreLanguages.Add(SourceNode.ClassName, ts.IetfTag)
                    Next
                End If
            Else    'new state = False
                ' The named resource name is captured before the flags are cleared. The
                ' NamedResources branch below uses it to remove the resource once nothing refers
                ' to it.
                If IsNamedResourceEnabled(SourceNode.NodeType) Then
                    NamedResourceName = SourceNode.FullName
                End If
                SourceNode.Enabled = False
                ClearNamedResource(SourceNode.NodeType)
                ClearLocalizer(SourceNode.NodeType)

                ' The node loses its ID (-1). The old ID is offered to RemoveStringIdIfUnused only
                ' when the node's original text is null or empty.
                Dim OldSourceScanID As Integer = SourceScanID
                SourceScanID = -1
                SourceNode.StringId = SourceScanID
                If IsNullOrEmpty(SourceNode.OriginalText) Then
                    RemoveStringIdIfUnused(pr.TranslationStore, OldSourceScanID, True)
                End If
            End If  'NewState=True

            ' From here on, SourceScanID = -1 means the text is written back without an ID or
            ' resource name; any other value is the ID to encode.
            If IsAttribute(SourceNode.NodeType) Then
                Dim AttribName As String = si.AttribName

                ' For display attributes, the resource name comes from GetOrFabricateResourceName
                ' and is kept in FullName so the cache update and later disabling can use it.
                If IsDisplayAttribute(SourceNode.NodeType) Then
                    If SourceScanID = -1 Then
                        si.QuickInsertDisplayAttribEncoding(String.Empty, ViewWrapper, pr)
                    Else
                        NamedResourceName = pr.GetOrFabricateResourceName(SourceScanID, SourceNode.OriginalText)
                        SourceNode.FullName = NamedResourceName
                        si.QuickInsertDisplayAttribEncoding(NamedResourceName, ViewWrapper, pr)
                    End If
                ElseIf IsValidationAttribute(SourceNode.NodeType) Then
                    ' In localizer mode, the string text itself is the resource key. On disable,
                    ' the verbatim flag follows ContainsLineBreak, so multi-line text is written
                    ' back as a verbatim literal, and the old key is removed from the class
                    ' resources if nothing else uses it.
                    If (SupportMode = enumSourceCodeSupport.StringLocalizer) Then
                        If SourceScanID = -1 Then
                            SourceNode.IsVerbatim = SourceNode.ContainsLineBreak
                            si.IsVerbatim = SourceNode.ContainsLineBreak
                            si.QuickInsertMlString(SourceScanID, ViewWrapper, enumProgrammingLanguage.clVisualBasic)
                            NamedResourceName = SourceNode.FullName
                            If Not String.IsNullOrEmpty(NamedResourceName) Then
                                pr.RemoveLocalizerResoourceIfNotUsed(SourceNode.ClassName, NamedResourceName)
                            End If
                        Else
                            NamedResourceName = si.Text
                            SourceNode.FullName = NamedResourceName
                            SetLocalizer(SourceNode.NodeType)
                            pr.SimilarStuffLocalizerResources(SourceScanID, SourceNode.ClassName, si.Text)
                        End If
                    Else
                        If SourceScanID = -1 Then
                            si.QuickInsertValidationAttribEncoding(String.Empty, ViewWrapper, pr)
                        Else
                            NamedResourceName = pr.GetOrFabricateResourceName(SourceScanID, SourceNode.OriginalText)
                            SourceNode.FullName = NamedResourceName
                            si.QuickInsertValidationAttribEncoding(NamedResourceName, ViewWrapper, pr)
                        End If
                    End If
                Else
                    ' Other attributes in MLString mode encode the numeric ID directly, while
                    ' named-resources mode writes a resource name or an empty string. Attributes
                    ' in string-localizer mode are left untouched.
                    Select Case SupportMode
                        Case enumSourceCodeSupport.MLString
                            si.QuickInsertAttribEncoding(SourceScanID, ViewWrapper)
                        Case enumSourceCodeSupport.NamedResources
                            If SourceScanID = -1 Then
                                si.QuickInsertAttribEncoding(String.Empty, ViewWrapper)
                            Else
                                NamedResourceName = pr.GetOrFabricateResourceName(SourceScanID, SourceNode.OriginalText)
                                SourceNode.FullName = NamedResourceName
                                si.QuickInsertAttribEncoding(NamedResourceName, ViewWrapper)
                            End If
                        Case enumSourceCodeSupport.StringLocalizer
                            ' not supported
                    End Select
                    ' When enabling, the project must define an encoding attribute class. Its name
                    ' is built by stripping a trailing "Attribute" (9 characters) and appending it
                    ' again, then adding the prefix. For example, "Description" and
                    ' "DescriptionAttribute" both become "ml_DescriptionAttribute" in an MLString
                    ' project and "ma_DescriptionAttribute" otherwise. The prefix depends on the
                    ' project-wide mode, not on SupportMode, and names that already start with ml_
                    ' or ma_ are left as they are.
                    If SourceScanID <> -1 Then
                        'see if the encoding class has already been defined in the project
                        If Not AttribName.StartsWith("ml_") AndAlso Not AttribName.StartsWith("ma_") Then
                            If AttribName.EndsWith("Attribute") Then
                                AttribName = AttribName.Substring(0, AttribName.Length - 9)
                            End If
                            Dim FullAttribName As String = AttribName & "Attribute"
                            If pr.SourceCodeSupport = enumSourceCodeSupport.MLString Then
                                AttribName = "ml_" & FullAttribName
                            Else
                                AttribName = "ma_" & FullAttribName
                            End If
                            ' The class is generated only when the code-model search finds no
                            ' class with that name. Its short text is the parser's AttribFullName,
                            ' or FullAttribName when that is empty.
                            If RecursiveFindCodeElement(AttribName, vsCMElement.vsCMElementClass, _
                                                        pr.Project.CodeModel.CodeElements, _
                                                        enumShared.IsNotShared, enumScanClasses.Yes, False, 0) Is Nothing Then
                                'Need to add the definition of the encoding class
                                Dim ShortText As String = Parser(SourceNode.IndexOnLine).AttribFullName
                                If ShortText Is Nothing OrElse ShortText.Length = 0 Then
                                    ShortText = FullAttribName
                                End If

                                AddAttributeClass(pr, AttribName, ShortText)
                            End If
                        End If  'AttribName
                        ' In C# projects, a True result from CheckForUsingMultiLang counts as one
                        ' inserted line and is added to the offset.
                        If pr.ProgrammingLanguage = enumProgrammingLanguage.clCSharp AndAlso _
                            CheckForUsingMultiLang(pi) Then
                            CumulativeLineOffset += 1
                        End If
                    End If  'StringID<>-1
                End If  'Mode = enumSourceCodeSupport.MLString

            Else       ' not attribute; inserting outer text.

                ' Plain string literals: MLString mode encodes the ID in place, in the project's
                ' own language.
                Select Case SupportMode
                    Case enumSourceCodeSupport.MLString
                        si.QuickInsertMlString(SourceScanID, ViewWrapper, pr.ProgrammingLanguage)
                    Case enumSourceCodeSupport.NamedResources
                        Dim LineNo As Integer = si.OuterEndLine
                        If SourceScanID = -1 Then
                            SourceNode.IsVerbatim = SourceNode.ContainsLineBreak
                            si.IsVerbatim = SourceNode.ContainsLineBreak
                            si.QuickInsertMlString(SourceScanID, ViewWrapper, enumProgrammingLanguage.clVisualBasic)
                            ' On this disable path, NamedResourceName is set only if the node type
                            ' had a named resource when the state was captured above; otherwise
                            ' nothing is removed.
                            If Not String.IsNullOrEmpty(NamedResourceName) Then
                                RemoveNamedResourceIfUnused(pr, NamedResourceName)
                            End If
                        Else
                            NamedResourceName = pr.GetOrFabricateResourceName(SourceScanID, SourceNode.OriginalText)
                            SourceNode.FullName = NamedResourceName
                            Dim OuterText As String = pr.OuterTextForNamedResources(NamedResourceName)
                            si.QuickInsertOuterString(OuterText, ViewWrapper)

                            CumulativeLineOffset += pr.CheckForUsingResourceNamespace(cf)

                        End If
                        Dim lineno2 As Integer = si.OuterEndLine
                        If (lineno2 <> LineNo) Then
                            CumulativeLineOffset += (lineno2 - LineNo)
                        End If
                    Case enumSourceCodeSupport.StringLocalizer
                        ' On disable, FullName holds the localizer key, which is removed from the
                        ' class's resources if nothing else uses it.
                        If SourceScanID = -1 Then
                            SourceNode.IsVerbatim = SourceNode.ContainsLineBreak
                            si.IsVerbatim = SourceNode.ContainsLineBreak
                            si.QuickInsertMlString(SourceScanID, ViewWrapper, enumProgrammingLanguage.clVisualBasic)
                            NamedResourceName = SourceNode.FullName
                            If Not String.IsNullOrEmpty(NamedResourceName) Then
                                pr.RemoveLocalizerResoourceIfNotUsed(SourceNode.ClassName, NamedResourceName)
                            End If
                        Else
                            ' On enable, the literal's text becomes the key. With a localizer
                            ' named _localizer and text Hello, the outer text is
                            ' _localizer("Hello") in Visual Basic and _localizer["Hello"] in C#.
                            ' Other languages get no outer text, so the source stays unchanged,
                            ' but the resource is still recorded.
                            NamedResourceName = si.Text
                            SourceNode.FullName = NamedResourceName
                            Dim OuterText As String = Nothing

                            Select pr.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    OuterText = String.Format("{0}(""{1}"")", LocalizerObjectName, si.Text)
                                Case enumProgrammingLanguage.clCSharp
                                    OuterText = String.Format("{0}[""{1}""]", LocalizerObjectName, si.Text)
                                Case Else

                            End Select

                            If HasContent(OuterText) Then
                                si.QuickInsertOuterString(OuterText, ViewWrapper)
                            End If
                            pr.SimilarStuffLocalizerResources(SourceScanID, SourceNode.ClassName, si.Text)
                        End If


                End Select       ' converting a String 
            End If              'Not Attribute

            ' The local SourceScanID holds the string ID, while the cached row is looked up by the
            ' node's own SourceScanID property. A -1 ID and an empty resource name are stored as
            ' nulls.
            If AddInSettings.CacheAdditionalInformation Then
                Dim row As SourceScanResultsCache.SourceScanResultsRow =
                    pr.FindBySourceScanID(SourceNode.SourceScanID)
                If SourceScanID = -1 Then
                    row.SetStringIDNull()
                Else
                    row.StringID = SourceScanID
                End If

                If String.IsNullOrEmpty(NamedResourceName) Then
                    row.SetNamedResourceNull()
                Else
                    row.NamedResource = NamedResourceName
                End If
            End If

            ' The grid row is redrawn only after every edit and cache update for the node is done.
            SourceNode.InvalidateRow()
        End If  ' (Enabled <> Node.Enabled)
        Return True
    End Function

    ''' <summary>
    ''' Entry point for a batch enable or disable. Nodes are sorted first: code-file nodes are then
    ''' processed in this order with the offset carried between them, and Razor nodes are later
    ''' edited in reverse of this order.
    ''' </summary>
    Friend Sub SelectOrDeselectSourceNodes(NewState As Boolean, Nodes As List(Of clsLanguageGridRow),
                                           ReselectNodes As Boolean, Optional AttribEncoding As Boolean = False)
        Dim bLineNumberChanged As Boolean = False
        Nodes.Sort(AddressOf clsLanguageGridRow.CompareSortKeys)

        ' Only projects that have translatable nodes are visited. Each gets its own bulk-update
        ' window and its own save of resources and scan results.
        Dim ProjSetAll As New [Set](Of clsProject)
        For Each node As clsLanguageGridRow In Nodes
            If IsTranslatable(node.NodeType) Then
                ProjSetAll.Add(node.MLProject)
            End If
        Next
        For Each pr As clsProject In ProjSetAll
            Try
                pr.TranslationStore.BulkUpdate = True
                pr.ProjectInfo.BulkUpdate = True

                ' The component names of this project's nodes form an ordered set, so each file is
                ' opened and processed once.
                Dim ProjSet As New OrderedSet(Of String)
                For Each node As clsLanguageGridRow In Nodes
                    If IsTranslatable(node.NodeType) AndAlso node.MLProject Is pr Then
                        ProjSet.Add(node.ComponentName)
                    End If
                Next
                Log(String.Format("Set={0} for {1} node(s) in {2} source files", NewState, Nodes.Count, ProjSet.Count))

                For Each InternalName As String In ProjSet
                    Dim cf As clsFile = pr.FormsAndControls.Files.FindByInternalName(InternalName)
                    If cf IsNot Nothing Then
                        Dim pi As ProjectItem = cf.Pit
                        Dim CodeInfo As clsFileCodeInfo = Nothing
                        Log(String.Format("Processing {0}", InternalName))
                        ' Managed projects build fresh code info from the file's code model. Other
                        ' projects reuse cached info keyed by the lower-cased first file name, or
                        ' fall back to an empty instance.
                        If pr.ManagedCode Then
                            CodeInfo = New clsFileCodeInfo
                            CodeInfo.InitFromFileCodeModel(pr, cf.Pit)
                        Else
                            Dim CodeModelLanguage As String = pi.FileNames(0).ToLower
                            If pr.FuntionsInSourceFile.ContainsKey(CodeModelLanguage) Then
                                CodeInfo = pr.FuntionsInSourceFile(CodeModelLanguage)
                            End If
                            If CodeInfo Is Nothing Then
                                CodeInfo = New clsFileCodeInfo
                            End If
                        End If
                        Dim ViewWrapper As New TextViewWrapper(pi, False)

                        Try
                            ' A file whose view has no start point is skipped. Continue For still
                            ' passes through Finally, so the view is disposed.
                            If ViewWrapper.StartTextPoint Is Nothing Then
                                Log("Skipping nodes in {0}, because StartPoint=NULL", cf.InternalName)
                                Continue For
                            End If

                            If (cf.CodeFile) Then
                                ' Line numbers are corrected before any edit, since the stored
                                ' positions may be stale.
                                Dim bChanged As Boolean = LineNumberCorrectMultiple(Nodes, pr, InternalName,
                                                                                    ViewWrapper, cf, True, Nothing)
                                ' This is a logical OR: once any file reports a change, the flag
                                ' stays True.
                                bLineNumberChanged = If(bLineNumberChanged, True, bChanged)

                                ' The offset starts at zero for each file because line shifts in
                                ' one file do not affect another.
                                Dim CumulativeLineOffset As Integer = 0
                                For Each node As clsLanguageGridRow In Nodes
                                    If IsSourceCode(node.NodeType) AndAlso
                                       node.MLProject Is pr AndAlso
                                       node.ComponentName = InternalName Then
                                        Dim SourceNode As clsSourceNode = node
                                        ' A False result (read-only store) ends the whole call.
                                        ' The Finally blocks still dispose the view and clear
                                        ' BulkUpdate, but StoreDirtyResources,
                                        ' CheckForInconsistentCase, SaveSourceScanResults and the
                                        ' reselection are not reached.
                                        If Not SelectOrDeselectSourceNodeCore(NewState, node, ViewWrapper, cf, CodeInfo, CumulativeLineOffset) Then
                                            Return
                                        End If
                                    End If
                                Next

                                ' The C# using check runs once per file, after all its nodes, for
                                ' MLString projects or Windows Store apps.
                                If pr.ProgrammingLanguage = enumProgrammingLanguage.clCSharp Then
                                    If pr.SourceCodeSupport = enumSourceCodeSupport.MLString OrElse pr.WindowsStoreApp Then
                                        CheckForUsingMultiLang(pi)
                                    End If
                                End If

                                ' Each file's edits are saved conditionally before the next file
                                ' is opened.
                                ViewWrapper.SaveConditional()

                            ElseIf (cf.RazorFile) Then  ' Razor file
                                '------------------------------------------------------------------------------
                                ' If Support = String Localizer and "Localizer" object has not yet been defined 
                                '   in the View file, create it.
                                '   If it has been defined, don't define it!
                                '-----------------------------------------------------------------------------
                                'Need to first find a localizer object and insert it in the code
                                If NewState AndAlso
                                       pr.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer Then
                                    ' A Razor view without a localizer gets an @inject line at the
                                    ' top, and possibly a using line. LineOffset counts those
                                    ' lines, 1 plus what CheckForUsingNamespace returns, and
                                    ' cf.RazorLocalizer is set so the injection is not repeated.
                                    CheckForLocalisationServices(pr)
                                    Dim LocalizerObject As String = cf.RazorLocalizer
                                    If IsNullOrEmpty(LocalizerObject) Then
                                        Dim ep As EditPoint = ViewWrapper.StartEditPoint
                                        ep.StartOfDocument()
                                        ViewWrapper.InsertLine(ep, "@inject IViewLocalizer Localizer;")
                                        ep = Nothing
                                        Dim LineOffset As Integer = 1
                                        LineOffset += CheckForUsingNamespace(ViewWrapper, "Microsoft.AspNetCore.Mvc.Localization", pr, cf.ProgLang)
                                        ' All LineNumbers must be increased by the delta
                                        cf.RazorLocalizer = "Localizer"

                                        ' Every node under the file's component row is shifted by
                                        ' LineOffset. Source nodes have their LineNumber raised.
                                        ' Razor nodes get both locations rebuilt with only
                                        ' LineIndex changed; AbsoluteIndex and CharacterIndex are
                                        ' kept. For example, an offset of 2 turns line index 10
                                        ' into 12.
                                        Dim crow As clsLanguageGridRow = FindComponentInSourceTreeByRelativeName(pr, cf.RelativePath)
                                        For Each leaf As clsLanguageGridRow In crow.Nodes
                                            Dim SrcNode As clsSourceNode = TryCast(leaf, clsSourceNode)
                                            Dim RazorNode As clsRazorNode = TryCast(leaf, clsRazorNode)
                                            If SrcNode IsNot Nothing Then
                                                With SrcNode
                                                    .LineNumber += LineOffset
                                                End With
                                            End If
                                            If RazorNode IsNot Nothing Then
                                                Dim pos = RazorNode.OuterPos
                                                Dim ept = RazorNode.OuterEnd
                                                pos = New SourceLocation(pos.AbsoluteIndex, pos.LineIndex + LineOffset, pos.CharacterIndex)
                                                ept = New SourceLocation(ept.AbsoluteIndex, ept.LineIndex + LineOffset, ept.CharacterIndex)
                                                RazorNode.SetPositions(pos, ept)
                                            End If
                                        Next
                                    End If
                                End If
                                ' After line correction, the Razor route makes two passes. First
                                ' it finds or creates string IDs for every node in this file,
                                ' stopping at the first failure. Only if all succeed are the edits
                                ' made, walking the list backwards. A failure here skips the
                                ' file's edits but does not end the batch.
                                LineNumberCorrectRazorMultiple(Nodes, pr, InternalName, ViewWrapper, cf)
                                Dim bOK As Boolean = True
                                For Each node As clsLanguageGridRow In Nodes
                                    If IsRazor(node.NodeType) AndAlso
                                       node.MLProject Is pr AndAlso
                                       node.ComponentName = InternalName Then
                                        bOK = FindOrCreateStringID(node)
                                        If Not bOK Then Exit For
                                    End If
                                Next
                                If bOK Then
                                    For indx As Integer = Nodes.Count - 1 To 0 Step -1
                                        Dim node As clsLanguageGridRow = Nodes.Item(indx)
                                        If IsRazor(node.NodeType) AndAlso
                                           node.MLProject Is pr AndAlso
                                           node.ComponentName = InternalName Then
                                            bOK = SelectOrDeselectRazorNodeCore(NewState, node, ViewWrapper, cf)
                                            If Not bOK Then Exit For
                                        End If
                                    Next
                                    ' The resource-namespace check is made only when enabling, and
                                    ' its returned line count is not used here.
                                    If NewState Then
                                        pr.CheckForUsingResourceNamespace(cf)
                                    End If
                                End If
                                ViewWrapper.SaveConditional()
                            End If
                        Finally
                            ' The view is disposed whether the file was processed, skipped or
                            ' interrupted.
                            If (Not ViewWrapper Is Nothing) Then
                                ViewWrapper.Dispose()
                            End If
                        End Try
                    End If
                Next

            Finally
                ' The bulk-update flags are cleared even when an exception escapes. After that,
                ' dirty resources are stored, case consistency is checked, and the scan results
                ' are saved for the project.
                pr.TranslationStore.BulkUpdate = False
                pr.ProjectInfo.BulkUpdate = False
            End Try
            StoreDirtyResources(pr, True)
            pr.CheckForInconsistentCase()
            pr.SaveSourceScanResults()
        Next
        ' The grid selection is rebuilt from the processed nodes only when some line number
        ' changed and the caller asked for reselection.
        If bLineNumberChanged Then
            If ReselectNodes Then
                Me.tgvSource.ClearSelection()
                For Each node In Nodes
                    node.Selected = True
                    Log(String.Format("Selecting node: {0}", node.Name))
                Next
            End If
        End If
        Log(String.Format("Finished: Set={0} for {1} node(s)", NewState, Nodes.Count))
    End Sub
#End Region

#Region "Show/Hide Source Code"
    ''' <summary>
    ''' Hides or shows a whole source line. When the node shares its line with others (OnSameLine is
    ''' not Nothing), every node in that list gets the new state, because the marker applies to the
    ''' entire line. The statement is then re-parsed from ParserInfo without any line offset, and
    ''' QuickSetHidden edits the text.
    ''' </summary>
    Private Sub ShowOrHideSourceLineCore(NewHiddenState As Boolean, Node As clsLanguageGridRow,
                                     ViewWrapper As TextViewWrapper, cf As clsFile)
        Dim pr As clsProject = Node.MLProject
        If (Node.IsHidden <> NewHiddenState) Then
            'Hide or show Source line in view
            If Node.OnSameLine Is Nothing Then
                Node.IsHidden = NewHiddenState
                Node.InvalidateRow()
                If AddInSettings.CacheAdditionalInformation Then
                    ' The cached row is found through the node's AssociatedObject, which is cast
                    ' to SourceNodeInfo to get its SourceScanID.
                    Dim row As SourceNodeInfo = Node.AssociatedObject
                    pr.FindBySourceScanID(row.SourceScanID).IsHidden = NewHiddenState
                End If
            Else
                For Each n In Node.OnSameLine
                    n.IsHidden = NewHiddenState
                    n.InvalidateRow()
                    If AddInSettings.CacheAdditionalInformation Then
                        Dim row As SourceNodeInfo = n.AssociatedObject
                        pr.FindBySourceScanID(row.SourceScanID).IsHidden = NewHiddenState
                    End If
                Next
            End If

            Dim Parser As New clsSourceParser(cf.ProgLang, cf.MLProject.MlHideCommentString)

            Dim SourceNode As clsSourceNode = TryCast(Node, clsSourceNode)
            Dim buf As New MyCodeBuffer(ViewWrapper, SourceNode.ParserInfo.StartOfStatement, SourceNode.ParserInfo.EndOfStatement)

            Parser.Parse(buf, pr, cf, False, Nothing, Nothing)
            Parser.QuickSetHidden(NewHiddenState, ViewWrapper)

            ' When hiding while hidden properties are not shown, the toolbar button switches to
            ' the sunset image, and only if it is not already showing it.
            If NewHiddenState AndAlso
                Not AddInSettings.ShowHiddenProperties AndAlso
                Not (tsbHideHidden.Image Is ProjectResources.sunset) Then
                tsbHideHidden.Image = ProjectResources.sunset
            End If
        End If

    End Sub
    ''' <summary>
    ''' Hides or shows one string by rewriting its outer text: the hidden form is the outer text
    ''' wrapped in double parentheses, so T becomes ((T)), and showing writes T back. The outer text
    ''' is fabricated with StringID -1, the value used elsewhere for a string that has no ID.
    ''' </summary>
    Private Sub ShowOrHideIndividualString(NewHiddenState As Boolean, Node As clsLanguageGridRow,
                                     ViewWrapper As TextViewWrapper, cf As clsFile)
        Dim pr As clsProject = Node.MLProject
        If (Node.IsHiddenString <> NewHiddenState) Then
            'Hide or show individual string in text
            Node.IsHiddenString = NewHiddenState
            Node.InvalidateRow()
            If AddInSettings.CacheAdditionalInformation Then
                Dim row As SourceNodeInfo = Node.AssociatedObject
                pr.FindBySourceScanID(row.SourceScanID).IsHiddenString = NewHiddenState
            End If

            Dim SourceNode As clsSourceNode = TryCast(Node, clsSourceNode)
            Dim Parser As New clsSourceParser(cf.ProgLang, cf.MLProject.MlHideCommentString)
            Dim buf As New MyCodeBuffer(ViewWrapper, SourceNode.ParserInfo.StartOfStatement, SourceNode.ParserInfo.EndOfStatement)
            Parser.Parse(buf, pr, cf, False, Nothing, Nothing)
            Dim si As SubStringInfo = Parser.Item(SourceNode.IndexOnLine)
            SourceNode.ParserInfo = si
            si.StringID = -1
            Dim OuterText As String = si.FabricateOuterString(pr.ProgrammingLanguage)
            If NewHiddenState Then
                si.QuickInsertOuterString("((" & OuterText & "))", ViewWrapper)
            Else
                si.QuickInsertOuterString(OuterText, ViewWrapper)
            End If

            If NewHiddenState AndAlso
                Not AddInSettings.ShowHiddenProperties AndAlso
                Not (tsbHideHidden.Image Is ProjectResources.sunset) Then
                tsbHideHidden.Image = ProjectResources.sunset
            End If
        End If
    End Sub
    ''' <summary>
    ''' Picks the hide method from HideMode. Unhiding checks both hidden forms, removing the string
    ''' wrapper first and then the line marker, so a node hidden both ways is fully restored.
    ''' </summary>
    Private Sub ShowOrHideSourceNodeCore(NewHiddenState As Boolean, Node As clsLanguageGridRow,
                                     ViewWrapper As TextViewWrapper, cf As clsFile,
                                     HideMode As enumHideInSourceCode)
        If NewHiddenState Then
            'Hide
            If HideMode = enumHideInSourceCode.HideLineWithComment Then
                'Hide node
                ShowOrHideSourceLineCore(True, Node, ViewWrapper, cf)
            Else
                ShowOrHideIndividualString(True, Node, ViewWrapper, cf)
            End If
        Else
            'Unhide
            If Node.IsHiddenString Then
                ShowOrHideIndividualString(False, Node, ViewWrapper, cf)
            End If
            If Node.IsHidden Then
                ShowOrHideSourceLineCore(False, Node, ViewWrapper, cf)
            End If
        End If
    End Sub
#End Region

End Class
