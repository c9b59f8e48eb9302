' Wraps one grid row where a text is used, for a list in which each usage can be selected. The
' constructor fixes a type label from the node's category and a location, and it chooses the
' starting extended check-box value from whether the row was edited.
Option Strict On

Friend Class clsMultipleUsageItem
  Private mType As String
  Private mLocation As String
  Private mNode As clsLanguageGridRow
  Private mSelected As Boolean
  Private mWasEdited As Boolean
  Private mECBVal As enumExtendedCheckboxValue

  Public Sub New(ByVal Node As clsLanguageGridRow, ByVal WasEdited As Boolean)
    mNode = Node
    mLocation = Node.Name
    mSelected = True
    mWasEdited = WasEdited

    ' Edited usages start as AlwaysTrue, all others as Checked.
    If WasEdited Then
      mECBVal = enumExtendedCheckboxValue.AlwaysTrue
    Else
      mECBVal = enumExtendedCheckboxValue.Checked
    End If

    ' Controls rows use the property's full name as their location; all other rows keep the row's
    ' short name.
    If IsAsp(mNode.NodeType) Then
      mType = "ASP"
    ElseIf IsControls(mNode.NodeType) Then
      mType = ml_string(191, "Property")
      mLocation = Node.FullName
    ElseIf IsRazor(mNode.NodeType) Then
      mType = "Razor"
    ElseIf IsSourceCode(mNode.NodeType) Then
      mType = ml_string(27, "Source Code")
    Else
      mType = ml_string(834, "Unknown")
    End If
  End Sub

  Public ReadOnly Property Component() As String
    Get
      Return mNode.ComponentName
    End Get
  End Property

  Public ReadOnly Property ProjectName() As String
    Get
      Return mNode.MLProject.ProjectName
    End Get
  End Property

  Public ReadOnly Property Type() As String
    Get
      Return mType
    End Get
  End Property

  Public ReadOnly Property Location() As String
    Get
      Return mLocation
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

  Public Property ECBVal() As enumExtendedCheckboxValue
    Get
      Return mECBVal
    End Get
    Set(value As enumExtendedCheckboxValue)
      ' A new value is accepted only if both the current value and the new value contain the
      ' Unchecked flag; otherwise the assignment is ignored.
      If ((mECBVal And enumExtendedCheckboxValue.Unchecked) <> 0) AndAlso (value And enumExtendedCheckboxValue.Unchecked) <> 0 Then
        mECBVal = value
      End If
    End Set
  End Property

  Public ReadOnly Property WasEdited() As Boolean
    Get
      Return mWasEdited
    End Get
  End Property

  Public ReadOnly Property Node() As clsLanguageGridRow
    Get
      Return mNode
    End Get
  End Property
End Class
