' Enumerable table of language rows, read by position or Select filter, or looked up by LanguageID
' or IETF tag, with rows added from a full set of fields.
Imports System.Collections

Interface IGdbLanguages
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbLanguagesRow
    ReadOnly Property Rows() As Data.DataRowCollection


    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbLanguagesRow()

    ''' <summary>
    ''' Both take no arguments, so whatever Selected state they keep and bring back is held inside
    ''' the table itself.
    ''' </summary>
    Sub RestoreSelected()
    Sub SaveSelected()

    ''' <summary>
    ''' Takes every field of IGdbLanguagesRow except Selected, passing column number, font and size
    ''' as plain values even though a row allows each of them to be null.
    ''' </summary>
    Function AddLanguagesRow(ByVal LanguageID As Integer, ByVal LanguageName As String, ByVal NeutralID As Integer, ByVal ColumnNumber As Integer, ByVal PreferredFont As String, ByVal PreferredSize As Integer, ByVal IetfLanguageTag As String) As IGdbLanguagesRow
    Function FindByLanguageID(ByVal LanguageID As Integer) As IGdbLanguagesRow
    Function FindByIetfTag(ByVal IetfTag As String) As IGdbLanguagesRow

End Interface
