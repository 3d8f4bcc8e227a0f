Namespace Passwordstate

    ''' <summary>
    ''' The one place that opens a connection: the provider and connection string both come from
    ''' the "Database" entry in web.config.
    ''' </summary>
    Friend Class Database

        Friend Shared Function OpenConnection() As System.Data.Common.DbConnection
            Dim _Settings As System.Configuration.ConnectionStringSettings = System.Web.Configuration.WebConfigurationManager.ConnectionStrings("Database")
            Dim _Connection As System.Data.Common.DbConnection = System.Data.Common.DbProviderFactories.GetFactory(_Settings.ProviderName).CreateConnection()
            _Connection.ConnectionString = _Settings.ConnectionString
            _Connection.Open()
            Return _Connection
        End Function

        Friend Shared Sub AddParameter(ByVal _Command As System.Data.Common.DbCommand, ByVal Name As String, ByVal Value As Object)
            Dim _Parameter As System.Data.Common.DbParameter = _Command.CreateParameter()
            _Parameter.ParameterName = Name
            _Parameter.Value = Value
            _Command.Parameters.Add(_Parameter)
        End Sub
    End Class
End Namespace
