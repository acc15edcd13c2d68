Namespace BusinessLayer

    ''' <summary>
    ''' Runs a query on the database named by the connection string "ClassBusiness" in the
    ''' host's configuration and returns its rows.
    ''' </summary>
    Friend Module Datos

        Friend Function ObtenerTabla(ByVal strSql As String, ByVal ParamArray parametros As NpgsqlParameter()) As DataTable
            Dim dt As New DataTable
            Using cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("ClassBusiness").ConnectionString)
                Using da As New NpgsqlDataAdapter(strSql, cn)
                    da.SelectCommand.Parameters.AddRange(parametros)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

    End Module

End Namespace
