Namespace MinoLix.Web

    ' The site's database, named by the connection string "MinoLix" in web.config
    Public Module Database

        ' Runs sql with values as its parameters @p0, @p1, ... and returns the rows it selects
        Public Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("MinoLix")
            Dim table As New DataTable

            Using connection As DbConnection = DbProviderFactories.GetFactory(setting.ProviderName).CreateConnection()
                connection.ConnectionString = setting.ConnectionString
                connection.Open()

                Dim command As DbCommand = connection.CreateCommand()
                command.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    Dim parameter As DbParameter = command.CreateParameter()
                    parameter.ParameterName = "@p" & i
                    parameter.Value = values(i)
                    command.Parameters.Add(parameter)
                Next

                table.Load(command.ExecuteReader())
            End Using

            Return table
        End Function

    End Module

End Namespace
