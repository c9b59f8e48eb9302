' Stand-in for System.Data.SqlServerCe.SqlCeParameter and SqlCeParameterCollection (SQL Server
' Compact): a parameter typed by SqlDbType, held as an SQLite parameter of the matching DbType.
Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeParameter
        Inherits DbParameter

        Friend ReadOnly Inner As New SQLiteParameter()
        Private mSqlDbType As SqlDbType = SqlDbType.NVarChar

        Public Sub New()
        End Sub

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType)
            Me.ParameterName = parameterName
            Me.SqlDbType = dbType
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer)
            Me.New(parameterName, dbType)
            Me.Size = size
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer, sourceColumn As String)
            Me.New(parameterName, dbType, size)
            Me.SourceColumn = sourceColumn
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer, direction As ParameterDirection, isNullable As Boolean,
                       precision As Byte, scale As Byte, sourceColumn As String, sourceVersion As DataRowVersion, value As Object)
            Me.New(parameterName, dbType, size, sourceColumn)
            Me.Direction = direction
            Me.IsNullable = isNullable
            ' Precision and Scale are not overridden in this class, so these assignments reach
            ' DbParameter's own members, which store nothing and read back 0, while SQL Server
            ' Compact's parameter keeps both values.
            Me.Precision = precision
            Me.Scale = scale
            Me.SourceVersion = sourceVersion
            Me.Value = value
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer, direction As ParameterDirection,
                       precision As Byte, scale As Byte, sourceColumn As String, sourceVersion As DataRowVersion, sourceColumnNullMapping As Boolean, value As Object)
            Me.New(parameterName, dbType, size, sourceColumn)
            Me.Direction = direction
            Me.Precision = precision
            Me.Scale = scale
            Me.SourceVersion = sourceVersion
            Me.SourceColumnNullMapping = sourceColumnNullMapping
            Me.Value = value
        End Sub

        Public Property SqlDbType As SqlDbType
            Get
                Return mSqlDbType
            End Get
            Set(value As SqlDbType)
                mSqlDbType = value
                Inner.DbType = ToDbType(value)
            End Set
        End Property

        ''' <summary>
        ''' SqlDbType values not listed here fall through to String, e.g. NVarChar, NChar, NText and
        ''' Xml; Money, SmallMoney and Decimal all become Decimal, and Timestamp becomes Binary.
        ''' </summary>
        Private Shared Function ToDbType(t As SqlDbType) As DbType
            Select Case t
                Case SqlDbType.BigInt : Return DbType.Int64
                Case SqlDbType.Int : Return DbType.Int32
                Case SqlDbType.SmallInt : Return DbType.Int16
                Case SqlDbType.TinyInt : Return DbType.Byte
                Case SqlDbType.Bit : Return DbType.Boolean
                Case SqlDbType.Float : Return DbType.Double
                Case SqlDbType.Real : Return DbType.Single
                Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney : Return DbType.Decimal
                Case SqlDbType.DateTime, SqlDbType.SmallDateTime, SqlDbType.Date, SqlDbType.DateTime2 : Return DbType.DateTime
                Case SqlDbType.Binary, SqlDbType.VarBinary, SqlDbType.Image, SqlDbType.Timestamp : Return DbType.Binary
                Case SqlDbType.UniqueIdentifier : Return DbType.Guid
                Case SqlDbType.Variant : Return DbType.Object
                Case Else : Return DbType.String
            End Select
        End Function

        ''' <summary>
        ''' In SQL Server Compact, DbType and SqlDbType follow each other; here, setting DbType
        ''' changes only the SQLite parameter and leaves SqlDbType as it was.
        ''' </summary>
        Public Overrides Property DbType As DbType
            Get
                Return Inner.DbType
            End Get
            Set(value As DbType)
                Inner.DbType = value
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            SqlDbType = SqlDbType.NVarChar
        End Sub

        Public Overrides Property Direction As ParameterDirection
            Get
                Return Inner.Direction
            End Get
            Set(value As ParameterDirection)
                Inner.Direction = value
            End Set
        End Property

        Public Overrides Property IsNullable As Boolean
            Get
                Return Inner.IsNullable
            End Get
            Set(value As Boolean)
                Inner.IsNullable = value
            End Set
        End Property

        Public Overrides Property ParameterName As String
            Get
                Return Inner.ParameterName
            End Get
            Set(value As String)
                Inner.ParameterName = value
            End Set
        End Property

        Public Overrides Property Size As Integer
            Get
                Return Inner.Size
            End Get
            Set(value As Integer)
                Inner.Size = value
            End Set
        End Property

        Public Overrides Property SourceColumn As String
            Get
                Return Inner.SourceColumn
            End Get
            Set(value As String)
                Inner.SourceColumn = value
            End Set
        End Property

        Public Overrides Property SourceColumnNullMapping As Boolean
            Get
                Return Inner.SourceColumnNullMapping
            End Get
            Set(value As Boolean)
                Inner.SourceColumnNullMapping = value
            End Set
        End Property

        Public Overrides Property SourceVersion As DataRowVersion
            Get
                Return Inner.SourceVersion
            End Get
            Set(value As DataRowVersion)
                Inner.SourceVersion = value
            End Set
        End Property

        ''' <summary>
        ''' SQL Server Compact infers the parameter type from a value when no type has been set;
        ''' here the value only goes to the SQLite parameter, and SqlDbType stays at NVarChar.
        ''' </summary>
        Public Overrides Property Value As Object
            Get
                Return Inner.Value
            End Get
            Set(value As Object)
                Inner.Value = value
            End Set
        End Property
    End Class

    ''' <summary>The parameters of a SqlCeCommand.</summary>
    Public NotInheritable Class SqlCeParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly mItems As New List(Of SqlCeParameter)()

        Friend Sub New()
        End Sub

        Public Overloads Function Add(parameter As SqlCeParameter) As SqlCeParameter
            mItems.Add(parameter)
            Return parameter
        End Function

        Public Overloads Function Add(parameterName As String, dbType As SqlDbType) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, dbType))
        End Function

        Public Overloads Function Add(parameterName As String, dbType As SqlDbType, size As Integer) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, dbType, size))
        End Function

        Public Overloads Function Add(parameterName As String, dbType As SqlDbType, size As Integer, sourceColumn As String) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, dbType, size, sourceColumn))
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, value))
        End Function

        Public Overrides Function Add(value As Object) As Integer
            mItems.Add(DirectCast(value, SqlCeParameter))
            Return mItems.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each p In values
                Add(p)
            Next
        End Sub

        Default Public Shadows Property Item(index As Integer) As SqlCeParameter
            Get
                Return mItems(index)
            End Get
            Set(value As SqlCeParameter)
                mItems(index) = value
            End Set
        End Property

        Default Public Shadows Property Item(parameterName As String) As SqlCeParameter
            Get
                Return DirectCast(GetParameter(parameterName), SqlCeParameter)
            End Get
            Set(value As SqlCeParameter)
                SetParameter(parameterName, value)
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return mItems
            End Get
        End Property

        Public Overrides Sub Clear()
            mItems.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(mItems, Collections.ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return mItems.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return mItems(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Dim i = IndexOf(parameterName)
            If i < 0 Then Throw New IndexOutOfRangeException("No parameter named " & parameterName)
            Return mItems(i)
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return mItems.IndexOf(TryCast(value, SqlCeParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return mItems.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            mItems.Insert(index, DirectCast(value, SqlCeParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            mItems.Remove(DirectCast(value, SqlCeParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            mItems.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            mItems(index) = DirectCast(value, SqlCeParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            mItems(IndexOf(parameterName)) = DirectCast(value, SqlCeParameter)
        End Sub
    End Class

End Namespace
