Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    'Opens the site's PostgreSQL database; the values p(0), p(1)... stand in the SQL as @p0, @p1...
    Public Module DataAccess

        ''' <summary>
        ''' Opens a new connection from the IPBilling connection string; the caller owns it and must
        ''' dispose it.
        ''' </summary>
        Public Function OpenConnection() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("IPBilling").ConnectionString)
            con.Open()
            Return con
        End Function

        Public Function NewCommand(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal ParamArray p() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To p.Length - 1
                cmd.Parameters.AddWithValue("p" & i, p(i))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Each call opens and closes its own connection; the filled table keeps its rows after the
        ''' connection is gone.
        ''' </summary>
        Public Function GetDataTable(ByVal sql As String, ByVal ParamArray p() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = OpenConnection()
                Dim da As New NpgsqlDataAdapter(NewCommand(con, sql, p))
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Module

End Namespace
