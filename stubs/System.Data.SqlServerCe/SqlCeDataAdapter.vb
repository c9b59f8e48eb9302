' Stand-in for System.Data.SqlServerCe.SqlCeDataAdapter (SQL Server Compact): the ADO.NET data
' adapter over SqlCeCommands, which run on SQLite.
Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As SqlCeCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As SqlCeConnection)
            Me.New(New SqlCeCommand(selectCommandText, selectConnection))
        End Sub

        Public Sub New(selectCommandText As String, selectConnectionString As String)
            Me.New(selectCommandText, New SqlCeConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.SelectCommand, SqlCeCommand)
            End Get
            Set(value As SqlCeCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.InsertCommand, SqlCeCommand)
            End Get
            Set(value As SqlCeCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.UpdateCommand, SqlCeCommand)
            End Get
            Set(value As SqlCeCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.DeleteCommand, SqlCeCommand)
            End Get
            Set(value As SqlCeCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property
    End Class

End Namespace
