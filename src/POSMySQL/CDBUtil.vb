Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Opens MySQL connections from the appSettings of the configuration file.
    ''' </summary>
    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            ' The server and database come from the DBServer and DBName keys.
            Return EstablishConnection(ConfigurationManager.AppSettings("DBServer"), ConfigurationManager.AppSettings("DBName"))
        End Function

        Public Function EstablishConnection(ByVal server As String, ByVal dbName As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder
            builder.Server = server
            builder.Database = dbName
            ' The login always comes from DBUser and DBPassword, even when the server is passed
            ' in, so one account serves every server.
            builder.UserID = ConfigurationManager.AppSettings("DBUser")
            builder.Password = ConfigurationManager.AppSettings("DBPassword")
            Dim objCnn As New MySqlConnection(builder.ConnectionString)
            ' The connection is returned open; the caller owns it and must close it.
            objCnn.Open()
            Return objCnn
        End Function
    End Class
End Namespace
