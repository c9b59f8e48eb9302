' Stores and drops per-language translations of project strings in the project's translation store
' (mTranslationStore), and mirrors each change into the global database gdb when GlobalDBStoreAll
' is set. It also regenerates the language-list declarations inside the project's own source
' files. StoreText, DropText and DropText2 always write the store first. They then flag the
' project and the affected language dirty, the latter through MarkLanguageDirty, and only after
' that touch gdb, so a gdb failure does not undo the store change. In gdb, texts are compared with
' their '&' accelerator markers removed, and translations are linked to the original through a
' shared global string ID. The two GenSupportedCulturesList methods build VB, C# or C++
' declarations from mLanguages through SupportedCulturesDefinition and
' SupportedCultureObjectsDefinition, and put them into the target file through the code model.
Option Strict Off

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports EnvDTE
Imports EnvDTE80
Imports Translation_Base.gdb
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell
Imports System.Collections.ObjectModel

Partial Class clsProject
  Implements IEditableObject, INotifyPropertyChanged, IDisposable

  ''' <summary>
  ''' Chooses the smart-device template in GenSupportedCulturesListInLangSelect, but only for
  ''' managed projects that are not WPF.
  ''' </summary>
  Private mSmartDeviceProject As Boolean
  ''' <summary>
  ''' When set, GenSupportedCulturesListInLangSelect picks the WPF VB or C# template before looking
  ''' at the managed or device flags; for a WPF C++ project no template is chosen and TargetFile
  ''' stays Nothing.
  ''' </summary>
  Private mWPFProject As Boolean


  ''' <summary>
  ''' Decides the syntax of every generated declaration and comment marker; a value other than VB,
  ''' C# or C++ makes the definition builders return an empty string.
  ''' </summary>
  Private mProgrammingLanguage As enumProgrammingLanguage

  'The original (translated from) language

  Private mMlHideString As String

#Region "Translations"
  ''' <summary>
  ''' Store a text in the translation file.
  ''' </summary>
  ''' <param name="StringID">The ID for the translated text.</param>
  ''' <param name="mci">The culture for which the text is stored.</param>
  ''' <param name="Text">The actual text (already translated) to store.</param>
  ''' <param name="TranslationStatus">The initial status of the translation</param>
  ''' <returns>The status of adding the translation to the translation store.</returns>
  ''' <remarks>If anything goes wrong while storing to the global database, an error is shown
  ''' and the method continues.</remarks>
  Function StoreText(ByVal StringID As Integer, ByVal mci As MyCultureInfo, ByVal Text As String,
                      ByVal TranslationStatus As ITranslation.enumTranslationStatus) _
                      As ITranslationStore.AddTranslationStatus

    ' AddTranslation fills this with the text that the new translation replaced, if there was one;
    ' it is used below to find the old text's row in gdb.
    Dim PreviousTranslatedText As String = Nothing
    ' Both are read back after AddTranslation. eStatus is returned to the caller, and
    ' IdenticalText skips all dirty marking and gdb work; ePrevStatus is the status the replaced
    ' translation had.
    Dim eStatus As ITranslationStore.AddTranslationStatus
    Dim ePrevStatus As ITranslation.enumTranslationStatus

    ' Without a license, a culture other than the original is stored only when LicenseCheck
    ' accepts this status; otherwise nothing changes and Cancelled is returned. The test compares
    ' object references, so an equal culture held in a different MyCultureInfo object counts as
    ' non-original.
    If Not modLicenseCalc.IsLicensed AndAlso mci IsNot mOriginalCulture AndAlso Not LicenseCheck(TranslationStatus) Then
      Return ITranslationStore.AddTranslationStatus.Cancelled
    End If

    'Are there ever cases where we get here and there is no string with the right ID?
    'Nevertheless we have had this strange bug reported.
    'Therefore on occurance of this error, I try to fix it.
    If mTranslationStore.GetStringID(StringID) Is Nothing Then
      Log("Fixing unexpected error by adding new StringID {0} to project database", StringID)
      ' Guarantees that AddTranslation below has a string ID to attach the text to.
      mTranslationStore.NewStringID(StringID)
    End If

    Log("StoreText ID={0}, IetfTag={1}, Text = {2}", StringID, mci.CultureInfo.Name, Text)
    ' The language key passed here is the IETF tag, whereas the lookups in this file use
    ' CultureInfo.Name; the last three arguments are read again after the call.
    Dim NewTranslation As ITranslation = mTranslationStore.AddTranslation(StringID, mci.IetfTag, Text, _
                                                                          TranslationStatus,
                                                                          PreviousTranslatedText,
                                                                          eStatus, ePrevStatus)
    ' With ImportSetStatusOfAllTexts on, Excel imports for non-original cultures have
    ' tsExcelImport set explicitly on the returned translation; the original culture keeps
    ' whatever AddTranslation gave it.
    If TranslationStatus = ITranslation.enumTranslationStatus.tsExcelImport AndAlso
            AddInSettings.ImportSetStatusOfAllTexts AndAlso mci IsNot mOriginalCulture Then
      mTranslationStore.SetTranslationStatus(NewTranslation, ITranslation.enumTranslationStatus.tsExcelImport)
    End If

    ' Assigned before the gdb work, so the caller still gets the store result when gdb raises,
    ' because the Catch below only shows the error.
    StoreText = eStatus

    If eStatus <> ITranslationStore.AddTranslationStatus.IdenticalText Then
      ' Managed projects flag both the project and the specific language. Unmanaged projects flag
      ' only the project, and only for statuses other than imported localization and original
      ' text.
      If mManagedCode Then
        Dirty = True
        MarkLanguageDirty(mci)
      Else
        'In unmanaged code the resources might also be repeated
        'So simply make the project Dirty, so the project resources
        'are rewritten when the project is closed.
        If TranslationStatus <> ITranslation.enumTranslationStatus.tsImportedLocalization AndAlso _
                TranslationStatus <> ITranslation.enumTranslationStatus.tsOriginalText Then
          Dirty = True
        End If
      End If
    End If

    ' When the replaced translation was out of date, the previous-text comment for this string ID
    ' is checked again.
    If ePrevStatus = ITranslation.enumTranslationStatus.tsOutOfDate Then
      CheckPreviousTextComment(StringID)
    End If

    Try
      ' The translation is mirrored to gdb only when all of these hold: it is a real change, an
      ' original culture is known, and the text did not itself come from gdb or online
      ' translation. In addition, gdb must exist, GlobalDBStoreAll must be set, and the text must
      ' be 1 to MaxTextLength characters long.
      If eStatus <> ITranslationStore.AddTranslationStatus.IdenticalText AndAlso mOriginalCulture IsNot Nothing AndAlso
            TranslationStatus <> ITranslation.enumTranslationStatus.tsGlobalDatabase AndAlso
            TranslationStatus <> ITranslation.enumTranslationStatus.tsOnlineTranslation AndAlso
            gdb IsNot Nothing AndAlso AddInSettings.GlobalDBStoreAll _
            AndAlso Text.Length > 0 AndAlso Text.Length <= gdb.GeneralTexts.MaxTextLength Then
        ' Store the translation in the global database too

        Dim ExistingTextsForLanguage As Integer
        Dim TrimmedOriginalText As String
        Dim StoredStringId As Integer
        Dim TrimmedText As String
        Dim StoredTextID As Integer
        Dim bPreferredTranslation As Boolean = False


        'For all translations except Global database translations, make sure that the neutral translations
        'are also in the file.
        mOriginalCulture.AddNeutralToGdb()
        ' Makes sure that both the original's neutral language and the target language exist in
        ' gdb before any rows that refer to them are looked up or added.
        mci.AddToGdb()

        ' When only one text exists for this ID, there is no original and translation pair to
        ' link, so gdb is left alone.
        If mTranslationStore.CountForId(StringID) >= 2 Then
          ' Get original text
          Dim rsOriginal As ITranslation = mTranslationStore.TranslationForIDAndLang(StringID, mOriginalCulture.CultureInfo.Name)
          If rsOriginal IsNot Nothing Then
            TrimmedOriginalText = rsOriginal.Text  ' Defined in GDB as original text
            If Not String.IsNullOrEmpty(TrimmedOriginalText) AndAlso TrimmedOriginalText.Length <= gdb.GeneralTexts.MaxTextLength Then

              ' Only the first '&' is removed (start 1, count 1), so "&File && Edit" becomes "File
              ' && Edit"; the translated text below loses every '&'.
              TrimmedOriginalText = Replace(TrimmedOriginalText, "&", "", 1, 1)

              ' An original that consisted of a single '&' is now empty and is not stored.
              If Not String.IsNullOrEmpty(TrimmedOriginalText) Then
                gdb.GeneralTexts.Clear()
                ' The original is looked up under the neutral language ID; the first matching
                ' row's StringID becomes the global ID that links every translation of this
                ' original.
                gdb.GeneralTexts_FillByNeutralIDAndText(mOriginalCulture.GdbNeutralId, TrimmedOriginalText)
                If gdb.GeneralTexts.Count > 0 Then
                  StoredStringId = gdb.GeneralTexts(0).StringID
                  Log("Found in GDB with global string ID {0} for neutral language ID 0x{1:X8}", StoredStringId, mOriginalCulture.GdbNeutralId)
                Else
                  ' Add the original text to GDB too
                  mOriginalCulture.AddToGdb()
                  Dim rowLanguage As IGdbLanguagesRow = gdb.Languages.FindByLanguageID(mOriginalCulture.GdbLanguageId)
                  StoredTextID = -1
                  StoredStringId = -1
                  ' -1 marks both IDs as not yet assigned when they are handed to SaveString;
                  ' StoredStringId is read again below as the global ID.
                  Call gdb.SaveString(StoredStringId, StoredTextID, rowLanguage, TrimmedOriginalText)
                End If

                ' Resets the text ID, because from here on StoredTextID must refer to the
                ' translation's row, not to a row of the original.
                StoredTextID = -1 ' Default value

                If Not String.IsNullOrEmpty(PreviousTranslatedText) Then
                  PreviousTranslatedText = Replace(PreviousTranslatedText, "&", "", 1, 1)
                End If
                TrimmedText = Text.Replace("&", "")
                Dim TrimmedPreviousText As String
                ' A missing previous text is looked up as an empty string, which normally matches
                ' no row.
                If PreviousTranslatedText Is Nothing Then
                  TrimmedPreviousText = ""
                Else
                  TrimmedPreviousText = PreviousTranslatedText.Replace("&", "")
                End If
                ' Position of the first '&' in the untrimmed text: "Sa&ve" gives 2. A value of -1
                ' means there is no accelerator, and it is stored as null.
                Dim iAcceleratorPosition As Integer = Text.IndexOf("&"c)

                ' When this language has no text yet under the global ID, the new text becomes the
                ' preferred translation.
                ExistingTextsForLanguage = gdb.GeneralTexts_GetCountForStringIDAndLanguageID(mci.GdbLanguageId, StoredStringId)
                If ExistingTextsForLanguage = 0 Then
                  bPreferredTranslation = True
                Else
                  ' Found global string ID

                  ' Now find if there is already a translation
                  Dim GeneralDeletedText As IGdbGeneralTexts = gdb.GeneralTexts_GetDataByStringIDAndLanguageIDAndText(StoredStringId,
                                                                                                mci.GdbLanguageId,
                                                                                                TrimmedPreviousText)

                  ' GeneralDeletedText holds rows with the previous text, and GeneralText holds
                  ' rows that already contain the new text, both for this global ID and language.
                  Dim GeneralText As IGdbGeneralTexts = gdb.GeneralTexts_GetDataByStringIDAndLanguageIDAndText(StoredStringId,
                                                                                                mci.GdbLanguageId,
                                                                                                TrimmedText)

                  ' Every row after the first is deleted as a duplicate; if any deleted row was
                  ' preferred, bPreferredTranslation carries that flag over to the row that is
                  ' kept.
                  If GeneralDeletedText.Count > 1 Then
                    For i As Integer = GeneralDeletedText.Count - 1 To 1 Step -1
                      If GeneralDeletedText(i).PreferredTranslation Then
                        bPreferredTranslation = True
                      End If
                      GeneralDeletedText(i).DeleteMe()
                    Next
                  End If

                  If GeneralText.Count > 1 Then
                    For i As Integer = GeneralText.Count - 1 To 1 Step -1
                      If GeneralText(i).PreferredTranslation Then
                        bPreferredTranslation = True
                      End If
                      GeneralText(i).DeleteMe()
                    Next
                  End If

                  ' The new text is already in gdb, so its first row is kept. An old-text row is
                  ' removed only when it belongs to a different global ID, and the kept row's
                  ' preferred flag is overwritten with bPreferredTranslation.
                  If GeneralText.Count > 0 Then
                    If GeneralDeletedText.Count > 0 AndAlso
                        GeneralDeletedText(0).StringID <> GeneralText(0).StringID Then
                      ' Unlike what we usually have, the old text has another StringID.
                      ' Really old text in the database from an earlier, badly synchronized version.
                      Log("Removing old text from GDB")
                      If GeneralDeletedText(0).PreferredTranslation Then
                        bPreferredTranslation = True
                      End If
                      GeneralDeletedText(0).DeleteMe()
                    End If

                    GeneralText(0).PreferredTranslation = bPreferredTranslation
                    StoredTextID = GeneralText(0).TextID
                  ElseIf GeneralDeletedText.Count > 0 Then
                    Log("Replacing old text in GDB")
                    GeneralDeletedText(0).LanguageText = TrimmedText

                    If iAcceleratorPosition < 0 Then
                      GeneralDeletedText(0).SetAcceleratorPositionNull()
                    Else
                      GeneralDeletedText(0).AcceleratorPosition = iAcceleratorPosition
                    End If

                    GeneralDeletedText(0).PreferredTranslation = bPreferredTranslation
                    StoredTextID = GeneralDeletedText(0).TextID

                  Else
                    ' We just removed a preferred translation, we now have no translations left.
                    ExistingTextsForLanguage = 0
                  End If

                  ' Writing both tables back commits the deletions and edits made above.
                  gdb.GeneralTexts_Update(GeneralDeletedText)
                  gdb.GeneralTexts_Update(GeneralText)

                End If

                ' End with:
                If ExistingTextsForLanguage = 0 Then
                  ' Removes the rows left in the shared GeneralTexts table by the earlier lookups
                  ' before the new row is added to it.
                  gdb.GeneralTexts.Clear()
                  Log("Adding new record to GDB")

                  ' Now there is no record in database and we can add the global string
                  Dim rowLanguage As IGdbLanguagesRow = gdb.Languages.FindByLanguageID(mci.GdbLanguageId)
                  Dim rowStringID As IGdbGeneralIdsRow
                  ' Takes the first GeneralIds row for the global ID; the code relies on that row
                  ' existing, because any error here ends in the Catch below.
                  rowStringID = gdb.GeneralIds_GetDataByStringID(StoredStringId)(0)
                  Dim drGeneralText As IGdbGeneralTextsRow = gdb.GeneralTexts.AddGeneralTextsRow(rowStringID,
                                                        rowLanguage,
                                                        TrimmedText,
                                                        iAcceleratorPosition,
                                                        bPreferredTranslation)

                  ' AddGeneralTextsRow receives -1 as an integer, so a text without an accelerator
                  ' has that column set to null afterwards.
                  If iAcceleratorPosition < 0 Then
                    drGeneralText.SetAcceleratorPositionNull()
                  End If
                  gdb.GeneralTexts_Update(drGeneralText)
                  ' The highest TextID is taken as the ID of the row just written, which holds
                  ' only if no other row was added in between.
                  StoredTextID = gdb.GeneralTexts_GetMaxTextID()
                End If

                ' Indexes the words of the translation under the neutral language and the TextID
                ' of the row that was kept, edited or added.
                gdb.AddWordIndex(TrimmedText, mci.GdbNeutralId, mci.CultureInfo, StoredTextID)

              End If
            End If
          End If
        End If

      End If
    Catch ex As Exception
      ' Any gdb error is only displayed; the change to the translation store, the dirty flags and
      ' the return value all stand.
      Using frmError As New frmError
        frmError.ShowError(ex, "Error storing to global database")
      End Using
    End Try
  End Function

  ''' <summary>
  ''' Drop an existing string translation.
  ''' </summary>
  ''' <param name="StringID"></param>
  ''' <param name="mci"></param>
  ''' <returns>True, if there was a translation to drop.</returns>
  ''' <remarks></remarks>
  Function DropText(ByVal StringID As Integer, ByVal mci As MyCultureInfo) As Boolean

    ' Reads mOriginalCulture without a check, so it must be set before a drop; a missing original
    ' translation gives an empty original text, which DropText2 treats as a reason to skip gdb.
    Dim OriginalTranslation As ITranslation = mTranslationStore.TranslationForIDAndLang(StringID, mOriginalCulture.CultureInfo.Name)
    Dim OriginalText As String

    If OriginalTranslation IsNot Nothing Then
      OriginalText = OriginalTranslation.Text
    Else
      OriginalText = ""
    End If

    ' Returns False and changes nothing when this language has no translation for the ID.
    Dim Translation As ITranslation = mTranslationStore.TranslationForIDAndLang(StringID, mci.CultureInfo.Name)
    Dim DeletedText As String

    If Translation IsNot Nothing Then
      DropText = True
      DeletedText = Translation.Text
    Else
      DropText = False
      DeletedText = ""
    End If

    If DropText Then

      ' DropText2 looks the translation up again by ID and culture name; the two texts gathered
      ' here serve only for logging and the gdb cleanup.
      DropText2(StringID, mci, OriginalText, DeletedText)

    End If

  End Function

  ''' <summary>
  ''' Removes the language's translation from the store and flags the project and language dirty.
  ''' With GlobalDBStoreAll set, it then deletes every gdb row of this language that holds the
  ''' deleted text under any global ID whose neutral original matches OriginalText. It can be called
  ''' directly when the caller already has both texts.
  ''' </summary>
  Sub DropText2(ByVal StringID As Integer, ByVal mci As MyCultureInfo, ByVal OriginalText As String, ByVal DeletedText As String)
    Dim translation As ITranslation = mTranslationStore.TranslationForIDAndLang(StringID, mci.CultureInfo.Name)
    If translation IsNot Nothing Then
      Log("Dropping translation << {0} >> for StringID {1} Language {2}", DeletedText, StringID, mci.CultureInfo.DisplayName)
      mTranslationStore.RemoveTranslation(translation)
      Dirty = True
      MarkLanguageDirty(mci)

      ' The gdb cleanup runs only after a translation was actually removed from the store.
      If gdb IsNot Nothing AndAlso AddInSettings.GlobalDBStoreAll Then

        ' Skipped when either text is empty, because an empty text would match nothing meaningful;
        ' also skipped when the target language ID equals the original's neutral ID.
        If OriginalText.Length > 0 AndAlso DeletedText.Length > 0 AndAlso mci.GdbLanguageId <> mOriginalCulture.GdbNeutralId Then

          ' Only the first '&' is stripped from the original text, the same as in StoreText.
          ' The deleted text loses every '&', as the translated text does in StoreText.
          OriginalText = Replace(OriginalText, "&", "", 1, 1)
          DeletedText = DeletedText.Replace("&", "")

          ' Now find if there is already a translation
          Dim GeneralText As IGdbGeneralTexts = gdb.GeneralTexts_GetDataByNeutralIDAndText(mOriginalCulture.GdbNeutralId, OriginalText)

          ' The same original can sit under several global IDs, for example "Open" under IDs 5 and
          ' 9, so the deleted text is searched under each of them.
          For Each row As IGdbGeneralTextsRow In GeneralText
            Dim rowGeneralDeletedText As IGdbGeneralTexts = gdb.GeneralTexts_GetDataByStringIDAndLanguageIDAndText(row.StringID,
                                             mci.GdbLanguageId,
                                             DeletedText)

            For Each foundRow As IGdbGeneralTextsRow In rowGeneralDeletedText
              foundRow.DeleteMe()
            Next
            ' Commits the deletions for this global ID before the next one is searched.
            gdb.GeneralTexts_Update(rowGeneralDeletedText)
          Next

        End If

      End If

    End If
  End Sub
#End Region

  ''' <summary>
  ''' Marks the project's own language of mci's tag dirty, which may not be the object the caller
  ''' passes in; a project without that language marks the object passed in.
  ''' </summary>
  Private Sub MarkLanguageDirty(ByVal mci As MyCultureInfo)
    ' GetByIetfTag returning Nothing makes the If fall back to the passed object, so some language
    ' object is always flagged.
    Dim ProjectLanguage As MyCultureInfo = If(mLanguages.GetByIetfTag(mci.IetfTag), mci)
    ProjectLanguage.Dirty = True
  End Sub

  ''' <summary>
  ''' Appends an #include of the named header to the end of stdafx.h unless the name already occurs
  ''' there; without stdafx.h, the user is asked by message to add the include by hand.
  ''' </summary>
  Sub IncludeMlHeaderFile(ByVal MLHeaderName As String)
    Dim pi As ProjectItem = FindStdAfxH()
    If pi Is Nothing Then
      clsMessage.ShowMessage(String.Format(MLString.ml_string(1210, "The Multi-Language header file {0}{1}{0} has not been added to the project, because Multi-Language could not find the file stdafx.h. {0}You will have to add an include statement for this file."), vbCrLf, MLHeaderName),
                             MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
      Exit Sub
    End If
    Using tvw As New TextViewWrapper(pi, False)
      Dim ep1 As EditPoint = tvw.StartEditPoint

      ' The search is a plain pattern from the start of the file, so any occurrence of the name,
      ' even in a comment, counts as already included.
      If Not ep1.FindPattern(MLHeaderName) Then
        oDte.ExecuteCommand("File.OpenFile """ & pi.FileNames(0) & """", "")
        ep1.EndOfDocument()
        ' The leading line break places the include on its own line even when the file does not
        ' end with one.
        tvw.InsertLine(ep1, vbCrLf & "#include " & """" & MLHeaderName & """")
        tvw.Save()
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Strips mBaseDirectory and its separator: with base "C:\Proj", "C:\Proj\Forms\a.vb" becomes
  ''' "Forms\a.vb". A path outside the base, including "C:\Project2\x", is returned unchanged,
  ''' because the separator is part of the test.
  ''' </summary>
  Function GetRelativePath(ByVal FullPath As String) As String

    ' StartsWith is case-sensitive here, so a path that differs from the base only in letter case
    ' is treated as outside and returned whole.
    If FullPath.StartsWith(If(mBaseDirectory.EndsWith("\"), mBaseDirectory, mBaseDirectory & IO.Path.DirectorySeparatorChar)) Then
      If mBaseDirectory.EndsWith("\") Then
        GetRelativePath = FullPath.Substring(mBaseDirectory.Length)
      Else
        GetRelativePath = FullPath.Substring(mBaseDirectory.Length + 1)
      End If
    Else
      GetRelativePath = FullPath
    End If
  End Function

  ''' <summary>
  ''' Builds one declaration listing the CultureInfo names of mLanguages in their order. For
  ''' example, C# with en-US and de-DE, not private, gives: public static string[] SupportedCultures
  ''' = { "en-US", "de-DE" } ; Native C++ ignores IsPrivate and wraps each name in _T().
  ''' </summary>
  Private Function SupportedCulturesDefinition(ByVal IsPrivate As Boolean) As String
    Dim sb As New StringBuilder()

    Dim Culture As MyCultureInfo
    ' First suppresses the separator before the first name; an empty language list gives "{  }"
    ' with no entries.
    Dim First As Boolean = True
    Select Case mProgrammingLanguage
      Case enumProgrammingLanguage.clVisualBasic

        sb.Append(If(IsPrivate, "Private ", "Public "))

        sb.Append("SupportedCultures() As String = { ")
        For Each Culture In mLanguages
          If First Then
            First = False
          Else
            sb.Append(", ")
          End If
          sb.Append("""")
          sb.Append(Culture.CultureInfo.Name)
          sb.Append("""")
        Next
        sb.Append(" }")
      Case enumProgrammingLanguage.clCSharp

        sb.Append(If(IsPrivate, "private ", "public "))

        sb.Append("static string[] SupportedCultures = { ")
        For Each Culture In mLanguages
          If First Then
            First = False
          Else
            sb.Append(", ")
          End If
          sb.Append("""")
          sb.Append(Culture.CultureInfo.Name)
          sb.Append("""")
        Next
        sb.Append(" } ;")
      Case enumProgrammingLanguage.clCpp

        ' Managed C++ gets a CLI array with an access label, while native C++ gets a plain TCHAR
        ' pointer array with no access specifier.
        If mManagedCode Then
          sb.Append(If(IsPrivate, "private: ", "public: "))

          sb.Append("static array<String^>^ SupportedCultures = { ")
          For Each Culture In mLanguages
            If First Then
              First = False
            Else
              sb.Append(", ")
            End If
            sb.Append("""")
            sb.Append(Culture.CultureInfo.Name)
            sb.Append("""")
          Next
          sb.Append(" } ;")
        Else
          sb.Append("const TCHAR*  SupportedCultures[] = { ")
          For Each Culture In mLanguages
            If First Then
              First = False
            Else
              sb.Append(", ")
            End If
            sb.Append("_T(""")
            sb.Append(Culture.CultureInfo.Name)
            sb.Append(""")")
          Next
          sb.Append(" } ;")
        End If
    End Select
    Return sb.ToString

  End Function

  ''' <summary>
  ''' Builds a public collection of CultureInfo objects, one per project language, for VB and C#;
  ''' any other language, C++ included, gets an empty string.
  ''' </summary>
  Private Function SupportedCultureObjectsDefinition() As String

    Dim sb As New StringBuilder()

    Dim Culture As MyCultureInfo
    Dim First As Boolean = True
    Select Case mProgrammingLanguage
      Case enumProgrammingLanguage.clVisualBasic

        sb.Append("Public SupportedCultureObjects As New ObservableCollection(Of CultureInfo)() From { ")

        For Each Culture In mLanguages
          If First Then
            First = False
          Else
            sb.Append(", ")
          End If
          sb.Append("New CultureInfo(""")
          sb.Append(Culture.CultureInfo.Name)
          sb.Append(""")")
        Next
        sb.Append(" }")
      Case enumProgrammingLanguage.clCSharp

        sb.Append("public static ObservableCollection<CultureInfo> SupportedCultureObjects = new ObservableCollection<CultureInfo> { ")
        For Each Culture In mLanguages
          If First Then
            First = False
          Else
            sb.Append(", ")
          End If
          sb.Append("new CultureInfo(""")
          sb.Append(Culture.CultureInfo.Name)
          sb.Append(""")")
        Next
        sb.Append(" } ;")

    End Select
    Return sb.ToString
  End Function

  ''' <summary>
  ''' Insert the code to hardcode the list of languages into the file mlLangSel.vb(cs)(h)
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub GenSupportedCulturesListInLangSelect()

    Dim Hide As String = String.Empty
    Select Case mProgrammingLanguage
      Case enumProgrammingLanguage.clVisualBasic
        Hide = " '" & mMlHideString
      Case enumProgrammingLanguage.clCSharp
        Hide = " //" & mMlHideString
      Case enumProgrammingLanguage.clCpp
        Hide = " //" & mMlHideString
    End Select

    Dim TargetFile As String = Nothing

    ' Template precedence is WPF first, then unmanaged C++, then smart device, then the plain
    ' managed templates; only the template's file name is used to find the project item.
    If mWPFProject Then
      Select Case mProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          TargetFile = AddInSettings.WpfVbLangSelectTemplate
        Case enumProgrammingLanguage.clCSharp
          TargetFile = AddInSettings.WpfCsLangSelectTemplate
      End Select
    Else
      If Not mManagedCode Then
        TargetFile = AddInSettings.Unmanaged_SelectTemplate_cpp
      Else
        If mSmartDeviceProject Then
          Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              TargetFile = AddInSettings.SD_VBLangSelectTemplate
            Case enumProgrammingLanguage.clCSharp
              TargetFile = AddInSettings.SD_CSLangSelectTemplate
          End Select
        Else
          Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              TargetFile = AddInSettings.VBLangSelectTemplate
            Case enumProgrammingLanguage.clCSharp
              TargetFile = AddInSettings.CSLangSelectTemplate
            Case enumProgrammingLanguage.clCpp
              TargetFile = AddInSettings.CPPLangSelectTemplate_h
          End Select
        End If
      End If
    End If
    Dim fn As String = System.IO.Path.GetFileName(TargetFile)

    ' When the project has no item with that file name, nothing is changed.
    Dim pi As ProjectItem = GetPit(fn)
    If pi Is Nothing Then
      Exit Sub
    End If

    CheckOutProjectItem(pi)

    Using tvw As New TextViewWrapper(pi, False)
      Dim p1 As EditPoint

      If pi.FileCodeModel Is Nothing Then
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile."), fn),
                               MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Exit Sub
      End If
      ' Only an existing SupportedCultures variable is replaced, in its private form; unlike the
      ' ml module, nothing is inserted when the variable is absent.
      Dim ce As CodeElement = RecursiveFindCodeElement("SupportedCultures", vsCMElement.vsCMElementVariable,
                                                       pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
      If ce IsNot Nothing Then
        p1 = ce.StartPoint.CreateEditPoint()
        tvw.ReplaceText(p1, ce.EndPoint, SupportedCulturesDefinition(True), 0)
        tvw.SaveConditional()
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Insert the code to hardcode the list of languages into the file ml.vb, ml.cs or .h
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub GenSupportedCulturesListInMlStringModule()

    ' The marker is appended to every inserted line, starting with the language's comment sign so
    ' that it becomes a trailing comment.
    Dim Hide As String = String.Empty
    Select Case mProgrammingLanguage
      Case enumProgrammingLanguage.clVisualBasic
        Hide = " '" & mMlHideString
      Case enumProgrammingLanguage.clCSharp
        Hide = " //" & mMlHideString
      Case enumProgrammingLanguage.clCpp
        Hide = " //" & mMlHideString
    End Select

    Dim mlStringFile As String = MlStringModuleName

    Dim pi As ProjectItem = GetPit(mlStringFile)
    If pi Is Nothing Then
      Exit Sub
    End If

    CheckOutProjectItem(pi)

    Dim ce As CodeElement = Nothing
    Dim ce_Class As CodeElement = Nothing
    Dim p1 As EditPoint = Nothing

    ' Handles up to three declarations in turn on the same buffer: SupportedCultures,
    ' RootNamespace and, for Windows Store apps, SupportedCultureObjects. Each one is replaced in
    ' place when found and otherwise inserted inside its container, and the file is saved once at
    ' the end.
    Using tvw As New TextViewWrapper(pi, False)
      If pi.FileCodeModel Is Nothing Then
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile."), mlStringFile),
                               MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Else
        ce = RecursiveFindCodeElement("SupportedCultures", vsCMElement.vsCMElementVariable,
                                                         pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
        If ce IsNot Nothing Then
          p1 = ce.StartPoint.CreateEditPoint()
          ' In the ml module the public form of the declaration is used.
          tvw.ReplaceText(p1, ce.EndPoint, SupportedCulturesDefinition(False), 0)
        Else
          ' Searches for the container: VB tries module MLString and then ml, C# and managed C++
          ' use class ml, and native C++ uses namespace MultiLang. The same search is repeated for
          ' each declaration below.
          Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              ce_Class = RecursiveFindCodeElement("MLString", vsCMElement.vsCMElementModule,
                                         pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              If ce_Class Is Nothing Then
                ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementModule,
                                         pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              End If
            Case enumProgrammingLanguage.clCSharp
              ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                         pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
            Case enumProgrammingLanguage.clCpp
              If mManagedCode Then
                ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                         pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              Else
                ce_Class = RecursiveFindCodeElement("MultiLang", vsCMElement.vsCMElementNamespace,
                                          pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              End If
          End Select
          If ce_Class Is Nothing Then
            clsMessage.ShowMessage(String.Format("Failed to find position in ""{0}"" at which to insert the SupportedCultures array.", mlStringFile),
                                   MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
          Else
            ' The insert goes at the start of the container's closing line, indented two spaces
            ' deeper than that line; a closing "    End Module" gives six spaces of indentation.
            p1 = ce_Class.EndPoint.CreateEditPoint
            p1.StartOfLine()

            Dim RegexWhiteSpace As New Regex("^\s*")
            Dim WhiteSpace As String
            Dim Whites As Match = RegexWhiteSpace.Match(p1.GetText(p1.LineLength))
            WhiteSpace = Whites.Value & "  "

            tvw.InsertLine(p1, WhiteSpace & SupportedCulturesDefinition(False) & Hide)
          End If
        End If

        ' RootNamespace is written only when the project reports one; for an unrecognised language
        ' the definition is an empty string.
        Dim strNS As String = Me.RootNamespace
        If strNS IsNot Nothing Then

          Dim RootNamespaceDefinition As String

          Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              RootNamespaceDefinition = "Private RootNamespace As String = """ & strNS & """"
            Case enumProgrammingLanguage.clCSharp
              RootNamespaceDefinition = "private static string RootNamespace = """ & strNS & """ ;"
            Case enumProgrammingLanguage.clCpp
              If mManagedCode Then
                RootNamespaceDefinition = "private: static String^ RootNamespace = """ & strNS & """ ;"
              Else
                RootNamespaceDefinition = "const TCHAR*  RootNamespace = _T(""" & strNS & """) ;"
              End If
            Case Else
              RootNamespaceDefinition = ""
          End Select

          RootNamespaceDefinition = RootNamespaceDefinition

          ce = RecursiveFindCodeElement("RootNamespace", vsCMElement.vsCMElementVariable,
                                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
          If ce IsNot Nothing Then
            p1 = ce.StartPoint.CreateEditPoint()
            tvw.ReplaceText(p1, ce.EndPoint, RootNamespaceDefinition, 0)
          Else
            Select Case mProgrammingLanguage
              Case enumProgrammingLanguage.clVisualBasic
                ce_Class = RecursiveFindCodeElement("MLString", vsCMElement.vsCMElementModule,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                If ce_Class Is Nothing Then
                  ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementModule,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                End If
              Case enumProgrammingLanguage.clCSharp
                ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              Case enumProgrammingLanguage.clCpp
                If mManagedCode Then
                  ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                Else
                  ce_Class = RecursiveFindCodeElement("MultiLang", vsCMElement.vsCMElementNamespace,
                                            pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                End If
            End Select
            If ce_Class Is Nothing Then
              clsMessage.ShowMessage(String.Format("Failed to find position in ""{0}"" at which to insert the RootNamespace name.", mlStringFile),
                                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
              p1 = ce_Class.EndPoint.CreateEditPoint
              p1.StartOfLine()

              Dim RegexWhiteSpace As New Regex("^\s*")
              Dim WhiteSpace As String
              Dim Whites As Match = RegexWhiteSpace.Match(p1.GetText(p1.LineLength))
              WhiteSpace = Whites.Value & "  "

              tvw.InsertLine(p1, WhiteSpace & RootNamespaceDefinition & Hide)
            End If
          End If
        End If

        ' Windows Store apps also get the SupportedCultureObjects collection, which is replaced or
        ' inserted with the same container search.
        If mWindowsStoreApp Then
          ce = RecursiveFindCodeElement("SupportedCultureObjects", vsCMElement.vsCMElementVariable,
                                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
          If ce IsNot Nothing Then
            p1 = ce.StartPoint.CreateEditPoint()
            tvw.ReplaceText(p1, ce.EndPoint, SupportedCultureObjectsDefinition(), 0)
          Else
            Select Case mProgrammingLanguage
              Case enumProgrammingLanguage.clVisualBasic
                ce_Class = RecursiveFindCodeElement("MLString", vsCMElement.vsCMElementModule,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                If ce_Class Is Nothing Then
                  ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementModule,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                End If
              Case enumProgrammingLanguage.clCSharp
                ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
              Case enumProgrammingLanguage.clCpp
                If mManagedCode Then
                  ce_Class = RecursiveFindCodeElement("ml", vsCMElement.vsCMElementClass,
                                           pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                Else
                  ce_Class = RecursiveFindCodeElement("MultiLang", vsCMElement.vsCMElementNamespace,
                                            pi.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                End If
            End Select
            If ce_Class Is Nothing Then
              clsMessage.ShowMessage(String.Format("Failed to find position in ""{0}"" at which to insert the SupportedCultureObjects collection.", mlStringFile),
                                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
              p1 = ce_Class.EndPoint.CreateEditPoint
              p1.StartOfLine()

              Dim RegexWhiteSpace As New Regex("^\s*")
              Dim WhiteSpace As String
              Dim Whites As Match = RegexWhiteSpace.Match(p1.GetText(p1.LineLength))
              WhiteSpace = Whites.Value & "  "

              tvw.InsertLine(p1, WhiteSpace & SupportedCultureObjectsDefinition() & Hide)
            End If
          End If
        End If
      End If
      ' Runs whether or not the code model was available, after all replacements and insertions
      ' into the buffer.
      tvw.SaveConditional()
    End Using

  End Sub


End Class
