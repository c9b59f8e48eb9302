' Describes one language offered for import from a spreadsheet: its display name, IETF tag, the
' column it was read from, whether the project already has it and whether the user selected it. It
' can be built from a name and tag, or from a CultureInfo, whose DisplayName and Name then supply
' those values while the culture itself is kept.
Option Strict On

Imports System.Globalization

Friend Class clsImportLangListItem
  Private mSelected As Boolean
  Private mInProject As Boolean
  Private mLanguage As String
  Private mIetfTag As String
  Private mExcelColumn As Integer
  Private mCi As CultureInfo = Nothing

  Public Sub New(ByVal NewLanguage As String, ByVal NewIetfTag As String, ByVal NewInProject As Boolean, ByVal NewExcelColumn As Integer)
    mLanguage = NewLanguage
    mIetfTag = NewIetfTag
    ' Every item starts selected, whichever constructor builds it.
    mSelected = True
    mInProject = NewInProject
    mExcelColumn = NewExcelColumn
  End Sub

  Public Sub New(ByVal ci As CultureInfo, ByVal NewInProject As Boolean, ByVal NewExcelColumn As Integer)
    ' Only this constructor sets mCi, so items built from a name and tag return Nothing from
    ' CultureInfo.
    mCi = ci
    mLanguage = ci.DisplayName
    mIetfTag = ci.Name
    mSelected = True
    mInProject = NewInProject
    mExcelColumn = NewExcelColumn
  End Sub

  Public ReadOnly Property Language() As String
    Get
      Return mLanguage
    End Get
  End Property

  Public ReadOnly Property IetfTag() As String
    Get
      Return mIetfTag
    End Get
  End Property

  Public ReadOnly Property InProject() As Boolean
    Get
      Return mInProject
    End Get
  End Property

  Public Property Selected() As Boolean
    Get
      Return mSelected
    End Get
    Set(ByVal Value As Boolean)
      mSelected = Value
    End Set
  End Property

  Public ReadOnly Property ExcelColumn() As Integer
    Get
      Return mExcelColumn
    End Get
  End Property

  Public ReadOnly Property CultureInfo As CultureInfo
    Get
      CultureInfo = mCi
    End Get
  End Property

  Public ReadOnly Property VisibleName As String
    Get
      ' Same value as Language; no separate display name is stored.
      VisibleName = mLanguage
    End Get
  End Property
End Class
