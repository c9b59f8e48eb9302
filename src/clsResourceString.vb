' Ties a named resource text to the clsResourceFile it belongs to; the constructor stores all
' three values and the properties only return them.
Option Strict On
Option Explicit On

Friend Class clsResourceString
    Private mResourceFile As clsResourceFile
    Private mResourceName As String
    Private mText As String

    ''' <summary>
    ''' The arguments aren't checked, so a Nothing file or name is stored as given.
    ''' </summary>
    Public Sub New(ByVal ResourceFile As clsResourceFile, ByVal ResourceName As String, ByVal Text As String)
        mResourceFile = ResourceFile
        mResourceName = ResourceName
        mText = Text
    End Sub

    Public ReadOnly Property ResourceFile() As clsResourceFile
        Get
            ResourceFile = mResourceFile
        End Get
    End Property

    Public ReadOnly Property ResourceName() As String
        Get
            ResourceName = mResourceName
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Text = mText
        End Get
    End Property
End Class
