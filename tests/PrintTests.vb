Imports Xunit

' Printing product and material barcodes: the page stages the ticked rows, the report pages show the labels.
Public Class PrintTests
    ''' <summary>
    ''' The alert that the page writes when a print or export is posted with no row ticked.
    ''' </summary>
    Private Const Alert As String = "alert('! ตรวจสอบการเลือกวัตถุที่ต้องพิมพ์บาร์โค้ดใหม่อีกครั้ง');"

    <Fact>
    Public Sub PrintsProductLabelsAndKeepsTheQuantities()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        page.Post("btnPrintBarcode", "chk=0", "chk=1", "txt_1_0=2", "txt_1_1=3")
        ' After the postback, the quantity boxes keep the posted values.
        Assert.Contains("id=""txt_1_0""  value=""2""", page.Html)
        Assert.Contains("id=""txt_1_1""  value=""3""", page.Html)
        Dim report As New Browser
        report.Open(page.Popup())
        Assert.StartsWith("/Report/CRPrintBarcode.aspx", report.Url.AbsolutePath)
        ' The report shows one row per copy, in the ticked order: 2 of P001, then 3 of P002.
        Assert.Equal({"P001", "P001", "P002", "P002", "P002"}, report.Cells("<td class=""ProductCode"">([^<]*)</td>"))
        ' Prices come out with two decimals and a thousands separator, from FORMAT in the report's
        ' query.
        Assert.Equal({"45.50", "45.50", "1,234.50", "1,234.50", "1,234.50"}, report.Cells("<td class=""ProductPrice"">([^<]*)</td>"))
    End Sub

    <Fact>
    Public Sub PrintsFromADepartmentOf2000Materials()
        Try
            ' Adds 2000 materials to department 11 through MariaDB's seq_1_to_2000 sequence table.
            ' Their IDs run from 1001 to 3000 and their codes from Z0001 to Z2000.
            Browser.Sql("INSERT INTO materials SELECT 1000 + seq, 11, CONCAT('Z', LPAD(seq, 4, '0')), 'Bulk', NULL, 1, 0, 0 FROM seq_1_to_2000;")
            Dim page As New Browser
            page.Open("PrintBarcode.aspx?InvenID=1")
            Assert.Equal(2000, page.Codes().Length)
            page.Post("btnPrintBarcode", "chk=0", "chk=1", "txt_1_0=1", "txt_1_1=2")
            page.Open(page.Popup())
            ' Ticked rows 0 and 1 are still P001 and P002, printed once and twice.
            Assert.Equal({"P001", "P002", "P002"}, page.Cells("<td class=""ProductCode"">([^<]*)</td>"))
        Finally
            Browser.LoadData()
        End Try
    End Sub

    <Fact>
    Public Sub PrintsMaterialLabels()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        page.Post("btnPrintBarcodeMaterial", "chk=0", "chk=1", "txt_1_0=2", "txt_1_1=1")
        ' The material button opens the material report, which shows one material barcode per
        ' copy: 2 of the first row, 1 of the second.
        page.Open(page.Popup())
        Assert.StartsWith("/Report/CRPrintBarcodeMaterial.aspx", page.Url.AbsolutePath)
        Assert.Equal({"8850001", "8850001", "8850002"}, page.Cells("<td class=""MaterialBarCode"">([^<]*)</td>"))
    End Sub

    <Fact>
    Public Sub RedirectsToTheReportWithPB()
        Dim page As New Browser
        ' With PB=1, the print button redirects straight to the report instead of writing a
        ' window.open script.
        page.Open("PrintBarcode.aspx?InvenID=1&PB=1")
        page.Post("btnPrintBarcode", "chk=1", "txt_1_1=1")
        Assert.StartsWith("/Report/CRPrintBarcode.aspx", page.Url.AbsolutePath)
        Assert.Equal({"P002"}, page.Cells("<td class=""ProductCode"">([^<]*)</td>"))
    End Sub

    <Fact>
    Public Sub NothingTickedAlertsAndStagesNothing()
        Dim page As New Browser
        For Each button As String In {"btnPrintBarcode", "btnPrintBarcodeMaterial"}
            page.Open("PrintBarcode.aspx?InvenID=1")
            page.Post(button, "txt_1_0=2")
            Assert.Contains(Alert, page.Html)
            ' No popup is opened for either button.
            Assert.DoesNotContain("window.open", page.Html)
        Next
        ' SHOW TABLES printing nothing shows that no staging table was created.
        Assert.Equal("", Browser.Sql("SHOW TABLES LIKE 'dummy%'"))
    End Sub

    <Fact>
    Public Sub SkipsATickedRowWithNoQuantity()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' Row 0 is ticked but given no quantity, so only P002's three copies print. The two
        ' sections below check the same rule for material labels and for the export.
        page.Post("btnPrintBarcode", "chk=0", "chk=1", "txt_1_1=3")
        page.Open(page.Popup())
        Assert.Equal({"P002", "P002", "P002"}, page.Cells("<td class=""ProductCode"">([^<]*)</td>"))

        page.Open("PrintBarcode.aspx?InvenID=1")
        page.Post("btnPrintBarcodeMaterial", "chk=0", "chk=1", "txt_1_1=1")
        page.Open(page.Popup())
        Assert.Equal({"M002"}, page.Cells("<td class=""MaterialCode"">([^<]*)</td>"))

        page.Open("PrintBarcode.aspx?InvenID=1")
        page.Post("btnExportToExcel", "chk=0", "chk=1", "txt_1_1=2")
        ' Takes the second cell of each exported data row, the product code.
        Assert.Equal({"P002", "P002"}, page.Cells("<Row><Cell><Data ss:Type=""String"">\d+</Data></Cell><Cell><Data ss:Type=""String"">([^<]*)</Data>"))
    End Sub
End Class
