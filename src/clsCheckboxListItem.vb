' Holds a text and a selection flag for a checkbox list, and sorts items by text. It also provides
' a small matcher that finds items by exact text. Equals lets an item be compared directly with a
' string.
Imports Microsoft.VisualBasic.CompilerServices


Friend Class clsCheckboxListItem
  Implements IComparable


  '   ===========================================================================================================


  Private mSelected As Boolean

  Private mText As String

  Public Sub New(IsSelected As Boolean, Text As String)

    mSelected = IsSelected
    mText = Text

  End Sub  'New


  '   ===========================================================================================================


  Public Property Selected As Boolean
    Get
      Return mSelected
    End Get
    Set(Value As Boolean)
      mSelected = Value

    End Set
  End Property 'Selected


  Public ReadOnly Property Text As String
    Get
      Return mText
    End Get
  End Property 'Text


  Public Sub Toggle()
    mSelected = Not mSelected
  End Sub


  Public Overrides Function Equals(obj As Object) As Boolean

    Dim Result As Boolean

    If TypeOf obj Is String Then
      ' A String argument is compared with this item's text, case-sensitive and ordinal. Any other
      ' argument falls back to reference equality.
      Result = mText.Equals(obj)
    Else
      Result = MyBase.Equals(obj)
    End If

    Return Result

  End Function


  Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    Dim Other = DirectCast(obj, clsCheckboxListItem)
    Return mText.CompareTo(Other.mText)

  End Function


End Class 'clsCheckboxListItem


''' <summary>
''' Keeps a fixed text so that Matches, which has the shape of a Predicate over clsCheckboxListItem,
''' can test items one at a time.
''' </summary>
Friend Class clsCheckboxListItemTextCompare

  Private mText As String


  Public Sub New(Pattern As String)

    mText = Pattern

  End Sub


  Public Function Matches(Item As clsCheckboxListItem) As Boolean

    ' Uses Visual Basic string equality, which follows Option Compare and treats Nothing and an
    ' empty string as equal.
    Matches = (Item.Text = mText)

  End Function


End Class
