' The tests share CommandLineInfo and DBWrapper.ConnectionString, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A fresh SQLite file made from src/GoPano.sql, which DBWrapper is pointed at.</summary>
Public Class TestDatabase
    Public ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), "GoPano-" & Guid.NewGuid.ToString & ".db")

    Public Sub New()
        Run(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "GoPano.sql")))
        DBWrapper.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FileName
    End Sub

    ''' <summary>Runs the SQL with values bound to @p0, @p1, ...; returns the first value read.</summary>
    Public Function Run(sql As String, ParamArray values() As Object) As Object
        Using conn As New SqliteConnection("Data Source=" & FileName), cmd As SqliteCommand = conn.CreateCommand()
            conn.Open()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
