' Stand-in for the maker's library ClsWebInventory, which is not to be had here:
' it lists the inventories (shops) from the database.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Shops
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer,
                                                ByVal invList As List(Of Shop_Data), ByRef resultText As String) As Boolean
            For Each row As DataRow In objDB.List("SELECT ShopID, ShopName FROM shops WHERE Deleted=0 ORDER BY ShopID", objCnn).Rows
                invList.Add(New Shop_Data With {.ShopID = CInt(row("ShopID")), .ShopName = CStr(row("ShopName"))})
            Next
            Return True
        End Function
    End Class
End Namespace
