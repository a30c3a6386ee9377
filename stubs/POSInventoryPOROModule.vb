' Stand-in for the maker's inventory library POSInventoryPOROModule, which is not to be had here:
' it loads documents and templates and lists material groups, departments and materials from the database.
' The list methods take the page's document data in either form (Document_Data or DocumentTemplate_Data).
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
    End Class

    Public Class DocumentTemplate_Data
        Public TemplateID As Integer
        Public TemplateShopID As Integer
    End Class

    Public Class ListMaterialGroup_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
    End Class

    Public Class ListMaterialDept_Data
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public UnitSmallID As Integer
    End Class

    Public Class POSInventoryPOROModule
        Private Const PrefinishMaterial As String = "SELECT 1 FROM materials pm WHERE pm.Deleted=0 AND pm.IsPrefinish=1 AND pm.MaterialDeptID="
        Private Const MaterialColumns As String = "SELECT MaterialID, MaterialCode, MaterialName, UnitSmallID FROM materials WHERE Deleted=0 AND "

        Private ReadOnly objDB As CDBUtil
        Private ReadOnly objCnn As MySqlConnection

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal forEdit As Boolean, ByRef documentID As Integer,
                                           ByRef documentShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = Query("SELECT DocumentID, ShopID FROM document WHERE DocumentID=@p0 AND ShopID=@p1", docID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Document not found"
                Return False
            End If
            documentID = CInt(dt.Rows(0)("DocumentID"))
            documentShopID = CInt(dt.Rows(0)("ShopID"))
            docData.DocumentID = documentID
            docData.DocumentShopID = documentShopID
            Return True
        End Function

        Public Function Template_LoadTemplateDetail(ByVal templateID As Integer, ByVal shopID As Integer, ByRef loadedTemplateID As Integer,
                                                    ByRef loadedShopID As Integer, ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = Query("SELECT TemplateID, ShopID FROM documenttemplate WHERE TemplateID=@p0 AND ShopID=@p1", templateID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Template not found"
                Return False
            End If
            loadedTemplateID = CInt(dt.Rows(0)("TemplateID"))
            loadedShopID = CInt(dt.Rows(0)("ShopID"))
            docData.TemplateID = loadedTemplateID
            docData.TemplateShopID = loadedShopID
            Return True
        End Function

        Public Function Material_ListMaterialGroup(ByVal docData As Object, ByVal list As List(Of ListMaterialGroup_Data), ByRef sortText As String) As Boolean
            Return Groups("", list)
        End Function

        Public Function Material_ListPrefinishMaterialGroup(ByVal docData As Object, ByVal list As List(Of ListMaterialGroup_Data), ByRef sortText As String) As Boolean
            Return Groups(" AND EXISTS (SELECT 1 FROM materialdept d WHERE d.Deleted=0 AND d.MaterialGroupID=g.MaterialGroupID AND EXISTS (" &
                          PrefinishMaterial & "d.MaterialDeptID))", list)
        End Function

        Public Function Material_ListMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Object, ByVal list As List(Of ListMaterialDept_Data), ByRef sortText As String) As Boolean
            Return Depts(materialGroupID, "", list)
        End Function

        Public Function Material_ListPrefinishMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Object, ByVal list As List(Of ListMaterialDept_Data), ByRef sortText As String) As Boolean
            Return Depts(materialGroupID, " AND EXISTS (" & PrefinishMaterial & "d.MaterialDeptID)", list)
        End Function

        Public Function Material_ListMaterial(ByVal materialDeptID As Integer, ByVal docData As Object, ByVal list As List(Of ListMaterialDetail_Data), ByRef sortText As String) As Boolean
            Return Materials("MaterialDeptID=@p0", materialDeptID, list)
        End Function

        Public Function Material_ListPrefinishMaterial(ByVal materialDeptID As Integer, ByVal docData As Object, ByVal list As List(Of ListMaterialDetail_Data), ByRef sortText As String) As Boolean
            Return Materials("MaterialDeptID=@p0 AND IsPrefinish=1", materialDeptID, list)
        End Function

        Public Function Material_SearchMaterialByCode(ByVal searchText As String, ByVal docData As Object, ByVal list As List(Of ListMaterialDetail_Data), ByRef sortText As String) As Boolean
            Return Materials("MaterialCode LIKE CONCAT('%', @p0, '%')", searchText, list)
        End Function

        Public Function Material_SearchMaterialByName(ByVal searchText As String, ByVal docData As Object, ByVal list As List(Of ListMaterialDetail_Data), ByRef sortText As String) As Boolean
            Return Materials("MaterialName LIKE CONCAT('%', @p0, '%')", searchText, list)
        End Function

        Private Function Groups(ByVal condition As String, ByVal list As List(Of ListMaterialGroup_Data)) As Boolean
            For Each row As DataRow In Query("SELECT MaterialGroupID, MaterialGroupName FROM materialgroup g WHERE g.Deleted=0" & condition & " ORDER BY MaterialGroupID").Rows
                list.Add(New ListMaterialGroup_Data With {.MaterialGroupID = CInt(row("MaterialGroupID")), .MaterialGroupName = CStr(row("MaterialGroupName"))})
            Next
            Return True
        End Function

        Private Function Depts(ByVal materialGroupID As Integer, ByVal condition As String, ByVal list As List(Of ListMaterialDept_Data)) As Boolean
            For Each row As DataRow In Query("SELECT MaterialDeptID, MaterialDeptName FROM materialdept d WHERE d.Deleted=0 AND d.MaterialGroupID=@p0" & condition & " ORDER BY MaterialDeptID", materialGroupID).Rows
                list.Add(New ListMaterialDept_Data With {.MaterialDeptID = CInt(row("MaterialDeptID")), .MaterialDeptName = CStr(row("MaterialDeptName"))})
            Next
            Return True
        End Function

        Private Function Materials(ByVal condition As String, ByVal value As Object, ByVal list As List(Of ListMaterialDetail_Data)) As Boolean
            For Each row As DataRow In Query(MaterialColumns & condition & " ORDER BY MaterialCode", value).Rows
                list.Add(New ListMaterialDetail_Data With {.MaterialID = CInt(row("MaterialID")), .MaterialCode = CStr(row("MaterialCode")),
                                                           .MaterialName = CStr(row("MaterialName")), .UnitSmallID = CInt(row("UnitSmallID"))})
            Next
            Return True
        End Function

        Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim cmd As New MySqlCommand(sql, objCnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return objDB.List(cmd)
        End Function
    End Class
End Namespace
