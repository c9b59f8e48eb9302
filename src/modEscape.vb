Imports System.Globalization
Imports System.Text

''' <summary>
''' Converts between a text and the way it is written inside a string literal of a language.
''' Escape gives the literal's content (without the enclosing quotes), UnEscape reads it back.
''' - Visual Basic, VBScript, VB Razor and C# verbatim strings (@"..."): only the quote is
'''   special, written twice.
''' - C#, C# Razor, J#: backslash sequences \\ \" \0 \a \b \f \n \r \t \v, other control
'''   characters as \uXXXX; reading also takes \' \xH..HHHH \uXXXX \UXXXXXXXX.
''' - C++: \\ \" \a \b \f \n \r \t \v, other control characters as 3-digit octal; reading also
'''   takes \' \? \xH.. and octal.
''' - JavaScript: the string may be quoted with ' or ", so both are escaped; \\ \b \f \n \r \t \v,
'''   other control characters as \uXXXX; reading also takes \0 and \xHH.
''' - RC files: the quote is written twice; \\ \a \n \r \t, other control characters as octal.
''' - Spreadsheet export (clExcelExport): a cell needs no quoting, so only the backslash and the
'''   control characters are escaped, as in C#.
''' </summary>
Friend Module modEscape

    Private Function IsVbStyle(ByVal Language As enumProgrammingLanguage) As Boolean
        Return Language = enumProgrammingLanguage.clVisualBasic OrElse Language = enumProgrammingLanguage.clVBScript _
            OrElse Language = enumProgrammingLanguage.clVbHtml
    End Function

    Friend Function Escape(ByVal Text As String, ByVal Language As enumProgrammingLanguage, ByVal IsVerbatim As Boolean) As String
        If String.IsNullOrEmpty(Text) Then Return Text
        If IsVbStyle(Language) OrElse (IsVerbatim AndAlso Language <> enumProgrammingLanguage.clRCFile) Then
            Return Text.Replace("""", """""")
        End If
        Dim sb As New StringBuilder(Text.Length + 8)
        For Each c As Char In Text
            Select Case c
                Case "\"c
                    sb.Append("\\")
                Case """"c
                    Select Case Language
                        Case enumProgrammingLanguage.clRCFile
                            sb.Append("""""")
                        Case enumProgrammingLanguage.clExcelExport
                            sb.Append(c)
                        Case Else
                            sb.Append("\""")
                    End Select
                Case "'"c
                    sb.Append(If(Language = enumProgrammingLanguage.clJavascript, "\'", "'"))
                Case ChrW(10)
                    sb.Append("\n")
                Case ChrW(13)
                    sb.Append("\r")
                Case ChrW(9)
                    sb.Append("\t")
                Case Else
                    If AscW(c) < 32 OrElse AscW(c) = 127 Then
                        sb.Append(EscapeControl(c, Language))
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Escape for a string in an RC file.</summary>
    Friend Function EscapeRc(ByVal Text As String) As String
        Return Escape(Text, enumProgrammingLanguage.clRCFile, False)
    End Function

    Private Function EscapeControl(ByVal c As Char, ByVal Language As enumProgrammingLanguage) As String
        Dim Code As Integer = AscW(c)
        Dim IsC As Boolean = Language = enumProgrammingLanguage.clCpp OrElse Language = enumProgrammingLanguage.clRCFile
        Select Case Code
            Case 7
                If Language <> enumProgrammingLanguage.clJavascript Then Return "\a"
            Case 8, 12, 11
                If Language <> enumProgrammingLanguage.clRCFile Then Return If(Code = 8, "\b", If(Code = 12, "\f", "\v"))
            Case 0
                If Not IsC AndAlso Language <> enumProgrammingLanguage.clJavascript Then Return "\0"
        End Select
        If IsC Then Return "\" & Convert.ToString(Code, 8).PadLeft(3, "0"c)
        Return "\u" & Code.ToString("X4")
    End Function

    Friend Function UnEscape(ByVal Text As String, ByVal Language As enumProgrammingLanguage, Optional ByVal IsVerbatim As Boolean = False) As String
        If String.IsNullOrEmpty(Text) Then Return Text
        If IsVbStyle(Language) OrElse (IsVerbatim AndAlso Language <> enumProgrammingLanguage.clRCFile) Then
            Return Text.Replace("""""", """")
        End If
        Dim sb As New StringBuilder(Text.Length)
        Dim i As Integer = 0
        Do While i < Text.Length
            Dim c As Char = Text(i)
            If c = """"c AndAlso Language = enumProgrammingLanguage.clRCFile AndAlso i + 1 < Text.Length AndAlso Text(i + 1) = """"c Then
                sb.Append(c)
                i += 2
                Continue Do
            End If
            If c <> "\"c OrElse i + 1 >= Text.Length Then
                sb.Append(c)
                i += 1
                Continue Do
            End If
            Dim e As Char = Text(i + 1)
            i += 2
            Select Case e
                Case "\"c, """"c, "'"c, "?"c
                    sb.Append(e)
                Case "a"c : sb.Append(ChrW(7))
                Case "b"c : sb.Append(ChrW(8))
                Case "f"c : sb.Append(ChrW(12))
                Case "n"c : sb.Append(ChrW(10))
                Case "r"c : sb.Append(ChrW(13))
                Case "t"c : sb.Append(ChrW(9))
                Case "v"c : sb.Append(ChrW(11))
                Case "x"c
                    Dim MaxDigits As Integer = If(Language = enumProgrammingLanguage.clJavascript, 2, If(Language = enumProgrammingLanguage.clCpp OrElse Language = enumProgrammingLanguage.clRCFile, 8, 4))
                    i = AppendCode(sb, Text, i, 16, MaxDigits, "\x")
                Case "u"c
                    i = AppendCode(sb, Text, i, 16, -4, "\u")
                Case "U"c
                    i = AppendCode(sb, Text, i, 16, -8, "\U")
                Case "0"c To "7"c
                    If Language = enumProgrammingLanguage.clCpp OrElse Language = enumProgrammingLanguage.clRCFile Then
                        i = AppendCode(sb, Text, i - 1, 8, 3, "\")
                    ElseIf e = "0"c Then
                        sb.Append(ChrW(0))
                    Else
                        sb.Append("\"c).Append(e)
                    End If
                Case Else
                    ' Not an escape sequence: kept as written.
                    sb.Append("\"c).Append(e)
            End Select
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Reads the digits of a numeric escape starting at Pos (at most MaxDigits; exactly -MaxDigits
    ''' when negative), appends the character and returns the position after the digits. Without
    ''' digits, Prefix is kept as written.
    ''' </summary>
    Private Function AppendCode(ByVal sb As StringBuilder, ByVal Text As String, ByVal Pos As Integer, ByVal Radix As Integer, ByVal MaxDigits As Integer, ByVal Prefix As String) As Integer
        Dim Exact As Boolean = MaxDigits < 0
        Dim Limit As Integer = Math.Abs(MaxDigits)
        Dim Digits As Integer = 0
        Dim Value As Long = 0
        Do While Digits < Limit AndAlso Pos + Digits < Text.Length
            Dim d As Integer = DigitValue(Text(Pos + Digits))
            If d < 0 OrElse d >= Radix Then Exit Do
            Value = Value * Radix + d
            Digits += 1
        Loop
        If Digits = 0 OrElse (Exact AndAlso Digits <> Limit) OrElse Value > &H10FFFF Then
            sb.Append(Prefix)
            Return Pos
        End If
        If Value <= &HFFFF Then
            sb.Append(ChrW(CInt(Value)))
        Else
            sb.Append(Char.ConvertFromUtf32(CInt(Value)))
        End If
        Return Pos + Digits
    End Function

    Private Function DigitValue(ByVal c As Char) As Integer
        Select Case c
            Case "0"c To "9"c : Return AscW(c) - AscW("0"c)
            Case "a"c To "f"c : Return AscW(c) - AscW("a"c) + 10
            Case "A"c To "F"c : Return AscW(c) - AscW("A"c) + 10
            Case Else : Return -1
        End Select
    End Function

End Module
