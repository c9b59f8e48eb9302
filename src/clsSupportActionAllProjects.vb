' Tracks one named support action that the user can select, with a per-project "performed" flag
' and a status message. Projects never recorded read back as not performed.
#Region "Imports"

Imports System.Xml.Serialization
Imports MultiLangUtil.DnD

#End Region

Friend Class clsSupportActionAllProjects
	Private mActionName As String
	Private mSelected As Boolean
	''' <summary>
	''' Keyed by project instance, and holds entries only for projects whose result has been set.
	''' </summary>
	Private mPerformed As New Dictionary(Of clsProject, Boolean)
	Private mStatusText As String

	Public Sub New(ByVal ActionName As String)
		mActionName = ActionName
		mSelected = True
		mStatusText = ""
	End Sub

	Property ActionName As String
		Get
			Return mActionName
		End Get
		Set(value As String)
			mActionName = value
		End Set
	End Property

	Property Selected As Boolean
		Get
			Return mSelected
		End Get
		Set(value As Boolean)
			mSelected = value
		End Set
	End Property

	Default Property Result(ByVal MLProject As clsProject) As Boolean
		Get
			If mPerformed.ContainsKey(MLProject) Then
				Return mPerformed.Item(MLProject)
			Else
				Return False
			End If
		End Get
		Set(value As Boolean)
			' Item assignment adds the key or overwrites it, so the last value set wins.
			mPerformed.Item(MLProject) = value
		End Set
	End Property

	Property StatusText As String
		Get
			Return mStatusText
		End Get
		Set(value As String)
			mStatusText = value
		End Set
	End Property
End Class
