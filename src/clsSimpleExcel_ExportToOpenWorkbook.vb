' Fills an open worksheet in the single-sheet layout: string IDs go down column 1 from row 3, then
' one column per selected language, then a comments column. A Hashtable records the row of each ID
' so that each later column places its texts by ID. A language column takes texts from its own
' culture, and can fall back to the neutral parent culture and then to the original language.
' Progress counts one step per ID in each language column and in the comments column.
Partial Friend Class clsSimpleExcel

    Public Sub ExportToOpenWorkbook(ByVal MLProject As clsProject, _
                                    ByVal ExlSheet As Object, _
                                    ByVal UseResourceFallback As Boolean, _
                                    ByVal OnlySelectedStatus As Boolean, _
                                    ByVal UseBackgroundColour As Boolean, _
                                    ByVal UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook

        Dim dctOriginalStrings, dctFallbackStrings, dctNeutralCultureStrings As Dictionary(Of Integer, ITranslation)
        Dim intRow, intColumn As Integer
        Dim hshRowByID As New Hashtable
        Dim lngProjLanguageId, lngStringId As Integer
        Dim strText, strVisibleName, strIetfTag As String
        Dim cinfLanguage As System.Globalization.CultureInfo
        Dim lngColumnCount As Integer
        Dim Cell As Object = Nothing
        Dim fFound As Boolean
        Dim lngStrCount, lngTotalCount As Integer
        Dim lstUsedIDs As List(Of Integer)
        Dim lstStringIDs As List(Of Integer)


        Log("Excel simple format export started")

        ' IDs come from ListOfUsedIDs; with OnlySelectedStatus they are narrowed by
        ' ListOfUntranslatedIds using the tags of languages that are both selected and filtered.
        lstUsedIDs = ListOfUsedIDs(MLProject)

        lngColumnCount = 0
        For Each Lang As MyCultureInfo In MLProject.Languages
            If Lang.Selected Then
                lngColumnCount += 1
            End If
        Next

        ' With no language selected nothing is written, and only the completion text is raised.
        If lngColumnCount > 0 Then
            Log(CStr(lngColumnCount) & " Languages")

            ' When exportsing just the selected translations, then check whether there
            ' are any with selected status. This speeds the transfer of only a 
            ' few translations to a translator

            If OnlySelectedStatus Then
                Dim lstStatus As New List(Of String)

                For Each Lang As MyCultureInfo In MLProject.Languages
                    If Lang.Selected AndAlso Lang.Filtered Then
                        lstStatus.Add(Lang.IetfTag)
                    End If
                Next

                lstStringIDs = ListOfUntranslatedIds(MLProject.TranslationStore, lstUsedIDs, lstStatus)
            Else
                lstStringIDs = lstUsedIDs
            End If


            ExlSheet.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft

            Log("Write string IDs to first column")
            hshRowByID.Clear()

            intRow = 3

            ' Each ID takes the next row from row 3 on, and Hashtable.Add throws on a repeated
            ' key, so the list must hold each ID once. Example: IDs 10, 20 and 30 go to rows 3, 4
            ' and 5, and intRow ends at 6.
            For Each lngStringId In lstStringIDs
                hshRowByID.Add(lngStringId, intRow)
                ExlSheet.Cells(intRow, 1) = lngStringId

                intRow += 1
            Next

            Log("Initialise the progress bar")

            ' Continuing the example, 3 IDs and 2 languages give a progress maximum of 3 * (2 + 1)
            ' = 9, where the extra column is for comments.
            lngStrCount = intRow - 3
            lngTotalCount = 0

            RaiseEvent ProgressInit(0, lngStrCount * (lngColumnCount + 1))
            RaiseEvent ProgressText(MLString.ml_string(338, "Exporting"))

            ' Only read strings for the original language. 
            ' The strings for the creation language are copied to the resx files and
            ' are used as fallback

            If UseResourceFallback Then
                ' The original-language map serves as the last fallback only when
                ' UseResourceFallback is set and an original language is defined.
                If MLProject.OriginalLanguageDefined Then
                    Log("Read strings in original language for resource fallback: " & MLProject.OriginalCultureInfo.EnglishName)
                    dctFallbackStrings = MLProject.TranslationStore.TranslationsMapForLang(MLProject.OriginalIetfTag)
                Else
                    dctFallbackStrings = Nothing
                End If
            Else
                dctFallbackStrings = Nothing
            End If

            intColumn = 2

            For Each Lang As MyCultureInfo In MLProject.Languages
                If Lang.Selected Then
                    lngProjLanguageId = Lang.ProjLanguageId
                    strVisibleName = Lang.VisibleName
                    strIetfTag = Lang.IetfTag
                    cinfLanguage = Lang.CultureInfo

                    RaiseEvent ProgressText(strVisibleName)

                    Log("Start export: " & strVisibleName)

                    ' Store local language name
                    ExlSheet.Cells(1, intColumn) = strVisibleName

                    ' Row 2 is what GetLanguagesFromWorksheet reads back to identify the column's
                    ' language.
                    If ExportIetfTag Then
                        ExlSheet.Cells(2, intColumn) = strIetfTag
                    Else
                        ExlSheet.Cells(2, intColumn) = lngProjLanguageId
                    End If

                    ' Define the width of each column

                    ExlSheet.Columns(intColumn).ColumnWidth = 25

                    Cell = ExlSheet.Cells(1, intColumn)
                    Cell.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 192, 192, 192))
                    Cell.Font.Size = 18

                    ' ------------------------------------------------------------------------------------------------

                    dctOriginalStrings = MLProject.TranslationStore.TranslationsMapForLang(strIetfTag)

                    ' A parent map is read only for a specific culture whose parent is not the
                    ' invariant culture. Example: de-AT falls back to de, while de itself gets no
                    ' parent map.
                    If UseResourceFallback AndAlso _
                       Not cinfLanguage.IsNeutralCulture AndAlso _
                       cinfLanguage.Parent IsNot Globalization.CultureInfo.InvariantCulture Then
                        dctNeutralCultureStrings = MLProject.TranslationStore.TranslationsMapForLang(cinfLanguage.Parent.Name)
                    Else
                        dctNeutralCultureStrings = Nothing
                    End If

                    fFound = False

                    ' Hashtable keys do not come back in insertion order, but each text goes to
                    ' the row stored for its ID, so placement is unaffected.
                    For Each objStringId As System.Object In hshRowByID.Keys
                        lngStringId = CInt(objStringId)
                        strText = ""
                        fFound = False
                        intRow = CInt(hshRowByID(objStringId))

                        ' Texts are looked up in this culture first, then the neutral parent, then
                        ' the original language. Only an exact match gets the status background
                        ' colour, and an ID found nowhere is written as an empty cell.
                        If dctOriginalStrings.ContainsKey(lngStringId) Then
                            ' Complete text in specific culture
                            strText = dctOriginalStrings.Item(lngStringId).Text
                            fFound = True

                            Log("StringID: " & CStr(lngStringId) & " - " & strText)

                            If UseBackgroundColour Then
                                Cell = ExlSheet.Cells(intRow, intColumn)
                                Cell.Interior.Color = OLECvt.ToOleColor(GetStatusColourExcel(dctOriginalStrings.Item(lngStringId).Status))
                            End If
                        End If

                        If dctNeutralCultureStrings IsNot Nothing AndAlso _
                           Not fFound AndAlso _
                           dctNeutralCultureStrings.ContainsKey(lngStringId) Then
                            ' Fall back to neutral culture within same language
                            strText = dctNeutralCultureStrings.Item(lngStringId).Text
                            fFound = True

                            Log("StringID: " & CStr(lngStringId) & " - (Fallback to neutral) - " & strText)
                        End If

                        If dctFallbackStrings IsNot Nothing AndAlso _
                           Not fFound AndAlso _
                           dctFallbackStrings.ContainsKey(lngStringId) Then
                            ' Use original language strings as fallback
                            strText = dctFallbackStrings.Item(lngStringId).Text

                            Log("StringID: " & CStr(lngStringId) & " - (Fallback to original) - " & strText)

                        End If

                        ' Escaping happens before the first-character test, so the test sees the
                        ' text exactly as it will be written.
                        If strText.Length > 0 Then
                            If UseEscapeSequences Then
                                strText = Escape(strText, enumProgrammingLanguage.clExcelExport, False)
                            End If

                            ' A text starting with an apostrophe, an equals sign or a digit gets a
                            ' leading apostrophe, so Excel keeps it as literal text rather than
                            ' reading a formula or number; Excel does not display that apostrophe.
                            Select Case strText.Chars(0)
                                Case "'"c, "="c
                                    strText = "'" & strText
                                    Log("Leading inverted comma added for Excel")
                                Case Else
                                    If Char.IsDigit(strText.Chars(0)) Then
                                        strText = "'" & strText
                                        Log("Leading inverted comma added for Excel")
                                    End If
                            End Select
                        End If
                        ExlSheet.Cells(intRow, intColumn) = strText
                        lngTotalCount += 1
                        RaiseEvent ProgressValue(lngTotalCount)
                    Next

                    ' Rows 1 to count + 2 span both header rows and every ID row; border indices 7
                    ' and 10 are the left and right edges, and line style 1 is a continuous line.
                    With ExlSheet.Range(ExlSheet.Cells(1, intColumn), ExlSheet.Cells(hshRowByID.Keys.Count + 2, intColumn))
                        .Borders(7).LineStyle = 1
                        .Borders(10).LineStyle = 1
                    End With

                    ' Data cells are unlocked so they stay editable when the sheet is protected,
                    ' and they wrap long texts.
                    With ExlSheet.Range(ExlSheet.Cells(3, intColumn), ExlSheet.Cells(hshRowByID.Keys.Count + 2, intColumn))
                        .Locked = False
                        .WrapText = True
                    End With

                    intColumn += 1

                End If
            Next Lang

            ' Export comments
            ' ========================================

            RaiseEvent ProgressText(MLString.ml_string(1113, "Comments"))
            Log("Start export of comments")
            ' The comments column follows the last language column, and its row 2 is left empty.
            ExlSheet.Cells(1, intColumn) = MLString.ml_string(1103, "Comment")
            ExlSheet.Cells(2, intColumn) = ""

            ' Define the width of each column

            ExlSheet.Columns(intColumn).ColumnWidth = 50

            Cell = ExlSheet.Cells(1, intColumn)
            Cell.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 192, 192, 192))
            Cell.Font.Size = 18

            For Each objStringId As Object In hshRowByID.Keys
                lngStringId = CInt(objStringId)


                Dim itmStringID As IStringID
                Dim strComment As String

                ' A comment is written only for an ID the store knows and only when it has
                ' content; progress still advances for every ID.
                itmStringID = MLProject.TranslationStore.GetStringID(lngStringId)

                If itmStringID IsNot Nothing Then
                    strComment = itmStringID.Comment

                    If HasContent(strComment) Then
                        intRow = CInt(hshRowByID(objStringId))
                        ExlSheet.Cells(intRow, intColumn) = strComment
                        Log("StringID {0} - Comment {1}", lngStringId, strComment)
                    End If

                End If

                lngTotalCount += 1
                RaiseEvent ProgressValue(lngTotalCount)
            Next

            With ExlSheet.Range(ExlSheet.Cells(1, intColumn), ExlSheet.Cells(hshRowByID.Keys.Count + 2, intColumn))
                .Borders(7).LineStyle = 1
                .Borders(10).LineStyle = 1
            End With

            With ExlSheet.Range(ExlSheet.Cells(3, intColumn), ExlSheet.Cells(hshRowByID.Keys.Count + 2, intColumn))
                .Locked = False
                .WrapText = True
                ' Comments are set in italics to set them apart from the translations.
                .Font.Italic = True
            End With

        End If
        RaiseEvent ProgressText(MLString.ml_string(1541, "Export complete"))

    End Sub

End Class
