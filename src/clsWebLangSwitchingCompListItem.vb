' Describes one component in a web language-switching list: its name, class name, a selection flag
' (true by default) and two status pairs. Each pair is a tristate plus a text, and both start as
' false and empty. Each pair is exposed through a Bind property that packs it into a
' clsTristateAndText. CompareTo orders items by component name, which lets a list of them be
' sorted.
Option Explicit On
Imports System.Windows
Imports Microsoft.VisualStudio.Shell

Imports System.Xml.XPath

Friend Class clsWebLangSwitchingCompListItem
    Implements IComparable
    Dim mFoc As clsFormOrControl
    Dim mName As String
    Dim mClassName As String
    Dim mSelected As Boolean = True
    Dim mMlInitCultureStatus As enumTristate = enumTristate.IsFalse
    Dim mMlInitCultureText As String = ""
    Dim mAddCallInitCultStatus As enumTristate = enumTristate.IsFalse
    Dim mAddCallInitCultText As String = ""

    Sub New(ByVal foc As clsFormOrControl, _
            ByVal Name As String)
        mFoc = foc
        mName = Name
    End Sub

    Public ReadOnly Property FormOrControl As clsFormOrControl
        Get
            Return mFoc
        End Get
    End Property

    Public ReadOnly Property ComponentName As String
        Get
            Return mName
        End Get
    End Property

    Public Property Selected As Boolean
        Get
            Return mSelected
        End Get
        Set(ByVal value As Boolean)
            mSelected = value
        End Set
    End Property

    Public Property MlInitCultureStatus As enumTristate
        Get
            Return mMlInitCultureStatus
        End Get
        Set(ByVal value As enumTristate)
            mMlInitCultureStatus = value
        End Set
    End Property

    Public Property MlInitCultureText As String
        Get
            Return mMlInitCultureText
        End Get
        Set(ByVal value As String)
            mMlInitCultureText = value
        End Set
    End Property

    ''' <summary>
    ''' Built anew on each read, so a view sees status or text changes only when it reads this
    ''' property again.
    ''' </summary>
    Public ReadOnly Property MlInitCultureBind As clsTristateAndText
        Get
            Return New clsTristateAndText(mMlInitCultureStatus, mMlInitCultureText)
        End Get
    End Property

    Public Property AddCallInitCultStatus As enumTristate
        Get
            Return mAddCallInitCultStatus
        End Get
        Set(ByVal value As enumTristate)
            mAddCallInitCultStatus = value
        End Set
    End Property

    Public Property AddCallInitCultText As String
        Get
            Return mAddCallInitCultText
        End Get
        Set(ByVal value As String)
            mAddCallInitCultText = value
        End Set
    End Property

    Public ReadOnly Property AddCallInitCultBind As clsTristateAndText
        Get
            ' Same snapshot behaviour as MlInitCultureBind, for the second status pair.
            Return New clsTristateAndText(mAddCallInitCultStatus, mAddCallInitCultText)
        End Get
    End Property

    Public Property ClassName As String
        Get
            Return mClassName
        End Get
        Set(ByVal value As String)
            mClassName = value
        End Set
    End Property
    ''' <summary>
    ''' Uses String.CompareTo, which compares culture-sensitively. obj must be another item of this
    ''' type, since CType throws for other types. A Nothing argument, or a Nothing name on this
    ''' item, raises NullReferenceException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer _
            Implements IComparable.CompareTo
        Dim other As clsWebLangSwitchingCompListItem = CType(obj, clsWebLangSwitchingCompListItem)
        Return mName.CompareTo(other.mName)
    End Function

End Class
