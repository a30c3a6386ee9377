Imports Xunit

' Choosing a group or department and searching by code or name, by posting the served page back.
Public Class SearchTests
    <Fact>
    Public Sub ChoosingAGroupListsItsDepartmentsAndTheFirstOnesMaterials()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' Posting only a group, with no department chosen, should fill the department list with
        ' that group's departments and the codes with the first department's materials.
        page.Post("ddlMaterialGroup", "ddlMaterialGroup=2")
        Assert.Equal({"Boxes"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"B001"}, page.Codes())
    End Sub

    <Fact>
    Public Sub ChoosingADepartmentListsOnlyItsMaterials()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' Department 12 is posted on a fresh page without first choosing its group.
        page.Post("ddlMaterialDept", "ddlMaterialDept=12")
        Assert.Equal({"V001"}, page.Codes())
    End Sub

    <Fact>
    Public Sub SearchesByCodeOrByName()
        Dim page As New Browser
        page.Open("PrintBarcode.aspx?InvenID=1")
        ' RdoSearch=1 matches by code: "00" occurs in all four codes, which must come back in this
        ' order.
        page.Post("btnSearch", "txtMaterialCode=00", "RdoSearch=1")
        Assert.Equal({"B001", "M001", "M002", "V001"}, page.Codes())
        ' RdoSearch=2 matches by name through the same text box, so "arro" finds only V001.
        page.Post("btnSearch", "txtMaterialCode=arro", "RdoSearch=2")
        Assert.Equal({"V001"}, page.Codes())
        ' A term matching nothing must clear the codes found by the previous search.
        page.Post("btnSearch", "txtMaterialCode=nothing like it", "RdoSearch=1")
        Assert.Empty(page.Codes())
    End Sub

    <Fact>
    Public Sub ChoosesAndSearchesInTemplateMode()
        Dim page As New Browser
        ' from=1 opens template mode, where the same choices must give the same lists as above.
        page.Open("PrintBarcode.aspx?InvenID=1&from=1")
        page.Post("ddlMaterialDept", "ddlMaterialDept=12")
        Assert.Equal({"V001"}, page.Codes())
        page.Post("ddlMaterialGroup", "ddlMaterialGroup=2")
        Assert.Equal({"Boxes"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"B001"}, page.Codes())
        page.Post("btnSearch", "txtMaterialCode=Bee", "RdoSearch=2")
        Assert.Equal({"M002"}, page.Codes())
    End Sub
End Class
