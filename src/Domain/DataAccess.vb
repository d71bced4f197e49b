Imports System.Configuration
Imports Mono.Data.Sqlite

Namespace Cylaza.Sysatro.CAS.Domain
    ' Runs the SQL of the business classes on the database that web.config names; values go in as @p0, @p1, ...
    Friend Class DataAccess

        ''' <summary>
        ''' Fill opens and closes the connection itself, so the filled table outlives the disposed
        ''' connection. Each call reads the connection string again and uses a connection of its
        ''' own.
        ''' </summary>
        Public Shared Function GetDataTable(ByVal _sql As String, ByVal ParamArray _params As Object()) As DataTable
            Dim _dt As New DataTable
            Using _con As New SqliteConnection(ConfigurationManager.ConnectionStrings("Vitals").ConnectionString), _cmd As New SqliteCommand(_sql, _con), _adapter As New SqliteDataAdapter(_cmd)
                AddParameters(_cmd, _params)
                _adapter.Fill(_dt)
            End Using
            Return _dt
        End Function

        ''' <summary>
        ''' Returns the count of rows the statement changed. Callers treat a count above zero as
        ''' success.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal _sql As String, ByVal ParamArray _params As Object()) As Integer
            Using _con As New SqliteConnection(ConfigurationManager.ConnectionStrings("Vitals").ConnectionString), _cmd As New SqliteCommand(_sql, _con)
                AddParameters(_cmd, _params)
                _con.Open()
                Return _cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Sub AddParameters(ByVal _cmd As SqliteCommand, ByVal _params As Object())
            ' Names follow position: the first value binds to @p0, the second to @p1. The SQL must
            ' number its placeholders to match. An empty list adds no parameters.
            For _i As Integer = 0 To _params.Length - 1
                _cmd.Parameters.AddWithValue("@p" & _i, _params(_i))
            Next
        End Sub

    End Class
End Namespace
