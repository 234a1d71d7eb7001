' Stand-in for System.Data.OleDb, which works on Windows only: each class holds the SQLite
' object of Microsoft.Data.Sqlite that does its work. Only the members GoPano calls are here.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Inner As SqliteConnection

        ''' <summary>
        ''' Takes an OLE DB connection string such as "Provider=...;Data Source=FILE" and opens
        ''' FILE with SQLite; the Provider part is left aside.
        ''' </summary>
        Public Sub New(connectionString As String)
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            builder.Remove("Provider")
            Inner = New SqliteConnection(builder.ConnectionString)
        End Sub

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Inner.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(inner As SqliteTransaction)
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Inner As SqliteCommand

        Public Sub New(cmdText As String, connection As OleDbConnection, transaction As OleDbTransaction)
            Inner = New SqliteCommand(cmdText, connection.Inner, transaction?.Inner)
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Inner.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly _inner As SqliteDataReader

        Friend Sub New(inner As SqliteDataReader)
            _inner = inner
        End Sub

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _inner(name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Sub Close()
            _inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _command As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            _command = selectCommand
        End Sub

        ''' <summary>Adds the result's columns and rows to the table; returns the rows added.</summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Dim before As Integer = dataTable.Rows.Count
            Using reader As SqliteDataReader = _command.Inner.ExecuteReader()
                dataTable.Load(reader)
            End Using
            Return dataTable.Rows.Count - before
        End Function
    End Class

End Namespace
