' Stands in for the Crystal Reports page Report/CRPrintBarcode.aspx of the full program, a renderer that is not
' rebuilt here. It reads the table that PrintBarcode staged (named by dummyTabaleBarcodeInfo), shows one label
' per copy as a row of an HTML table, and drops that table once read, as the page's export does.
Imports System.Text
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Public Class CRPrintBarcode
    Inherits System.Web.UI.Page

    Protected labels As System.Web.UI.WebControls.Literal

    ' The label's columns of each staged row; {0} is the staged table.
    Protected Overridable ReadOnly Property LabelSql As String
        Get
            Return "SELECT p.ProductCode, p.ProductName1, p.ProductBarCode, FORMAT(pr.ProductPrice, 2) AS ProductPrice, t.DocumentNumber, t.DocumentLOT, t.Qty FROM {0} t" &
                " INNER JOIN barcodedetail b ON t.MaterialID=b.MaterialID INNER JOIN products p ON b.ProductID=p.ProductID AND p.Deleted=0" &
                " INNER JOIN productprice pr ON p.ProductID=pr.ProductID AND pr.SaleMode=1"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim objDB As New CDBUtil
        Dim table As String = "`" & Request.QueryString("dummyTabaleBarcodeInfo").Replace("`", "``") & "`"
        Dim dt As DataTable
        Using objCnn As MySqlConnection = objDB.EstablishConnection()
            dt = objDB.List(String.Format(LabelSql, table), objCnn)
            objDB.sqlExecute("DROP TABLE " & table, objCnn)
        End Using

        Dim sb As New StringBuilder("<table class=""labels"">")
        For Each row As DataRow In dt.Rows
            For copy As Integer = 1 To CInt(row("Qty"))
                sb.Append("<tr class=""label"">")
                For Each column As DataColumn In dt.Columns
                    If column.ColumnName <> "Qty" Then
                        sb.Append("<td class=""" & column.ColumnName & """>" & HttpUtility.HtmlEncode(Convert.ToString(row(column))) & "</td>")
                    End If
                Next
                sb.Append("</tr>")
            Next
        Next
        labels.Text = sb.Append("</table>").ToString()
    End Sub
End Class
