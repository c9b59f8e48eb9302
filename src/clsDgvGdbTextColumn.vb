''' <summary>
''' Text column of the global translations grid for one language of the global database. Its cells
''' show the row's (clsGdbRow) text in this language; edits are saved by the form while the cell
''' validates.
''' </summary>
Friend Class clsDgvGdbTextColumn
  Inherits clsDgvLanguageTextColumn

  Private mRow As IGdbLanguagesRow

  Public Sub New(ByVal Row As IGdbLanguagesRow)
    MyBase.New()
    CellTemplate = New clsDgvGdbTextCell

    mRow = Row
    LanguageName = Row.LanguageName
    LanguageIetfTag = Row.IetfLanguageTag
    Name = Row.IetfLanguageTag
    HeaderText = Row.LanguageName
    ' The form sorts the rows itself when a header is clicked.
    SortMode = DataGridViewColumnSortMode.NotSortable
    If Not Row.IsPreferredFontNull AndAlso Not Row.IsPreferredSizeNull AndAlso Row.PreferredSize > 0 Then
      Font = New Font(Row.PreferredFont, Row.PreferredSize)
    End If
  End Sub

  ''' <summary>
  ''' The language row of the global database this column shows.
  ''' </summary>
  Public ReadOnly Property Row() As IGdbLanguagesRow
    Get
      Return mRow
    End Get
  End Property

End Class

''' <summary>
''' Text of the column's language in the bound clsGdbRow; Nothing when the string has none. Shown
''' with escape sequences when the settings ask for them, as the form unescapes what is typed.
''' </summary>
Friend Class clsDgvGdbTextCell
  Inherits DataGridViewTextBoxCell

  Public Sub New()
    MyBase.New()
  End Sub

  Protected Overrides Function GetValue(rowIndex As Integer) As Object
    Dim clm = TryCast(OwningColumn, clsDgvGdbTextColumn)
    If clm Is Nothing OrElse rowIndex < 0 OrElse DataGridView Is Nothing Then Return MyBase.GetValue(rowIndex)
    Dim GdbRow = TryCast(DataGridView.Rows(rowIndex).DataBoundItem, clsGdbRow)
    If GdbRow Is Nothing Then Return Nothing
    Return GdbRow(clm.LanguageIetfTag)
  End Function

  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
    Dim Text = TryCast(value, String)
    If Text IsNot Nothing AndAlso AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences Then
      Return modEscape.Escape(Text, enumProgrammingLanguage.clCSharp, False)
    End If
    Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
  End Function

End Class
