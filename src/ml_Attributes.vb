Imports System.ComponentModel

''' <summary>Description text of a property or enum value, shown in the UI language (ml_string).</summary>
<AttributeUsage(AttributeTargets.All)>
Public Class ml_Description
    Inherits DescriptionAttribute

    Private ReadOnly mStringID As Integer
    Private ReadOnly mText As String

    Public Sub New(ByVal StringID As Integer, ByVal Text As String)
        MyBase.New(Text)
        mStringID = StringID
        mText = Text
    End Sub

    Public Overrides ReadOnly Property Description As String
        Get
            Return ml_string(mStringID, mText)
        End Get
    End Property
End Class

''' <summary>Display name of a property, shown in the UI language (ml_string).</summary>
<AttributeUsage(AttributeTargets.All)>
Public Class ml_DisplayName
    Inherits DisplayNameAttribute

    Private ReadOnly mStringID As Integer
    Private ReadOnly mText As String

    Public Sub New(ByVal StringID As Integer, ByVal Text As String)
        MyBase.New(Text)
        mStringID = StringID
        mText = Text
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return ml_string(mStringID, mText)
        End Get
    End Property
End Class

''' <summary>Category of a property, shown in the UI language (ml_string).</summary>
<AttributeUsage(AttributeTargets.All)>
Public Class ml_Category
    Inherits CategoryAttribute

    Private ReadOnly mStringID As Integer

    Public Sub New(ByVal StringID As Integer, ByVal Text As String)
        MyBase.New(Text)
        mStringID = StringID
    End Sub

    Protected Overrides Function GetLocalizedString(ByVal value As String) As String
        Return ml_string(mStringID, value)
    End Function
End Class
