' Part of the Visual Studio stand-in (VsHost): named properties of projects and project items
' (EnvDTE.Properties, EnvDTE.Property); each reads and writes its value through its owner (mostly the
' project file).
Public Class PropertiesStandIn
    Implements EnvDTE.Properties

    Private ReadOnly mDte As EnvDTE.DTE
    Private ReadOnly mParent As Object
    Private ReadOnly mList As New List(Of PropertyStandIn)

    Public Sub New(dte As EnvDTE.DTE, parent As Object)
        mDte = dte
        mParent = parent
    End Sub

    ''' <summary>Adds a property; without a setter it is read-only.</summary>
    Friend Sub Add(name As String, getter As Func(Of Object), Optional setter As Action(Of Object) = Nothing)
        mList.Add(New PropertyStandIn(Me, name, getter, setter))
    End Sub

    ''' <summary>By name (any case) or 1-based position; a missing one throws ArgumentException as in Visual Studio.</summary>
    Public Function Item(index As Object) As EnvDTE.Property Implements EnvDTE.Properties.Item
        If TypeOf index Is String Then
            Dim found = mList.FirstOrDefault(Function(p) String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New ArgumentException("No property named " & CStr(index))
            Return found
        End If
        Dim n = Convert.ToInt32(index)
        If n < 1 OrElse n > mList.Count Then Throw New ArgumentException("Index out of range: " & n)
        Return mList(n - 1)
    End Function

    Public ReadOnly Property Count As Integer Implements EnvDTE.Properties.Count
        Get
            Return mList.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.Properties.GetEnumerator, IEnumerable.GetEnumerator
        Return mList.GetEnumerator()
    End Function

    Public ReadOnly Property Parent As Object Implements EnvDTE.Properties.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Properties.DTE
        Get
            Return mDte
        End Get
    End Property

    Public ReadOnly Property Application As Object Implements EnvDTE.Properties.Application
        Get
            Return mDte
        End Get
    End Property
End Class

''' <summary>One named property whose value comes from and goes to its owner.</summary>
Public Class PropertyStandIn
    Implements EnvDTE.Property

    Private ReadOnly mCollection As PropertiesStandIn
    Private ReadOnly mName As String
    Private ReadOnly mGetter As Func(Of Object)
    Private ReadOnly mSetter As Action(Of Object)

    Friend Sub New(collection As PropertiesStandIn, name As String, getter As Func(Of Object), setter As Action(Of Object))
        mCollection = collection
        mName = name
        mGetter = getter
        mSetter = setter
    End Sub

    Public ReadOnly Property Name As String Implements EnvDTE.Property.Name
        Get
            Return mName
        End Get
    End Property

    Public Property Value As Object Implements EnvDTE.Property.Value
        Get
            Return mGetter()
        End Get
        Set(value As Object)
            If mSetter Is Nothing Then Throw New InvalidOperationException("The property " & mName & " is read-only.")
            mSetter(value)
        End Set
    End Property

    Public Property [Object] As Object Implements EnvDTE.Property.Object
        Get
            Return mGetter()
        End Get
        Set(value As Object)
            Me.Value = value
        End Set
    End Property

    Public ReadOnly Property Parent As EnvDTE.Properties Implements EnvDTE.Property.Parent
        Get
            Return mCollection
        End Get
    End Property

    Public ReadOnly Property Collection As EnvDTE.Properties Implements EnvDTE.Property.Collection
        Get
            Return mCollection
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Property.DTE
        Get
            Return mCollection.DTE
        End Get
    End Property

    Public Sub let_Value(lppvReturn As Object) Implements EnvDTE.Property.let_Value
        Value = lppvReturn
    End Sub

#Region "Members the package does not call"
    ''' <summary>
    ''' IndexedValue, NumIndices and Application throw NotImplementedException in this stub, whereas
    ''' in Visual Studio NumIndices gives how many indices IndexedValue takes and Application gives
    ''' the top-level automation object.
    ''' </summary>
    Public Property [IndexedValue]([Index1] As Object, Optional [Index2] As Object = Nothing, Optional [Index3] As Object = Nothing, Optional [Index4] As Object = Nothing) As Object Implements EnvDTE.Property.IndexedValue
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [NumIndices]() As Short Implements EnvDTE.Property.NumIndices
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Application]() As Object Implements EnvDTE.Property.Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region
End Class
