Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Two schemes keep format specifications away from the translator. One wraps them in code tags
''' whose class records the surrounding whitespace. The other swaps them for numbered MX tokens and
''' keeps the matches so they can be put back.
''' </summary>
Module modOnlineTranslation
    'The following is a regular expression to match format specification strings in C, VB6 and .NET
    Private RegExPreProcess As New Regex("(?<pre>\s*)(?<format>((['""]?%.*?[diufFeEgGxXoscpn%]['""]?)|(\\[abfnrtv])|({[0-9].*?}))+)(?<post>\s*)")
    ''' <summary>
    ''' Each pattern swallows all whitespace around and inside its tags and puts back only the
    ''' spaces its class records.
    ''' </summary>
    Private RegExPostProcess_SB_SA As New Regex("\s*<code class\s*=\s*""1""\s*>\s*(.*?)\s*</\s*code\s*>\s*", RegexOptions.IgnoreCase)   'spaces before and after
    Private RegExPostProcess_SB As New Regex("\s*<code class\s*=\s*""2""\s*>\s*(.*?)\s*</\s*code\s*>\s*", RegexOptions.IgnoreCase)       'space before only
    Private RegExPostProcess_SA As New Regex("\s*<code class\s*=\s*""3""\s*>\s*(.*?)\s*</\s*code\s*>\s*", RegexOptions.IgnoreCase)       'space after only
    Private RegExPostProcess_NS As New Regex("\s*<code class\s*=\s*""4""\s*>\s*(.*?)\s*</\s*code\s*>\s*", RegexOptions.IgnoreCase)       'no spaces
    ''' <summary>
    ''' Catches any leftover code tag, even one the translator mangled, along with the whitespace
    ''' around it.
    ''' </summary>
    Private RegExCleanUp As New Regex("\s*</?\s*code.*?>\s*", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Fill in the translation text from the original text to be used for
    ''' online translation.
    ''' </summary>
    ''' <param name="Node">The row to update.</param>
    Sub PreProcessOnlineTranslation(Node As clsLanguageGridRow)
        ' EscapesForOnlineTranslation receives the matches that PostProcessOnlineTranslation needs
        ' later to restore the specifications.
        Node.TextForOnlineTranslation =
            PreProcessOnlineTranslation(Node.OriginalText, Node.EscapesForOnlineTranslation)
    End Sub

    Public Function SpanIt(InputText As String) As String
        Return $"<span>{InputText}</span>"
    End Function

    Public Function UnspanIt(InputText As String) As String
        If InputText.StartsWith("<span>") AndAlso InputText.EndsWith("</span>") Then
            ' Strips the 6-character "<span>" and the 7-character "</span>": "<span>ab</span>" is
            ' 15 characters, giving Substring(6, 2) = "ab".
            Return InputText.Substring(6, InputText.Length - 13)
        Else
            Return InputText
        End If
    End Function

    ''' <summary>
    ''' Convert format specifications in the original string into SGML
    ''' containing incomprehensible text, so we can remove it and insert it after the
    ''' Google translate process.
    ''' </summary>
    ''' <param name="OriginalString">The string to process.</param>
    ''' <returns>The processed string.</returns>
    Public Function PreProcessOnlineTranslation(OriginalString As String) As String
        Dim Result As String
        'for legacy reasons remove ampersands
        Result = OriginalString.Replace("&", "")
        ' Matching runs on the ampersand-free text so the match positions line up with Result.
        Dim MatchList As MatchCollection = RegExPreProcess.Matches(Result)
        For MatchCounter = MatchList.Count - 1 To 0 Step -1 'list is built from the end of the string to the beginning so editing doesn't affect character positions in the string before the current point.
            Dim Match As Match = MatchList(MatchCounter)
            ' Only the format group is wrapped and its whitespace stays outside the tags, so
            ' "Total: %d items" becomes "Total: <code class="1">%d</code> items".
            If Match.Groups("pre").Length > 0 Then
                If Match.Groups("post").Length > 0 Then
                    With Match.Groups("format")
                        ' The closing tag goes in first so that .Index still points at the start
                        ' of the specification.
                        Result = Result.Insert(.Index + .Length, "</code>")
                        Result = Result.Insert(.Index, "<code class=""1"">")  '1 represents both pre and post spaces: " format! "
                    End With
                Else
                    With Match.Groups("format")
                        Result = Result.Insert(.Index + .Length, "</code>")
                        Result = Result.Insert(.Index, "<code class=""2"">")  '2 represents a pre space only: " format!"
                    End With
                End If
            Else
                If Match.Groups("post").Length > 0 Then
                    With Match.Groups("format")
                        Result = Result.Insert(.Index + .Length, "</code>")
                        Result = Result.Insert(.Index, "<code class=""3"">")  '3 represents a post space only: "format! "
                    End With
                Else
                    With Match.Groups("format")
                        Result = Result.Insert(.Index + .Length, "</code>")
                        Result = Result.Insert(.Index, "<code class=""4"">")  '4 represents no spaces: "format!"
                    End With
                End If
            End If
        Next MatchCounter
        Return Result
    End Function

    ''' <summary>
    ''' Re-populate ignorable spaces into the translated string
    ''' </summary>
    ''' <param name="TranslatedString">The translated string to process.</param>
    ''' <returns>The processed string.</returns>
    Public Function PostProcessOnlineTranslation(TranslatedString As String) As String
        Dim Result As String
        'Restore the ignorable spaces.
        Result = RegExPostProcess_SB_SA.Replace(TranslatedString, " $1 ")    'Spaces on both sides
        Result = RegExPostProcess_SB.Replace(Result, " $1")                  'space on before only
        Result = RegExPostProcess_SA.Replace(Result, "$1 ")                  'space on after only
        Result = RegExPostProcess_NS.Replace(Result, "$1")                   'no space
        Result = RegExCleanUp.Replace(Result, "")                            'odd typo error in the translation, e.g: " ... </ code>"
        Return Result
    End Function

    ''' <summary>
    ''' Replace format specifications in the original string with numbered
    ''' placeholders, so they can be restored after the Google translate process.
    ''' </summary>
    ''' <param name="OriginalString">The string to process.</param>
    ''' <param name="Mats">Returns the format specifications that were replaced.</param>
    ''' <returns>The processed string.</returns>
    Public Function PreProcessOnlineTranslation(OriginalString As String,
                                                ByRef Mats As MatchCollection) As String
        Dim result As New StringBuilder(OriginalString)
        'for legacy reasons remove ampersands
        result = result.Replace("&", "")
        ' Adjacent specifications with no whitespace between them form one match and get one
        ' token.
        Mats = RegExPreProcess.Matches(result.ToString)
        For MatchCounter = Mats.Count - 1 To 0 Step -1
            'list is built from the end of the string to the beginning so editing doesn't affect character positions in the string before the current point.
            With Mats(MatchCounter)
                ' The whole match, whitespace included, becomes a token padded with one space on
                ' each side. For example, "Total:  %d items" gives "Total: MX000 items".
                result.Remove(.Index, .Length)
                result.Insert(.Index, $" MX{MatchCounter:D3} ")
            End With
        Next MatchCounter
        Return result.ToString
    End Function

    ''' <summary>
    ''' Restore the format specifications into the translated string
    ''' </summary>
    ''' <param name="OriginalString">The translated string to process.</param>
    ''' <param name="Mats">The format specifications that were replaced.</param>
    ''' <returns>The processed string.</returns>
    Public Function PostProcessOnlineTranslation(OriginalString As String,
                                                 Mats As MatchCollection) As String
        ' Mats must be the collection filled by the matching PreProcessOnlineTranslation call and
        ' must not be Nothing.
        If Mats.Count = 0 Then Return OriginalString
        Dim Result As New StringBuilder(OriginalString)
        'Restore the format specifications.
        For Index = 0 To Mats.Count - 1
            With Mats(Index)
                ' The widest form goes first because .Value already carries the original
                ' whitespace. Absorbing the spaces next to the token avoids doubling them, so
                ' "Total: MX000 items" gives back "Total:  %d items".
                Result.Replace($" MX{Index:D3} ", .Value)
                Result.Replace($" MX{Index:D3}", .Value)
                Result.Replace($"MX{Index:D3} ", .Value)
                Result.Replace($"MX{Index:D3}", .Value)
            End With
        Next Index
        Return Result.ToString
    End Function

    Friend Function AddSpan(InputText As String) As String
        Return SpanIt(InputText)
    End Function

    Friend Function RemoveSpan(InputText As String) As String
        Return UnspanIt(InputText)
    End Function

    ''' <summary>
    ''' These single-argument overloads use the code-tag scheme, not the MX tokens.
    ''' </summary>
    Friend Function PreProcessOnline(InputText As String) As String
        Return PreProcessOnlineTranslation(InputText)
    End Function

    Friend Function PostProcessOnline(InputText As String) As String
        Return PostProcessOnlineTranslation(InputText)
    End Function
End Module
