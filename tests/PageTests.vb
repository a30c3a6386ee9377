Imports Xunit

' Opening the page: texts, material groups, departments and the material table.
Public Class PageTests
    <Fact>
    Public Sub OpensWithTheLanguageTextsAndTheFirstDepartmentsMaterials()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' With no LangID, the texts come out in English; LangID=1 further down gives the Thai
        ' ones.
        Assert.Contains("<span id=""lb4"">Material group</span>", page.Html)
        Assert.Contains(">Search</button>", page.Html)
        Assert.Contains("<label for=""RdoSearch_1"">Material name</label>", page.Html)
        Assert.Contains(">Barcode</th>", page.Html)
        Assert.Equal({"Raw", "Packing"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"Meat", "Vegetable"}, page.Options("ddlMaterialDept"))
        ' The first group and its first department start out selected, so the table lists that
        ' department's materials, M001 and M002.
        Assert.Equal({"M001", "M002"}, page.Codes())
        Assert.Contains("<td>Pork</td><td>8850001</td>", page.Html)
        Assert.Contains("id=""ddlDisplay""", page.Html)

        page.Open("PrintBarcode.aspx?InvenID=1&LangID=1")
        Assert.Contains("<span id=""lb4"">กลุ่มวัตถุดิบ</span>", page.Html)
        Assert.Contains(">บาร์โค้ด</th>", page.Html)
    End Sub

    <Fact>
    Public Sub ListsOnlyPrefinishedMaterialsForDocumentType12()
        Dim page As New Browser
        ' documentTypeID 12 narrows every list to prefinished materials. Only group Raw,
        ' department Meat and material M002 remain.
        page.Open("PrintBarcode.aspx?InvenID=1&documentTypeID=12")
        Assert.Equal({"Raw"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"Meat"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"M002"}, page.Codes())
    End Sub

    <Fact>
    Public Sub ListsTheSameWayInTemplateMode()
        Dim page As New Browser
        ' from=1 opens the page in template mode, which lists the same groups, departments and
        ' materials.
        page.Open("PrintBarcode.aspx?InvenID=1&from=1")
        Assert.Equal({"Raw", "Packing"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"Meat", "Vegetable"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"M001", "M002"}, page.Codes())
    End Sub

    <Fact>
    Public Sub AnEmptyDatabaseShowsSelectAndNoRows()
        Try
            ' Empties the material tables; LoadData in Finally puts them back.
            Browser.Sql("DELETE FROM materials; DELETE FROM materialdept; DELETE FROM materialgroup;")
            Dim page As New Browser
            page.Open("PrintBarcode.aspx?InvenID=1")
            ' With no rows, each drop-down keeps only its placeholder option.
            Assert.Equal({"-- Select --"}, page.Options("ddlMaterialGroup"))
            Assert.Equal({"-- Select --"}, page.Options("ddlMaterialDept"))
            Assert.Empty(page.Codes())
        Finally
            Browser.LoadData()
        End Try
    End Sub
End Class
