''' <summary>
''' Text column bound to one language. Its LanguageIetfTag is what clsDgvLanguageTextCell checks
''' against the row's project, and the constructor installs that cell as the template.
''' </summary>
Public Class clsDgvLanguageTextColumn
  Inherits DataGridViewTextBoxColumn

  Private mLanguageName As String = ""
  Private mLanguageIetfTag As String = ""
  Private mFont As Font

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvLanguageTextCell

  End Sub

  Public Property LanguageName() As String
    Get
      Return mLanguageName
    End Get
    Set(ByVal value As String)
      mLanguageName = value
    End Set
  End Property

  Public Property LanguageIetfTag() As String
    Get
      Return mLanguageIetfTag
    End Get
    Set(ByVal value As String)
      mLanguageIetfTag = value
    End Set
  End Property

  Public Shadows Property Font() As Font
    Get
      Return mFont
    End Get
    Set(ByVal value As Font)
      mFont = value
      ' The cells render with DefaultCellStyle.Font, so the setter pushes the value there. The
      ' field only remembers it for the getter and Clone.
      DefaultCellStyle.Font = mFont
    End Set
  End Property

  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn As clsDgvLanguageTextColumn = CType(MyBase.Clone, clsDgvLanguageTextColumn)
    dataGridViewColumn.mLanguageName = mLanguageName
    dataGridViewColumn.mLanguageIetfTag = mLanguageIetfTag
    dataGridViewColumn.mFont = mFont
    Return dataGridViewColumn
  End Function

End Class
