''' <summary>
''' Holds one component entry for a selectable list: the clsFormOrControl it came from, a display
''' name and class name, a selection flag, and three independent status/text pairs. Each pair starts
''' as IsFalse with empty text. Each pair has separate status and text properties, plus a read-only
''' Bind property that copies the current pair into a new clsTristateAndText on every read, so a
''' holder of that object does not see later changes. Entries sort by component name through
''' IComparable.
''' </summary>
Friend Class clsAltSupportCompListItem
  Implements IComparable

  Private mFoc As clsFormOrControl
  Private mName As String
  Private mClassName As String
  ''' <summary>
  ''' Starts True, so a newly built entry counts as selected until it is cleared.
  ''' </summary>
  Private mSelected As Boolean = True

  Private mMlUpdateControlsStatus As enumTristate = enumTristate.IsFalse
  Private mMlUpdateControlsText As String = ""

  Private mAddCallMlUpdateStatus As enumTristate = enumTristate.IsFalse
  Private mAddCallMlUpdateText As String = ""

  Private mLocalizableFalseStatus As enumTristate = enumTristate.IsFalse
  Private mLocalizableFalseText As String = ""


  ''' <summary>
  ''' The class name is not set here and stays Nothing until ClassName is assigned.
  ''' </summary>
  Public Sub New(foc As clsFormOrControl,
                 Name As String)

    MyBase.New()

    mFoc = foc
    mName = Name

  End Sub  'New


  Public ReadOnly Property FormOrControl As clsFormOrControl
    Get
      Return mFoc
    End Get
  End Property


  Public Property ComponentName As String
    Get
      Return mName
    End Get
    Set(value As String)
      mName = value
    End Set
  End Property


  Public Property Selected As Boolean
    Get
      Return mSelected
    End Get
    Set(value As Boolean)
      mSelected = value
    End Set
  End Property


  Public Property MlUpdateControlsStatus As enumTristate
    Get
      Return mMlUpdateControlsStatus
    End Get
    Set(Value As enumTristate)
      mMlUpdateControlsStatus = Value
    End Set
  End Property


  Public Property MlUpdateControlsText As String
    Get
      Return mMlUpdateControlsText
    End Get
    Set(Value As String)
      mMlUpdateControlsText = Value
    End Set
  End Property


  Public ReadOnly Property MlUpdateControlsBind As clsTristateAndText
    Get
      Return New clsTristateAndText(mMlUpdateControlsStatus, mMlUpdateControlsText)
    End Get
  End Property 'MlUpdateControlsBind


  Public Property AddCallMlUpdateStatus As enumTristate
    Get
      Return mAddCallMlUpdateStatus
    End Get
    Set(Value As enumTristate)
      mAddCallMlUpdateStatus = Value
    End Set
  End Property


  Public Property AddCallMlUpdateText As String
    Get
      Return mAddCallMlUpdateText
    End Get
    Set(Value As String)
      mAddCallMlUpdateText = Value
    End Set
  End Property


  Public ReadOnly Property AddCallMlUpdateBind As clsTristateAndText
    Get
      Return New clsTristateAndText(mAddCallMlUpdateStatus, mAddCallMlUpdateText)
    End Get
  End Property 'AddCallMlUpdateBind


  Public Property LocalizableFalseStatus As enumTristate
    Get
      Return mLocalizableFalseStatus
    End Get
    Set(Value As enumTristate)
      mLocalizableFalseStatus = Value
    End Set
  End Property


  Public Property LocalizableFalseText As String
    Get
      Return mLocalizableFalseText
    End Get
    Set(Value As String)
      mLocalizableFalseText = Value
    End Set
  End Property


  Public ReadOnly Property LocalizableFalseBind As clsTristateAndText
    Get
      Return New clsTristateAndText(mLocalizableFalseStatus, mLocalizableFalseText)
    End Get
  End Property 'LocalizableFalseBind


  Public Property ClassName As String
    Get
      Return mClassName
    End Get
    Set(value As String)
      mClassName = value
    End Set
  End Property


  Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    Dim Other = DirectCast(obj, clsAltSupportCompListItem)
    ' Uses culture-sensitive String.CompareTo on the names. An argument of any other type fails
    ' the DirectCast, and a Nothing argument or a Nothing name on this entry throws on member
    ' access.
    Return mName.CompareTo(Other.mName)

  End Function

End Class 'clsAltSupportCompListItem
