' Context-menu handlers for the tool window's grids, driven by three shared values: the row under
' the mouse (MouseClickNode), the grid it was clicked in (MouseClickGrid) and, for language
' columns, MouseClickIetfTag. Three recursive searches share one pattern: a ByRef flag turns True
' once the walk passes the starting row, and the first later enabled row that meets a test is
' returned; their handlers then select and scroll to it or show a message. The select, deselect,
' hide and show handlers collect matching rows and pass them to the routine for whichever grid was
' clicked, and the select variants store that list in the DirtyNodes field.
' StoreDirtyResourcesForDirtyNodes later reads DirtyNodes and writes resources once per distinct
' project through StoreDirtyResources.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.IO

Imports VB = Microsoft.VisualBasic
Imports EnvDTE
Imports EnvDTE80
Imports TreeGridViewVirtual
Imports System.Collections.Generic
Imports Microsoft.Win32
Imports MultiLanguage.modResourceUtilCodemodClasses
Imports System.Web.Razor
Imports Scintilla
Imports System.Drawing
Imports MultiLanguage.modRawResources
Imports System.Web.Razor.Tokenizer.Symbols
Imports System.Web.Razor.Parser.SyntaxTree
Imports System.Drawing.Design
Imports System.Web.Razor.Generator

Imports MultiLanguage
Imports Google.Cloud.Translation.V2
Imports Newtonsoft.Json
Imports MultiLanguage.modTranslationGoogle
Imports System.Text.RegularExpressions.Regex
Imports MultiLanguage.modRegistryAccess

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Fields"

#End Region

#Region "context menu helpers - general"

    ''' <summary>
    ''' Walks the tree depth-first, testing each row before its children, and returns the first
    ''' enabled row after CurrentNode whose project has the language and no translation for it. The
    ''' walk does not wrap around, so rows above CurrentNode are never reported, and if CurrentNode
    ''' is Nothing or not in the tree the flag never turns on and the result is Nothing. Example:
    ''' for the tree A(B, C), D with CurrentNode B, A is skipped, B turns the flag on, then C and D
    ''' are tested in that order.
    ''' </summary>
    Private Function FindNextMissingTranslationInLanguage(ByVal Nodes As TreeGridNodeCollection, _
                                                          ByVal IetfTag As String, _
                                                          ByVal CurrentNode As clsLanguageGridRow, _
                                                          ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow

        ' Default result, so a loop that ends without a match returns Nothing; the recursive
        ' assignment below can also reset it to Nothing after a subtree finds nothing.
        FindNextMissingTranslationInLanguage = Nothing
       
        For Each node As clsLanguageGridRow In Nodes

            If CurrentNodeFound Then

                ' AndAlso stops evaluation early, so rows whose project lacks this language are
                ' skipped rather than reported as missing.
                If IsEnabled(node.NodeType) AndAlso _
                    node.MLProject.Languages.ExistsByIetfTag(IetfTag) AndAlso _
                    (node.MLProject.TranslationStore.TranslationForIDAndLang(node.StringId, IetfTag) Is Nothing) Then

                    ' it seems there is an error if: node.MLProject.TranslationForIDAndLang(node. ...
                    ' causes an error if the language has been removed (bug b83883)
                    ' so I first check for it with this function which does not trigger the auto-add
                    ' this should not be necessary

                    Return node

                End If


            Else

                ' Compares references. The flag turns on only after the test branch, so the
                ' starting row itself is never a candidate; the search begins with the row after
                ' it.
                If node Is CurrentNode Then
                    CurrentNodeFound = True
                End If

            End If

            ' Children are searched even while the flag is still False, because the starting row
            ' may lie deep inside this subtree. The flag is ByRef, so its state carries back out
            ' of the recursion and the remaining siblings continue the search.
            If node.Nodes.Count > 0 Then
                FindNextMissingTranslationInLanguage = FindNextMissingTranslationInLanguage(node.Nodes, IetfTag, CurrentNode, CurrentNodeFound)
                If FindNextMissingTranslationInLanguage IsNot Nothing Then
                    Exit Function
                End If
            End If

        Next

    End Function


    ''' <summary>
    ''' Finds the next row, after the clicked or current row, that has no translation in the clicked
    ''' language column, then selects and reveals it. If none is found, it tells the user so.
    ''' </summary>
    Private Sub cmiLanguageGoToNextMissingTranslation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiLanguageGoToNextMissingTranslation.Click

        Try

            ' Must start False on every click, because the search reads and sets it through ByRef.
            Dim CurrentNodeFound As Boolean = False
            Dim CurrentNode As clsLanguageGridRow

            ' 'standard' selection not present (not in menu either)
            CurrentNode = MouseClickNode
            ' Falls back to the grid's current row when the menu was not opened on a row.
            If CurrentNode Is Nothing Then
                CurrentNode = MouseClickGrid.CurrentNode
            End If

            Dim FoundNode As clsLanguageGridRow = _
                FindNextMissingTranslationInLanguage(MouseClickGrid.Nodes, MouseClickIetfTag, CurrentNode, CurrentNodeFound)

            If FoundNode Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(419, "No (more) missing translations found."), _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                ' Ancestors are expanded before selection so the row has a visible position that
                ' EnsureRowVisible can scroll to by VirtualIndex.
                FoundNode.ExpandParent()
                MouseClickGrid.ClearSelection()
                FoundNode.Selected = True
                EnsureRowVisible(MouseClickGrid, FoundNode.VirtualIndex)

                ' Of the three search handlers in this file, only this one passes the found row on
                ' to UsageForm_NodeClicked.
                UsageForm_NodeClicked(FoundNode)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub

#End Region

#Region "context menu helpers - translation status"

    ''' <summary>
    ''' Same traversal as FindNextMissingTranslationInLanguage, but a row matches when any of its
    ''' translations, in any language, has status tsOutOfDate. The clicked language column plays no
    ''' part here.
    ''' </summary>
    Private Function FindNextOutOfDateTranslation(ByVal Nodes As TreeGridNodeCollection, _
                                                  ByVal CurrentNode As clsLanguageGridRow, _
                                                  ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow

        FindNextOutOfDateTranslation = Nothing

        For Each node As clsLanguageGridRow In Nodes

            If CurrentNodeFound Then

                If IsEnabled(node.NodeType) Then

                    ' Exit For leaves only this inner loop over translations, so the check after
                    ' it is what ends the function on a match.
                    For Each tr As ITranslation In node.MLProject.TranslationStore.TranslationsForID(node.StringId)
                        If tr.Status = ITranslation.enumTranslationStatus.tsOutOfDate Then
                            FindNextOutOfDateTranslation = node
                            Exit For
                        End If
                    Next

                End If

                If FindNextOutOfDateTranslation IsNot Nothing Then
                    'get out of other subtree recursion
                    Exit Function
                End If


            Else

                If node Is CurrentNode Then
                    CurrentNodeFound = True
                End If

            End If

            If node.Nodes.Count > 0 Then
                FindNextOutOfDateTranslation = FindNextOutOfDateTranslation(node.Nodes, CurrentNode, CurrentNodeFound)
                If FindNextOutOfDateTranslation IsNot Nothing Then
                    Exit Function
                End If
            End If

        Next

    End Function


    ''' <summary>
    ''' Selects and reveals the next out-of-date row after the clicked or current row, or reports
    ''' that none remain. Unlike the missing-translation handler, it does not call
    ''' UsageForm_NodeClicked.
    ''' </summary>
    Private Sub cmiGotoNextOutOfDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiGotoNextOutOfDate.Click


        Try

            ' Reset on each click for the same reason as in the missing-translation handler.
            Dim CurrentNodeFound As Boolean = False
            Dim CurrentNode As clsLanguageGridRow

            ' standard selection not present (not in menu either)
            CurrentNode = MouseClickNode
            If CurrentNode Is Nothing Then
                CurrentNode = MouseClickGrid.CurrentNode
            End If

            Dim FoundNode As clsLanguageGridRow = FindNextOutOfDateTranslation(MouseClickGrid.Nodes, CurrentNode, CurrentNodeFound)

            If FoundNode Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(422, "No (more) 'out of date' translations."), _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                FoundNode.ExpandParent()
                MouseClickGrid.ClearSelection()
                FoundNode.Selected = True
                EnsureRowVisible(MouseClickGrid, FoundNode.VirtualIndex)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try


    End Sub

    ''' <summary>
    ''' Same traversal again; a row matches when its original text and at least one of its
    ''' translations disagree on whether they contain a line break. IndexOfAny matches CR or LF
    ''' alone, so a lone LF counts. Example: the original text "A" &amp; vbCrLf &amp; "B" has a
    ''' break and the translation "A B" has none, so the row is returned.
    ''' </summary>
    Private Function FindNextLineBreakConflict(ByVal Nodes As TreeGridNodeCollection, _
                                                  ByVal CurrentNode As clsLanguageGridRow, _
                                                  ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow

        FindNextLineBreakConflict = Nothing

        For Each node As clsLanguageGridRow In Nodes

            If CurrentNodeFound Then

                If IsEnabled(node.NodeType) Then

                    ' Computed once per row and compared against each translation below.
                    Dim bOFLineBreak As Boolean = node.OriginalText.IndexOfAny(vbCrLf.ToCharArray) >= 0
                    For Each tr As ITranslation In node.MLProject.TranslationStore.TranslationsForID(node.StringId)
                        Dim bTRLineBreak As Boolean = tr.Text.IndexOfAny(vbCrLf.ToCharArray) >= 0
                        If bOFLineBreak <> bTRLineBreak Then
                            FindNextLineBreakConflict = node
                            Exit For
                        End If
                    Next

                End If

                If FindNextLineBreakConflict IsNot Nothing Then
                    'get out of other subtree recursion
                    Exit Function
                End If


            Else

                If node Is CurrentNode Then
                    CurrentNodeFound = True
                End If

            End If

            If node.Nodes.Count > 0 Then
                FindNextLineBreakConflict = FindNextLineBreakConflict(node.Nodes, CurrentNode, CurrentNodeFound)
                If FindNextLineBreakConflict IsNot Nothing Then
                    Exit Function
                End If
            End If

        Next

    End Function

    ''' <summary>
    ''' Selects and reveals the next row with a line-break mismatch, or reports that none remain.
    ''' </summary>
    Private Sub cmiGotoNextLineBreakConflict_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiGotoNextLineBreakConflict.Click

        Try

            Dim CurrentNodeFound As Boolean = False
            Dim CurrentNode As clsLanguageGridRow

            ' standard selection not present (not in menu either)
            CurrentNode = MouseClickNode
            If CurrentNode Is Nothing Then
                CurrentNode = MouseClickGrid.CurrentNode
            End If

            Dim FoundNode As clsLanguageGridRow = FindNextLineBreakConflict(MouseClickGrid.Nodes, CurrentNode, CurrentNodeFound)

            If FoundNode Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(1106, "No (more) line break conflicts found."), _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                FoundNode.ExpandParent()
                MouseClickGrid.ClearSelection()
                FoundNode.Selected = True
                EnsureRowVisible(MouseClickGrid, FoundNode.VirtualIndex)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub

#End Region

#Region "context menu helpers - select/hide all non-hidden"

    ''' <summary>
    ''' Collects the non-hidden rows that are not yet enabled and selects them in whichever grid was
    ''' clicked. The list replaces DirtyNodes, so a later store of resources works on exactly these
    ''' rows. If the grid is none of the three known grids, nothing is selected.
    ''' </summary>
    Private Sub cmiSelectAllNonHidden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiSelectAllNonHidden.Click
        Try
            DirtyNodes = New List(Of clsLanguageGridRow)

            GetNonHiddenNonEnabledNodes(MouseClickGrid.Nodes, DirtyNodes)

            If MouseClickGrid Is tgvSource Then
                SelectOrDeselectSourceNodes(True, DirtyNodes, False, False)
            ElseIf MouseClickGrid Is tgvControls Then
                SelectOrDeselectControlsNodesAllProjects(True, DirtyNodes)
            ElseIf MouseClickGrid Is tgvResources Then
                SelectOrDeselectResourceNodes(True, DirtyNodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Serves both the main menu item and the cmiSM item. It hides every non-hidden row that is not
    ''' enabled. The rows go into a local list, so DirtyNodes is left unchanged.
    ''' </summary>
    Private Sub cmiHideAllNonSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiHideAllNonSelected.Click, cmiSMHideAllNonSelected.Click
        Try
            Dim nodes As New List(Of clsLanguageGridRow)

            GetNonHiddenNonEnabledNodes(MouseClickGrid.Nodes, nodes)

            If MouseClickGrid Is tgvSource Then
                ' Only the source grid receives the HideInSourceCode setting.
                ShowOrHideSourceNodes(True, nodes, False, AddInSettings.HideInSourceCode)
            ElseIf MouseClickGrid Is tgvControls Then
                ShowOrHideControlsAndHtmlNodes(True, nodes)
            ElseIf MouseClickGrid Is tgvResources Then
                ShowOrHideResourceNodes(True, nodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

#Region "context menu helpers - constants, strings and variables"

    ''' <summary>
    ''' Selects every non-hidden, non-enabled row in the clicked grid whose original text equals the
    ''' clicked row's text. MouseClickNode must be set here; otherwise the exception is reported
    ''' through ShowErrorAndCleanUp.
    ''' </summary>
    Private Sub cmiCBSelectText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCBSelectText.Click
        Try
            Dim sNodeOriginalText As String = MouseClickNode.OriginalText
            DirtyNodes = New List(Of clsLanguageGridRow)

            GetNonHiddenNonEnabledWithTextNodes(MouseClickGrid.Nodes, DirtyNodes, sNodeOriginalText)

            If MouseClickGrid Is tgvSource Then
                SelectOrDeselectSourceNodes(True, DirtyNodes, False, False)
            ElseIf MouseClickGrid Is tgvControls Then
                SelectOrDeselectControlsNodesAllProjects(True, DirtyNodes)
            ElseIf MouseClickGrid Is tgvResources Then
                SelectOrDeselectResourceNodes(True, DirtyNodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of cmiCBSelectText_Click: it gathers enabled rows with the same text and
    ''' deselects them, again recording them in DirtyNodes.
    ''' </summary>
    Private Sub cmiCBDeselectText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCBDeselectText.Click
        Try
            Dim sNodeOriginalText As String = MouseClickNode.OriginalText
            DirtyNodes = New List(Of clsLanguageGridRow)

            GetEnabledWithTextNodes(MouseClickGrid.Nodes, DirtyNodes, sNodeOriginalText)

            If MouseClickGrid Is tgvSource Then
                SelectOrDeselectSourceNodes(False, DirtyNodes, False, False)
            ElseIf MouseClickGrid Is tgvControls Then
                SelectOrDeselectControlsNodesAllProjects(False, DirtyNodes)
            ElseIf MouseClickGrid Is tgvResources Then
                SelectOrDeselectResourceNodes(False, DirtyNodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the non-hidden, non-enabled rows whose text matches the clicked row's text, using a
    ''' local list rather than DirtyNodes.
    ''' </summary>
    Private Sub cmiSMHideText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiSMHideText.Click
        Try
            Dim sNodeOriginalText As String = MouseClickNode.OriginalText
            Dim nodes As New List(Of clsLanguageGridRow)

            GetNonHiddenNonEnabledWithTextNodes(MouseClickGrid.Nodes, nodes, sNodeOriginalText)

            If MouseClickGrid Is tgvSource Then
                ShowOrHideSourceNodes(True, nodes, False, AddInSettings.HideInSourceCode)
            ElseIf MouseClickGrid Is tgvControls Then
                ShowOrHideControlsAndHtmlNodes(True, nodes)
            ElseIf MouseClickGrid Is tgvResources Then
                ShowOrHideResourceNodes(True, nodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows again the hidden rows whose text matches the clicked row's text.
    ''' </summary>
    Private Sub cmiSMShowText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiSMShowText.Click
        Try
            Dim sNodeOriginalText As String = MouseClickNode.OriginalText
            Dim nodes As New List(Of clsLanguageGridRow)

            GetHiddenWithTextNodes(MouseClickGrid.Nodes, nodes, sNodeOriginalText)

            If MouseClickGrid Is tgvSource Then
                ShowOrHideSourceNodes(False, nodes, False, AddInSettings.HideInSourceCode)
            ElseIf MouseClickGrid Is tgvControls Then
                ShowOrHideControlsAndHtmlNodes(False, nodes)
            ElseIf MouseClickGrid Is tgvResources Then
                ShowOrHideResourceNodes(False, nodes)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    'See also cmiCBDeselectLineRegEx_Click in ctlToolWindowSourceCode.vb
    Private Sub cmiCBSelectProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCBSelectProperty.Click
        ' Always searches tgvControls, whatever grid was clicked. For web projects rows are
        ' matched by HTML attribute name; otherwise they are matched by the control property's
        ' SimpleName. The matching rows are then selected across all projects.
        Try
            DirtyNodes = New List(Of clsLanguageGridRow)

            Dim sSimpleName As String

            If MouseClickNode.MLProject.WebProject Then
                sSimpleName = DirectCast(MouseClickNode.AssociatedObject, HtmlStringInfo).AttributeName
                GetNonHiddenNonEnabledAttributeNodes(tgvControls.Nodes, DirtyNodes, sSimpleName)
            Else
                sSimpleName = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo).SimpleName
                GetNonHiddenNonEnabledPropertyNodes(tgvControls.Nodes, DirtyNodes, sSimpleName)
            End If

            SelectOrDeselectControlsNodesAllProjects(True, DirtyNodes)

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    'See also cmiCBSelectLineRegEx_Click in ctlToolWindowSourceCode.vb
    Private Sub cmiCBDeselectProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCBDeselectProperty.Click
        ' Mirror of the property select: it gathers enabled rows with the same attribute or
        ' property name and deselects them.
        Try
            DirtyNodes = New List(Of clsLanguageGridRow)

            Dim sSimpleName As String

            If MouseClickNode.MLProject.WebProject Then
                sSimpleName = DirectCast(MouseClickNode.AssociatedObject, HtmlStringInfo).AttributeName
                GetEnabledAttributeNodes(tgvControls.Nodes, DirtyNodes, sSimpleName)
            Else
                sSimpleName = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo).SimpleName
                GetEnabledPropertyNodes(tgvControls.Nodes, DirtyNodes, sSimpleName)
            End If

            SelectOrDeselectControlsNodesAllProjects(False, DirtyNodes)

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the non-hidden, non-enabled control or HTML rows that share the clicked row's
    ''' attribute or property name.
    ''' </summary>
    Private Sub cmiSMHideProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiSMHideProperty.Click
        Try
            Dim sSimpleName As String
            Dim nodes As New List(Of clsLanguageGridRow)

            If MouseClickNode.MLProject.WebProject Then
                sSimpleName = DirectCast(MouseClickNode.AssociatedObject, HtmlStringInfo).AttributeName
                GetNonHiddenNonEnabledAttributeNodes(tgvControls.Nodes, nodes, sSimpleName)
            Else
                sSimpleName = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo).SimpleName
                GetNonHiddenNonEnabledPropertyNodes(tgvControls.Nodes, nodes, sSimpleName)
            End If

            ShowOrHideControlsAndHtmlNodes(True, nodes)


        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows again the hidden control or HTML rows that share the clicked row's attribute or
    ''' property name.
    ''' </summary>
    Private Sub cmiSMShowProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiSMShowProperty.Click
        Try
            Dim sSimpleName As String
            Dim nodes As New List(Of clsLanguageGridRow)

            If MouseClickNode.MLProject.WebProject Then
                sSimpleName = DirectCast(MouseClickNode.AssociatedObject, HtmlStringInfo).AttributeName
                GetHiddenAttributeNodes(tgvControls.Nodes, nodes, sSimpleName)
            Else
                sSimpleName = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo).SimpleName
                GetHiddenPropertyNodes(tgvControls.Nodes, nodes, sSimpleName)
            End If

            ShowOrHideControlsAndHtmlNodes(False, nodes)


        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

#Region "methods needed for replacement"

    ' called from: 
    '   StoreDirtyResources
    '   StoreDirtyResourcesForDirtyNodes
    Private Sub StoreDirtyResources(ByVal MLProject As clsProject, Optional ByVal ClearDirtyNodes As Boolean = True)

        ' Managed projects write resx-based resources; other projects regenerate their rc strings.
        ' In both cases the project's Dirty flag is cleared only after the writes succeed, so an
        ' exception leaves it set.
        If (MLProject.ManagedCode) Then

            ' Only resx project items are collected, and this one array is shared by every export
            ' below.
            Dim MLItemArray As New clsProjectItemArray(MLProject.Project, clsProjectItemArray.enumFilter.OnlyResX)

            If (MLProject.GenerateMultilangResx) Then

                If (MLProject.Dirty AndAlso MLProject.ManagedCode) Then
                    MLProject.ResXUtil.ExportToResx_AllStr_Neutral(MLItemArray)
                End If
                ' Per-language files are written only when the project has more than one language.
                ' The original language is included only if ResxForOriginalLang is set, and each
                ' language is written only if it is dirty. Example: with English as the original
                ' language, German dirty, French clean and ResxForOriginalLang False, only the
                ' German file is written.
                If (MLProject.Languages.Count > 1) Then
                    If (MLProject.Dirty) Then
                        For Each lang As MyCultureInfo In MLProject.Languages
                            If (MLProject.ResxForOriginalLang OrElse Not MLProject.IsOriginalLanguage(lang)) Then
                                If (lang.Dirty) Then
                                    MLProject.ResXUtil.ExportToResx_AllStr_SingleLang(MLItemArray, lang)
                                End If
                            End If
                        Next
                    End If
                End If
            End If


            ' Windows Store apps skip local and ASP.NET Core resources; named resources and the
            ' update-controls code are handled for every managed project.
            If (Not MLProject.WindowsStoreApp) Then
                StoreDirtyLocalResources(MLProject, MLItemArray)
                If (MLProject.AspNetCore) Then
                    MLProject.ResXUtil.StoreDirtyAspCoreResources(MLItemArray)
                End If
            End If
            StoreDirtyNamedResources(MLProject, MLItemArray)

            UpdateDirtyMlUpdateControls(MLProject)

            MLProject.Dirty = False

        Else
            ' non managed code
            If (MLProject.Dirty) Then
                ' only export if we need to recreate the res file:
                ' only needed if resources have been called directly
                ' so we don't do it for mloutput.h only changes
                MLProject.RcUtil.ExportRcStrings(False)
                ' Cleared inside the If, so a project that was not dirty is not exported at all.
                MLProject.Dirty = False
            End If
        End If

        ' StoreDirtyResourcesForDirtyNodes passes False, because it is still looping over projects
        ' taken from DirtyNodes and clears the field itself afterwards.
        If ClearDirtyNodes Then
            DirtyNodes = Nothing
        End If

    End Sub

    ' called from: 
    '   cmiStoreLocalizationResources_Click in ctlToolWindow.vb
    Private Sub StoreDirtyResourcesForDirtyNodes(Optional ByVal ClearDirtyNodes As Boolean = True)

        ' With no collected rows there is nothing to store.
        If DirtyNodes Is Nothing Then
            Exit Sub
        End If

        ' The set removes duplicates, so each project is written once even when many of its rows
        ' are dirty.
        Dim Projects As New Wintellect.PowerCollections.Set(Of clsProject)
        For Each DirtyNode As clsLanguageGridRow In DirtyNodes
            Projects.Add(DirtyNode.MLProject)
        Next

        For Each Project As clsProject In Projects
            StoreDirtyResources(Project, False)
            ' The case check runs after each project's resources are written.
            Project.CheckForInconsistentCase()
        Next

        If ClearDirtyNodes Then
            DirtyNodes = Nothing
        End If

    End Sub

    ' called from: 
    '   *cmiAddLocalization_Click in ctlToolWindow.vb       (duplicated)
    Private Sub AddAlternativeSupport(ByVal MLProject As clsProject)

        ' Sizes the progress bar to the designer forms and controls and advances it once per form,
        ' including forms with no user code file. Localizable is turned off for all forms first.
        ' There is no Catch, so an exception goes to the caller, while Finally still restores the
        ' projects list.
        Try
            ShowProgressBar()

            InitProgressBar(MLProject.FormsAndControls.WithDesignerCount, MLString.ml_string(1385, "Initialising alternative support"))

            SetLocalizableAll(MLProject, False)

            MLProject.AddMlWpfModule()


            For Each FormOrControl As clsFormOrControl In MLProject.FormsAndControls.WithDesigner

                If (FormOrControl.UserCodeFile IsNot Nothing) Then
                    Dim pi As EnvDTE.ProjectItem = FormOrControl.UserCodePit
                    ' One text wrapper serves both edits to the user code file and is saved once
                    ' at the end. Each edit gets its own clsClassArray built from the project
                    ' item.
                    Using tempVar As New TextViewWrapper(pi, False)
                        Using ClassArray As New clsClassArray(pi)
                            AddMlUpdateControlsProjectItemEx(tempVar, FormOrControl, ClassArray.FormControlPageClass)
                        End Using
                        Using ClassArray As New clsClassArray(pi)
                            AddCallToUpdateControlsProjectItem(tempVar, pi, ClassArray.FormControlPageClass, Nothing, False)
                        End Using
                        tempVar.SaveConditional()
                    End Using
                End If
                IncrementProgressBar()
            Next
        Finally
            ShowProjectsList()
        End Try

    End Sub

#End Region

#Region "translation status"

    ''' <summary>
    ''' Sets the translation status of the clicked language for the clicked row, or for all selected
    ''' translatable rows if the clicked row is part of the selection. The status is chosen by which
    ''' menu item sent the event; an unlisted sender keeps tsUnknown.
    ''' </summary>
    Private Sub cmiTranslationStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiOutOfDate.Click, cmiOriginalText.Click, cmiEdited.Click, cmiGlobalDatabase.Click, cmiSpreadsheetImport.Click, cmiOnlineTranslation.Click, cmiImportedLocalization.Click

        Try
            Dim bTrialVersion As Boolean = False

            Dim eTranslationStatus As ITranslation.enumTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown
            If sender Is cmiOriginalText Then
                eTranslationStatus = ITranslation.enumTranslationStatus.tsOriginalText
            ElseIf sender Is cmiEdited Then
                eTranslationStatus = ITranslation.enumTranslationStatus.tsEdited
            ElseIf sender Is cmiGlobalDatabase Then
                eTranslationStatus = ITranslation.enumTranslationStatus.tsGlobalDatabase
            ElseIf sender Is cmiSpreadsheetImport Then
                eTranslationStatus = ITranslation.enumTranslationStatus.tsExcelImport
            ElseIf sender Is cmiOutOfDate Then
                eTranslationStatus = ITranslation.enumTranslationStatus.tsOutOfDate
            ElseIf sender Is cmiOnlineTranslation Then
                ' Online translation and imported localization require IsLicensed. Without it, no
                ' status is changed and the message below is shown.
                If IsLicensed Then
                    eTranslationStatus = ITranslation.enumTranslationStatus.tsOnlineTranslation
                Else
                    bTrialVersion = True
                End If
            ElseIf sender Is cmiImportedLocalization Then
                If IsLicensed Then
                    eTranslationStatus = ITranslation.enumTranslationStatus.tsImportedLocalization
                Else
                    bTrialVersion = True
                End If
            End If

            Dim Nodes As New List(Of clsLanguageGridRow)
            ' A right-click on an unselected row acts on that row alone; a right-click on a
            ' selected row acts on the whole selection.
            If Not MouseClickNode.Selected Then
                'only called from context menu
                Nodes.Add(MouseClickNode)
            Else
                GetSelectedTranslatableNodes(MouseClickGrid, Nodes)
            End If

            ' Rows are grouped by translation store so that each store is processed once. This
            ' also means the trial message is shown once per distinct store.
            Dim StoreList As New Wintellect.PowerCollections.Set(Of ITranslationStore)
            For Each Node As clsLanguageGridRow In Nodes
                StoreList.Add(Node.MLProject.TranslationStore)
            Next
            For Each Store As ITranslationStore In StoreList
                ' only do once per store
                ' so collect stringids for this store
                Dim StringIds As New Wintellect.PowerCollections.Set(Of Integer)
                For Each Node As clsLanguageGridRow In Nodes
                    If IsEnabled(Node.NodeType) AndAlso Node.MLProject.TranslationStore Is Store Then
                        ' Rows with StringId -1 are left out.
                        If Node.StringId <> -1 Then
                            StringIds.Add(Node.StringId)
                        End If
                    End If
                Next
                If bTrialVersion Then
                    clsMessage.ShowMessage(MLString.ml_string(1281, "This is not allowed in the trial version, because it can be used to circumvent the limitations in this version."), _
                                MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Else
                    For Each StringId As Integer In StringIds
                        ' Rows with no translation in this language are left unchanged, and
                        ' statuses that already match are not rewritten.
                        Dim tr As ITranslation = Store.TranslationForIDAndLang(StringId, MouseClickIetfTag)
                        If tr IsNot Nothing Then
                            Dim pts As ITranslation.enumTranslationStatus = tr.Status
                            If pts <> eTranslationStatus Then
                                Store.SetTranslationStatus(tr, eTranslationStatus)
                                ' CheckPreviousTextComment runs only when a translation leaves the
                                ' out-of-date status.
                                If pts = ITranslation.enumTranslationStatus.tsOutOfDate Then
                                    CheckPreviousTextComment(Store, StringId)
                                End If
                            End If
                        End If
                    Next
                    ' collect all links
                    For Each StringId As Integer In StringIds
                        ' Invalidation runs after all statuses in the store are set, so every row
                        ' that shares a string id is repainted with its new status.
                        InvalidateNodesForStringId(Store, StringId)
                    Next
                End If
            Next

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub

#End Region

End Class
