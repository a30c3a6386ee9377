Imports System.Text
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

' Lists the documents of the inventory in InvenID. Each links to PrintBarcode.aspx in document mode (Action=1),
' with the parameters this page was given, and opens it in the window that opened this one.
Public Class SearchDocumentForPrintBarcode
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the finished HTML table of document links; Page_Load sets it once, after all rows
    ''' are built.
    ''' </summary>
    Protected documents As System.Web.UI.WebControls.Literal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim objDB As New CDBUtil
        Dim dt As New DataTable
        ' The connection, command and adapter are disposed together at End Using, so Fill has
        ' already run by the time the connection closes.
        Using objCnn As MySqlConnection = objDB.EstablishConnection(),
              cmd As New MySqlCommand("SELECT DocumentID, ShopID, DocumentNumber, ExtraText1 FROM document WHERE ShopID=@InvenID ORDER BY DocumentID", objCnn),
              adapter As New MySqlDataAdapter(cmd)
            ' Val gives 0 for a missing or non-numeric InvenID, so such a request lists the
            ' documents with ShopID 0 instead of failing.
            cmd.Parameters.AddWithValue("@InvenID", Val(Request.QueryString("InvenID")))
            adapter.Fill(dt)
        End Using

        Dim sb As New StringBuilder("<table class=""adminlist"">")
        For Each row As DataRow In dt.Rows
            ' Builds the document-mode link. The row's ShopID becomes DocumentShopID and
            ' ExtraText1 becomes LotNumber, with a null ExtraText1 giving an empty value through
            ' Convert.ToString. This page's own query string is appended whole, so StaffID, LangID
            ' and the rest reach PrintBarcode.aspx.
            Dim url As String = "PrintBarcode.aspx?Action=1&DocumentID=" & row("DocumentID") & "&DocumentShopID=" & row("ShopID") &
                "&documentnumber=" & HttpUtility.UrlEncode(CStr(row("DocumentNumber"))) &
                "&LotNumber=" & HttpUtility.UrlEncode(Convert.ToString(row("ExtraText1"))) & "&" & Request.Url.Query.TrimStart("?"c)
            ' The href is attribute-encoded so its & separators survive in HTML. The onclick loads
            ' the link in the opener and closes this window, returning false to stop normal
            ' navigation. Without an opener, the link opens in this window.
            sb.Append("<tr><td><a href=""" & HttpUtility.HtmlAttributeEncode(url) & """ onclick=""if (window.opener) { window.opener.location = this.href; window.close(); return false; }"">" &
                      HttpUtility.HtmlEncode(row("DocumentNumber")) & "</a></td></tr>")
        Next
        documents.Text = sb.Append("</table>").ToString()
    End Sub
End Class
