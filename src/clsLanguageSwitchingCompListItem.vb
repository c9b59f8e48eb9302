' Holds one form or control in a list of components for language switching, with its selection and
' three status/text pairs for the MlUpdateControls, AddHandler and RemoveHandler state. Each pair
' has separate status and text properties plus a read-only Bind property that combines them. Items
' sort by component name through IComparable.
Option Strict On
Friend Class clsLanguageSwitchingCompListItem
Implements IComparable

Private mFoc As clsFormOrControl
Private mName As String
Private mClassName As String
''' <summary>
''' New items start selected, with all three statuses IsFalse and empty texts; ClassName stays
''' Nothing until it is set.
''' </summary>
Private mSelected As Boolean = True

Private mMlUpdateControlsStatus As enumTristate = enumTristate.IsFalse
Private mMlUpdateControlsText As String = ""

Private mAddHandlerStatus As enumTristate = enumTristate.IsFalse
Private mAddHandlerText As String = ""

Private mRemoveHandlerStatus As enumTristate = enumTristate.IsFalse
Private mRemoveHandlerText As String = ""

Public Sub New(ByVal foc As clsFormOrControl, ByVal Name As String)
  mFoc = foc
  mName = Name
End Sub

Public ReadOnly Property FormOrControl() As clsFormOrControl
  Get
    Return mFoc
  End Get
End Property

Public ReadOnly Property ComponentName() As String
  Get
    Return mName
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

Public Property MlUpdateControlsStatus() As enumTristate
  Get
    Return mMlUpdateControlsStatus
  End Get
  Set(ByVal Value As enumTristate)
    mMlUpdateControlsStatus = Value
  End Set
End Property

Public Property MlUpdateControlsText() As String
  Get
    Return mMlUpdateControlsText
  End Get
  Set(ByVal Value As String)
    mMlUpdateControlsText = Value
  End Set
End Property

''' <summary>
''' A new clsTristateAndText is built from the current values on every read, so it shows later
''' changes only when read again; the same holds for AddHandlerBind and RemoveHandlerBind.
''' </summary>
Public ReadOnly Property MlUpdateControlsBind() As clsTristateAndText
  Get
    Return New clsTristateAndText(mMlUpdateControlsStatus, mMlUpdateControlsText)
  End Get
End Property

Public Property AddHandlerStatus() As enumTristate
  Get
    Return mAddHandlerStatus
  End Get
  Set(ByVal Value As enumTristate)
    mAddHandlerStatus = Value
  End Set
End Property

Public Property AddHandlerText() As String
  Get
    Return mAddHandlerText
  End Get
  Set(ByVal Value As String)
    mAddHandlerText = Value
  End Set
End Property

Public ReadOnly Property AddHandlerBind() As clsTristateAndText
  Get
    Return New clsTristateAndText(mAddHandlerStatus, mAddHandlerText)
  End Get
End Property

Public Property RemoveHandlerStatus() As enumTristate
  Get
    Return mRemoveHandlerStatus
  End Get
  Set(ByVal Value As enumTristate)
    mRemoveHandlerStatus = Value
  End Set
End Property

Public Property RemoveHandlerText() As String
  Get
    Return mRemoveHandlerText
  End Get
  Set(ByVal Value As String)
    mRemoveHandlerText = Value
  End Set
End Property

Public ReadOnly Property RemoveHandlerBind() As clsTristateAndText
  Get
    Return New clsTristateAndText(mRemoveHandlerStatus, mRemoveHandlerText)
  End Get
End Property

Public Property ClassName() As String
  Get
    Return mClassName
  End Get
  Set(ByVal Value As String)
    mClassName = Value
  End Set
End Property

''' <summary>
''' Culture-sensitive comparison of component names; obj must be a non-null
''' clsLanguageSwitchingCompListItem, because CType fails for any other type.
''' </summary>
Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
  Dim foc As clsLanguageSwitchingCompListItem = CType(obj, clsLanguageSwitchingCompListItem)
  Return mName.CompareTo(foc.mName)
End Function
End Class
