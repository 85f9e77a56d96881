' Stand-in for the POS suite's shared database library (POSMySQL.POSControl.CDBUtil), which is not
' to be had here: only the members the pages call, handing on to MySql.Data. The connection string
' is the "POS" setting in Web.config.
Namespace POSMySQL.POSControl

    Public Class CDBUtil

        ''' <summary>
        ''' Opens a connection from the "POS" setting; it is closed when the page that asked for it
        ''' unloads.
        ''' </summary>
        Public Function EstablishConnection() As MySql.Data.MySqlClient.MySqlConnection
            Dim cnn As New MySql.Data.MySqlClient.MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            cnn.Open()
            Dim page As Page = TryCast(HttpContext.Current?.CurrentHandler, Page)
            If page IsNot Nothing Then AddHandler page.Unload, Sub() cnn.Close()
            Return cnn
        End Function

        ''' <summary>Runs a SQL text, which may hold several statements.</summary>
        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySql.Data.MySqlClient.MySqlConnection) As Integer
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cnn)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySql.Data.MySqlClient.MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New MySql.Data.MySqlClient.MySqlDataAdapter(sql, cnn)
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class

End Namespace
