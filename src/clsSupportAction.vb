' Holds one support action shown in a list: its name, whether it is selected (true by default),
' whether it has been performed, and a status text. No change notifications are raised, so a bound
' view sees new values only when it reads them again.
Option Explicit On
Imports Microsoft.VisualStudio.Shell
Imports System.Windows
Imports System.ComponentModel

Friend Class clsSupportAction

    Dim mActionName As String
    Dim mSelected As Boolean
    Dim mPerformed As Boolean
    Dim mStatusText As String

    Public Sub New(ByVal ActionName As String)
        mActionName = ActionName
        mSelected = True
        mPerformed = False
        mStatusText = ""
    End Sub

    Public Property ActionName() As String
        Get
            ActionName = mActionName
        End Get
        Set(ByVal value As String)
            mActionName = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(ByVal value As Boolean)
            mSelected = value
        End Set
    End Property

    Public Property Performed() As Boolean
        Get
            Return mPerformed
        End Get
        Set(ByVal value As Boolean)
            mPerformed = value
        End Set
    End Property

    Public Property StatusText() As String
        Get
            Return mStatusText
        End Get
        Set(ByVal value As String)
            mStatusText = value
        End Set
    End Property

    ''' <summary>
    ''' A new clsBooleanAndText is built from Performed and StatusText on each read, so it is a
    ''' snapshot rather than a live link.
    ''' </summary>
    Public ReadOnly Property StatusBind As clsBooleanAndText
        Get
            Return New clsBooleanAndText(mPerformed, mStatusText)
        End Get
    End Property
End Class
