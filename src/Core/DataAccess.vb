Namespace Cylaza.Mediware.CAS.Core
    ' Runs one query on the PostgreSQL database named by the connection string "EMR" in web.config.
    Friend Module DataAccess
        Friend Function GetDataTable(ByVal strSql As String, ByVal parameters As Dictionary(Of String, Object)) As DataTable
            Dim dt As New DataTable
            Using con As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                Using cmd As New Npgsql.NpgsqlCommand(strSql, con)
                    For Each param In parameters
                        ' A Nothing value is sent as DBNull.Value, so it reaches SQL as NULL.
                        cmd.Parameters.AddWithValue(param.Key, If(param.Value, DBNull.Value))
                    Next
                    Using da As New Npgsql.NpgsqlDataAdapter(cmd)
                        ' Fill opens the closed connection and closes it again; a query without
                        ' matches gives a table with columns but no rows.
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Module
End Namespace
