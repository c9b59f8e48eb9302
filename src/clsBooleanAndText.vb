''' <summary>
''' Pairs a fixed text with a Boolean flag set at construction; afterwards the flag can only change
''' by flipping it with Toggle.
''' </summary>
Friend Class clsBooleanAndText
  Dim mBoolVal As Boolean
  Dim mText As String

  Public Sub New(ByVal BoolVal As Boolean,
                 ByVal [Text] As String)
    mBoolVal = BoolVal
    mText = [Text]
  End Sub

  Public ReadOnly Property BooleanValue() As Boolean
    Get
      Return mBoolVal
    End Get
  End Property

  Public ReadOnly Property [Text]() As String
    Get
      Return mText
    End Get
  End Property

  Public Sub Toggle()
    mBoolVal = Not mBoolVal
  End Sub

End Class
