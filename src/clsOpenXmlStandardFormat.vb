' Reads and writes a one-sheet translation table in which each row holds a location, a comment, a
' numeric string ID, a multiple-usage flag, and one column per language headed by its IETF tag.
' Export counts ID usage and writes the header row, which also assigns each selected language its
' column. It then appends control, source-code and resource rows in that order, sharing one
' running row number. Import checks the header and ID columns, resolves the chosen languages and
' groups rows by string ID. It stores each row's texts, either reusing or cloning IDs for repeated
' rows, then repoints changed rows through their location text. Private fields set by the public
' entry points carry the per-run state that the helpers read.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Wintellect.PowerCollections
Imports MultiLangUtil

Partial Friend Class clsOpenXmlStandardFormat
  Implements ifSpreadsheet

  Public Event ProgressText As ifSpreadsheet.ProgressTextEventHandler Implements ifSpreadsheet.ProgressText
  Public Event ProgressInit As ifSpreadsheet.ProgressInitEventHandler Implements ifSpreadsheet.ProgressInit
  Public Event ProgressValue As ifSpreadsheet.ProgressValueEventHandler Implements ifSpreadsheet.ProgressValue

  ''' <summary>
  ''' Shared cell helper for every read and write; its CellFormat_* members are used as StyleIndex
  ''' values, and ExportToWorksheet creates the style sheet before any cell refers to them.
  ''' </summary>
  Private mUtil As New clsOpenXmlUtil()

  'Comma Space Hash Plus
  Private DelimCommaSpaceHashPlus() As Char = ", #\+".ToCharArray()

  ''' <summary>
  ''' One-based column numbers of the fixed columns; every column from wcFirstLanguage on holds one
  ''' language whose header cell is its IETF tag.
  ''' </summary>
  Private Enum enumWorksheetColumns
    wcLocation = 1
    wcComment = 2
    wcStringId = 3
    wcMultiple = 4
    wcFirstLanguage = 5
  End Enum

  ''' <summary>
  ''' One entry per distinct string ID found in the import sheet. Row and OldId come from the first
  ''' row with that ID; once a second row appears, Lines lists every row with the ID in sheet order.
  ''' </summary>
  Private Class StringIdInfo
    Public Row As Integer
    Public OldId As Integer
    Public Multiple As Boolean
    Public Lines As List(Of ExcelLineInfo)

    Public Sub New(ByVal r As Integer, ByVal o As Integer)
      Row = r
      OldId = o
      Multiple = False
      Lines = Nothing
    End Sub

    ''' <summary>
    ''' Called when the second row with the same ID is met, before that row is added, so the first
    ''' row becomes Lines(0) and is the one imported under the unchanged original ID.
    ''' </summary>
    Public Sub SetMultiple()
      Multiple = True
      Lines = New List(Of ExcelLineInfo)
      Lines.Add(New ExcelLineInfo(Row, OldId))
    End Sub
  End Class

  ''' <summary>
  ''' One sheet row of a repeated ID. NewId starts equal to OldId and is changed only when the row
  ''' is matched to another ID or given a clone; the repointing pass at the end of import acts only
  ''' where the two differ.
  ''' </summary>
  Private Class ExcelLineInfo
    Public Row As Integer
    Public OldId As Integer
    Public NewId As Integer

    Public Sub New(ByVal r As Integer, ByVal o As Integer)
      Row = r
      OldId = o
      NewId = o
    End Sub
  End Class

  ''' <summary>
  ''' Languages to import, each with ExcelColumn set to its sheet column; filled at the start of
  ''' ImportFromWorksheet and cleared in its Finally block.
  ''' </summary>
  Private mImportLangs As List(Of MyCultureInfo)
  ''' <summary>
  ''' String ID to the components that use it, so ImportLine can mark each of them dirty for a
  ''' language whose text changed.
  ''' </summary>
  Private mStringIdComponentMap As OrderedMultiDictionary(Of Integer, clsFormOrControl)
  ''' <summary>
  ''' Number of enabled grid rows per string ID, read by the export sections for the Multiple usage
  ''' column; the lookups use the indexer, so an ID absent from the map raises KeyNotFoundException.
  ''' </summary>
  Private mUsageMap As SortedDictionary(Of Integer, Integer)
  ''' <summary>
  ''' Filled only when OnlySelectedStatus is set, and the export sections read it only under the
  ''' same flag.
  ''' </summary>
  Private mUntranslatedIds As List(Of Integer)
  ''' <summary>
  ''' The caller's collection, received ByRef; ImportLine adds a (project name, ID) pair whenever an
  ''' original-language text is stored with a change or dropped.
  ''' </summary>
  Private mOrigIDsForProject As OrderedMultiDictionary(Of String, Integer)

  ''' <summary>
  ''' This format handles a single worksheet, so the workbook-level members near the end of the
  ''' class return False or Nothing, or do nothing.
  ''' </summary>
  Public ReadOnly Property MultipleWorksheet As Boolean Implements ifSpreadsheet.MultipleWorksheet
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property MultipleProject As Boolean Implements ifSpreadsheet.MultipleProject
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property Name As String Implements ifSpreadsheet.Name
    Get
      ' Localized display name: ml_string takes a text number and the fallback text.
      Return ml_string(1542, "With location and multiple occurrences")
    End Get
  End Property

  ''' <summary>
  ''' Accepts the sheet when row 1 holds at least one non-empty header from column 5 on, every such
  ''' header is a culture name that GetCultureInfo accepts, and every non-empty ID cell from row 2
  ''' down parses as an integer. For example, headers "en-US" and "de-DE" pass, but one further
  ''' header that GetCultureInfo rejects makes the whole result False.
  ''' </summary>
  Public Function CheckWorksheetFormat(ByVal ExlBookPart As WorkbookPart, ByVal ExlSheetPart As WorksheetPart) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
    Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
    Dim SD As SheetData = Sheet?.GetFirstChild(Of SheetData)
    Dim LastRow As Integer
    Dim LastColumn As Integer
    ' LastColumn and LastRow are returned ByRef and bound both scans below.
    mUtil.CalculateDataTableSize(Sheet, LastColumn, LastRow)
    Dim Section As String
    Dim lcid As System.Globalization.CultureInfo
    Dim Valid As Boolean = False
    Dim HaveLang As Integer = 0
    ' The null-conditional chain yields Nothing for a missing worksheet, missing SheetData or
    ' missing row 1, and each of these cases gives False.
    Dim HDR As Row = SD?.Elements(Of Row)()?.FirstOrDefault(Function(x) x.RowIndex.Value = 1)
    If HDR Is Nothing Then Return False

    ' Columns 1 to 4 are the fixed columns, so languages are looked for from column 5; empty
    ' header cells are skipped, which allows gaps between language columns.
    For Col As Integer = 5 To LastColumn
      Section = mUtil.GetStringFromCell(Col, 1, ExlBookPart, HDR)
      If HasContent(Section) Then
        Try
          lcid = Globalization.CultureInfo.GetCultureInfo(Section)
        Catch ex As Exception
          lcid = Nothing
        End Try
        ' A single unrecognised header rejects the sheet even if earlier headers were valid,
        ' because Valid is reset and the scan stops.
        If lcid Is Nothing Then
          Valid = False
          Exit For
        End If
        ' HaveLang counts the language headers, but the return value depends on Valid alone.
        Valid = True
        HaveLang += 1
      End If
    Next

    'Need at least 1 language column
    If Valid Then
      ' Empty ID cells are allowed, and import ignores those rows; any other text that does not
      ' parse, such as "12a", rejects the sheet.
      For Row As Integer = 2 To LastRow
        Section = mUtil.GetStringFromCell(enumWorksheetColumns.wcStringId, Row, ExlBookPart, ExlSheetPart)
        If HasContent(Section) Then
          Dim i As Integer
          If Not Integer.TryParse(Section, i) Then
            Valid = False
            Exit For
          End If
        End If
      Next
    End If

    Return Valid
  End Function

  ''' <summary>
  ''' Builds one list item per header from column 5 on that constructs a CultureInfo, recording
  ''' whether the project already has the language and which column it came from. Headers that fail
  ''' to construct are dropped without notice.
  ''' </summary>
  Public Function GetLanguagesFromWorksheet(ByVal MLProject As clsProject, ByVal ExlBookPart As WorkbookPart, ByVal ExlSheetPart As WorksheetPart) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
    Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
    Dim SD As SheetData = Sheet?.GetFirstChild(Of SheetData)
    Dim LLI As New List(Of clsImportLangListItem)
    Dim LastRow As Integer
    Dim LastColumn As Integer
    mUtil.CalculateDataTableSize(Sheet, LastColumn, LastRow)

    For Col As Integer = 5 To LastColumn
      Dim Section As String = mUtil.GetStringFromCell(Col, 1, ExlBookPart, ExlSheetPart)
      If HasContent(Section) Then
        ' Decides later, in ImportFromWorksheet, whether the language is looked up in the project
        ' or added to it.
        Dim ExistsInProject As Boolean = MLProject.Languages.ExistsByIetfTag(Section)

        Try
          Dim lcid As New Globalization.CultureInfo(Section)
          Dim LLItm As New clsImportLangListItem(lcid, ExistsInProject, Col)
          ' The project's original language is listed but unselected, so import leaves source
          ' texts alone unless Selected is set again.
          If MLProject.IsOriginalLanguage(lcid) Then LLItm.Selected = False
          LLI.Add(LLItm)
        Catch ex As Exception

        End Try
      End If
    Next

    Return LLI
  End Function

  ''' <summary>
  ''' Imports in stages: resolve languages, group rows by ID, build the ID-to-component map, store
  ''' each group, then repoint rows whose ID changed. Any exception is shown in the error form and
  ''' not rethrown. The Finally block clears the per-run fields and ends bulk update on every path.
  ''' </summary>
  Public Sub ImportFromWorksheet(MLProject As clsProject, ExlBookPart As WorkbookPart, ExlSheetPart As WorksheetPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorksheet

    Try

      Log("Excel standard format import started")

      Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
      Dim SIs As New SortedList(Of Integer, StringIdInfo)
      Dim LastRow As Integer
      Dim LastColumn As Integer
      Dim CurrentStringId As Integer
      Dim SI As StringIdInfo
      Dim LimitReached As Boolean = False

      ' Kept in a field so ImportLine adds into the caller's own collection.
      mOrigIDsForProject = OrigIDsForProject
      LangAdded = False

      ' Bulk update stays on for the whole import; the Finally block switches it off again even
      ' after an error.
      MLProject.TranslationStore.BulkUpdate = True

      ' The status choice is saved to the settings and the registry before any text is stored.
      AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
      AddInSettings.SaveToRegistry()

      mUtil.CalculateDataTableSize(Sheet, LastColumn, LastRow)

      mImportLangs = New List(Of MyCultureInfo)

      ' Only selected items are imported. Languages already in the project are looked up by tag;
      ' others are built from the tag and added to the project database, setting LangAdded. A tag
      ' that fails to build is logged and skipped, so mImportLangs can be shorter than the
      ' selection.
      For Each LangInfo In LanguageList.Where(Function(x) x.Selected)
        Dim Lang As MyCultureInfo
        If LangInfo.InProject Then
          Lang = MLProject.Languages.GetByIetfTag(LangInfo.IetfTag)
        Else

          Dim lcid As System.Globalization.CultureInfo
          Try
            lcid = New System.Globalization.CultureInfo(LangInfo.IetfTag)
          Catch ex As Exception
            Log("Failed to create CultureInfo object for {0}", LangInfo.IetfTag)
            Continue For
          End Try

          Log("Adding language {0} to project database", LangInfo.IetfTag)

          'Add missing language
          Lang = New MyCultureInfo(lcid)
          MLProject.Languages.AddToPdb(Lang, MLProject.TranslationStore)
          LangAdded = True

        End If

        ' The language object's ExcelColumn now holds the import column; WriteColumnHeaders sets
        ' the same property on export, so it reflects whichever ran last.
        Lang.ExcelColumn = LangInfo.ExcelColumn

        mImportLangs.Add(Lang)

      Next

      ' Groups rows by ID, ignoring rows whose ID cell is empty or non-numeric. The SortedList
      ' processes IDs in ascending order whatever the sheet order. Example: ID 40 on rows 2, 5 and
      ' 9 becomes one entry with Row 2 and Lines for rows 2, 5 and 9, while ID 12 on row 3 is
      ' processed first.
      For Row As Integer = 2 To LastRow
        If Integer.TryParse(mUtil.GetStringFromCell(enumWorksheetColumns.wcStringId, Row, ExlBookPart, ExlSheetPart), CurrentStringId) Then
          If SIs.ContainsKey(CurrentStringId) Then
            SI = SIs(CurrentStringId)
            If Not SI.Multiple Then SI.SetMultiple()
            SI.Lines.Add(New ExcelLineInfo(Row, CurrentStringId))
            SI = Nothing
          Else
            SIs.Add(CurrentStringId, New StringIdInfo(Row, CurrentStringId))
          End If
        End If
      Next

      LimitReached = False

      ' The False argument disallows duplicate values, so a component listed twice for the same ID
      ' is kept once. Rows with StringId -1 have no text and are skipped.
      mStringIdComponentMap = New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)
      Dim Items As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
      For Each n In Items
        If n.StringId <> -1 Then
          Dim F As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(n.ComponentName)
          If Not F Is Nothing Then mStringIdComponentMap.Add(n.StringId, F)
        End If
      Next

      Dim Cnt As Integer = 0

      ' Progress counts ID groups, not sheet rows.
      RaiseEvent ProgressInit(0, SIs.Count)

      For Each OuterLoop As StringIdInfo In SIs.Values
        RaiseEvent ProgressText(String.Format("String ID {0}", OuterLoop.OldId))

        ' An ID on a single row is imported under its own ID and never repointed. When the licence
        ' limit is hit, Exit For still falls through to UpdateIds.
        If OuterLoop.Multiple = False Then
          CurrentStringId = OuterLoop.OldId
          ImportLine(MLProject, ExlBookPart, ExlSheetPart, OuterLoop.Row, OuterLoop.OldId, UseEscapeSequences, LimitReached)
          If LimitReached Then Exit For
        Else
          ' For a repeated ID, the first row is stored under the original ID. Each later row
          ' tries, in order: an ID already used by this group, then any project ID whose texts in
          ' every import language equal the row, then a fresh clone of the original ID.
          Dim First As Boolean = True
          Dim IDs As New List(Of Integer)

          For Each SL As ExcelLineInfo In OuterLoop.Lines
            Dim Match As Boolean
            Dim ID As Integer

            CurrentStringId = SL.OldId

            If First Then
              First = False
              ImportLine(MLProject, ExlBookPart, ExlSheetPart, SL.Row, SL.OldId, UseEscapeSequences, LimitReached)
              IDs.Add(SL.OldId)
              ' Jumps past both loops so that rows already given new IDs are still repointed
              ' before the import ends.
              If LimitReached Then GoTo UpdateIds
              Continue For
            End If

            Match = False
            ' Row-versus-ID rule, applied to each import language: an empty cell matches only when
            ' the project has no translation, and a non-empty cell must equal the stored text.
            ' Example: the cell "Save" against a stored "Save" matches, while an empty cell
            ' against a stored "Speichern" does not.
            For Each ID In IDs
              Match = True
              For Each Lang As MyCultureInfo In mImportLangs
                Dim Xinfo As String
                Dim InProjTranslation As ITranslation

                Xinfo = mUtil.GetStringFromCell(Lang.ExcelColumn, SL.Row, ExlBookPart, ExlSheetPart)
                InProjTranslation = MLProject.TranslationStore.TranslationForIDAndLang(ID, Lang.IetfTag)
                If String.IsNullOrEmpty(Xinfo) Then
                  If InProjTranslation Is Nothing Then
                    'pass.
                  Else
                    'XLS missing translation which exists in project
                    Match = False
                    Exit For
                  End If
                ElseIf InProjTranslation Is Nothing OrElse Xinfo <> InProjTranslation.Text Then
                  'XLS translation doesn't match project
                  Match = False
                  Exit For
                End If

              Next 'IETF tag

              ' The first ID in IDs order that matches wins; when that is the original ID, NewId
              ' stays equal to OldId and the row is left alone later.
              If Match Then
                'ID Match, All Languages match
                SL.NewId = ID
                Exit For
              End If

            Next

            If Not Match Then
              'search for text and languages match

              Dim Fst As MyCultureInfo
              Dim Cmp As String
              Dim FstIetftag As String
              Dim FstXcel As Integer

              'use first language in import list to shorten list and search
              Fst = mImportLangs(0)
              FstIetftag = Fst.IetfTag
              FstXcel = Fst.ExcelColumn
              Cmp = mUtil.GetStringFromCell(FstXcel, SL.Row, ExlBookPart, ExlSheetPart)
              ' Any ID in the project can match here, so a row can be pointed at an unrelated
              ' string ID whose texts are identical in every import language. stNone leaves the
              ' scan in the store's own order, and the first full match wins.
              For Each t As ITranslation In MLProject.TranslationStore.TranslationsForLang(FstIetftag, ITranslationStore.SortTranslations.stNone)
                Dim m As Dictionary(Of String, ITranslation)

                'search for a translations which matches text in first language
                If t.Text = Cmp Then
                  'Potential match
                  'Check remaining languages
                  m = MLProject.TranslationStore.TranslationsMapForID(t.ID)
                  Match = True
                  For Each ImpTr In mImportLangs
                    Dim Xinfo As String

                    ' Same empty-versus-present rule as the first match loop, checked against the
                    ' candidate ID's full language map.
                    Xinfo = mUtil.GetStringFromCell(ImpTr.ExcelColumn, SL.Row, ExlBookPart, ExlSheetPart)
                    If String.IsNullOrEmpty(Xinfo) Then
                      If m.ContainsKey(ImpTr.IetfTag) = False Then
                        'pass.
                      Else
                        'XLS missing translation which exists in project
                        Match = False
                        Exit For
                      End If
                    ElseIf m.ContainsKey(ImpTr.IetfTag) = False OrElse Xinfo <> m(ImpTr.IetfTag).Text Then
                      'XLS translation doesn't match project
                      Match = False
                      Exit For
                    End If

                  Next 'Import Tr

                  If Match Then
                    'Text and languages match
                    SL.NewId = t.ID
                    Exit For
                  End If

                End If

              Next 'Translation 

            End If


            ' The clone is made from the group's original ID, the row's texts are stored under it,
            ' and it joins IDs. Example: rows A, B and C share ID 40 and B differs, so B gets
            ' clone 41; C equals B, matches 41 in the first loop and needs no further clone.
            If Not Match Then
              'This StringID/Loc combination is not in project
              Dim oid As Integer = MLProject.CloneStringId(OuterLoop.OldId)
              ImportLine(MLProject, ExlBookPart, ExlSheetPart, SL.Row, oid, UseEscapeSequences, LimitReached)
              IDs.Add(oid)
              SL.NewId = oid
              If LimitReached Then GoTo UpdateIds
            End If

          Next

        End If

        ' Advances once per finished group; a group interrupted by the limit leaves the loop
        ' before reaching this.
        Cnt += 1
        RaiseEvent ProgressValue(Cnt)

      Next

' Repointing pass: for each row of a repeated ID whose NewId differs, its Location text is parsed
' to find the control property, script, source line or resource that must now use the new ID.
UpdateIds:
      'REDO ID update for multiples
      For Each s As StringIdInfo In SIs.Values
        If s.Multiple Then
          For Each l As ExcelLineInfo In s.Lines

            If l.NewId = l.OldId Then
              'No Changes
            Else
              Dim Loc As String
              Loc = mUtil.GetStringFromCell(enumWorksheetColumns.wcLocation, l.Row, ExlBookPart, ExlSheetPart)
              ' Empty entries are removed, so ", " yields one break. Example: "Module1, Source
              ' Init+012" becomes Module1, Source, Init, 012, which means function Init at offset
              ' 12; "Form1, Property Caption" becomes Form1, Property, Caption. Locations with
              ' fewer than three sections are skipped.
              Dim Sections As String() = Loc.Split(DelimCommaSpaceHashPlus, StringSplitOptions.RemoveEmptyEntries)

              If Sections.Length >= 3 Then
                Dim CtrlName As String
                CtrlName = Sections(0)

                ' The kinds match the Location formats written by export: Property and Script from
                ' controls, Source from source code, Resource from resources. "line" is also
                ' accepted and treated as a numeric source line; any other kind is ignored.
                Select Case Sections(1).ToLower()
                  Case "property"
                    Dim Prop As String = Sections(2)

                    UpdateStringIdForControl(l.NewId, MLProject, CtrlName, Prop)

                  Case "script"
                    Dim Ln As Integer
                    ' CInt throws on non-numeric text; the outer Catch then ends the import, and
                    ' the remaining rows are not repointed.
                    Ln = CInt(Sections(2))
                    ' Script and source updates receive both old and new IDs plus the position.
                    ' Property and resource updates locate the node by component and name and take
                    ' only the new ID.
                    UpdateStringIdForScript(MLProject, l.OldId, l.NewId, CtrlName, Ln, False, False)

                  Case "line"
                    Dim Ln As Integer
                    Ln = CInt(Sections(2))
                    UpdateStringIdForSource(MLProject, l.OldId, l.NewId, CtrlName, Ln, False, False)

                  Case "source"
                    ' A numeric third section is a line number, as in "Source 042". Otherwise it
                    ' is a function name, with an optional numeric offset in the fourth section
                    ' that defaults to 0, matching the "Source Init" and "Source Init+012" forms.
                    If IsNumeric(Sections(2)) Then
                      Dim Ln As Integer
                      Ln = CInt(Sections(2))
                      UpdateStringIdForSource(MLProject, l.OldId, l.NewId, CtrlName, Ln, False, False)
                    Else
                      Dim Func As String
                      Dim FuncOffset As Integer = 0
                      Func = Sections(2)
                      If Sections.Length >= 4 AndAlso IsNumeric(Sections(3)) Then
                        FuncOffset = CInt(Sections(3))
                      End If
                      UpdateStringIdForSourceElement(MLProject, l.OldId, l.NewId, CtrlName, Func, FuncOffset, False, False)
                    End If

                  Case "resource"
                    Dim Prop As String = Sections(2)
                    UpdateStringIdForResource(l.NewId, MLProject, CtrlName, Prop)

                End Select
              End If
            End If

          Next 'each Line
        End If
      Next

    Catch ex As Exception
      ' Errors are reported to the user and swallowed; LangAdded and any texts stored before the
      ' failure remain in effect.
      Dim fErr As New frmError
      fErr.ShowError(ex, "Unhandled error performing Excel Import")
    Finally
      ' Per-run state is cleared so that the next import or export starts from fresh maps.
      mImportLangs = Nothing
      mStringIdComponentMap = Nothing
      mOrigIDsForProject = Nothing

      MLProject.TranslationStore.BulkUpdate = False
    End Try

  End Sub

  ''' <summary>
  ''' Stores one sheet row under StringID for every import language. An empty cell drops the
  ''' project's text; a non-empty cell is optionally unescaped and stored with Excel-import status.
  ''' A Cancelled result sets LimitReached and returns at once, leaving later languages of that row
  ''' unstored. Changed texts mark each component using the ID dirty for that language.
  ''' </summary>
  Private Sub ImportLine(MLProject As clsProject, ExlBookPart As WorkbookPart, ExlSheetPart As WorksheetPart, Row As Integer, StringID As Integer, UseEscapeSequences As Boolean, ByRef LimitReached As Boolean)


    For Each Lang As MyCultureInfo In mImportLangs

      Dim SrcLang As Boolean
      Dim Translation As String
      Dim XlsAddStatus As ITranslationStore.AddTranslationStatus

      SrcLang = MLProject.IsOriginalLanguage(Lang)

      Translation = mUtil.GetStringFromCell(Lang.ExcelColumn, Row, ExlBookPart, ExlSheetPart)

      If String.IsNullOrEmpty(Translation) Then
        Log("StringID {0}: <empty>", StringID)
      Else
        Log("StringID {0}: {1}", StringID, Translation)
      End If

      ' A blank cell in a selected language column therefore erases an existing translation;
      ' languages not selected for import are untouched.
      If String.IsNullOrEmpty(Translation) Then
        'No translation available, delete current one if it exists
        If MLProject.DropText(StringID, Lang) Then
          If SrcLang Then
            mOrigIDsForProject.Add(MLProject.ProjectName, StringID)
          End If
        End If
        Continue For
      End If

      ' Only this path unescapes; the row-matching comparisons in ImportFromWorksheet read the
      ' cell text as it stands.
      If UseEscapeSequences Then
        'Make escaped text definite
        Translation = UnEscape(Translation, enumProgrammingLanguage.clExcelExport, False)
      End If
      'Store translation, don't overwrite better status
      XlsAddStatus = MLProject.StoreText(StringID, Lang, Translation, ITranslation.enumTranslationStatus.tsExcelImport)
      ' Cancelled is the store's refusal once the translation limit is reached; the caller stops
      ' importing when LimitReached is set.
      If XlsAddStatus = ITranslationStore.AddTranslationStatus.Cancelled Then
        RaiseEvent ProgressText(String.Format(ml_string(266, "Unlicensed version is limited to {0} translations."), 100))
        LimitReached = True
        Exit Sub
      End If

      ' IdenticalText means nothing changed, so no component is marked dirty and no
      ' original-language ID is recorded.
      If XlsAddStatus <> ITranslationStore.AddTranslationStatus.IdenticalText Then
        For Each C As clsFormOrControl In mStringIdComponentMap(StringID)
          C.SetDirtyLanguage(Lang.IetfTag)
        Next
        If SrcLang Then
          mOrigIDsForProject.Add(MLProject.ProjectName, StringID)
        End If
      End If

    Next

  End Sub

  ''' <summary>
  ''' Finds the component in the controls tree, then the property node by full name anywhere beneath
  ''' it, and returns quietly if either is missing. A node that already carries NewId is skipped, so
  ''' importing the same sheet twice does not reapply the change.
  ''' </summary>
  Private Sub UpdateStringIdForControl(NewId As Integer, MLProject As clsProject, InternalName As String, PropertyName As String)

    Dim CI As clsLanguageGridRow
    Dim NI As clsLanguageGridRow

    CI = FindComponentInControlsTreeByInternalName(MLProject, InternalName)
    If CI Is Nothing Then Exit Sub

    NI = FindNodeWithFullNameRecursive(CI.Nodes, PropertyName)
    If NI Is Nothing Then Exit Sub

    Log("Property located in controls grid at index {0}", NI.VirtualIndex)
    If NI.StringId = NewId Then
      Log("New ID already used. Excel file probably imported twice.")
      Exit Sub
    Else
      Dim Updated As New List(Of clsLanguageGridRow)
      Updated.Add(NI)
      controlToolWindow.UpdateStringIdsInPropertiesForNodes(Updated, NewId)
    End If
  End Sub

  ''' <summary>
  ''' Same steps as UpdateStringIdForControl, but searches the resources tree and updates through
  ''' the resources path of the tool window.
  ''' </summary>
  Private Sub UpdateStringIdForResource(NewId As Integer, MLProject As clsProject, InternalName As String, ResourceName As String)

    Dim CI As clsLanguageGridRow
    Dim NI As clsLanguageGridRow

    CI = FindComponentInResourcesTreeByInternalName(MLProject, InternalName)
    If CI Is Nothing Then Exit Sub

    NI = FindNodeWithFullNameRecursive(CI.Nodes, ResourceName)
    If NI Is Nothing Then Exit Sub

    Log("Property located in resources grid at index {0}", NI.VirtualIndex)
    If NI.StringId = NewId Then
      Log("New ID already used. Excel file probably imported twice.")
      Exit Sub
    Else
      Dim Updated As New List(Of clsLanguageGridRow)
      Updated.Add(NI)
      controlToolWindow.UpdateStringIdsInResourcesForNodes(Updated, NewId)
    End If
  End Sub

  Public Function CheckWorkbookFormat(Book As WorkbookPart, Sheet As WorksheetPart) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
    Return False
  End Function

  ''' <summary>
  ''' Counts the enabled rows of all grids per string ID; a count of 1 exports as "No" and anything
  ''' higher as "Yes". Example: ID 40 used by a button caption and by a source line gives 2, so
  ''' "Yes".
  ''' </summary>
  Private Function CreateUsageMap(MLProject As clsProject) As SortedDictionary(Of Integer, Integer)

    Log("Generating map of string usage")

    Dim Map As New SortedDictionary(Of Integer, Integer)

    Dim Items As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
    For Each n In Items

      Dim Id As Integer = n.StringId
      If Map.ContainsKey(Id) Then
        Map(Id) += 1
      Else
        Map.Add(Id, 1)
      End If

    Next

    Return Map

  End Function

  ''' <summary>
  ''' Writes the fixed headers and column widths, then one header per selected language. This is
  ''' also where each language's ExcelColumn is assigned, which the export sections rely on, so it
  ''' must run before them.
  ''' </summary>
  Private Sub WriteColumnHeaders(MLProject As clsProject, ExlWorksheet As Worksheet, ExlColumns As Columns)

    Log("Writing column headers to worksheet")
    mUtil.InsertHeaderCellInWorksheet(enumWorksheetColumns.wcLocation, ExlWorksheet, ml_string(1156, "Location"))
    mUtil.InsertHeaderCellInWorksheet(enumWorksheetColumns.wcComment, ExlWorksheet, ml_string(1103, "Comment"))
    mUtil.InsertHeaderCellInWorksheet(enumWorksheetColumns.wcStringId, ExlWorksheet, "ID")
    mUtil.InserrHeaderCellInWorksheetWithFormat(enumWorksheetColumns.wcMultiple, ExlWorksheet, ml_string(1212, "Multiple usage"), mUtil.CellFormat_ColumnHeaderSmall)


    ' Widths are in character units; CustomWidth makes the sheet keep them.
    ExlColumns.Append({New Column() With {
                  .Min = 1,
                  .Max = 1,
                  .Width = 50,
                  .CustomWidth = True}})

    ExlColumns.Append({New Column() With {
                  .Min = 2,
                  .Max = 2,
                  .Width = 25,
                  .CustomWidth = True}})

    ExlColumns.Append({New Column() With {
                  .Min = 3,
                  .Max = 3,
                  .Width = 10,
                  .CustomWidth = True}})


    ExlColumns.Append({New Column() With {
                  .Min = 4,
                  .Max = 4,
                  .Width = 10,
                  .CustomWidth = True}})

    'Languages the user has selected before exporting
    Dim Col As Integer = enumWorksheetColumns.wcFirstLanguage

    ' Language columns follow the store's ColumnNumber order. Example: selected fr-FR with
    ' ColumnNumber 1 and de-DE with ColumnNumber 2 get columns 5 and 6.
    For Each Lng As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected).OrderBy(Function(x) MLProject.TranslationStore.GetLanguage(x.IetfTag).ColumnNumber)
      Log("Language {0},{1},{2} Excel Column {3}", Lng.VisibleName, Lng.CultureInfo.LCID, Lng.IetfTag, Col)
      Lng.ExcelColumn = Col

      mUtil.InsertHeaderCellInWorksheet(Col, ExlWorksheet, Lng.IetfTag)
      Col += 1
    Next

    ' One column element spans every language column, from 5 to the last one assigned.
    ExlColumns.Append({New Column() With {
                  .Min = 5,
                  .Max = Col - 1,
                  .Width = 25,
                  .CustomWidth = True}})
  End Sub

  ''' <summary>
  ''' Writes one row per enabled control property. Rows filtered out by OnlySelectedStatus do not
  ''' advance Line but still advance progress. The location is "Component, Script N" for ASP script
  ''' nodes and "Component, Property FullName" otherwise; these are the forms that import parses
  ''' back.
  ''' </summary>
  Private Sub ExportControls(MLProject As clsProject, ExlWorksheet As Worksheet, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ByRef Line As Integer)
    Log("Exporting controls texts")

    Dim MList As New List(Of clsLanguageGridRow)
    GetEnabledNodesForProject(MLProject, tgvControlsGlobal.Nodes, MList)
    If MList.Count > 0 Then
      Dim PropCnt As Integer
      PropCnt = 0
      RaiseEvent ProgressInit(0, MList.Count)
      RaiseEvent ProgressText(ml_string(1391, "Exporting controls texts"))

      For Each Prop As clsLanguageGridRow In MList

        If OnlySelectedStatus Then
          If Not mUntranslatedIds.Contains(Prop.StringId) Then
            'This id is not include in document, do not export
            GoTo NextProperty
          End If
        End If

        Dim Location As String

        If IsAspScript(Prop.NodeType) Then
          Dim ScriptInfo As SubStringInfo
          ScriptInfo = CType(Prop.AssociatedObject, SubStringInfo)
          Location = String.Format("{0}, Script {1}", Prop.RelativeComponentName, ScriptInfo.OuterLine)
        Else
          Location = String.Format("{0}, Property {1}", Prop.RelativeComponentName, Prop.FullName)
        End If

        Log("Property {0} at line number {1}", Prop.FullName, Line)

        'Info from StringID table
        Dim stid As IStringID = MLProject.TranslationStore.GetStringID(Prop.StringId)

        Dim Cel As Cell
        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcLocation, Line, ExlWorksheet)
        Cel.CellValue = New CellValue(Location)
        Cel.DataType = CellValues.String
        Cel.StyleIndex = mUtil.CellFormat_Location_UI

        'Comment
        If stid IsNot Nothing Then mUtil.InsertTextCellInWorksheetWithFormat(enumWorksheetColumns.wcComment, Line, ExlWorksheet, stid.Comment, mUtil.CellFormat_CommentText)

        'StringID. Just to have a reference in case there are duplicate entries
        mUtil.InsertNumericCellInWorksheet(enumWorksheetColumns.wcStringId, Line, ExlWorksheet, Prop.StringId)

        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcMultiple, Line, ExlWorksheet)
        ' Marks "Yes" when the same ID is used by more than one enabled row anywhere in the
        ' project, not only in this section.
        If mUsageMap(Prop.StringId) = 1 Then
          Cel.CellValue = New CellValue(ml_string(146, "No"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_DefaultLeftAligned
        Else
          Cel.CellValue = New CellValue(ml_string(145, "Yes"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_MultipleUsageTrue
        End If

        '10.7 Only export selected languages. 
        'Then selected language translations are gothered
        'If resource is not available and ResourceFallback=True the resource fallback language is used.
        For Each Lang As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected)

          ' Uses the language's own translation, or with UseResourceFallback the fallback
          ' language's. If none is found and fallback is on, the original text is written
          ' uncoloured; with fallback off, the cell is left absent. Example: fr-CA missing and
          ' fr-FR present gives the fr-FR text, coloured by its status.
          Dim Tr As ITranslation
          Tr = MLProject.TranslationStore.TranslationForIDAndLang(Prop.StringId, Lang.IetfTag)
          If Tr Is Nothing Then
            If UseResourceFallback Then
              Dim Res As String
              Res = Lang.FallbackIetfTagInProject(MLProject)
              If Res.Length > 0 Then
                Tr = MLProject.TranslationStore.TranslationForIDAndLang(Prop.StringId, Res)
              End If
            End If
          End If

          If Tr IsNot Nothing OrElse UseResourceFallback Then
            Dim Col As Integer
            Dim CelFormat As Integer
            Dim Val As String

            Col = Lang.ExcelColumn
            CelFormat = mUtil.CellFormat_LanguageText

            If Tr Is Nothing Then
              Val = Prop.OriginalText
            Else
              Val = Tr.Text
            End If

            If HasContent(Val) Then
              ' Escaping applies only to non-empty text, and only when requested; import undoes it
              ' under the same flag.
              If UseEscapeSequences Then
                Val = Escape(Val, enumProgrammingLanguage.clExcelExport, False)
              End If
            End If

            Log("Cell ({0},{1}) = {2}", Line, Col, Val)

            ' Colour reflects the status of a real translation; text taken from the original keeps
            ' the plain language format.
            If UseBackgroundColour AndAlso Not Tr Is Nothing Then
              'Set cell colour acording to translation status
              CelFormat = mUtil.GetCellFormatForStatus(Tr.Status)
            End If

            Cel = mUtil.InsertCellInWorksheet(Col, Line, ExlWorksheet)
            Cel.CellValue = New CellValue(Val)
            Cel.DataType = CellValues.String
            Cel.StyleIndex = CelFormat

          End If

        Next
        Line += 1

NextProperty:
        PropCnt += 1
        RaiseEvent ProgressValue(PropCnt)
      Next Prop
    End If
  End Sub

  ''' <summary>
  ''' Same row layout as ExportControls, for source-code texts. The location is the row name when
  ''' there is no source info, "Component, Source 007" for a line without a function, "Component,
  ''' Source Init" when the relative line is 0 or less, and "Component, Source Init+012" otherwise.
  ''' </summary>
  Private Sub ExportSource(MLProject As clsProject, ExlWorksheet As Worksheet, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ByRef Line As Integer)

    Log("Exporting source code texts")

    Dim MList As New List(Of clsLanguageGridRow)
    GetEnabledNodesForProject(MLProject, tgvSourceGlobal.Nodes, MList)
    If MList.Count > 0 Then
      Dim CNt As Integer
      CNt = 0
      RaiseEvent ProgressInit(0, MList.Count)
      RaiseEvent ProgressText(ml_string(1392, "Exporting source code texts"))

      For Each src As clsLanguageGridRow In MList

        If OnlySelectedStatus Then
          If Not mUntranslatedIds.Contains(src.StringId) Then
            'This id is not include in document, do not export
            GoTo NextSourceText
          End If
        End If

        Dim stid As IStringID = MLProject.TranslationStore.GetStringID(src.StringId)

        Dim pd As SourceNodeInfo = CType(src.AssociatedObject, SourceNodeInfo)
        Dim Location As String

        If pd Is Nothing Then
          Location = src.Name
        ElseIf String.IsNullOrEmpty(pd.FunctionName) Then
          Location = String.Format("{0}, Source {1:D3}", src.RelativeComponentName, pd.LineNumber)
        ElseIf pd.RelativeLineNumber <= 0 Then
          Location = String.Format("{0}, Source {1}", src.RelativeComponentName, pd.FunctionName)
        Else
          Location = String.Format("{0}, Source {1}+{2:D3}", src.RelativeComponentName, pd.FunctionName, pd.RelativeLineNumber)
        End If

        Dim Cel As Cell
        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcLocation, Line, ExlWorksheet)
        Cel.CellValue = New CellValue(Location)
        Cel.DataType = CellValues.String
        Cel.StyleIndex = mUtil.CellFormat_Location_Code

        'Comment
        If stid IsNot Nothing Then mUtil.InsertTextCellInWorksheetWithFormat(enumWorksheetColumns.wcComment, Line, ExlWorksheet, stid.Comment, mUtil.CellFormat_CommentText)

        'StringID. Just to have a reference in case there are duplicate entries
        mUtil.InsertNumericCellInWorksheet(enumWorksheetColumns.wcStringId, Line, ExlWorksheet, src.StringId)

        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcMultiple, Line, ExlWorksheet)
        ' Same usage rule as in ExportControls.
        If mUsageMap(src.StringId) = 1 Then
          Cel.CellValue = New CellValue(ml_string(146, "No"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_DefaultLeftAligned
        Else
          Cel.CellValue = New CellValue(ml_string(145, "Yes"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_MultipleUsageTrue
        End If

        Log("Text from {0} at excel line number {1}", Location, Line)

        For Each Lang As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected)

          Dim Tr As ITranslation
          Tr = MLProject.TranslationStore.TranslationForIDAndLang(src.StringId, Lang.IetfTag)
          ' Same fallback rule as in ExportControls.
          If Tr Is Nothing Then
            If UseResourceFallback Then
              Dim Res As String
              Res = Lang.FallbackIetfTagInProject(MLProject)
              If HasContent(Res) Then
                Tr = MLProject.TranslationStore.TranslationForIDAndLang(src.StringId, Res)
              End If
            End If
          End If

          If Tr IsNot Nothing OrElse UseResourceFallback Then
            Dim Col As Integer
            Dim CelFormat As Integer
            Dim Val As String

            Col = Lang.ExcelColumn
            CelFormat = mUtil.CellFormat_LanguageText

            If Tr Is Nothing Then
              Val = src.OriginalText
            Else
              Val = Tr.Text
            End If

            If HasContent(Val) Then
              If UseEscapeSequences Then
                Val = Escape(Val, enumProgrammingLanguage.clExcelExport, False)
              End If
            End If

            Log("Cell ({0},{1}) = {2}", Line, Col, Val)

            If UseBackgroundColour AndAlso Not Tr Is Nothing Then
              'Set cell colour acording to translation status
              CelFormat = mUtil.GetCellFormatForStatus(Tr.Status)
            End If

            Cel = mUtil.InsertCellInWorksheet(Col, Line, ExlWorksheet)
            Cel.CellValue = New CellValue(Val)
            Cel.DataType = CellValues.String
            Cel.StyleIndex = CelFormat

          End If

        Next

        Line += 1

NextSourceText:
        CNt += 1
        RaiseEvent ProgressValue(CNt)
      Next src
    End If
  End Sub

  ''' <summary>
  ''' Same row layout for the optional resource nodes of the resources grid, with the location
  ''' "Component, Resource FullName".
  ''' </summary>
  Private Sub ExportAdditionalResources(MLProject As clsProject, ExlWorksheet As Worksheet, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ByRef Line As Integer)
    Log("Exporting additional resource texts")

    Dim Cnt As Integer
    Dim Cel As Cell

    Dim Res As New List(Of clsLanguageGridRow)
    GetEnabledOptionalNodesForProject(MLProject, tgvResourcesGlobal.Nodes, Res)
    If Res.Count > 0 Then
      Cnt = 0
      RaiseEvent ProgressInit(0, Res.Count)
      RaiseEvent ProgressText(ml_string(1393, "Exporting additional resources"))

      For Each rs As clsLanguageGridRow In Res
        Dim Location As String

        If OnlySelectedStatus Then
          If Not mUntranslatedIds.Contains(rs.StringId) Then
            'This id is not include in document, do not export
            GoTo NextResourceText
          End If
        End If

        Log("Resource {0} at line number {1}", rs.FullName, Line)

        'Info from StringID table
        Dim stid As IStringID = MLProject.TranslationStore.GetStringID(rs.StringId)

        Location = String.Format("{0}, Resource {1}", rs.RelativeComponentName, rs.FullName)

        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcLocation, Line, ExlWorksheet)
        Cel.CellValue = New CellValue(Location)
        Cel.DataType = CellValues.String
        Cel.StyleIndex = mUtil.CellFormat_Location_Resource

        'Comment
        If stid IsNot Nothing Then mUtil.InsertTextCellInWorksheetWithFormat(enumWorksheetColumns.wcComment, Line, ExlWorksheet, stid.Comment, mUtil.CellFormat_CommentText)

        'StringID. Just to have a reference in case there are duplicate entries
        mUtil.InsertNumericCellInWorksheet(enumWorksheetColumns.wcStringId, Line, ExlWorksheet, rs.StringId)

        Cel = mUtil.InsertCellInWorksheet(enumWorksheetColumns.wcMultiple, Line, ExlWorksheet)
        If mUsageMap(rs.StringId) = 1 Then
          Cel.CellValue = New CellValue(ml_string(146, "No"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_DefaultLeftAligned
        Else
          Cel.CellValue = New CellValue(ml_string(145, "Yes"))
          Cel.DataType = CellValues.String
          Cel.StyleIndex = mUtil.CellFormat_MultipleUsageTrue
        End If

        For Each Lang As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected)

          Dim Tr As ITranslation
          Tr = MLProject.TranslationStore.TranslationForIDAndLang(rs.StringId, Lang.IetfTag)
          If Tr Is Nothing Then
            If UseResourceFallback Then
              Dim Res2 As String
              Res2 = Lang.FallbackIetfTagInProject(MLProject)
              If HasContent(Res2) Then
                Tr = MLProject.TranslationStore.TranslationForIDAndLang(rs.StringId, Res2)
              End If
            End If
          End If

          If Tr IsNot Nothing OrElse UseResourceFallback Then
            Dim Col As Integer
            Dim CelFormat As Integer
            Dim Val As String

            Col = Lang.ExcelColumn
            CelFormat = mUtil.CellFormat_LanguageText

            If Tr Is Nothing Then
              Val = rs.OriginalText
            Else
              Val = Tr.Text
            End If

            If HasContent(Val) Then
              If UseEscapeSequences Then
                Val = Escape(Val, enumProgrammingLanguage.clExcelExport, False)
              End If
            End If

            Log("Cell ({0},{1}) = {2}", Line, Col, Val)

            If UseBackgroundColour AndAlso Not Tr Is Nothing Then
              'Set cell colour acording to translation status
              CelFormat = mUtil.GetCellFormatForStatus(Tr.Status)
            End If

            Cel = mUtil.InsertCellInWorksheet(Col, Line, ExlWorksheet)
            Cel.CellValue = New CellValue(Val)
            Cel.DataType = CellValues.String
            Cel.StyleIndex = CelFormat

          End If

        Next

        Line += 1

NextResourceText:
        Cnt += 1
        RaiseEvent ProgressValue(Cnt)

      Next
    End If
  End Sub


  ''' <summary>
  ''' Writes the standard format into the sheet WorksheetName of DestinationFile, a new workbook
  ''' when the file does not exist; an existing sheet of that name is overwritten.
  ''' </summary>
  Public Function ExportToWorksheet(MLProject As clsProject, DestinationFile As String, WorksheetName As String, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet
    ' OpenWorksheetForExport hands back the document ByRef; the Finally block closes it even when
    ' writing fails. There is no Catch, so errors reach the caller, and True is returned only
    ' after both saves.
    Log("Excel standard format export started (OpenXML)")
    Dim Doc As SpreadsheetDocument = Nothing
    Try
      Dim SheetPart As WorksheetPart = mUtil.OpenWorksheetForExport(DestinationFile, WorksheetName, Doc)
      ' The style sheet is created before any cell refers to the CellFormat indexes.
      mUtil.CreateStyleSheet(Doc.WorkbookPart)
      ExportToOpenWorkbook(MLProject, SheetPart, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences)
      SheetPart.Worksheet.Save()
      Doc.WorkbookPart.Workbook.Save()
    Finally
      If Doc IsNot Nothing Then Doc.Close()
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Replaces the sheet's content: the header line, then the controls, source and resource texts.
  ''' </summary>
  Public Sub ExportToOpenWorkbook(MLProject As clsProject, ExlSheet As WorksheetPart, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook
    ' Uses are counted over all grids, so the Multiple usage column covers every section.
    mUsageMap = CreateUsageMap(MLProject)

    ' The original language is left out of the languages an ID must be translated in.
    If OnlySelectedStatus Then
      Dim LanguageList As New List(Of String)
      For Each lang As MyCultureInfo In MLProject.Languages
        If lang.Selected AndAlso Not MLProject.IsOriginalLanguage(lang) Then
          LanguageList.Add(lang.IetfTag)
        End If
      Next
      ' Used IDs are checked against the selected non-original languages only.
      mUntranslatedIds = ListOfUntranslatedIds(MLProject.TranslationStore, ListOfUsedIDs(MLProject), LanguageList)
    End If

    Dim Sheet As Worksheet = ExlSheet.Worksheet
    Dim Data As SheetData = Sheet.GetFirstChild(Of SheetData)()
    ' Existing rows are cleared instead of replacing the element, and the old Columns element is
    ' removed. The new one is inserted before SheetData because the worksheet schema requires cols
    ' to precede sheetData.
    If Data Is Nothing Then
      Data = Sheet.AppendChild(New SheetData())
    Else
      Data.RemoveAllChildren()
    End If
    Dim OldColumns As Columns = Sheet.GetFirstChild(Of Columns)()
    If OldColumns IsNot Nothing Then OldColumns.Remove()
    Dim ExlColumns As New Columns()
    Sheet.InsertBefore(ExlColumns, Data)

    ' Data rows start under the header; each section continues where the previous one stopped.
    Dim Line As Integer = 2
    ' Headers come first because they assign the language columns. Line is passed ByRef, so each
    ' section starts where the previous one stopped.
    WriteColumnHeaders(MLProject, Sheet, ExlColumns)
    ExportControls(MLProject, Sheet, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences, Line)
    ExportSource(MLProject, Sheet, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences, Line)
    ExportAdditionalResources(MLProject, Sheet, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences, Line)
  End Sub


  ''' <summary>
  ''' Workbook-level reading is not offered by this format, which handles a single worksheet.
  ''' </summary>
  Public Function GetLanguagesFromWorkbook(MLProject As clsProject, Book As WorkbookPart) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
    Return Nothing
  End Function

  Public Sub ImportFromWorkbook(MLProject As clsProject, Book As WorkbookPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook

  End Sub


End Class
