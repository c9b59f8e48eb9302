' Walks the text of an RC resource template line by line, counting BEGIN/END (or brace) nesting,
' to find top-level DIALOG and MENU definitions and the captioned statements inside them.
' ScanRcTemplate turns what it finds into component nodes under the project's controls root and
' records the highest dialog and control symbol values. GetTranslationsFromRcTemplate repeats the
' same walk and builds the same identifiers, but only passes each quoted string to
' StoreQuotedText2 as an imported translation. ExportRcStringsToFile collects in-range string IDs,
' writes any resource names the header lacks through clsResH using the highest values recorded by
' the scan, and then hands off to ExportRcStringsCommon.
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Reflection.Emit
Imports System.Text.RegularExpressions
Imports System.Windows
Imports MultiLanguage.TG
Imports TreeGridLib
Imports System.Windows.Forms
Imports MultiLangUtil
Imports Wintellect.PowerCollections
Partial Friend Class clsRcFile

#Region "Scan to provide extent of component"
    ''' <summary>
    ''' Builds the controls tree for one template. lastControl is the node that new entries are
    ''' attached to. It starts as the dialog or menu component node, becomes each POPUP node while
    ''' inside it, and is restored from stackContainers when that popup's END is reached.
    ''' </summary>
    Private Sub ScanRcTemplate(ComponentName As String, rt As ResourceTemplate)
        ' Splitting on vbNewLine (CR+LF) gives one entry per source line. A statement that
        ' HandleDialogControl leaves unfinished is carried into the next entry through
        ' sMultiLineContinues.
        Dim asTemp() As String = Regex.Split(rt.Template, vbNewLine)
        Dim sMultiLineContinues As String = Nothing

        Dim mcRegExs As MatchCollection

        ' inBlock is True from a top-level DIALOG header until the END that brings BlockLevel back
        ' to 0. BlockLevel counts the currently open BEGIN or { tokens.
        Dim inBlock As Boolean = False
        Dim sDialogName As String
        Dim BlockLevel As Integer = 0

        Dim inMenu As Boolean = False
        Dim sMenuName As String

        Dim itemNum As Integer
        Dim sIdentifier As String
        Dim sQuotedText As String
        ' Each entry is the popup counter of an enclosing POPUP, outermost at the bottom.
        ' stackContainers pushes and pops in step with it, holding the parent node to return to.
        Dim stackItemNums As New Stack(Of Integer)
        Dim stackContainers As New Stack(Of clsControlsNode)

        Dim lastControl As clsControlsNode = Nothing
        ' A template whose culture differs from the project's original IETF tag is treated as
        ' localized, and this flag is passed through to every NodeFromRcFile call.
        Dim valueDisplayType As Boolean = False
        If rt.ci IsNot Nothing Then
            If rt.ci.Name <> mMLProject.OriginalIetfTag Then
                valueDisplayType = True
            End If
        End If


        For Each sLine As String In asTemp
            ' Prefixes the held-back part of a multi-line statement, so the tokens are matched
            ' over the whole statement.
            If sMultiLineContinues IsNot Nothing Then
                sLine = sMultiLineContinues & vbNewLine & sLine
                sMultiLineContinues = Nothing
            End If
            'Search for the next quote
            mcRegExs = RegExTokens.Matches(sLine)
            ' Only the first token decides how the line is handled. Lines that yield no tokens are
            ' skipped.
            If mcRegExs.Count >= 1 Then
                Select Case mcRegExs(0).Value
                    Case "BEGIN", "{"
                        BlockLevel += 1

                    Case "END", "}"
                        ' An END or } with nothing open is ignored, so it cannot drive BlockLevel
                        ' below zero.
                        If BlockLevel <= 0 Then
                            'Assume these are actually part of some other construct, that we are not interested in (eg comments)
                            Continue For

                        End If
                        BlockLevel -= 1
                        If BlockLevel = 0 Then
                            inBlock = False
                            inMenu = False
                        End If


                        ' When the menu's own outer END brings BlockLevel to 0, inMenu is already
                        ' False, so nothing is popped. That matches, because the menu's BEGIN
                        ' pushed nothing. For MENU, BEGIN, POPUP, BEGIN, END: the inner END drops
                        ' BlockLevel from 2 to 1 and pops the popup's entry, restoring itemNum and
                        ' lastControl.
                        If Not inMenu Then Continue For 'Containers only present for debugging purposes so far
                        itemNum = stackItemNums.Pop
                        lastControl = stackContainers.Pop()

                    Case "CAPTION" 'This is the window title, not usually an addressable control
                        If inBlock Then
                            If mcRegExs.Count >= 2 Then
                                sQuotedText = mcRegExs(1).Value
                                ' Strips the surrounding quotes, so the token must be at least two
                                ' characters long.
                                sQuotedText = sQuotedText.Substring(1, sQuotedText.Length - 2)
                                sQuotedText = UnEscape(sQuotedText, enumProgrammingLanguage.clRCFile)
                                NodeFromRcFile(ComponentName, sDialogName, "CAPTION", "CAPTION", sQuotedText, lastControl, valueDisplayType, "A")
                            End If

                        End If

                    Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", "CHECKBOX", "CONTROL", "CTEXT", "DEFPUSHBUTTON", "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", "RADIOBUTTON", "RTEXT", "STATE3"
                        'Standard ID, "caption", x, y, w, h [,styles [, exstyle]]
                        If inBlock Then
                            ' Only when HandleDialogControl returns True are token 1 read as the
                            ' quoted caption and token 2 as the identifier. Otherwise the line
                            ' adds nothing.
                            If HandleDialogControl(mcRegExs, sLine, sMultiLineContinues) Then
                                sIdentifier = mcRegExs(2).Value
                                sQuotedText = mcRegExs(1).Value
                                sQuotedText = sQuotedText.Substring(1, sQuotedText.Length - 2)
                                sQuotedText = UnEscape(sQuotedText, enumProgrammingLanguage.clRCFile)

                                NodeFromRcFile(ComponentName, sDialogName, sIdentifier, mcRegExs(0).Value, sQuotedText, lastControl, valueDisplayType, "B")

                                ' Tracks the largest value among control identifiers that are
                                ' defined in the header symbols. Identifiers not found there are
                                ' not counted.
                                If mResourceHSymbols.ContainsKey(sIdentifier) Then
                                    Dim dlgNumTemp As Integer = mResourceHSymbols(sIdentifier)
                                    If dlgNumTemp > mHighestControlIDValue Then
                                        mHighestControlIDValue = dlgNumTemp
                                        mHighestControlIDName = sIdentifier
                                    End If
                                End If
                            End If
                        End If
                    ' These statements are recognised but produce no node.
                    Case "COMBOBOX", "EDITTEXT", "ICON", "LISTBOX", "SCROLLBAR"

                    Case "MENUITEM"
                        If inMenu AndAlso mcRegExs.Count >= 3 Then
                            sIdentifier = mcRegExs(2).Value
                            sQuotedText = mcRegExs(1).Value
                            sQuotedText = sQuotedText.Substring(1, sQuotedText.Length - 2)
                            sQuotedText = UnEscape(sQuotedText, enumProgrammingLanguage.clRCFile)
                            ' Enumerating a Stack runs from the top (innermost) down, and each
                            ' number is prepended, so the outermost comes first. With stack 1
                            ' (bottom) and 2 (top), ID_X becomes 2.ID_X and then 1.2.ID_X.
                            For Each item As Integer In stackItemNums
                                sIdentifier = item.ToString & "." & sIdentifier
                            Next
                            NodeFromRcFile(ComponentName, sMenuName, sIdentifier, "MENUITEM", sQuotedText, lastControl, valueDisplayType, "B")

                        End If
                    Case "POPUP"
                        If inMenu AndAlso mcRegExs.Count >= 2 Then
                            ' itemNum counts only popups at the current level; MENUITEM lines do
                            ' not advance it. The count is pushed and then reset for the popup's
                            ' children. The second top-level popup's first nested popup is named
                            ' Popup.2.1: the enumeration yields 1 first, then 2 is placed in front
                            ' of it.
                            itemNum += 1
                            stackItemNums.Push(itemNum)
                            ' The current parent is saved so that this popup's END restores it.
                            ' The new popup node then becomes the parent of everything inside the
                            ' popup.
                            stackContainers.Push(lastControl)
                            itemNum = 0
                            sIdentifier = ""
                            For Each item As Integer In stackItemNums
                                sIdentifier = "." & item.ToString & sIdentifier
                            Next
                            sIdentifier = "Popup" & sIdentifier
                            sQuotedText = mcRegExs(1).Value
                            sQuotedText = sQuotedText.Substring(1, sQuotedText.Length - 2)
                            sQuotedText = UnEscape(sQuotedText, enumProgrammingLanguage.clRCFile)
                            lastControl = NodeFromRcFile(ComponentName, sMenuName, sIdentifier, "POPUP", sQuotedText, lastControl, valueDisplayType, "B")
                        End If

                    Case Else
                        If mcRegExs.Count >= 2 Then
                            Select Case mcRegExs(1).Value
                                Case "DIALOG", "DIALOGEX"
                                    ' Only headers at nesting level 0 start a dialog. A DIALOG
                                    ' token seen inside an open block is ignored.
                                    If BlockLevel <> 0 Then Continue For
                                    sDialogName = mcRegExs(0).Value
                                    'Find Highest Dialog ID value
                                    If mResourceHSymbols.ContainsKey(sDialogName) Then
                                        Dim dlgNumTemp As Integer = mResourceHSymbols(sDialogName)
                                        If dlgNumTemp > mHighestResourceIDValue Then
                                            mHighestResourceIDValue = dlgNumTemp
                                            mHighestResourceIDName = sDialogName
                                        End If
                                    End If

                                    inBlock = True
                                    Dim rootnode As clsLanguageGridRow = mMLProject.RootNodeControls
                                    ' The component node is keyed by the dialog name and inserted
                                    ' in alphabetical order under the controls root. Its captions
                                    ' and controls are then attached to it through lastControl.
                                    lastControl = New clsControlsNode(enumNodeType.ntComponent, mMLProject, sDialogName, sDialogName, mFile)
                                    lastControl.Name = sDialogName
                                    lastControl.SimpleName = sDialogName
                                    lastControl.ArrayIndexOrCount = -1 'Not array element, as we still have to encounter the imageindex in the next line
                                    lastControl.ProgID = sDialogName

                                    SetComponentNodeImageControls(lastControl, "Dialog")


                                    InsertNodeAlphabetically(rootnode.Nodes, lastControl)
                                    lastControl.Collapse()


                                Case "MENU", "MENUEX"
                                    If BlockLevel <> 0 Then Continue For
                                    ' A new top-level menu resets the popup counter and the
                                    ' numbering stack. Its items are therefore numbered from 1
                                    ' again, independently of earlier menus.
                                    sMenuName = mcRegExs(0).Value
                                    Dim rootnode As clsLanguageGridRow = mMLProject.RootNodeControls

                                    lastControl = New clsControlsNode(enumNodeType.ntComponent, mMLProject, sMenuName, sMenuName, mFile)
                                    lastControl.Name = sMenuName
                                    lastControl.SimpleName = sMenuName
                                    lastControl.ArrayIndexOrCount = -1 'Not an array element, as we still have to encounter the imageindex in the next line
                                    lastControl.ProgID = sMenuName

                                    SetComponentNodeImageControls(lastControl, "Menu")


                                    InsertNodeAlphabetically(rootnode.Nodes, lastControl)
                                    lastControl.Collapse()
                                    inMenu = True
                                    itemNum = 0

                                    stackItemNums.Clear()

                            End Select
                        End If

                End Select

            End If
        Next

    End Sub

#End Region

#Region "Get translations from File"
    ''' <summary>
    ''' The property is looked up as Component.Property, for example "IDD_MAIN.CAPTION". Text for
    ''' properties the project does not know, or that have no string (an unticked text), is dropped.
    ''' An existing translation for that language is never overwritten. A token shorter than two
    ''' characters makes Substring throw.
    ''' </summary>
    Private Sub StoreQuotedText2(QuotedString As String, mci As MyCultureInfo, ComponentName As String, PropertyName As String)
        Dim sQuotedText As String = QuotedString.Substring(1, QuotedString.Length - 2) 'Strip quotes
        sQuotedText = UnEscape(sQuotedText, enumProgrammingLanguage.clRCFile)
        Dim ilp = PropertyName
        Dim Fullname = String.Empty
        Fullname = ComponentName & "." & ilp

        Dim ct As IControlProperty = mMLProject.ProjectInfo.FindProperty(ComponentName, Fullname)
        If ct IsNot Nothing AndAlso ct.StringID <> -1 Then
            If mMLProject.TranslationStore.TranslationForIDAndLang(ct.StringID, mci.IetfTag) Is Nothing Then
                mMLProject.StoreText(ct.StringID, mci, sQuotedText, ITranslation.enumTranslationStatus.tsImportedLocalization)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads translations for culture mci from a template, repeating ScanRcTemplate's state machine
    ''' without creating nodes. Each identifier is built as in the scan, so a popup or menu item
    ''' produces the same Component.Property name here as it did there.
    ''' </summary>
    Private Sub GetTranslationsFromRcTemplate(rt As ResourceTemplate, mci As MyCultureInfo)
        Dim asTemp() As String = Regex.Split(rt.Template, vbNewLine)
        Dim sMultiLineContinues As String = Nothing

        Dim mcRegExs As MatchCollection

        Dim inBlock As Boolean = False
        Dim sDialogName As String
        Dim BlockLevel As Integer = 0

        Dim inMenu As Boolean = False
        Dim sMenuName As String

        Dim itemNum As Integer
        Dim sIdentifier As String
        Dim sQuotedText As String
        Dim stackItemNums As New Stack(Of Integer)

        For Each sLine As String In asTemp
            If sMultiLineContinues IsNot Nothing Then
                sLine = sMultiLineContinues & vbNewLine & sLine
                sMultiLineContinues = Nothing
            End If
            'Search for the next quote
            mcRegExs = RegExTokens.Matches(sLine)
            If mcRegExs.Count >= 1 Then
                Select Case mcRegExs(0).Value
                    Case "BEGIN", "{"
                        BlockLevel += 1

                    Case "END", "}"
                        If BlockLevel <= 0 Then
                            'Assume these are actually part of some other construct, that we are not interested in (eg comments)
                            Continue For

                        End If
                        BlockLevel -= 1
                        If BlockLevel = 0 Then
                            inBlock = False
                            inMenu = False
                        End If


                        ' Pops back to the enclosing popup's counter, so the popups that follow
                        ' continue that level's numbering.
                        If Not inMenu Then Continue For 'Containers only present for debugging purposes so far
                        itemNum = stackItemNums.Pop()

                    Case "CAPTION" 'This is the window title, not usually an addressable control
                        If inBlock Then
                            If mcRegExs.Count >= 2 Then
                                Dim quotedString = mcRegExs(1).Value
                                ' The raw token is passed with its quotes still on, because
                                ' StoreQuotedText2 strips and unescapes it itself.
                                StoreQuotedText2(quotedString, mci, sDialogName, "CAPTION")
                            End If

                        End If

                    Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", "CHECKBOX", "CONTROL", "CTEXT", "DEFPUSHBUTTON", "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", "RADIOBUTTON", "RTEXT", "STATE3"
                        'Standard ID, "caption", x, y, w, h [,styles [, exstyle]]
                        If inBlock Then
                            ' The same HandleDialogControl call as in the scan, so multi-line
                            ' control statements are joined in the same way before tokens 1 and 2
                            ' are read.
                            If HandleDialogControl(mcRegExs, sLine, sMultiLineContinues) Then
                                Dim identifier = mcRegExs(2).Value
                                Dim quotedString = mcRegExs(1).Value
                                StoreQuotedText2(quotedString, mci, sDialogName, identifier)

                            End If
                        End If
                    Case "COMBOBOX", "EDITTEXT", "ICON", "LISTBOX", "SCROLLBAR"

                    Case "MENUITEM"
                        If inMenu AndAlso mcRegExs.Count >= 3 Then
                            sIdentifier = mcRegExs(2).Value
                            sQuotedText = mcRegExs(1).Value
                            ' The same prefixing as in ScanRcTemplate, so a nested item's name,
                            ' such as 1.2.ID_X, matches the one built there.
                            For Each item As Integer In stackItemNums
                                sIdentifier = item.ToString & "." & sIdentifier
                            Next
                            StoreQuotedText2(sQuotedText, mci, sMenuName, sIdentifier)

                        End If
                    Case "POPUP"
                        If inMenu AndAlso mcRegExs.Count >= 2 Then
                            itemNum += 1
                            stackItemNums.Push(itemNum)
                            itemNum = 0
                            Dim IDentifier = ""
                            Dim quotedString = mcRegExs(1).Value
                            ' This rebuilds the Popup.n.m name in the same way as the scan. Only
                            ' the innermost popup's own text is stored on this line.
                            For Each item As Integer In stackItemNums
                                IDentifier = "." & item.ToString & IDentifier
                            Next
                            IDentifier = "Popup" & IDentifier
                            StoreQuotedText2(quotedString, mci, sMenuName, IDentifier)
                        End If

                    Case Else
                        If mcRegExs.Count >= 2 Then
                            Select Case mcRegExs(1).Value
                                Case "DIALOG", "DIALOGEX"
                                    ' Nested DIALOG or MENU tokens are skipped here as in the
                                    ' scan, so both walks see the same set of components.
                                    If BlockLevel <> 0 Then Continue For
                                    sDialogName = mcRegExs(0).Value

                                    inBlock = True

                                Case "MENU", "MENUEX"
                                    If BlockLevel <> 0 Then Continue For
                                    sMenuName = mcRegExs(0).Value
                                    inMenu = True
                                    itemNum = 0
                                    stackItemNums.Clear()

                            End Select
                        End If

                End Select

            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Collects the string IDs to write to the RC file and registers any resource names the header
    ''' does not yet define. It then exports them through ExportRcStringsCommon. The highest-value
    ''' fields it passes to clsResH are only set by ScanRcTemplate.
    ''' </summary>
    Public Sub ExportRcStringsToFile(RegenerateForLanguages As Boolean)
        Dim lstStringIDsToExport As New List(Of Integer)
        Dim lstNodesToExport As New List(Of clsLanguageGridRow)
        Dim disabledStringIDs As New [Set](Of Integer)

        ' Control nodes are included only when the setting says all strings go in the string
        ' table. Source nodes are always included, and resource nodes are added through
        ' GetTranslatableNodes.
        If CppMfcSettings.MfcAllStringsInStringTable Then GetEnabledNodesForProject(mMLProject, tgvControlsGlobal.Nodes, lstNodesToExport)
        GetEnabledNodesForProject(mMLProject, tgvSourceGlobal.Nodes, lstNodesToExport)
        GetTranslatableNodes(mMLProject.RootNodeResources.Nodes, lstNodesToExport)

        For Each node As clsLanguageGridRow In lstNodesToExport
            Dim i = node.StringId
            ' IDs outside mMinStringID..mMaxStringID are skipped. Each ID is listed once however
            ' many nodes share it, and it is marked disabled if any one of those nodes is
            ' disabled.
            If i >= mMinStringID AndAlso i <= mMaxStringID Then
                If Not lstStringIDsToExport.Contains(i) Then
                    lstStringIDsToExport.Add(i)
                End If
                If Not node.Enabled Then disabledStringIDs.Add(i)
            End If

        Next

        ' Sorted ascending, so new header entries and the export are handled in ID order, for
        ' example 105, 110, 230.
        lstStringIDsToExport.Sort()

        Dim lstNewIDsInHFile As New List(Of Integer)

        For Each i In lstStringIDsToExport
            Dim stringId = mMLProject.TranslationStore.GetStringID(i)
            ' A resource name counts as new only if it is non-empty and is not already a known
            ' header symbol.
            If String.IsNullOrEmpty(stringId.ResourceName) = False AndAlso Not mResourceHSymbols.ContainsKey(stringId.ResourceName) Then
                lstNewIDsInHFile.Add(i)

            End If

        Next

        If lstNewIDsInHFile.Count > 0 Then
            'Add the new stringids to the h file
            Using rh As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, mHighestControlIDName, mHighestControlIDValue)

                For Each i In lstNewIDsInHFile
                    Dim stringId = mMLProject.TranslationStore.GetStringID(i)

                    If Not String.IsNullOrEmpty(stringId.ResourceName) Then
                        rh.NewStringID(stringId.ResourceName, i)
                        ' The new symbol is also added to the in-memory table, so a later export
                        ' in the same session does not list it as new again.
                        mResourceHSymbols.Add(stringId.ResourceName, i)

                    End If
                Next

                ' The header changes are written once, after all new IDs have been added.
                rh.Save()

            End Using
        End If

        lstNewIDsInHFile = Nothing 'clear this object with a big reference array
        ' Exports the sorted IDs, together with the set of disabled ones, to this object's own RC
        ' file path. RegenerateForLanguages is passed through unchanged.
        ExportRcStringsCommon(mFullPath, Nothing, lstStringIDsToExport, disabledStringIDs, RegenerateForLanguages)


    End Sub

End Class
