Namespace Datamate.Mediware.CAS.Domain
    ''' <summary>Runs a parameterised query on the Lab connection string and returns its rows.</summary>
    Public NotInheritable Class DataAccess
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray parameters() As MySqlParameter) As DataTable
            Dim table As New DataTable
            ' Each call opens its own connection from the Lab connection string, and the Using
            ' blocks dispose the command, adapter and connection even when Fill throws.
            Using connection As New MySqlConnection(ConfigurationManager.ConnectionStrings("Lab").ConnectionString)
                Using command As New MySqlCommand(sql, connection)
                    ' Placeholders in sql must match the parameter names; with no parameters
                    ' given, the array is empty and nothing is added.
                    command.Parameters.AddRange(parameters)
                    Using adapter As New MySqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            Return table
        End Function
    End Class
End Namespace
