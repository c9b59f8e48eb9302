' Pairs a resource file name with a namespace; both are set once in the constructor and only read
' afterwards.
Option Strict On
Option Explicit On

Friend Class clsResourceFile
    Private mFilename As String
    Private mNameSpace As String

    Public Sub New(ByVal FileName As String, ByVal _NameSpace As String)
        mFilename = FileName
        mNameSpace = _NameSpace
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            FileName = mFilename
        End Get
    End Property

    Public ReadOnly Property _NameSpace() As String
        Get
            _NameSpace = mNameSpace
        End Get
    End Property
End Class
