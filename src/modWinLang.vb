Imports System.Globalization

''' <summary>
''' Windows language identifiers as RC files write them: "LANGUAGE LANG_GERMAN, SUBLANG_GERMAN_SWISS".
''' A primary language (LANG_) and a sublanguage (SUBLANG_) make the LCID
''' MAKELANGID(lang, sublang) = (sublang &lt;&lt; 10) Or lang, e.g. 0x07 and 0x02 give 0x0807 (de-CH).
''' The names and values are those of the Windows SDK header winnt.h.
''' </summary>
Friend Module modWinLang

    ' One line per primary language: LANG_ name (without prefix), its hex value, then the
    ' sublanguages that belong to it as SUBLANG_ name (without prefix) and value. A language's
    ' other names (e.g. FARSI for PERSIAN) follow with "=".
    Private Const LanguageTable As String =
"AFRIKAANS 36: AFRIKAANS_SOUTH_AFRICA 1
ALBANIAN 1C: ALBANIAN_ALBANIA 1
ALSATIAN 84: ALSATIAN_FRANCE 1
AMHARIC 5E: AMHARIC_ETHIOPIA 1
ARABIC 01: ARABIC_SAUDI_ARABIA 1, ARABIC_IRAQ 2, ARABIC_EGYPT 3, ARABIC_LIBYA 4, ARABIC_ALGERIA 5, ARABIC_MOROCCO 6, ARABIC_TUNISIA 7, ARABIC_OMAN 8, ARABIC_YEMEN 9, ARABIC_SYRIA 10, ARABIC_JORDAN 11, ARABIC_LEBANON 12, ARABIC_KUWAIT 13, ARABIC_UAE 14, ARABIC_BAHRAIN 15, ARABIC_QATAR 16
ARMENIAN 2B: ARMENIAN_ARMENIA 1
ASSAMESE 4D: ASSAMESE_INDIA 1
AZERI 2C =AZERBAIJANI: AZERI_LATIN 1, AZERI_CYRILLIC 2
BASHKIR 6D: BASHKIR_RUSSIA 1
BASQUE 2D: BASQUE_BASQUE 1
BELARUSIAN 23: BELARUSIAN_BELARUS 1
BENGALI 45 =BANGLA: BENGALI_INDIA 1, BENGALI_BANGLADESH 2
BRETON 7E: BRETON_FRANCE 1
BULGARIAN 02: BULGARIAN_BULGARIA 1
CATALAN 03 =VALENCIAN: CATALAN_CATALAN 1, VALENCIAN_VALENCIA 2
CHINESE 04 =CHINESE_SIMPLIFIED: CHINESE_TRADITIONAL 1, CHINESE_SIMPLIFIED 2, CHINESE_HONGKONG 3, CHINESE_SINGAPORE 4, CHINESE_MACAU 5
CORSICAN 83: CORSICAN_FRANCE 1
CROATIAN 1A: CROATIAN_CROATIA 1, CROATIAN_BOSNIA_HERZEGOVINA_LATIN 4
SERBIAN 1A: SERBIAN_LATIN 2, SERBIAN_CYRILLIC 3, SERBIAN_BOSNIA_HERZEGOVINA_LATIN 6, SERBIAN_BOSNIA_HERZEGOVINA_CYRILLIC 7, SERBIAN_SERBIA_LATIN 9, SERBIAN_SERBIA_CYRILLIC 10, SERBIAN_MONTENEGRO_LATIN 11, SERBIAN_MONTENEGRO_CYRILLIC 12
BOSNIAN 1A: BOSNIAN_BOSNIA_HERZEGOVINA_LATIN 5, BOSNIAN_BOSNIA_HERZEGOVINA_CYRILLIC 8
CZECH 05: CZECH_CZECH_REPUBLIC 1
DANISH 06: DANISH_DENMARK 1
DARI 8C: DARI_AFGHANISTAN 1
DIVEHI 65: DIVEHI_MALDIVES 1
DUTCH 13: DUTCH 1, DUTCH_BELGIAN 2
ENGLISH 09: ENGLISH_US 1, ENGLISH_UK 2, ENGLISH_AUS 3, ENGLISH_CAN 4, ENGLISH_NZ 5, ENGLISH_EIRE 6, ENGLISH_SOUTH_AFRICA 7, ENGLISH_JAMAICA 8, ENGLISH_CARIBBEAN 9, ENGLISH_BELIZE 10, ENGLISH_TRINIDAD 11, ENGLISH_ZIMBABWE 12, ENGLISH_PHILIPPINES 13, ENGLISH_INDIA 16, ENGLISH_MALAYSIA 17, ENGLISH_SINGAPORE 18
ESTONIAN 25: ESTONIAN_ESTONIA 1
FAEROESE 38: FAEROESE_FAROE_ISLANDS 1
PERSIAN 29 =FARSI: PERSIAN_IRAN 1
FILIPINO 64: FILIPINO_PHILIPPINES 1
FINNISH 0B: FINNISH_FINLAND 1
FRENCH 0C: FRENCH 1, FRENCH_BELGIAN 2, FRENCH_CANADIAN 3, FRENCH_SWISS 4, FRENCH_LUXEMBOURG 5, FRENCH_MONACO 6
FRISIAN 62: FRISIAN_NETHERLANDS 1
GALICIAN 56: GALICIAN_GALICIAN 1
GEORGIAN 37: GEORGIAN_GEORGIA 1
GERMAN 07: GERMAN 1, GERMAN_SWISS 2, GERMAN_AUSTRIAN 3, GERMAN_LUXEMBOURG 4, GERMAN_LIECHTENSTEIN 5
GREEK 08: GREEK_GREECE 1
GREENLANDIC 6F: GREENLANDIC_GREENLAND 1
GUJARATI 47: GUJARATI_INDIA 1
HAUSA 68: HAUSA_NIGERIA_LATIN 1
HEBREW 0D: HEBREW_ISRAEL 1
HINDI 39: HINDI_INDIA 1
HUNGARIAN 0E: HUNGARIAN_HUNGARY 1
ICELANDIC 0F: ICELANDIC_ICELAND 1
IGBO 70: IGBO_NIGERIA 1
INDONESIAN 21: INDONESIAN_INDONESIA 1
INUKTITUT 5D: INUKTITUT_CANADA 1, INUKTITUT_CANADA_LATIN 2
IRISH 3C: IRISH_IRELAND 2
ITALIAN 10: ITALIAN 1, ITALIAN_SWISS 2
JAPANESE 11: JAPANESE_JAPAN 1
KANNADA 4B: KANNADA_INDIA 1
KAZAK 3F: KAZAK_KAZAKHSTAN 1
KHMER 53: KHMER_CAMBODIA 1
KICHE 86: KICHE_GUATEMALA 1
KINYARWANDA 87: KINYARWANDA_RWANDA 1
KONKANI 57: KONKANI_INDIA 1
KOREAN 12: KOREAN 1
KYRGYZ 40: KYRGYZ_KYRGYZSTAN 1
LAO 54: LAO_LAO 1
LATVIAN 26: LATVIAN_LATVIA 1
LITHUANIAN 27: LITHUANIAN 1
UPPER_SORBIAN 2E: UPPER_SORBIAN_GERMANY 1
LOWER_SORBIAN 2E: LOWER_SORBIAN_GERMANY 2
LUXEMBOURGISH 6E: LUXEMBOURGISH_LUXEMBOURG 1
MACEDONIAN 2F: MACEDONIAN_MACEDONIA 1
MALAY 3E: MALAY_MALAYSIA 1, MALAY_BRUNEI_DARUSSALAM 2
MALAYALAM 4C: MALAYALAM_INDIA 1
MALTESE 3A: MALTESE_MALTA 1
MAORI 81: MAORI_NEW_ZEALAND 1
MAPUDUNGUN 7A: MAPUDUNGUN_CHILE 1
MARATHI 4E: MARATHI_INDIA 1
MOHAWK 7C: MOHAWK_MOHAWK 1
MONGOLIAN 50: MONGOLIAN_CYRILLIC_MONGOLIA 1, MONGOLIAN_PRC 2
NEPALI 61: NEPALI_NEPAL 1, NEPALI_INDIA 2
NORWEGIAN 14: NORWEGIAN_BOKMAL 1, NORWEGIAN_NYNORSK 2
OCCITAN 82: OCCITAN_FRANCE 1
ORIYA 48 =ODIA: ORIYA_INDIA 1
PASHTO 63: PASHTO_AFGHANISTAN 1
POLISH 15: POLISH_POLAND 1
PORTUGUESE 16: PORTUGUESE_BRAZILIAN 1, PORTUGUESE 2
PUNJABI 46: PUNJABI_INDIA 1
QUECHUA 6B: QUECHUA_BOLIVIA 1, QUECHUA_ECUADOR 2, QUECHUA_PERU 3
ROMANIAN 18: ROMANIAN_ROMANIA 1
ROMANSH 17: ROMANSH_SWITZERLAND 1
RUSSIAN 19: RUSSIAN_RUSSIA 1
SAKHA 85 =YAKUT: SAKHA_RUSSIA 1
SAMI 3B: SAMI_NORTHERN_NORWAY 1, SAMI_NORTHERN_SWEDEN 2, SAMI_NORTHERN_FINLAND 3, SAMI_LULE_NORWAY 4, SAMI_LULE_SWEDEN 5, SAMI_SOUTHERN_NORWAY 6, SAMI_SOUTHERN_SWEDEN 7, SAMI_SKOLT_FINLAND 8, SAMI_INARI_FINLAND 9
SANSKRIT 4F: SANSKRIT_INDIA 1
SCOTTISH_GAELIC 91: SCOTTISH_GAELIC 1
SINHALESE 5B: SINHALESE_SRI_LANKA 1
SLOVAK 1B: SLOVAK_SLOVAKIA 1
SLOVENIAN 24: SLOVENIAN_SLOVENIA 1
SOTHO 6C: SOTHO_NORTHERN_SOUTH_AFRICA 1
SPANISH 0A: SPANISH 1, SPANISH_MEXICAN 2, SPANISH_MODERN 3, SPANISH_GUATEMALA 4, SPANISH_COSTA_RICA 5, SPANISH_PANAMA 6, SPANISH_DOMINICAN_REPUBLIC 7, SPANISH_VENEZUELA 8, SPANISH_COLOMBIA 9, SPANISH_PERU 10, SPANISH_ARGENTINA 11, SPANISH_ECUADOR 12, SPANISH_CHILE 13, SPANISH_URUGUAY 14, SPANISH_PARAGUAY 15, SPANISH_BOLIVIA 16, SPANISH_EL_SALVADOR 17, SPANISH_HONDURAS 18, SPANISH_NICARAGUA 19, SPANISH_PUERTO_RICO 20, SPANISH_US 21
SWAHILI 41: SWAHILI_KENYA 1
SWEDISH 1D: SWEDISH 1, SWEDISH_FINLAND 2
SYRIAC 5A: SYRIAC_SYRIA 1
TAJIK 28: TAJIK_TAJIKISTAN 1
TAMAZIGHT 5F: TAMAZIGHT_ALGERIA_LATIN 2
TAMIL 49: TAMIL_INDIA 1, TAMIL_SRI_LANKA 2
TATAR 44: TATAR_RUSSIA 1
TELUGU 4A: TELUGU_INDIA 1
THAI 1E: THAI_THAILAND 1
TIBETAN 51: TIBETAN_PRC 1
TIGRIGNA 73 =TIGRINYA: TIGRIGNA_ERITREA 2
TSWANA 32: TSWANA_SOUTH_AFRICA 1, TSWANA_BOTSWANA 2
TURKISH 1F: TURKISH_TURKEY 1
TURKMEN 42: TURKMEN_TURKMENISTAN 1
UIGHUR 80: UIGHUR_PRC 1
UKRAINIAN 22: UKRAINIAN_UKRAINE 1
URDU 20: URDU_PAKISTAN 1, URDU_INDIA 2
UZBEK 43: UZBEK_LATIN 1, UZBEK_CYRILLIC 2
VIETNAMESE 2A: VIETNAMESE_VIETNAM 1
WELSH 52: WELSH_UNITED_KINGDOM 1
WOLOF 88: WOLOF_SENEGAL 1
XHOSA 34: XHOSA_SOUTH_AFRICA 1
YI 78: YI_PRC 1
YORUBA 6A: YORUBA_NIGERIA 1
ZULU 35: ZULU_SOUTH_AFRICA 1"

    ' Sublanguages that go with every language.
    Private ReadOnly GenericSubLangs As String() = {"SUBLANG_NEUTRAL", "SUBLANG_DEFAULT", "SUBLANG_SYS_DEFAULT"}

    ''' <summary>
    ''' One entry for each SUBLANG_ name in the table. It carries the language it belongs to, so the
    ''' reverse lookup can match the language and sublanguage values together and return both names
    ''' from one entry.
    ''' </summary>
    Private Class SubLang
        Public LangName As String
        Public LangValue As Integer
        Public Name As String
        Public Value As Integer
    End Class

    ''' <summary>
    ''' Holds the table's names, the alias names after "=" (LANG_AZERBAIJANI gives 0x2C),
    ''' LANG_NEUTRAL and LANG_INVARIANT. Lookups ignore case.
    ''' </summary>
    Private mLangValues As Dictionary(Of String, Integer)      ' LANG_ name -> value
    ''' <summary>
    ''' Several languages share one value. This map keeps the name from the earliest table line, so
    ''' 0x1A maps to LANG_CROATIAN, not SERBIAN or BOSNIAN, and 0x2E maps to LANG_UPPER_SORBIAN.
    ''' </summary>
    Private mLangNames As Dictionary(Of Integer, String)       ' value -> first LANG_ name
    Private mSubLangs As Dictionary(Of String, SubLang)        ' SUBLANG_ name -> entry
    ''' <summary>
    ''' Keeps table order, which LangSubLangForLcid depends on because the first match wins. It is
    ''' also the marker that the tables are loaded. A repeated SUBLANG_ name would stay twice in
    ''' this list, while mSubLangs would keep only the later entry.
    ''' </summary>
    Private mSubLangList As List(Of SubLang)

    Private Sub LoadTables()
        ' The four tables are built in locals and assigned only at the end, with this list
        ' assigned last. If parsing throws, the fields stay Nothing and the next call builds the
        ' tables again.
        If mSubLangList IsNot Nothing Then Return
        Dim LangValues As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim LangNames As New Dictionary(Of Integer, String)
        Dim SubLangs As New Dictionary(Of String, SubLang)(StringComparer.OrdinalIgnoreCase)
        Dim SubLangList As New List(Of SubLang)
        ' These two languages have no line in the table, so they are added here.
        LangValues("LANG_NEUTRAL") = 0
        LangNames(0) = "LANG_NEUTRAL"
        LangValues("LANG_INVARIANT") = &H7F
        LangNames(&H7F) = "LANG_INVARIANT"
        ' Splitting on both CR and LF, and dropping empty entries, means CRLF line ends in the
        ' source give no blank lines.
        For Each Line As String In LanguageTable.Split({ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
            ' Parts(0) is the head, such as "AZERI 2C =AZERBAIJANI", and Parts(1) is the list of
            ' sublanguages. A line without a colon would fail when Parts(1) is read.
            Dim Parts As String() = Line.Split(":"c)
            Dim Head As String() = Parts(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim LangName As String = "LANG_" & Head(0)
            ' Language values in the table are hexadecimal, so "1A" gives 26.
            Dim LangValue As Integer = Convert.ToInt32(Head(1), 16)
            LangValues(LangName) = LangValue
            If Not LangNames.ContainsKey(LangValue) Then LangNames(LangValue) = LangName
            ' Every token after the value is an alias. "=AZERBAIJANI" becomes LANG_AZERBAIJANI
            ' with the same value, 0x2C.
            For k As Integer = 2 To Head.Length - 1
                LangValues("LANG_" & Head(k).TrimStart("="c)) = LangValue
            Next
            For Each Item As String In Parts(1).Split(","c)
                Dim NameValue As String() = Item.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Sublanguage values are decimal, unlike language values. "SPANISH_US 21" becomes
                ' SUBLANG_SPANISH_US with value 21 (0x15), tied to LANG_SPANISH 0x0A.
                Dim s As New SubLang With {.LangName = LangName, .LangValue = LangValue, .Name = "SUBLANG_" & NameValue(0), .Value = CInt(NameValue(1))}
                SubLangs(s.Name) = s
                SubLangList.Add(s)
            Next
        Next
        mLangValues = LangValues
        mLangNames = LangNames
        mSubLangs = SubLangs
        mSubLangList = SubLangList
    End Sub

    ''' <summary>A number as RC files write it: decimal, or hexadecimal with 0x.</summary>
    Private Function TryParseNumber(ByVal Token As String, ByRef Value As Integer) As Boolean
        ' Integer.TryParse with HexNumber does not accept the 0x prefix, so the prefix is cut off
        ' first: "0x0C" gives 12. "0x" alone leaves an empty string and fails.
        If Token.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            Return Integer.TryParse(Token.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, Value)
        End If
        Return Integer.TryParse(Token, NumberStyles.Integer, CultureInfo.InvariantCulture, Value)
    End Function

    ''' <summary>
    ''' The LCID and culture for an RC LANGUAGE statement's two tokens (names like LANG_GERMAN and
    ''' SUBLANG_GERMAN_SWISS, or numbers). An unknown name gives LCID 0; a LCID that the system
    ''' knows no culture for gives CultureInfo Nothing.
    ''' </summary>
    Friend Sub LcidAndCultureForLangSubLang(ByVal Lang As String, ByVal SubLang As String, ByRef LCID As Integer, ByRef CultureInfo As CultureInfo)
        ' Each token is tried first as a name and then as a number. The sublanguage is tried first
        ' as a generic name, then as a SUBLANG_ name, then as a number. An empty or unknown token
        ' returns early with LCID 0.
        LoadTables()
        LCID = 0
        CultureInfo = Nothing
        Lang = If(Lang, "").Trim()
        SubLang = If(SubLang, "").Trim()

        Dim LangValue As Integer
        If Not mLangValues.TryGetValue(Lang, LangValue) AndAlso Not TryParseNumber(Lang, LangValue) Then Return
        ' The array order matches the values: SUBLANG_NEUTRAL is 0, SUBLANG_DEFAULT is 1 and
        ' SUBLANG_SYS_DEFAULT is 2. Only these three names are upper-cased here; the dictionary
        ' lookups ignore case themselves.
        Dim SubValue As Integer = Array.IndexOf(GenericSubLangs, SubLang.ToUpperInvariant())
        If SubValue < 0 Then
            Dim Entry As SubLang = Nothing
            If mSubLangs.TryGetValue(SubLang, Entry) Then
                ' Only the sublanguage's value is used, without checking that it belongs to Lang.
                ' LANG_FRENCH with SUBLANG_GERMAN_SWISS gives 0x080C.
                SubValue = Entry.Value
            ElseIf Not TryParseNumber(SubLang, SubValue) Then
                Return
            End If
        End If

        ' LANG_GERMAN 0x07 with SUBLANG_GERMAN_SWISS 2 gives (2 << 10) Or 7 = 0x0807. Numeric
        ' tokens are not masked, so a value wider than 10 bits (language) or 6 bits (sublanguage)
        ' reaches the LCID unchanged.
        LCID = (SubValue << 10) Or LangValue
        ' LANG_NEUTRAL with SUBLANG_NEUTRAL gives 0. The sub returns with LCID 0 and CultureInfo
        ' Nothing without creating a culture, the same result as an unknown name.
        If LCID = 0 Then Return
        Try
            CultureInfo = New CultureInfo(LCID)
        Catch ex As ArgumentException
            CultureInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The LANG_ and SUBLANG_ names for a LCID, e.g. 0x0807 gives LANG_GERMAN and
    ''' SUBLANG_GERMAN_SWISS. A sublanguage without a name of its own gives SUBLANG_NEUTRAL (0) or
    ''' SUBLANG_DEFAULT (1); an unknown language gives two empty strings.
    ''' </summary>
    Friend Sub LangSubLangForLcid(ByVal LCID As Integer, ByRef Lang As String, ByRef SubLang As String)
        LoadTables()
        ' The low 10 bits hold the language and the next 6 bits the sublanguage. Any sort bits
        ' above bit 15 are dropped. 0x0807 gives 7 and 2.
        Dim LangValue As Integer = LCID And &H3FF
        Dim SubValue As Integer = (LCID >> 10) And &H3F
        Lang = String.Empty
        SubLang = String.Empty
        ' Linear search in table order. The entry's own language name is returned, so 0x081A
        ' (0x1A, sublanguage 2) gives LANG_SERBIAN and SUBLANG_SERBIAN_LATIN, while 0x041A gives
        ' LANG_CROATIAN and SUBLANG_CROATIAN_CROATIA.
        For Each s As SubLang In mSubLangList
            If s.LangValue = LangValue AndAlso s.Value = SubValue Then
                Lang = s.LangName
                SubLang = s.Name
                Return
            End If
        Next
        ' TryGetValue sets Lang to Nothing when it fails, which is why Lang is set back to empty.
        ' Both strings are then empty, for example for language 0x3FF.
        If Not mLangNames.TryGetValue(LangValue, Lang) Then
            Lang = String.Empty
            Return
        End If
        ' Without a named entry, sublanguages 0 to 2 get the generic names. 0x0009 gives
        ' LANG_ENGLISH and SUBLANG_NEUTRAL, and 0x0811 gives LANG_JAPANESE and
        ' SUBLANG_SYS_DEFAULT.
        If SubValue < GenericSubLangs.Length Then
            SubLang = GenericSubLangs(SubValue)
        Else
            ' Any other value is written in hex, which TryParseNumber reads back. 0x1807 gives
            ' LANG_GERMAN and "0x06", and parsing those again gives (6 << 10) Or 7 = 0x1807.
            SubLang = "0x" & SubValue.ToString("X2")
        End If
    End Sub

End Module
