Imports Npgsql

''' <summary>
''' The project's database helper: runs SQL on the PostgreSQL database named by the connection
''' string "ConnectionString" in web.config.
''' </summary>
Public Class ClassDbFunctions
    Public Function GetDataTable(ByVal sql As String, ByVal ParamArray parameters As NpgsqlParameter()) As DataTable
        Dim dt As New DataTable
        Using con As New NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)
            Using cmd As New NpgsqlCommand(sql, con)
                cmd.Parameters.AddRange(parameters)
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function
End Class
