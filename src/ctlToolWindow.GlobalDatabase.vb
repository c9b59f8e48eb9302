' Fills missing translations for a project from a shared global database and writes the project's
' translations back into it. FindGlobalTranslations walks every enabled grid row and looks up its
' original text, or failing that one of its existing translations. On a hit it copies the
' database's texts into the languages that still lack one, through UpdateLanguageString.
' FindGlobalTextsNewStringID does the same for a single row, storing directly through the project.
' SaveAllToGlobalDB goes the other way: it matches or creates a global string ID for each
' original-language text and inserts every translation of that string with its accelerator
' position and word index. All of these share the gdb object's tables, which each query refills
' before they are read.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Data.SqlServerCe
Imports System.Data.SQLite
Imports MultiLang.MLTranslate
Imports MultiLangMessageBox
Imports System.Data.Common
Imports System.Globalization

Partial Public Class ctlToolWindow
    Inherits UserControl

#Region "Nested types"

#End Region

#Region "Variables"

#End Region

#Region "Global variables"


#End Region

    ' Find global translations
    Private Sub FindGlobalTranslations(ByVal MLProject As clsProject)
        ' The Try/Finally makes ShowProjectsList run on every exit path, including the early Exit
        ' Sub statements for a missing original language, a missing database or a cancelled
        ' update.
        Try
            Log("FindGlobalTranslations")
            Dim OriginalLanguage As MyCultureInfo = MLProject.OriginalLanguage
            Dim Cancelled As Boolean = False

            ' Get original language GDB-IDs
            Dim OriginalLanguageID As Integer
            Dim OriginalNeutralID As Integer, LanguageID As Integer, NeutralID As Integer
            Dim GetGlobalStringId As Integer, Text As String, NewText As String

            Dim AllEnabledNodes As List(Of clsLanguageGridRow), GlobalText As String
            Dim EnabledLanguageCount As Integer

            ' This count includes the original language, so a node is complete only when it has a
            ' stored text for every project language, the original included.
            EnabledLanguageCount = MLProject.Languages.Count

            If OriginalLanguage Is Nothing Then Exit Sub
            If gdb Is Nothing Then Exit Sub

            ' Reset at the start of each run so an apply-to-all choice left from an earlier run is
            ' not reused for these updates.
            MultiUseInfo.ApplyToAll = False

            ' Find enabled nodes to update
            AllEnabledNodes = GetEnabledNodesForProjectAllGrids(MLProject)

            Log("{0} enabled nodes", AllEnabledNodes.Count)

            ' Languages with no fallback tag go first and those with a fallback tag after them. A
            ' base language filled earlier in the pass can then be seen by the fallback comparison
            ' further down, as long as its update has reached the store.
            If AllEnabledNodes.Count > 0 Then
                Dim sorted As List(Of MyCultureInfo) = New List(Of MyCultureInfo)
                Dim sorted2 As List(Of MyCultureInfo) = New List(Of MyCultureInfo)
                For Each language As MyCultureInfo In MLProject.Languages
                    If Not MLProject.IsOriginalLanguage(language) Then
                        If language.FallbackIetfTag.Length = 0 Then
                            sorted.Add(language)
                        Else
                            sorted2.Add(language)
                        End If
                    End If
                Next
                sorted.AddRange(sorted2)
                sorted2 = Nothing

                ShowProgressBar()
                ' The bar is sized by node count and advanced once per node, skipped nodes
                ' included, so it ends full.
                InitProgressBar(AllEnabledNodes.Count, ml_string(1224, "Inserting global translations"))

                For Each Node As clsLanguageGridRow In AllEnabledNodes

                    Text = Node.OriginalText

                    If Not String.IsNullOrEmpty(Text) Then
                        Dim NumberOfTranslationsInThisNode As Integer = MLProject.TranslationStore.CountForId(Node.StringId)
                        Log("ID={0} Translation count={1} Language count={2} Text={3}", Node.StringId, NumberOfTranslationsInThisNode, EnabledLanguageCount, Text)

                        ' Example: with four project languages and four stored texts for this ID,
                        ' nothing is missing and the database is not queried at all.
                        If NumberOfTranslationsInThisNode < EnabledLanguageCount Then

                            OriginalLanguageID = OriginalLanguage.GdbLanguageId
                            OriginalNeutralID = OriginalLanguage.GdbNeutralId

                            ' Only the first ampersand is removed (start 1, count 1), so "&Save &&
                            ' Exit" is searched as "Save && Exit".
                            GlobalText = Replace(Text, "&", "", 1, 1)

                            ' Cleared first because the fill below is skipped for an empty text,
                            ' and stale rows from the previous node would otherwise be taken as a
                            ' match.
                            gdb.GeneralTexts.Clear()

                            If Not String.IsNullOrEmpty(GlobalText) Then
                                Log("Search GDB for LanguageID={0} Text={1}", OriginalNeutralID, GlobalText)
                                gdb.GeneralTexts_FillByNeutralIDAndText(OriginalNeutralID, GlobalText)
                            End If

                            ' When the original text is unknown to the database, each non-original
                            ' translation of this node is tried in turn, and the first one that
                            ' matches wins. OriginalNeutralID is overwritten here but reloaded at
                            ' the top of the next node.
                            If gdb.GeneralTexts.Count = 0 Then
                                Log("Not found")
                                For Each Tr As ITranslation In MLProject.TranslationStore.TranslationsForID(Node.StringId)
                                    If Not MLProject.IsOriginalLanguage(Tr.IetfTag) Then
                                        Dim lang As MyCultureInfo = MLProject.Languages.GetByIetfTag(Tr.IetfTag)
                                        If lang IsNot Nothing Then
                                            OriginalNeutralID = lang.GdbNeutralId
                                            GlobalText = Tr.Text
                                            If Not String.IsNullOrEmpty(GlobalText) Then
                                                GlobalText = Replace(GlobalText, "&", "", 1, 1)
                                                ' Checked again because stripping the ampersand can
                                                ' leave nothing, as with a text that is just "&".
                                                If Not String.IsNullOrEmpty(GlobalText) Then
                                                    gdb.GeneralTexts_FillByNeutralIDAndText(OriginalNeutralID, GlobalText)
                                                    If gdb.GeneralTexts.Count > 0 Then
                                                        Log("Found LanguageID={0} Text={1}", OriginalNeutralID, GlobalText)
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            If gdb.GeneralTexts.Count > 0 Then

                                ' Only the first matching row is used; its string ID selects the
                                ' group of texts that holds all languages for that entry.
                                GetGlobalStringId = gdb.GeneralTexts.Item(0).StringID
                                Log("Getting translations for global database string ID = {0}", GetGlobalStringId)
                                gdb.GeneralTextsNeutral_FillByStringIDPreferredOnly(GetGlobalStringId)

                                For Each language As MyCultureInfo In sorted
                                    LanguageID = language.GdbLanguageId
                                    NeutralID = language.GdbNeutralId

                                    ' Existing translations are never overwritten; only languages
                                    ' with no stored text for this ID are filled.
                                    If MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, language.IetfTag) Is Nothing Then
                                        ' No translation available in file for this language
                                        Log("Looking for translation with LanguageID {0}", LanguageID)
                                        ' An exact language match is preferred. Only when none
                                        ' exists is any row sharing the language's neutral ID
                                        ' accepted, so a regional variant can take its neutral
                                        ' language's text.
                                        Dim rows() = gdb.GeneralTextsNeutral.Select("LanguageID = " & LanguageID)

                                        If rows.Length = 0 Then
                                            Log("Looking for translation with NeutralID {0}", NeutralID)
                                            rows = gdb.GeneralTextsNeutral.Select("NeutralID = " & NeutralID)
                                        End If

                                        If rows.Length > 0 Then
                                            Log("Found")
                                            ' The accelerator form is chosen only when the
                                            ' project's original text has an ampersand, so
                                            ' menu-style strings keep a mnemonic and plain strings
                                            ' do not gain one.
                                            If Text.Contains("&") Then
                                                NewText = rows(0).TextWithAccelerator
                                            Else
                                                NewText = rows(0).LanguageText
                                            End If

                                            ' Trailing whitespace is trimmed only when at least
                                            ' five spaces end the text: "Save     " becomes
                                            ' "Save", while "Save  " is kept as it is.
                                            If NewText.EndsWith("     ") Then
                                                NewText = NewText.TrimEnd
                                            End If

                                            Log("New text = {0}", NewText)

                                            Dim TranslationForLanguage As ITranslation = Nothing
                                            ' The tag returned here is empty when the language has
                                            ' no fallback, and then no comparison text is looked
                                            ' up.
                                            Dim fallbackIetfLanguageTag As String = language(MLProject)
                                            If fallbackIetfLanguageTag.Length > 0 Then
                                                ' Check if new translation is the same as the translation for the fall-back language
                                                TranslationForLanguage = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, fallbackIetfLanguageTag)
                                            End If
                                            ' A database text equal to the fallback language's
                                            ' stored text is not written, since the fallback
                                            ' already supplies it.
                                            If TranslationForLanguage Is Nothing OrElse NewText <> TranslationForLanguage.Text Then
                                                UpdateLanguageString(Node, NewText, ITranslation.enumTranslationStatus.tsGlobalDatabase, language, True, enumMultipleUsageBehaviour.MultipleUsageAlwaysForGlobalOrOnline, False, Cancelled)
                                                ' The store collects each dirty form's rows itself, not only this last string's.
                                                DirtyNodes = Nothing
                                                If Cancelled Then
                                                    Exit Sub
                                                End If
                                            Else
                                                Log("Not using this translation, because it is identical to fallback text for language {0}", fallbackIetfLanguageTag)
                                            End If

                                        Else
                                            Log("Not Found")
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    End If

                    IncrementProgressBar()
                Next
            End If

        Finally
            ' Runs after every path through the method, so the projects list is shown again even
            ' when the search stopped early.
            ShowProjectsList()
        End Try
    End Sub

    ''' <summary>
    ''' Single-row version of the global lookup: it searches only by the original text, not by
    ''' existing translations. It writes with MLProject.StoreText rather than UpdateLanguageString.
    ''' </summary>
    Private Sub FindGlobalTextsNewStringID(ByVal Node As clsLanguageGridRow)

        Dim MLProject As clsProject = Node.MLProject

        Dim OriginalLanguage As MyCultureInfo = MLProject.OriginalLanguage
        Dim OriginalLanguageID As Integer
        Dim OriginalNeutralID As Integer, LanguageID As Integer, NeutralID As Integer
        Dim GetGlobalStringId As Integer
        Dim Text As String, GlobalText As String

        Dim origStringID As Integer = Node.StringId
        Dim origText As String = Node.OriginalText

        If OriginalLanguage Is Nothing Then Exit Sub
        If gdb Is Nothing Then Exit Sub
        ' An empty original text gives nothing to search for.
        If origText.Length = 0 Then Return

        ' Stops when the stored translation count already reaches the language count, the same
        ' completeness test as in FindGlobalTranslations.
        If MLProject.Languages.Count <= MLProject.TranslationStore.CountForId(origStringID) Then
            Exit Sub
        End If

        ' Sort language list
        Dim sorted As List(Of MyCultureInfo) = New List(Of MyCultureInfo)
        ' Same ordering as in FindGlobalTranslations: languages without a fallback tag first, then
        ' those with one.
        Dim sorted2 As List(Of MyCultureInfo) = New List(Of MyCultureInfo)
        For Each language As MyCultureInfo In MLProject.Languages
            If Not MLProject.IsOriginalLanguage(language) Then
                If language.FallbackIetfTag.Length = 0 Then
                    sorted.Add(language)
                Else
                    sorted2.Add(language)
                End If
            End If
        Next
        sorted.AddRange(sorted2)
        sorted2 = Nothing

        OriginalLanguageID = OriginalLanguage.GdbLanguageId
        OriginalNeutralID = OriginalLanguage.GdbNeutralId
        GlobalText = Replace(origText, "&", "", 1, 1)

        ' This searches the neutral texts table directly and reads its first row, unlike
        ' FindGlobalTranslations, which goes through GeneralTexts first.
        gdb.GeneralTextsNeutral_FillByNeutralIDAndText(OriginalNeutralID, GlobalText)

        If gdb.GeneralTextsNeutral.Count > 0 Then

            GetGlobalStringId = gdb.GeneralTextsNeutral.Item(0).StringID
            gdb.GeneralTextsNeutral_FillByStringIDPreferredOnly(GetGlobalStringId)

            For Each language As MyCultureInfo In sorted
                LanguageID = language.GdbLanguageId
                NeutralID = language.GdbNeutralId

                If MLProject.TranslationStore.TranslationForIDAndLang(origStringID, language.IetfTag) Is Nothing Then
                    ' No translation available for this language
                    Dim rows() = gdb.GeneralTextsNeutral.Select("LanguageID = " & LanguageID)
                    ' Exact language ID first, then any row with the same neutral ID.
                    If rows.Length = 0 Then
                        rows = gdb.GeneralTextsNeutral.Select("NeutralID = " & NeutralID)
                    End If

                    If rows.Length > 0 Then
                        ' The accelerator form is used only when the original text carries an
                        ' ampersand.
                        If origText.Contains("&") Then
                            Text = rows(0).TextWithAccelerator
                        Else
                            Text = rows(0).LanguageText
                        End If

                        ' Only runs of five or more trailing spaces cause trimming.
                        If Text.EndsWith("     ") Then
                            Text = Text.TrimEnd
                        End If

                        Dim TranslationForLanguage As ITranslation = Nothing
                        Dim fallbackIetfLanguageTag As String = language(MLProject)
                        If fallbackIetfLanguageTag.Length > 0 Then
                            ' Check if new translation is the same as the translation for the fall-back language
                            TranslationForLanguage = MLProject.TranslationStore.TranslationForIDAndLang(origStringID, fallbackIetfLanguageTag)
                        End If
                        ' Skips a text identical to the fallback language's stored translation.
                        If TranslationForLanguage Is Nothing OrElse Text <> TranslationForLanguage.Text Then
                            ' A cancelled store ends the method at once, leaving languages later
                            ' in the sorted list unfilled.
                            If MLProject.StoreText(origStringID, language, Text, ITranslation.enumTranslationStatus.tsGlobalDatabase) = ITranslationStore.AddTranslationStatus.Cancelled Then Return
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ' Save all translations to global database
    Private Sub SaveAllToGlobalDB(ByVal MLProject As clsProject)
        Try
            ' Without a database connection the user is warned, and nothing is saved.
            If gdb Is Nothing Then
                clsMessage.ShowMessage(ml_string(867, "Global database not available. Database file or connection string must be configured via the Multi-Language for Visual Studio setup dialog."), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim OriginalLanguageID As Integer = MLProject.OriginalLanguage.GdbLanguageId
            Dim OriginalNeutralID As Integer = MLProject.OriginalLanguage.GdbNeutralId

            ' Make sure all languages are available in the global database
            For Each ProjectLanguage As MyCultureInfo In MLProject.Languages
                ProjectLanguage.AddToGdb()
            Next

            ' Driven by the original-language texts only; the other languages are reached through
            ' each text's string ID further down.
            Dim LanguageSpecificTranslations As System.Collections.Generic.ICollection(Of ITranslation) = MLProject.TranslationStore.TranslationsForLang(MLProject.OriginalIetfTag, ITranslationStore.SortTranslations.stNone)
            Dim Text As String, GlobalId As Integer, Lang As MyCultureInfo
            Dim LanguageID As Integer, i As Integer, Insert As Boolean
            Dim ErrorString As String, NewTextId As Integer, StringID As Integer

            ShowProgressBar()
            InitProgressBar(LanguageSpecificTranslations.Count, ml_string(597, "Saving translations to Global Database"))

            For Each Tr As ITranslation In LanguageSpecificTranslations
                StringID = Tr.ID
                Text = Tr.Text
                If Not String.IsNullOrEmpty(Text) Then
                    Text = Replace(Text, "&", "", 1, 1)
                    If Not String.IsNullOrEmpty(Text) Then
                        gdb.GeneralTexts_FillByNeutralIDAndText(OriginalNeutralID, Text)
                        ' Choosing the global ID among matches: a row in the exact original
                        ' language wins at once. Otherwise the last row in the neutral language is
                        ' kept, and otherwise the first row. For rows in the order neutral, other,
                        ' exact, the ID passes from the first row to the third.
                        If gdb.GeneralTexts.Count > 0 Then
                            GlobalId = -1
                            For Each GeneralTextsRow As IGdbGeneralTextsRow In gdb.GeneralTexts
                                If GeneralTextsRow.LanguageID = OriginalLanguageID Then
                                    GlobalId = GeneralTextsRow.StringID
                                    Exit For
                                ElseIf GeneralTextsRow.LanguageID = OriginalNeutralID Then
                                    GlobalId = GeneralTextsRow.StringID
                                ElseIf GlobalId = -1 Then
                                    GlobalId = GeneralTextsRow.StringID
                                End If
                            Next
                        Else
                            ' An original text not yet in the database gets a new global string
                            ' ID.
                            GlobalId = gdb.NewStringId(OriginalLanguageID)
                        End If

                        For Each lt As ITranslation In MLProject.TranslationStore.TranslationsForID(StringID)
                            Text = lt.Text
                            Lang = MLProject.Languages.GetByIetfTag(lt.IetfTag)
                            If Lang Is Nothing Then Continue For
                            LanguageID = Lang.GdbLanguageId
                            ' The accelerator position is taken before the ampersand is stripped.
                            ' In "&Open" it is 0, and the stored text becomes "Open".
                            i = Text.IndexOf("&"c)
                            If i >= 0 Then Text = Replace(Text, "&", "", 1, 1)
                            If Text.Length > 0 Then
                                ' Built before the database calls so the message can name the
                                ' language, global ID and text that failed.
                                ErrorString = "Error saving to global database" & ControlChars.NewLine & _
                                              "Lang=" & LanguageID & ControlChars.NewLine & _
                                              "G-ID=" & GlobalId & ControlChars.NewLine & _
                                              "Text=" & Text
                                ' The catch sits inside the per-translation loop, so an error is
                                ' reported for one text at a time.
                                Try
                                    gdb.GeneralTexts_FillByStringIDAndLanguageIDAndText(GlobalId, LanguageID, Text)
                                    ' An identical text already stored for this string and
                                    ' language means no new row is needed.
                                    If gdb.GeneralTexts.Count = 0 Then
                                        ' No translations are equal to the original (or PreferredOnly is deactivated)
                                        gdb.GeneralTexts_FillByStringIDAndLanguageID(GlobalId, LanguageID)
                                        ' Insert is True only when this string has no row at all
                                        ' for the language yet; it is passed to the new row as its
                                        ' last argument.
                                        If gdb.GeneralTexts.Count = 0 Then
                                            Insert = True
                                        Else
                                            Insert = False
                                        End If
                                        gdb.GeneralIds_FillByStringID(GlobalId)
                                        ' A new row is added only when the global ID row exists to
                                        ' attach it to.
                                        If gdb.GeneralIds.Count > 0 Then
                                            Dim GeneralIdsRow As IGdbGeneralIdsRow = gdb.GeneralIds.Item(0)
                                            Dim LanguagesRow As IGdbLanguagesRow = gdb.Languages.FindByIetfTag(lt.IetfTag)
                                            Dim GeneralTextsRow As IGdbGeneralTextsRow = gdb.GeneralTexts.AddGeneralTextsRow(GeneralIdsRow, LanguagesRow, Text, i, Insert)
                                            ' Texts without an ampersand store a null accelerator
                                            ' position instead of -1.
                                            If i < 0 Then
                                                GeneralTextsRow.SetAcceleratorPositionNull()
                                            End If
                                            gdb.GeneralTexts_Update(GeneralTextsRow)
                                            ' The highest text ID is taken as the ID of the row
                                            ' just written and used to index its words under the
                                            ' language's neutral ID and culture.
                                            NewTextId = gdb.GeneralTexts_GetMaxTextID()
                                            gdb.AddWordIndex(Text, Lang.GdbNeutralId, Lang.CultureInfo, NewTextId)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ShowErrorAndCleanUp(ex, ErrorString, True)
                                End Try
                            End If
                        Next
                    End If
                End If
                ' Advanced once per original-language text, whether or not anything was written
                ' for it.
                IncrementProgressBar()
            Next

        Catch ex As Exception
            ' An error outside the per-translation catch ends the whole save.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        Finally
            ShowProjectsList()
        End Try
    End Sub

#Region "Occurs when language changed"

    ''' <summary>
    ''' Re-applies translated texts to the control by calling ml_UpdateControls.
    ''' </summary>
    Private Sub LanguageChangedHandler()
        ml_UpdateControls()
    End Sub

#End Region

End Class
