Imports System.Text.RegularExpressions
Imports Xunit

' Exporting the ticked rows' barcode details as a SpreadsheetML download.
Public Class ExportTests
    <Fact>
    Public Sub DownloadsOneNumberedRowPerLabel()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' Ticks rows 0 and 1 with 2 and 3 copies. The workbook should hold a header row plus 2 + 3
        ' = 5 label rows, 6 rows in all.
        page.Post("btnExportToExcel", "chk=0", "chk=1", "txt_1_0=2", "txt_1_1=3")
        ' The download name is barcode_ followed by a 14-digit stamp, with an .xls extension.
        Assert.Matches("^attachment; filename=barcode_\d{14}\.xls$", page.Response.Content.Headers.GetValues("Content-Disposition").Single())
        Dim rows As String()() = Regex.Matches(page.Html, "<Row>(.*?)</Row>").Select(Function(row) page.Cells("<Data ss:Type=""String"">([^<]*)</Data>", row.Value)).ToArray()
        Assert.Equal(6, rows.Length)
        Assert.Equal({"No.", "รหัสสินค้า", "รหัสบาร์โค้ด", "ราคา"}, rows(0).Take(4))
        ' The first label row: running number 1, then the product's code, barcode and two-decimal
        ' price, then the further detail columns.
        Assert.Equal({"1", "P001", "P8850001", "45.50", "หมูสด", "Pork fresh", "Fresh", "500", "g", "Made today", "Farm Co", "Shop Co", "1 Main Soi2 BangRak กทม. 10500"}, rows(1))
        Assert.Equal({"2", "P001"}, rows(2).Take(2))
        ' Numbering runs on across products, so row 5 is P002's third copy; its price shows a
        ' thousands separator.
        Assert.Equal({"5", "P002", "P8850002", "1,234.50"}, rows(5).Take(4))
    End Sub

    <Fact>
    Public Sub ExportsADetailWithNoTypeAndNamesWithMarkup()
        Try
            ' Gives material 101 a null product type and a name containing markup. LoadData in
            ' Finally restores the data for the other tests.
            Browser.Sql("UPDATE barcodedetail SET BarcodeProductType=NULL WHERE MaterialID=101; UPDATE products SET ProductName2='Pork & <fresh>' WHERE ProductID=501;")
            Dim page As New Browser
            page.Open("PrintBarcode.aspx?InvenID=1")
            page.Post("btnExportToExcel", "chk=0", "txt_1_0=1")
            ' Parsing the body as XML only succeeds if the & and angle brackets in the name were
            ' escaped.
            Dim cells = XDocument.Parse(page.Html).Descendants().Where(Function(e) e.Name.LocalName = "Data").Select(Function(e) e.Value)
            ' Skip(13) passes over the header row's cells. The first label's cells still come out,
            ' in order, with a null type.
            Assert.Equal({"1", "P001", "P8850001", "45.50", "หมูสด", "Pork & <fresh>"}, cells.Skip(13).Take(6))
        Finally
            Browser.LoadData()
        End Try
    End Sub

    <Fact>
    Public Sub NothingTickedAlertsWithNoDownload()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        page.Post("btnExportToExcel", "txt_1_0=2")
        Assert.Contains("alert('! ตรวจสอบการเลือกวัตถุที่ต้องพิมพ์บาร์โค้ดใหม่อีกครั้ง');", page.Html)
        ' The absence of a Content-Disposition header means no file was offered.
        Assert.False(page.Response.Content.Headers.Contains("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub AMaterialWithNoBarcodeDetailsGivesNoWorksheet()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' Posts the department list as its own event target, as its auto postback would. A ticked
        ' row of department 12 has no barcode details, so the workbook comes back with no
        ' worksheet.
        page.Post("ddlMaterialDept", "ddlMaterialDept=12")
        page.Post("btnExportToExcel", "chk=0", "txt_1_0=2")
        Assert.Contains("<Workbook", page.Html)
        Assert.DoesNotContain("<Worksheet", page.Html)
    End Sub
End Class
