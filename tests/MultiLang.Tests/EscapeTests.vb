Public Class EscapeTests

    Private Shared ReadOnly Sample As String = "a""b'c\d" & vbCrLf & vbTab & ChrW(7) & ChrW(0) & ChrW(1) & "é€"

    Private Shared Sub RoundTrip(ByVal Language As enumProgrammingLanguage, ByVal Verbatim As Boolean, ByVal Expected As String)
        Dim Escaped As String = Escape(Sample, Language, Verbatim)
        Assert.Equal(Expected, Escaped)
        Assert.Equal(Sample, UnEscape(Escaped, Language, Verbatim))
    End Sub

    <Fact>
    Public Sub EachLanguageEscapesItsSpecialCharactersAndReadsThemBack()
        ' VB-like literals and C# verbatim strings only double the quote.
        Dim Doubled As String = Sample.Replace("""", """""")
        RoundTrip(enumProgrammingLanguage.clVisualBasic, False, Doubled)
        RoundTrip(enumProgrammingLanguage.clVBScript, False, Doubled)
        RoundTrip(enumProgrammingLanguage.clCSharp, True, Doubled)
        RoundTrip(enumProgrammingLanguage.clCSharp, False, "a\""b'c\\d\r\n\t\a\0\u0001é€")
        RoundTrip(enumProgrammingLanguage.clCpp, False, "a\""b'c\\d\r\n\t\a\000\001é€")
        ' JavaScript strings may be quoted either way, so both quotes are escaped.
        RoundTrip(enumProgrammingLanguage.clJavascript, False, "a\""b\'c\\d\r\n\t\u0007\u0000\u0001é€")
        RoundTrip(enumProgrammingLanguage.clRCFile, False, "a""""b'c\\d\r\n\t\a\000\001é€")
        Assert.Equal("a""""b'c\\d\r\n\t\a\000\001é€", EscapeRc(Sample))
        ' A spreadsheet cell needs no quoting: only backslash and control characters.
        RoundTrip(enumProgrammingLanguage.clExcelExport, False, "a""b'c\\d\r\n\t\a\0\u0001é€")
    End Sub

    <Fact>
    Public Sub UnEscapeReadsNumericEscapesAndKeepsUnknownOnes()
        Assert.Equal("AB" & Char.ConvertFromUtf32(&H1F600) & "\101\q\x", UnEscape("\x41\u0042\U0001F600\101\q\x", enumProgrammingLanguage.clCSharp))
        Assert.Equal("ABCA\q", UnEscape("\x41\u0042\U00000043\101\q", enumProgrammingLanguage.clCpp))
        ' JavaScript \x takes exactly two digits; an incomplete \u stays as written.
        Assert.Equal("A4\u00" & ChrW(0), UnEscape("\x414\u00\0", enumProgrammingLanguage.clJavascript))
        Assert.Equal("a""b\" & vbLf, UnEscape("a""""b\\\n", enumProgrammingLanguage.clRCFile))
    End Sub

End Class
