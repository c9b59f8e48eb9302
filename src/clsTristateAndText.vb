''' <summary>
''' Allow checkbox with Text and Tristate value
''' </summary>
''' <remarks></remarks>
Friend Class clsTristateAndText
	Private mTriVal As enumTristate
	Private mText As String

	Public Sub New(ByVal TriVal As enumTristate, ByVal Text As String)
		mTriVal = TriVal
		mText = Text
	End Sub

	Public ReadOnly Property TristateValue As enumTristate
		Get
			Return mTriVal
		End Get
	End Property


	Public ReadOnly Property Text As String
		Get
			Return mText
		End Get
	End Property
	''' <summary>
	''' Flips only between IsTrue and IsFalse; any other value is left as it is, and with no setter
	''' this is the only way the value changes.
	''' </summary>
	Public Sub Toggle()
		Select Case mTriVal
			Case enumTristate.IsTrue
				mTriVal = enumTristate.IsFalse
			Case enumTristate.IsFalse
				mTriVal = enumTristate.IsTrue
			Case Else
				' do nothing
		End Select
	End Sub
End Class
