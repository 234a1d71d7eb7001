''' <summary>
''' Base of the data classes: one OLE DB connection, the reader of the last ExecuteReader and
''' the current transaction, in which every command runs.
''' </summary>
Public Class DBWrapper
    ''' <summary>Set once by the calling program; opened when no connection is handed in.</summary>
    Public Shared Property ConnectionString As String

    Private ReadOnly _conn As OleDbConnection
    Private ReadOnly _ownConnection As Boolean
    Private _tran As OleDbTransaction
    Private _reader As OleDbDataReader

    Public Sub New(conn As OleDbConnection, tran As OleDbTransaction)
        If conn Is Nothing Then
            conn = New OleDbConnection(ConnectionString)
            conn.Open()
            _ownConnection = True
        End If
        _conn = conn
        _tran = tran
    End Sub

    ''' <summary>Closes the reader, and the connection when this wrapper opened it.</summary>
    Public Sub AllClose()
        ReaderClose()
        If _ownConnection Then _conn.Close()
    End Sub

    Public Sub ExecuteReader(sql As String)
        _reader = NewCommand(sql).ExecuteReader()
    End Sub

    Public Function Read() As Boolean
        Return _reader.Read()
    End Function

    Public Sub ReaderClose()
        If _reader IsNot Nothing Then
            _reader.Close()
            _reader = Nothing
        End If
    End Sub

    ''' <summary>The field's text; "" for NULL.</summary>
    Public Function GetStringField(name As String) As String
        Return _reader(name).ToString
    End Function

    Public Function GetIntegerField(name As String) As Integer
        Return CInt(_reader(name))
    End Function

    Public Function ExecuteNonQuery(sql As String) As Integer
        Return NewCommand(sql).ExecuteNonQuery()
    End Function

    Public Sub BeginTransaction()
        _tran = _conn.BeginTransaction()
    End Sub

    Public Sub Comit()
        _tran.Commit()
        _tran = Nothing
    End Sub

    ''' <summary>Called from error paths, so it does nothing when no transaction was begun.</summary>
    Public Sub RollBack()
        If _tran IsNot Nothing Then
            _tran.Rollback()
            _tran = Nothing
        End If
    End Sub

    Public Function AdapterFill(sql As String) As DataTable
        Dim dt As New DataTable
        Dim adapter As New OleDbDataAdapter(NewCommand(sql))
        adapter.Fill(dt)
        Return dt
    End Function

    Private Function NewCommand(sql As String) As OleDbCommand
        Return New OleDbCommand(sql, _conn, _tran)
    End Function
End Class
