' Holds the settings of a text search plus a history of search texts, kept free of duplicates with
' the most recent entry last.
Option Explicit On
Friend Class clsSearchInfo
    Public Valid As Boolean = False
    Public SearchMode As enumSearchMode = enumSearchMode.smAll
    Public CaseSensitive As Boolean = False
    Public Forwards As Boolean = True
    Public MatchFullString As Boolean
    Public MatchMode As enumMatchMode = enumMatchMode.PartialString
    Public IgnoreAndSigns As Boolean = True
    Public SearchHidden As Boolean = False
    Public SearchText As String = ""
    Public LanguageMode As enumSearchLanguages = enumSearchLanguages.slAllLanguagesAndCurrentText
    Public SearchHistory As New ArrayList
    Public SearchLangIetfTag As String = ""
    Public SearchForWhat As enumSearchForWhat = enumSearchForWhat.Text
    Public SearchStringID As Integer = 0

    ''' <summary>
    ''' Moves an existing entry to the end instead of adding it twice, comparing strings
    ''' case-sensitively. Example: [a, b, c] with SearchText a becomes [b, c, a].
    ''' </summary>
    Public Sub AddToHistory()
        Dim Index As Integer

        Index = SearchHistory.IndexOf(SearchText)
        If Index <> -1 Then
            SearchHistory.RemoveAt(Index)
        End If
        SearchHistory.Add(New String(SearchText))
    End Sub

    Public Sub RemoveFromHistory(ByVal str As String)
        Dim Index As Integer

        Index = SearchHistory.IndexOf(str)
        If Index <> -1 Then
            SearchHistory.RemoveAt(Index)
        End If
    End Sub

    Public Sub SetSearchText(ByVal str As String)
        SearchText = str
        ' Valid only tracks whether there is text, but the text is added to the history even when
        ' empty.
        Valid = Not String.IsNullOrEmpty(SearchText)
        AddToHistory()
    End Sub
End Class
