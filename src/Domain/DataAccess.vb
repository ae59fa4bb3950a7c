Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Runs queries against the lab database named by the LabDb connection string.
    ''' </summary>
    Friend Class DataAccess

        ''' <summary>
        ''' Opens a new connection for each call from the LabDb connection string and binds every
        ''' given parameter to the command, so callers pass values as parameters and never quote
        ''' them.
        ''' </summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray parameters() As MySqlParameter) As DataTable
            Dim tbl As New DataTable
            Using con As New MySqlConnection(ConfigurationManager.ConnectionStrings("LabDb").ConnectionString)
                Using cmd As New MySqlCommand(sql, con)
                    cmd.Parameters.AddRange(parameters)
                    Using da As New MySqlDataAdapter(cmd)
                        ' Fill opens and closes the connection itself. A query with no rows still
                        ' gives back an empty table, never Nothing, and the Using blocks release
                        ' the command and connection even if Fill throws.
                        da.Fill(tbl)
                    End Using
                End Using
            End Using
            Return tbl
        End Function

    End Class

End Namespace
