' Hosts a modal dialog for browsing and editing the global translation database held in gdb. A
' language list with checkboxes decides which languages get a column in dgvGlobal, and dgvGlobal
' shows one row per string ID. On the first activation after ShowGlobalDatabase, InitStructures
' builds the columns and the mLangRows binding list through AddColumn, and InitGrid binds the
' language list and fills the search combo. Checking a language later calls AddColumn and
' unchecking it calls RemoveColumn, so columns and row texts stay in step; edited cells are
' written back to gdb while they validate. A search panel walks mLangRows with wraparound and
' keeps recent search strings in the registry, header clicks sort the rows using this form as the
' IComparer, and right-click menu handlers depend on the MouseDown handlers having recorded the
' clicked item first.
Imports Microsoft.Win32
Imports System.ComponentModel

''' <summary>
''' The form is its own comparer, so SortingList.Sort(Me) in the header click handler sorts by the
''' mSortIetfTag and mSortAscending fields through Compare.
''' </summary>
Friend Class frmGlobalTranslations
    Implements IComparer(Of clsGdbRow)

  ''' <summary>
  ''' Item type stored in cboLanguages: ToString returns Name so the combo displays the language
  ''' name, while SearchGrid reads IetfLanguageTag from the selected item; an empty tag marks the
  ''' "All Languages" entry.
  ''' </summary>
  Private Structure GlobalLangInfo
    Public Name As String         ' the display name
    Public IetfLanguageTag As String ' the ietfLanguageTag language code
    Public Overrides Function ToString() As String
      Return Name
    End Function
  End Structure

  '=== Images for the images collection
  Private Enum enumUpDownImages
    ''' <summary>
    ''' Values are indexes into the ilUpDown image list; dgvGlobal_CellPainting draws imageUp for an
    ''' ascending sort and imageDown for a descending one.
    ''' </summary>
    imageUp = 0
    imageDown = 1
  End Enum

  '=== Images for the wide "button" images
  Private Enum enumWideImages
    ''' <summary>
    ''' Indexes into the image list behind the search checkboxes; each CheckedChanged handler picks
    ''' one image of its pair from the Checked state.
    ''' </summary>
    wiCaseSensitive = 0
    wiCaseInsensitive = 1
    wiWholeText = 2
    wiPartText = 3
  End Enum

  ''' <summary>
  ''' Subkey under HKEY_CURRENT_USER where LoadStrings and StoreStrings keep up to 50 recent search
  ''' strings, built fresh from AddInSettings.RegKeySettings on each read.
  ''' </summary>
  Private ReadOnly Property GdbSearchRegKey() As String
    Get
      Return AddInSettings.RegKeySettings & "\RecentGdbSearch"
    End Get
  End Property

  '=== Used for right-clicking
  Private mActivated As Boolean = False
  ''' <summary>
  ''' These fields are reset on every dgvGlobal_MouseDown and tell the context menu handlers which
  ''' row, column and cell were clicked; an index of -1 means the hit test found no row or no column
  ''' there.
  ''' </summary>
  Private mMouseClickRowIndex As Integer = -1
  Private mMouseClickColumnIndex As Integer = -1
  Private mMouseClickRow As DataGridViewRow = Nothing
  Private mMouseClickColumn As clsDgvGdbTextColumn = Nothing
  Private mMouseClickCell As DataGridViewCell = Nothing

  ''' <summary>
  ''' Set by dgvLanguages_MouseDown to the language row under the pointer, or Nothing when the click
  ''' missed a row; read by the cmi_LL_ menu handlers.
  ''' </summary>
  Private mMouseClickLanguageRow As IGdbLanguagesRow = Nothing

  ''' <summary>
  ''' Captions are localized at once through ml_UpdateControls, and the LanguageChanged handler
  ''' added here is removed again in the Disposed handler, so a later UI language change relabels
  ''' this form while it exists.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    '=== Initialize controls
    ml_UpdateControls()

    '=== Set the help file to show
    HelpProvider1.HelpNamespace = AddInSettings.HelpFileName ' OK!

    '=== Register this form for language changes
    AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
  End Sub

  '=== Show the Global Translations DB
  Public Sub ShowGlobalDatabase()

    ' Without a database connection the dialog is never shown; the user is only offered the setup
    ' page.
    If gdb Is Nothing Then
      Dim sMsg As String
      sMsg = MLString.ml_string(929, "Connection to global database not available.")
      sMsg += vbNewLine
      sMsg += MLString.ml_string(930, "You can configure the database connection in the Multi-Language Setup Dialog.")
      sMsg += vbNewLine
      sMsg += MLString.ml_string(931, "Do you want to open the setup dialog now?")

      If (clsMessage.ShowMessage(sMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes) Then
        ' A Yes answer opens the TranslationMemoryOptions page, where the connection can be
        ' configured.
        MLPackage.ShowOptionPage(GetType(TranslationMemoryOptions))
      End If
    Else
      '=== Initialize "searchable string"
      SearchStringsLoaded = False
      ' With the last stored search reset, the first search of this session always differs from
      ' it, so SearchGrid writes it to the registry.
      CurrentSearchString = ""
      panelSearch.Visible = False

      '=== Initialize the "make columns look nice" button
      '=== because the columns were initialized to FILL mode
      tbbColumnSizeMode.Pushed = False
      ' Fill mode is set to match the toolbar button shown as not pushed, since the button state
      ' and the grid mode must agree for the toggle in tbMain_ButtonClick to make sense.
      dgvGlobal.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

      '=== Initialize the "show escape sequences" button.
      If AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences Then
        ' The button mirrors the stored display setting, which both painting and CellValidating
        ' read.
        tbbEscapeSequences.Pushed = True
      Else
        tbbEscapeSequences.Pushed = False
      End If

      ' Clearing the flag makes the next Activated or Shown event rebuild columns and rows from
      ' gdb, so each call of this method starts with freshly loaded data.
      mActivated = False
      ' Shown modally with the tool window as owner; the call returns only after the dialog
      ' closes.
      ShowDialog(modGlobal.controlToolWindow)
    End If
  End Sub

  ''' <summary>
  ''' Dispatches toolbar clicks by comparing e.Button by reference with each button; any exception
  ''' from an action is shown through frmError instead of leaving the handler.
  ''' </summary>
  Private Sub tbMain_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tbMain.ButtonClick
    Try
      Dim LanguageAdded As Boolean
      If e.Button Is tbbPlus Then
        AddLanguage()

      ElseIf e.Button Is tbbAlternative Then
        Alternatives()

      ElseIf e.Button Is tbbInsert Then
        AddString()

      ElseIf e.Button Is tbbRemove Then
        RemoveString()

      ElseIf e.Button Is tbbExcel Then
        Using frmEx As New frmGlobalExcel
          ' On OK only InitGrid runs, which rebinds the language list and the search combo; the
          ' dgvGlobal columns and mLangRows are left as they were.
          If (frmEx.ShowExcelDialog(IsLicensed, oOutputPane, LanguageAdded) = DialogResult.OK) Then
            InitGrid()
          End If
        End Using

      ElseIf e.Button Is tbbColumnSizeMode Then
        ' Pushed already holds the state after the click: pushed turns auto-sizing off so user-set
        ' widths stay, popped out returns to Fill.
        If (tbbColumnSizeMode.Pushed) Then
          '=== Pushed
          dgvGlobal.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Else
          '=== Popped out
          dgvGlobal.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End If

      ElseIf e.Button Is tbbEscapeSequences Then
        ' The setting is shared add-in state; after it changes the grid is refreshed so cells
        ' repaint in the new mode, and CellValidating uses the same setting to decide whether
        ' typed text is unescaped.
        If (tbbEscapeSequences.Pushed) Then
          '=== Pushed
          AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences
        Else
          '=== Popped out
          AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.FormattedText
        End If
        dgvGlobal.Refresh()

      ElseIf e.Button Is tbbSearch Then
        panelSearch.Visible = True

        ' Recent strings are read from the registry only once per ShowGlobalDatabase, because that
        ' method clears SearchStringsLoaded and LoadStrings sets it.
        If Not SearchStringsLoaded Then
          LoadStrings()
        End If

      ElseIf e.Button Is tbbWordIndex Then
        Using frmWI As New frmMakeWordIndex
          frmWI.ShowDialog(Me)
        End Using

      ElseIf e.Button Is tbbHelp Then
        ' Help opens at the keyword assigned to this form in HelpProvider1.
        Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
      ElseIf e.Button Is tbbExitDialog Then
        Me.Close()
      End If

    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

#Region "Add Language"
  ''' <summary>
  ''' Asks for a culture with frmGlobalAddLanguage; on OK the culture is added to gdb, the new
  ''' language row is marked selected and gets its column at once, then the language list and the
  ''' search combo are rebound.
  ''' </summary>
  Private Sub AddLanguage()
    Dim Retval As DialogResult
    Dim ci As System.Globalization.CultureInfo = Nothing

    Using frmAL As New frmGlobalAddLanguage
      Retval = frmAL.AddLanguage(ci)
    End Using

    If Retval = DialogResult.OK Then
      Dim NewRow As IGdbLanguagesRow
      NewRow = gdb.AddCultureInfoToGlobalDb(ci)

      '=== Add the new language to the gdb
      NewRow.Selected = True
      ' Because Selected was set first, the rebound language list shows the new language checked,
      ' matching the column AddColumn creates here with any texts gdb already has for it.
      AddColumn(NewRow)      '==== Add the front end display

      '=== Refresh the Grid
      bsLanguagesRow.DataSource = Nothing : bsLanguagesRow.DataSource = gdb.Languages.Rows

      '=== Add the language to the combobox!
      InitCboLanguages()
    End If
  End Sub
#End Region

#Region "Add String"
  ''' <summary>
  ''' Appends a row with StringID -1, meaning no database string exists yet; CellValidating assigns
  ''' the real ID when the first text is saved. The current cell moves to the first column of the
  ''' new row so the user can type into it.
  ''' </summary>
  Private Sub AddString()
    Dim NewLangRow As New clsGdbRow(-1)
    mLangRows.Add(NewLangRow)
    dgvGlobal.Refresh()

    ' The grid is bound to mLangRows, so the new item is the last grid row: with 10 rows before
    ' the add, Count becomes 11 and the new row has index 10.
    Dim rowIndex As Integer = mLangRows.Count - 1
    Dim r As DataGridViewRow = dgvGlobal.Rows(rowIndex)
    dgvGlobal.CurrentCell = r.Cells(0)
  End Sub
#End Region

#Region "Remove String"
  ''' <summary>
  ''' Removes the row holding the current cell; a row still at StringID -1 was never saved, so it
  ''' leaves the list without a database call, otherwise it leaves the list only when
  ''' gdb.RemoveString returns OK.
  ''' </summary>
  Private Sub RemoveString()
    Dim r As DataGridViewRow = dgvGlobal.CurrentRow
    If r IsNot Nothing Then
      Dim row As clsGdbRow = TryCast(r.DataBoundItem, clsGdbRow)
      If row IsNot Nothing Then
        Dim stringID As Integer = row.StringID
        Dim res As DialogResult = DialogResult.OK
        If Not stringID = -1 Then
          res = gdb.RemoveString(stringID)
        End If
        If res = DialogResult.OK Then
          mLangRows.Remove(row)
        End If
      End If
    End If
  End Sub
#End Region

#Region "Alternative Translations"
  ''' <summary>
  ''' Opens the alternative translations dialog for the current row's string and, on OK, rebuilds
  ''' that row's texts from whatever gdb now holds for the string ID.
  ''' </summary>
  Private Sub Alternatives()

    Dim r As DataGridViewRow = dgvGlobal.CurrentRow
    If r IsNot Nothing Then
      Dim glr As clsGdbRow = TryCast(r.DataBoundItem, clsGdbRow)
      If glr IsNot Nothing Then

        ' CancelEdit drops any unfinished typing before EndEdit leaves edit mode, so a half-typed
        ' value is not validated and saved while the row is being reloaded.
        dgvGlobal.CancelEdit()
        dgvGlobal.EndEdit()

        Using frm As New frmGlobalAlternatives
          Dim dre As DialogResult = frm.ShowAlternativeTranslations(glr.StringID)
          If dre = DialogResult.OK Then

            '=== Clear all translations in the grid row
            glr.RemoveAllTexts()

            '=== Add the new translations to the row object
            gdb.GeneralTexts_FillByStringID(glr.StringID)
            ' GeneralTexts now holds every text of this string ID; each is mapped from its
            ' LanguageID to a language tag, so texts of languages without a column are also stored
            ' in the row object.
            For Each grText As IGdbGeneralTextsRow In gdb.GeneralTexts
              Dim Text As String = grText.TextWithAccelerator
              Dim langRow As IGdbLanguagesRow = gdb.Languages.FindByLanguageID(grText.LanguageID)
              glr.AddTranslation(langRow.IetfLanguageTag, Text, grText.PreferredTranslation, grText.TextID)
            Next

            '=== Invalidate the row
            dgvGlobal.InvalidateRow(r.Index)
          End If
        End Using
      End If
    End If
  End Sub
#End Region

  '==== INITGRID
  Private Sub InitGrid()
    ' The wait cursor is set and the form repainted before the binding work so the cursor change
    ' is visible; Finally restores the default cursor even when binding throws.
    Try
      Me.Cursor = Cursors.WaitCursor : tbMain.Cursor = Cursors.WaitCursor
      Me.Refresh()

      '=== Initialize the language list grid
      bsLanguagesRow.DataSource = gdb.Languages.Rows

      '=== Add the language to the combobox!
      InitCboLanguages()

    Finally
      Me.Cursor = Cursors.Default : tbMain.Cursor = Cursors.Default
    End Try
  End Sub

  '=== FRMGLOBALTRANSLATIONS_CLOSING
  Private Sub frmGlobaltranslations_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
  End Sub

  ''' <summary>
  ''' Re-applies localized captions, tooltips and menu texts through ml_string, each with an English
  ''' default; called from the constructor and on every LanguageChanged event.
  ''' </summary>
  Protected Overridable Sub ml_UpdateControls()
    Me.Text = MLString.ml_string(554, "Global Translations")

    ToolTip1.SetToolTip(btHideSearch, MLString.ml_string(794, "Close the search toolbar"))
    ToolTip1.SetToolTip(cboLanguages, MLString.ml_string(790, "Select the language to search"))
    ToolTip1.SetToolTip(cboSearch, MLString.ml_string(792, "Enter the text you want to find"))
    ToolTip1.SetToolTip(chkCaseSensitive, MLString.ml_string(183, "Case Sensitive"))
    ToolTip1.SetToolTip(chkWholeText, MLString.ml_string(788, "Match complete text"))

    cmi_LL_AddLanguage.Text = MLString.ml_string(42, "Add Language")
    cmi_LL_ChangeFontForLanguage.Text = MLString.ml_string(1176, "Change font for language")
    cmi_LL_RemoveLanguage.Text = MLString.ml_string(154, "Remove Language")
    cmiAddLanguage.Text = MLString.ml_string(42, "Add Language")
    cmiAddString.Text = MLString.ml_string(1180, "Add string")
    cmiChangeFontForLanguage.Text = MLString.ml_string(1176, "Change font for language")
    cmiRemoveLanguage.Text = MLString.ml_string(154, "Remove Language")
    cmiRemoveString.Text = MLString.ml_string(1181, "Remove string")
    cmiViewAlternativeTranslations.Text = MLString.ml_string(1179, "View alternative translations")
    LanguageNameDataGridViewTextBoxColumn.HeaderText = MLString.ml_string(396, "Language")

    lblFind.Text = MLString.ml_string(793, "Find:")
    lblLanguage.Text = MLString.ml_string(791, "in:")
    tbbAlternative.ToolTipText = MLString.ml_string(555, "View alternative translations for the selected text")
    tbbEscapeSequences.ToolTipText = MLString.ml_string(3870, "Toggle option to view escape sequences or formatted text in the grid.")
    tbbExcel.ToolTipText = MLString.ml_string(558, "Import/Export translations from/to Excel")
    tbbExitDialog.ToolTipText = MLString.ml_string(559, "Close this dialog")
    tbbHelp.ToolTipText = MLString.ml_string(44, "Help")
    tbbInsert.ToolTipText = MLString.ml_string(556, "Insert a new text")
    tbbPlus.ToolTipText = MLString.ml_string(42, "Add Language")
    tbbRemove.ToolTipText = MLString.ml_string(557, "Remove the selected text")
    tbbSearch.ToolTipText = MLString.ml_string(169, "Search")
  End Sub

  Private Sub btHideSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHideSearch.Click
    ' Only hides the panel; the loaded recent strings stay in cboSearch for the next time it
    ' opens.
    panelSearch.Visible = False
  End Sub

#Region "Search Box"

  ''' <summary>
  ''' SearchStringsLoaded tells whether cboSearch was filled from the registry; CurrentSearchString
  ''' holds the last search text stored, so repeated searches for the same text skip StoreStrings.
  ''' </summary>
  Private SearchStringsLoaded As Boolean = False
  Private CurrentSearchString As String

  ''' <summary>
  ''' Activated and Shown both land here, and the mActivated guard lets only the first of them build
  ''' the data; returning to the dialog later does not reload. InitStructures runs first so columns
  ''' and rows exist before InitGrid binds the language list.
  ''' </summary>
  Private Sub frmGlobaltranslations_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
    Try
      If Not mActivated Then
        mActivated = True
        InitStructures()
        InitGrid()
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  '=== CHKCASESENSITIVE_CHECKEDCHANGED
  Private Sub chkCaseSensitive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCaseSensitive.CheckedChanged
    Try
      ' The image follows the state, showing case-sensitive or case-insensitive matching.
      chkCaseSensitive.ImageIndex = If(chkCaseSensitive.Checked, enumWideImages.wiCaseSensitive, enumWideImages.wiCaseInsensitive)
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  '=== CHKWHOLETEXT_CHECKEDCHANGED
  Private Sub chkWholeText_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWholeText.CheckedChanged
    Try
      ' The image follows the state, showing whole-text or part-text matching.
      chkWholeText.ImageIndex = If(chkWholeText.Checked, enumWideImages.wiWholeText, enumWideImages.wiPartText)
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  '=== Load the most recently searched for strings
  Private Sub LoadStrings()
    ' CreateSubKey opens the key or creates it. Values Search000 to Search049 are read in order
    ' and reading stops at the first missing name, so a gap ends the list; index 0 is the most
    ' recent because StoreStrings writes the newest string first.
    Dim keySearchStrings As RegistryKey = Registry.CurrentUser.CreateSubKey(GdbSearchRegKey)
    Dim i As Integer
    For i = 0 To 49
      Dim obj As Object = keySearchStrings.GetValue(KeyString(i))
      If obj Is Nothing Then
        Exit For
      End If

      cboSearch.Items.Add(obj.ToString)
    Next
    keySearchStrings.Close()

    '=== Try to select the most recently viewed entry!
    If cboSearch.Items.Count > 0 Then
      ' The most recent string is put into the edit box, ready for Find Next.
      cboSearch.Text = cboSearch.Items.Item(0).ToString
    End If

    SearchStringsLoaded = True
  End Sub

  '=== Store interesting strings
  Private Sub StoreStrings(ByVal NewString As String)
    ' Rewrites the whole registry list with NewString first and then the older combo entries,
    ' dropping empties and copies of NewString. Example: combo "b","a","c" and NewString "a" give
    ' Search000="a", Search001="b", Search002="c", and the combo becomes "a","b","c".
    Dim keySearchStrings As RegistryKey = Registry.CurrentUser.CreateSubKey(GdbSearchRegKey)
    Dim ThisString As String

    '=== Delete all entries
    Dim valNames As String() = keySearchStrings.GetValueNames
    ' Every old value is deleted first, so names left over from a longer earlier list cannot
    ' survive past the new entries.
    For Each value As String In valNames
      keySearchStrings.DeleteValue(value)
    Next

    '=== Is the current string elsewhere in the list?
    Dim kIndex As Integer = 0
    Dim i As Integer
    ' The loop runs backwards so RemoveAt does not shift items that have not been checked yet.
    For i = cboSearch.Items.Count - 1 To 0 Step -1
      ThisString = cboSearch.Items.Item(i).ToString
      If ThisString = "" OrElse ThisString = NewString Then
        cboSearch.Items.RemoveAt(i)
      End If
    Next

    '=== Add the current string
    keySearchStrings.SetValue(KeyString(kIndex), NewString)
    kIndex += 1

    '=== Add the saved strings
    For i = 0 To cboSearch.Items.Count - 1
      ThisString = cboSearch.Items.Item(i).ToString
      If ThisString <> "" Then
        keySearchStrings.SetValue(KeyString(kIndex), ThisString)
        kIndex += 1
        ' kIndex is already 1 after NewString, so at most 49 older strings are written: 50 values,
        ' Search000 to Search049, the range LoadStrings reads.
        If kIndex >= 50 Then
          Exit For
        End If
      End If
    Next
    keySearchStrings.Close()

    ' The combo gets NewString at the top, and its item count is not capped here; only the
    ' registry list is limited to 50.
    cboSearch.Items.Insert(0, NewString)
    cboSearch.Text = cboSearch.Items.Item(0).ToString
  End Sub

  '=== Return the key string
  Private Function KeyString(ByVal Index As Integer) As String
    ' Zero-pads to three digits: 7 gives "Search007" and 42 gives "Search042".
    Return "Search" & Format(Index, "000")
  End Function

  '=== Search the grid
  Private Sub SearchGrid(ByVal Forwards As Boolean)
    ' Searches mLangRows from the current row in the given direction, wraps around once, and moves
    ' the current cell to the first match; an empty search text does nothing at all.
    Dim SearchString As String = cboSearch.Text
    ' Binary compares case-sensitively and Text ignores case; the same method governs both the
    ' matching and the check below for a new search string.
    Dim CompareMethod As Microsoft.VisualBasic.CompareMethod = If(chkCaseSensitive.Checked, Microsoft.VisualBasic.CompareMethod.Binary, Microsoft.VisualBasic.CompareMethod.Text)
    ' The "All Languages" entry has an empty tag, which makes SearchAtIndex check every column of
    ' a row.
    Dim SearchIetfTag As String = DirectCast(cboLanguages.SelectedItem, GlobalLangInfo).IetfLanguageTag
    Dim MatchAll As Boolean = chkWholeText.Checked
    Dim BreakOut As Boolean = False

    Dim FoundIetfTag As String = Nothing
    If Not String.IsNullOrEmpty(SearchString) Then
      ' The string is stored only when it differs from the last stored one under the chosen case
      ' rule, so pressing Find Next repeatedly does not rewrite the registry each time.
      If StrComp(SearchString, CurrentSearchString, CompareMethod) <> 0 Then
        CurrentSearchString = SearchString
        StoreStrings(CurrentSearchString)
      End If

      Dim rowIndex As Integer
      If Forwards Then
        '=== Start at the next index to this one!
        For rowIndex = dgvGlobal.CurrentRow.Index + 1 To mLangRows.Count - 1
          BreakOut = SearchAtIndex(rowIndex, CurrentSearchString, CompareMethod, MatchAll, SearchIetfTag, FoundIetfTag)
          If BreakOut Then
            Exit For
          End If
        Next

        '=== Wrap
        If Not BreakOut Then
          For rowIndex = 0 To dgvGlobal.CurrentRow.Index
            BreakOut = SearchAtIndex(rowIndex, CurrentSearchString, CompareMethod, MatchAll, SearchIetfTag, FoundIetfTag)
            If BreakOut Then
              Exit For
            End If
          Next
        End If

      Else
        '=== Start at the previous index to this one!
        For rowIndex = dgvGlobal.CurrentRow.Index - 1 To 0 Step -1
          BreakOut = SearchAtIndex(rowIndex, CurrentSearchString, CompareMethod, MatchAll, SearchIetfTag, FoundIetfTag)
          If BreakOut Then
            Exit For
          End If
        Next

        '=== Wrap
        If Not BreakOut Then
          For rowIndex = mLangRows.Count - 1 To dgvGlobal.CurrentRow.Index Step -1
            BreakOut = SearchAtIndex(rowIndex, CurrentSearchString, CompareMethod, MatchAll, SearchIetfTag, FoundIetfTag)
            If BreakOut Then
              Exit For
            End If
          Next
        End If

      End If

      ' rowIndex still holds the matching row because Exit For leaves the loop variable unchanged;
      ' the column whose tag equals FoundIetfTag becomes the current cell, which moves the
      ' selection to the hit.
      If BreakOut Then
        '=== Find the column to set
        For Each DgvColumn As clsDgvGdbTextColumn In dgvGlobal.Columns
          If DgvColumn.LanguageIetfTag = FoundIetfTag Then
            dgvGlobal.CurrentCell = dgvGlobal.Rows(rowIndex).Cells(DgvColumn.Index)
          End If
        Next
      Else
        ' Shown after both passes, including the wrap, found nothing.
        clsMessage.ShowMessage(MLString.ml_string(847, "Not found"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      End If

    End If

  End Sub

  ''' <summary>
  ''' Tests one row: with an empty tag it walks the columns in grid order and stops at the first
  ''' match, otherwise it tests only that language's text. Cells with no text are skipped. MatchAll
  ''' needs StrComp equality, and otherwise InStr finds a substring: "save" in "Save As" with Text
  ''' compare gives InStr = 1, a match, but with MatchAll set the strings differ. FoundIetfTag is
  ''' written only on a match.
  ''' </summary>
  Private Function SearchAtIndex(ByVal Index As Integer, ByVal SearchString As String, ByVal CompareMethod As Microsoft.VisualBasic.CompareMethod, ByVal MatchAll As Boolean, ByVal SearchIetfTag As String, ByRef FoundIetfTag As String) As Boolean
    Dim Result As Boolean = False
    Dim LangRow As clsGdbRow = mLangRows(Index)
    If SearchIetfTag Is Nothing OrElse SearchIetfTag.Length = 0 Then
      For Each DgvColumn As clsDgvGdbTextColumn In dgvGlobal.Columns
        Dim CellValue As String = LangRow(DgvColumn.LanguageIetfTag)
        If CellValue IsNot Nothing Then
          '=== Do our thing!
          If MatchAll Then
            If StrComp(SearchString, CellValue, CompareMethod) = 0 Then
              '=== Match
              Result = True
              FoundIetfTag = DgvColumn.LanguageIetfTag
              Exit For
            End If
          Else
            If InStr(1, CellValue, SearchString, CompareMethod) > 0 Then
              '=== Match
              Result = True
              FoundIetfTag = DgvColumn.LanguageIetfTag
              Exit For
            End If
          End If
        End If
      Next
    Else
      Dim CellValue As String = LangRow(SearchIetfTag)
      If CellValue IsNot Nothing Then
        '=== Do our thing!
        If MatchAll Then
          If StrComp(SearchString, CellValue, CompareMethod) = 0 Then
            '=== Match
            Result = True
            FoundIetfTag = SearchIetfTag
          End If
        Else
          If InStr(1, CellValue, SearchString, CompareMethod) > 0 Then
            '=== Match
            Result = True
            FoundIetfTag = SearchIetfTag
          End If
        End If
      End If
    End If

    Return Result
  End Function

  Private Sub btFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btFindNext.Click
    Try
      SearchGrid(True)
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub btFindPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btFindPrev.Click
    Try
      SearchGrid(False)
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  '=== CBOSEARCH_KEYDOWN
  Private Sub cboSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboSearch.KeyDown
    Try
      If e.KeyCode = System.Windows.Forms.Keys.Enter Then
        SearchGrid(True)
        e.Handled = True
      End If

    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

#End Region

#Region "Languages DataGridView"
  '=== DGVLANGUAGES_CELLVALUECHANGED
  Private Sub dgvLanguages_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLanguages.CellValueChanged
    Try
      ' Column 0 holds the checkbox bound to the language row's Selected flag; RowIndex must be 0
      ' or more to exclude the header. The choice is saved to gdb first, then exactly one column
      ' is added or removed for that row.
      If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then

        '=== Save the current state of the checkbox (for the current row)
        gdb.Languages.SaveSelected()

        '=== Add or remove one column based on the checked state
        Dim glr As IGdbLanguagesRow = DirectCast(dgvLanguages.Rows(e.RowIndex).DataBoundItem, IGdbLanguagesRow)
        If glr.Selected Then
          '=== It's now selected
          AddColumn(glr)
        Else
          '=== It's now deselected
          RemoveColumn(glr)
        End If

        dgvGlobal.Refresh()
      End If

    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub
#End Region

#Region "Global Translations"
  ''' <summary>
  ''' One clsGdbRow per string ID, holding the texts of the checked languages; it is the DataSource
  ''' of dgvGlobal and gets replaced by a new list on every sort, so code must always reach it
  ''' through this field.
  ''' </summary>
  Private mLangRows As BindingList(Of clsGdbRow)

  '=== Initialize all objects needed to display data in the DataGridView
  Private Sub InitStructures()

    '=== Create the column collection from existing languages in the gdb
    dgvGlobal.Columns.Clear()
    ' Columns and the row list are rebuilt from scratch, one column per selected language.
    ' AutoGenerateColumns is turned off before binding so no columns appear for clsGdbRow
    ' properties; the handlers here DirectCast every column to clsDgvGdbTextColumn.
    mLangRows = New BindingList(Of clsGdbRow)

    Dim gdbLang As IGdbLanguagesRow
    For Each gdbLang In gdb.Languages
      If gdbLang.Selected Then
        AddColumn(gdbLang)
      End If
    Next

    '=== Define the datasource of the datagridview
    dgvGlobal.AutoGenerateColumns = False
    dgvGlobal.DataSource = mLangRows
    dgvGlobal.Refresh()
  End Sub

  '=== Add a single column for translations
  Private Sub AddColumn(ByVal Row As IGdbLanguagesRow)

    '=== Add the column to the DataGridView
    Dim column As New clsDgvGdbTextColumn(Row)
    ' Loads all texts of one language and merges them into mLangRows by StringID, scanning the
    ' list for an existing row and creating one when none matches, so rows appear in the order
    ' their string IDs are first met.
    dgvGlobal.Columns.Add(column)

    '=== Read all strings, that exist for this language
    '=== NOTE THIS IS CONSUMING A LARGE AMOUNT OF TIME.
    '===      OPTIMIZATION OF THIS CAN BE ACHIEVED BY READING
    '===      ROWS FOR ALL LANGUAGES AND THEN SORTING.
    gdb.GeneralTexts_FillByLanguageID(Row.LanguageID)
    For Each tRow As IGdbGeneralTextsRow In gdb.GeneralTexts

      '=== Append value into DgvClsLanguagesRow object
      '=== First find the row with the given column
      Dim mRow As clsGdbRow = Nothing
      Dim stringId As Integer = tRow.StringID
      For Each clsRow As clsGdbRow In mLangRows
        If clsRow.StringID = stringId Then
          mRow = clsRow
          Exit For
        End If
      Next
      '=== The row did not yet exist
      If mRow Is Nothing Then
        mRow = New clsGdbRow(stringId)
        mLangRows.Add(mRow)
      End If
      Dim Text As String = tRow.TextWithAccelerator
      mRow.AddTranslation(Row.IetfLanguageTag, Text, tRow.PreferredTranslation, tRow.TextID)

    Next

    '=== Update the general texts
    gdb.GeneralTexts_Update()
    ' The new column is repainted so the merged texts show without a full refresh.
    dgvGlobal.InvalidateColumn(column.Index)
  End Sub

  ''' <summary>
  ''' While the grid is detached, removals from mLangRows are not reflected row by row. The
  ''' language's texts leave every row, and a row is dropped only when AllTextsEmpty is true, so
  ''' rows that still have text in another column remain. Only the first column with a matching tag
  ''' is removed.
  ''' </summary>
  Private Sub RemoveColumn(ByVal Row As IGdbLanguagesRow)

    '=== Detach the DataSource from the datagridview
    dgvGlobal.DataSource = Nothing

    '=== First remove the texts from all rows, and rows that became empty
    Dim i As Integer
    For i = mLangRows.Count - 1 To 0 Step -1
      Dim clsRow As clsGdbRow = mLangRows.Item(i)
      clsRow.RemoveIetfTag(Row.IetfLanguageTag)
      If clsRow.AllTextsEmpty Then
        mLangRows.RemoveAt(i)
      End If
    Next

    '=== Then remove the column
    With dgvGlobal.Columns()
      For i = .Count - 1 To 0 Step -1
        If DirectCast(.Item(i), clsDgvGdbTextColumn).LanguageIetfTag = Row.IetfLanguageTag Then
          .RemoveAt(i)
          Exit For
        End If
      Next
    End With

    '=== Reattach the DataSource to the DataGridView and refresh
    dgvGlobal.DataSource = mLangRows
    dgvGlobal.Refresh()
  End Sub

  '=== PAINTING
  Private Sub dgvGlobal_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvGlobal.CellPainting
    ' Only header cells (RowIndex -1) of the current sort column are custom painted: default parts
    ' first, then the arrow 16 px in from the right edge and 6 px above the vertical center.
    ' Example: a header at X=100, Y=0, width 120, height 24 gets the image at (204, 6). Handled
    ' stops the default painting from drawing over it.
    If e.RowIndex = -1 AndAlso DirectCast(dgvGlobal.Columns(e.ColumnIndex), clsDgvGdbTextColumn).LanguageIetfTag = mSortIetfTag Then
      e.Paint(e.ClipBounds, DataGridViewPaintParts.All)

      Dim imageUpDown As enumUpDownImages = If(mSortAscending, enumUpDownImages.imageUp, enumUpDownImages.imageDown)
      Dim gr As Graphics = e.Graphics
      gr.DrawImageUnscaled(ilUpDown.Images(imageUpDown), e.CellBounds.X + e.CellBounds.Width - 16, e.CellBounds.Y + e.CellBounds.Height \ 2 - 6)

      e.Handled = True
    End If
  End Sub

  '=== VALIDATING
  Private Sub dgvGlobal_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvGlobal.CellValidating
    ' Commits an edited cell to gdb before the grid accepts it. When escape-sequence display is
    ' on, the text is unescaped with C# rules first, so what gets compared and saved is the
    ' unescaped form.
    Try
      If e.FormattedValue IsNot Nothing Then
        Dim clsRow As clsGdbRow = TryCast(dgvGlobal.Rows(e.RowIndex).DataBoundItem, clsGdbRow)
        Dim clsColumn As clsDgvGdbTextColumn = TryCast(dgvGlobal.Columns(e.ColumnIndex), clsDgvGdbTextColumn)
        If clsRow IsNot Nothing AndAlso clsColumn IsNot Nothing Then
          Dim Text As String = e.FormattedValue.ToString
          If HasContent(Text) AndAlso AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences Then
            Text = modEscape.UnEscape(Text, enumProgrammingLanguage.clCSharp, False)
          End If

          Dim clsCell As clsGdbCell = clsRow.Cell(clsColumn.LanguageIetfTag)
          Dim txtID As Integer = -1
          Dim stringID As Integer = clsRow.StringID

          ' A cell with no translation object and text with content is a new text; stringID and
          ' txtID go to SaveString, then txtID tags the added translation and stringID becomes the
          ' row's ID below when it was -1. An existing cell is saved under its preferred text ID
          ' only when its text changed, which includes clearing it to an empty string.
          If clsCell Is Nothing AndAlso HasContent(Text) Then
            '=== This is a new entry
            gdb.SaveString(stringID, txtID, clsColumn.Row, Text)
            clsRow.AddTranslation(clsColumn.LanguageIetfTag, Text, True, txtID)
          ElseIf clsCell IsNot Nothing AndAlso clsCell.Translation <> Text Then
            txtID = clsCell.PreferredTextId
            gdb.SaveString(stringID, txtID, clsColumn.Row, Text)
            clsCell.Translation = Text
          End If

          If clsRow.StringID = -1 Then
            clsRow.StringID = stringID
          End If
        End If
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

#Region "Sorting Columns"
  ''' <summary>
  ''' No sort column exists before the first header click, so no header shows an arrow.
  ''' </summary>
  Private mSortIetfTag As String = ""
  Private mSortAscending As Boolean = False

  ''' <summary>
  ''' Clicking the same column again reverses the direction and a new column always starts
  ''' ascending. The rows are copied, sorted and rebound as a new BindingList; the order is a
  ''' snapshot, so rows added later go to the end. List.Sort is not stable, so rows with equal keys
  ''' can change places.
  ''' </summary>
  Private Sub dgvGlobal_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvGlobal.ColumnHeaderMouseClick
    '=== Two things need to be handled:
    '    First, the sort direction, then the IetfTag
    Dim IetfTag As String = DirectCast(dgvGlobal.Columns(e.ColumnIndex), clsDgvGdbTextColumn).LanguageIetfTag

    If IetfTag = mSortIetfTag Then
      '=== Previously sorted by this IetfTag
      mSortAscending = Not mSortAscending
    Else
      '=== Previously sorted by another IetfTag
      mSortIetfTag = IetfTag
      mSortAscending = True
    End If

    Dim SortingList As New List(Of clsGdbRow)(mLangRows)
    SortingList.Sort(Me)
    mLangRows = New BindingList(Of clsGdbRow)(SortingList)
    dgvGlobal.DataSource = mLangRows
  End Sub

  ''' <summary>
  ''' Rows without text for the sort language go after all others in both directions, and two such
  ''' rows compare equal. Leading whitespace is ignored and a descending sort swaps the arguments.
  ''' Example: x " apple", y "Banana" trimmed to "apple" and "Banana" give a negative result in
  ''' ascending order, so x comes first, and a positive one in descending order.
  ''' </summary>
  Public Function Compare(ByVal x As clsGdbRow, ByVal y As clsGdbRow) As Integer Implements IComparer(Of clsGdbRow).Compare
    Dim xValue As String = x(mSortIetfTag)
    Dim yValue As String = y(mSortIetfTag)
    Dim Retval As Integer
    If xValue Is Nothing Then
      If yValue Is Nothing Then
        '=== Everything is Nothing => keep position
        Retval = 0
      Else
        '=== If x is nothing, y is always higher in the list
        Retval = 1
      End If
    ElseIf yValue Is Nothing Then
      '=== If yValue is nothing, and xValue is not, x is higher in the list
      Retval = -1
    Else
      '=== Only trim the start
      xValue = xValue.TrimStart()
      yValue = yValue.TrimStart()

      '=== Compare strings according to the sort order
      If mSortAscending AndAlso xValue IsNot Nothing Then
        Retval = String.Compare(xValue, yValue)
      Else
        Retval = String.Compare(yValue, xValue)
      End If
    End If
    Return Retval
  End Function
#End Region

#End Region

  ''' <summary>
  ''' Changes the font of the right-clicked column, using the right-clicked cell's text as the
  ''' sample; the language is found again in gdb by the column's tag, and the column is repainted
  ''' only if it is found.
  ''' </summary>
  Private Sub cmiChangeFontForLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiChangeFontForLanguage.Click
    Try
      If mMouseClickColumn IsNot Nothing Then
        Dim MsgText As String = String.Empty
        If mMouseClickCell IsNot Nothing AndAlso mMouseClickCell.Value IsNot Nothing Then
          MsgText = mMouseClickCell.Value.ToString
        End If

        Dim gdbRow As IGdbLanguagesRow = gdb.Languages.FindByIetfTag(mMouseClickColumn.LanguageIetfTag)
        If gdbRow IsNot Nothing Then
          mMouseClickColumn.Font = ChangeFontForLanguage(gdbRow, MsgText)
          dgvGlobal.InvalidateColumn(mMouseClickColumnIndex)
        End If
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' Records what lies under the pointer for the context menu handlers; a hit on a cell also makes
  ''' it the current cell, for any mouse button. A header click still records the column with row
  ''' -1, and TryCast leaves the column Nothing for a column of another type.
  ''' </summary>
  Private Sub dgvGlobal_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvGlobal.MouseDown
    Try
      Dim hti As DataGridView.HitTestInfo = dgvGlobal.HitTest(e.X, e.Y)
      mMouseClickRowIndex = hti.RowIndex
      mMouseClickColumnIndex = hti.ColumnIndex
      mMouseClickRow = Nothing
      mMouseClickCell = Nothing
      mMouseClickColumn = Nothing
      If mMouseClickRowIndex >= 0 Then
        mMouseClickRow = dgvGlobal.Rows(mMouseClickRowIndex)
        If mMouseClickColumnIndex >= 0 Then
          mMouseClickCell = mMouseClickRow.Cells(mMouseClickColumnIndex)
          dgvGlobal.CurrentCell = mMouseClickCell
        End If
      End If
      If mMouseClickColumnIndex >= 0 Then
        mMouseClickColumn = TryCast(dgvGlobal.Columns(mMouseClickColumnIndex), clsDgvGdbTextColumn)
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub cmiAddString_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiAddString.Click
    Try
      AddString()
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub cmiRemoveString_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiRemoveString.Click
    Try
      RemoveString()
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  Private Sub cmiAddLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiAddLanguage.Click, cmi_LL_AddLanguage.Click
    Try
      AddLanguage()
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' The language to remove is taken from the right-clicked column's tag, so only a click on a
  ''' column leads anywhere.
  ''' </summary>
  Private Sub cmiRemoveLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiRemoveLanguage.Click
    Try
      If mMouseClickColumn IsNot Nothing Then
        Dim grdRow As IGdbLanguagesRow = gdb.Languages.FindByIetfTag(mMouseClickColumn.LanguageIetfTag)
        RemoveLanguage(grdRow)
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' Asks for confirmation showing the language name. A checked language loses its column and row
  ''' texts first so the grid holds nothing for a deleted language; then gdb removes it and the
  ''' language list and search combo are rebound.
  ''' </summary>
  Public Sub RemoveLanguage(ByVal lr As IGdbLanguagesRow)
    If lr IsNot Nothing Then
      Dim MsgRes As DialogResult
      Dim TextList As String = MLString.ml_string(578, "Do you really want to delete the language?") & vbCrLf & lr.LanguageName
      MsgRes = clsMessage.ShowMessage(TextList, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
      If MsgRes = DialogResult.OK Then
        If lr.Selected Then
          '=== First delete the column!
          RemoveColumn(lr)
        End If
        gdb.RemoveLanguage(lr)

        '=== Refresh the grid
        bsLanguagesRow.DataSource = Nothing : bsLanguagesRow.DataSource = gdb.Languages.Rows

        '=== Refill the combobox
        InitCboLanguages()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same removal, started from the language list's context menu, where unchecked languages can be
  ''' picked too.
  ''' </summary>
  Private Sub cmi_LL_RemoveLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmi_LL_RemoveLanguage.Click
    Try
      If mMouseClickLanguageRow IsNot Nothing Then
        RemoveLanguage(mMouseClickLanguageRow)
      End If
    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' From the language list, with an empty sample text. The font is stored by ChangeFontForLanguage
  ''' even for an unchecked language; a grid column is looked up and updated only when the language
  ''' is checked.
  ''' </summary>
  Private Sub cmi_LL_ChangeFontForLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmi_LL_ChangeFontForLanguage.Click
    Try
      If mMouseClickLanguageRow Is Nothing Then Exit Sub
      Dim column As clsDgvGdbTextColumn = Nothing
      Dim sMsgText As String = String.Empty
      If mMouseClickLanguageRow.Selected Then
        For Each col As clsDgvGdbTextColumn In dgvGlobal.Columns
          If col.LanguageIetfTag = mMouseClickLanguageRow.IetfLanguageTag Then
            column = col
            Exit For
          End If
        Next
      End If

      Dim f As Font = ChangeFontForLanguage(mMouseClickLanguageRow, sMsgText)
      If column IsNot Nothing Then
        column.Font = f
        dgvGlobal.InvalidateColumn(column.Index)
      End If

    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' A click outside any row, including the header, clears the stored language row so the cmi_LL_
  ''' handlers do nothing.
  ''' </summary>
  Private Sub dgvLanguages_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvLanguages.MouseDown
    Try
      Dim hti As DataGridView.HitTestInfo = dgvLanguages.HitTest(e.X, e.Y)
      If hti.RowIndex >= 0 Then
        mMouseClickLanguageRow = DirectCast(dgvLanguages.Rows(hti.RowIndex).DataBoundItem, IGdbLanguagesRow)
      Else
        mMouseClickLanguageRow = Nothing
      End If

    Catch ex As Exception
      Dim frmErr As New frmError : frmErr.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' The font picker starts from the language's stored font and size; on OK the new values are
  ''' written to the row and to gdb. It returns a new Font from sFont and sSize as they stand after
  ''' the dialog, so on cancel the caller gets the stored font.
  ''' </summary>
  Private Function ChangeFontForLanguage(ByVal lr As IGdbLanguagesRow, ByVal SampleText As String) As Font
    Dim frmSF As frmSelectFont = Nothing
    Dim sFont As String = lr.PreferredFont
    Dim sSize As Integer = lr.PreferredSize

    Try
      frmSF = New frmSelectFont
      If frmSF.SelectFont(lr.LanguageName, sFont, sSize, SampleText, MLString.ml_string(863, "For use in the Global Translations grid")) = DialogResult.OK Then
        lr.PreferredFont = sFont
        lr.PreferredSize = sSize
        gdb.Languages_Update(lr)
      End If

    Finally
      frmSF.Dispose()
      frmSF = Nothing
    End Try

    Return New Font(sFont, sSize)
  End Function

  '=== Fill all relevant combo-boxes
  Private Sub InitCboLanguages()
    ' Rebuilds the search scope list with "All Languages", empty tag, first and selected, followed
    ' by every gdb language in gdb order, checked or not; after any rebuild the search scope is
    ' all languages again.
    Dim CboGli As GlobalLangInfo

    '=== Fill the language combobox.
    CboGli = New GlobalLangInfo
    CboGli.IetfLanguageTag = ""
    CboGli.Name = MLString.ml_string(84, "All Languages")
    With cboLanguages
      With .Items
        .Clear()
        .Add(CboGli)
      End With
      .SelectedItem = CboGli
    End With

    For Each glr As IGdbLanguagesRow In gdb.Languages
      CboGli = New GlobalLangInfo
      CboGli.IetfLanguageTag = glr.IetfLanguageTag
      CboGli.Name = glr.LanguageName
      cboLanguages.Items.Add(CboGli)
    Next

  End Sub

  ''' <summary>
  ''' Removes the LanguageChanged handler added in the constructor, so a disposed form no longer
  ''' receives language updates.
  ''' </summary>
  Private Sub frmGlobalTranslations_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    '=== Unregister this form from language change updates
    RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
  End Sub
End Class
