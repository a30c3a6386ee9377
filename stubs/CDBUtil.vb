' Stand-in for the maker's database library POSMySQL (POSControl.CDBUtil), which is not to be had here:
' it opens the connection named "POS" in the site's Web.config and runs SQL on it.
Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Return List(New MySqlCommand(sql, cnn))
        End Function

        Friend Function List(ByVal cmd As MySqlCommand) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ' Throws on an SQL error, as the page's callers expect.
        Public Sub sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
