Imports Xunit

' Loading a document's materials: the search document page and the page's document mode.
Public Class DocumentTests
    <Fact>
    Public Sub SearchDocumentListsTheInventorysDocuments()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1&StaffID=7")
        ' The search button's startup script opens the search page, passing LangID 2 and the
        ' StaffID that this page was given.
        page.Post("btnSearchDocument")
        Dim search As New Browser
        search.Open(page.Popup())
        Assert.Contains("SearchDocumentForPrintBarcode.aspx?0=0&LangID=2&StaffID=7", search.Url.PathAndQuery)
        ' Only inventory 1's documents are listed, in DocumentID order.
        Assert.Equal({"DOC-0001", "DOC-0002"}, search.Cells("<a [^>]*>([^<]*)</a>"))
    End Sub

    <Fact>
    Public Sub FollowingADocumentListsItsLinesWithTheirAmounts()
        Dim page As New Browser
        page.Open("SearchDocumentForPrintBarcode.aspx?0=0&LangID=2&InvenID=1")
        ' Follows the first link, DOC-0001; with no opener, it opens in the same browser.
        page.Open(page.Cells("<a href=""([^""]*)""")(0))
        Assert.Contains("<h2> เลขที่เอกสาร : DOC-0001</h2>", page.Html)
        Assert.Equal({"M001", "V001"}, page.Codes())
        Assert.Contains("<td>Pork</td><td>8850001</td>", page.Html)
        ' With no quantities posted, the boxes hold the document lines' amounts: 5 for M001 and 2
        ' for V001.
        Assert.Equal({"5", "2"}, page.Cells("id=""txt_1_\d"" value=""([^""]*)"""))
    End Sub

    <Fact>
    Public Sub PrintsTheDocumentsHiddenValuesOnTheLabels()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1&Action=1&DocumentID=1&DocumentShopID=1&documentnumber=DOC-0001&LotNumber=L7")
        page.Post("btnPrintBarcodeMaterial", "chk=0", "chk=1")
        page.Open(page.Popup())
        ' No quantities are posted, so the document's amounts set the copies: 5 labels of M001
        ' plus 2 of V001, 7 in all.
        Assert.Equal({"M001", "M001", "M001", "M001", "M001", "V001", "V001"}, page.Cells("<td class=""MaterialCode"">([^<]*)</td>"))
        Assert.Equal(Enumerable.Repeat("LOT-A", 7), page.Cells("<td class=""DocumentNumber"">([^<]*)</td>"))
        ' Each label carries LOT-A as its document number and the L7 posted as LotNumber as its
        ' lot.
        Assert.Equal(Enumerable.Repeat("L7", 7), page.Cells("<td class=""DocumentLOT"">([^<]*)</td>"))
    End Sub

    <Fact>
    Public Sub ADocumentWithNoLinesGivesAnEmptyTable()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1&Action=1&DocumentID=2&DocumentShopID=1&documentnumber=DOC-0002")
        Assert.Contains("DOC-0002</h2>", page.Html)
        ' Document 2 has no lines, so its page shows the heading with no material rows.
        Assert.Empty(page.Codes())
    End Sub
End Class
