Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.IO
Imports System.Collections.Generic
Imports pRoMiSeLanguage
Imports System.Web

Partial Class PrintBarcode
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Database helper and connection shared by every method on the page. Page_Load opens the
    ''' connection first, before any query runs, and Page_Unload closes it at the end of each
    ''' request.
    ''' </summary>
    Private objDB As New CDBUtil
    Private objCnn As New MySqlConnection

    ''' <summary>
    ''' docData, docDataTemplate and objInv are created again on every request in Page_Load. On a
    ''' postback the event handlers therefore reload the document through LoadNewDocument before
    ''' they search.
    ''' </summary>
    Private docData As POSInventoryPOROModule.Document_Data
    Private docDataTemplate As POSInventoryPOROModule.DocumentTemplate_Data
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Holds whichever language section SetLanguage loaded last. Each ListLangInfo call replaces
    ''' the whole list, so the indexes read after a call refer only to that call's section.
    ''' </summary>
    Private ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These defaults apply only when the matching query-string value is missing. InvId is later
    ''' overwritten from the InvenID parameter in every case.
    ''' </summary>
    Private InvId As Integer = 1
    Private langID As Integer = 2
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2
    Private documentID As Integer = 0
    Private documentShopID As Integer = 0
    ''' <summary>
    ''' Page name used to build the checkAdd link in ShowReport. The ".aspx" suffix is appended
    ''' there.
    ''' </summary>
    Private requestFormID As String = 0
    Private documentTypeID As Integer = 0
    Private RequestDocumentTypeID As Integer = 0
    Private TranferDocumentTypeID As Integer = 3
    Private headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Query-string fragment carried to the report and search pages. It always starts with "&amp;",
    ''' so callers append it to a URL that already has a "?" part.
    ''' </summary>
    Private pms_url As String = ""
    ''' <summary>
    ''' Table headers for the material grid, filled by SetLanguage. They stay empty if loading the
    ''' language file fails.
    ''' </summary>
    Private lh1 As String = ""
    Private lh2 As String = ""
    Private lh3 As String = ""
    Private lh4 As String = ""

    ''' <summary>
    ''' Second helper and connection. In this class the connection is only closed, in Page_Unload.
    ''' </summary>
    Dim objDBHQ As New CDBUtil
    Dim objCnnHQ As New MySqlConnection
    Dim IPServer As String = ""
    Dim DBName As String = ""
    ''' <summary>
    ''' Guard for the dept, code and search handlers. It starts True and nothing in this class
    ''' clears it, so those handlers always run their body.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    ''' <summary>
    ''' Messages read from language page 10005, section 5, in SetLanguage. Entries 0 to 4 map to
    ''' save, approve, cancel, delete and HQ check, in that order.
    ''' </summary>
    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""
    Private msgCheckHQ As String = ""
    ''' <summary>
    ''' Action codes. LoadNewDocument (2) is written into the checkAdd link as the Action parameter.
    ''' </summary>
    Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument = 2
    End Enum
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The connection must be open before the inventory defaults and the POROModule constructor
        ' below use it.
        objCnn = objDB.EstablishConnection()
        Dim invList As List(Of ClsWebInventory.Shop_Data) = New List(Of ClsWebInventory.Shop_Data)
        Dim msgError As String = ""
        ' Each value is taken from the query string only when present, otherwise the field default
        ' stays. CInt throws if a present value is not numeric.
        If (Not Request.QueryString("LangID") Is Nothing) Then
            langID = CInt(Request.QueryString("LangID"))
        End If

        If (Not Request.QueryString("StaffID") Is Nothing) Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If (Not Request.QueryString("StaffRoleID") Is Nothing) Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If

        If (Not Request.QueryString("headHQOrBranch") Is Nothing) Then
            headHQOrBranch = CInt(Request.QueryString("headHQOrBranch"))
        End If
        ' InventoryID is checked with IsNumeric, unlike the parameters above, so a non-numeric
        ' value leaves InvId unchanged.
        If IsNumeric(Request.QueryString("InventoryID")) Then

            InvId = CInt(Request.QueryString("InventoryID"))
        End If


        invList = New List(Of ClsWebInventory.Shop_Data)()
        ' Fills invList with the default inventory for the staff role. Any error text goes into
        ' msgError, which this method does not inspect.
        ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, invList, msgError)
        ' InvenID wins over InventoryID. A missing InvenID converts to 0.
        InvId = CInt(Request.QueryString("InvenID"))

        ' headHQOrBranch is recomputed from InvenID, overriding the query-string value read above.
        ' InvenID 1 gives 0, and any other value gives 1. This recomputed value is what goes into
        ' pms_url.
        If CDbl(Request.QueryString("InvenID")) = 1 Then
            headHQOrBranch = 0
        Else
            headHQOrBranch = 1
        End If

        requestFormID = Request.QueryString("requestFormID")


        If (IsNumeric(Request.QueryString("documentTypeID"))) Then
            documentTypeID = CInt(Request.QueryString("documentTypeID"))
        End If

        If (IsNumeric(Request.QueryString("RequestDocumentTypeID"))) Then
            RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
        End If

        If (IsNumeric(Request.QueryString("TranferDocumentTypeID"))) Then
            TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID"))
        End If

        If (IsNumeric(Request.QueryString("DocumentShopID"))) Then
            documentShopID = CInt(Request.QueryString("DocumentShopID"))
        End If

        If (IsNumeric(Request.QueryString("DocumentID"))) Then
            documentID = CInt(Request.QueryString("DocumentID"))
        End If

        ' Builds the fragment forwarded to child pages. Numeric fields are written from their
        ' parsed values, and raw pass-through values are URL-encoded. For example, langID 2,
        ' staffID 5 and InvenID 1 give "&LangID=2&StaffID=5&…&InvenID=1".
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & "&DocumentTypeID=" & documentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & HttpUtility.UrlEncode(Request.QueryString("InvenID"))
        ' Optional parameters are appended only when present, so child pages see the same "from",
        ' batch and inventory context as this page.
        If Not Request.QueryString("from") Is Nothing Then
            pms_url &= "&from=" & HttpUtility.UrlEncode(Request.QueryString("from"))
        End If
        If Not Request.QueryString("DocumentBatchShopID") Is Nothing Then
            pms_url &= "&DocumentBatchShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentBatchShopID"))
        End If
        If Not Request.QueryString("DocumentBatchID") Is Nothing Then
            pms_url &= "&DocumentBatchID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentBatchID"))
        End If
        If Not Request.QueryString("InventoryID") Is Nothing Then
            pms_url &= "&InventoryID=" & HttpUtility.UrlEncode(Request.QueryString("InventoryID"))
        End If
        ' Runs before any grid is built, because ShowReport writes the lh1 to lh4 headers this
        ' call fills.
        SetLanguage()

        docData = New POSInventoryPOROModule.Document_Data()
        docDataTemplate = New POSInventoryPOROModule.DocumentTemplate_Data()
        ' The inventory module is bound to this request's connection, staff, inventory and
        ' language. It must exist before LoadNewDocument or any Material_* list call.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        ' First load only. A missing "from" parameter selects the document path (Document_Data
        ' overloads), and a present one selects the template path. Each path loads the header,
        ' then the groups, then the depts, and LoadMaterialDept goes on to render the material
        ' grid.
        If (Not Me.Page.IsPostBack) Then
            If (Request.QueryString("from") Is Nothing) Then
                LoadNewDocument(documentShopID, documentID, msgError)
                LoadMaterialGroup(docData)
                LoadMaterialDept(docData, ddlMaterialGroup.SelectedValue)
            Else
                LoadNewDocument(documentShopID, documentID, msgError, docDataTemplate)
                LoadMaterialGroup(docDataTemplate)
                LoadMaterialDept(docDataTemplate, ddlMaterialGroup.SelectedValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads labels from Resources\Language02.xml under the application root. Any exception
    ''' (missing file, too few entries) is swallowed, leaving the remaining labels as they were.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim langidx As Integer = 0
            Dim StrLang As String = "Language02.xml"
            Dim StrPath As String = Request.PhysicalApplicationPath
            StrPath = StrPath & "\Resources\"
            StrPath = StrPath & StrLang

            ' This first result is replaced by the next call before it is read. Only section 2 of
            ' page 10009 feeds the labels below.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 1, -1, langID, StrPath)
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 2, -1, langID, StrPath)

            ' The search button shares entry 0 with lb1. Entries 5 and 6 label the two search
            ' modes, and the RdoSearch list must contain at least two items.
            lb1.Text = ListLangData(0).Lang
            btnSearch.InnerText = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            RdoSearch.Items(0).Text = ListLangData(5).Lang
            RdoSearch.Items(1).Text = ListLangData(6).Lang

            ' Section 3 holds the grid headers. lh3 takes entry 3 and lh4 takes entry 2, so the
            ' barcode column heading is entry 3 and the quantity column heading is entry 2.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 3, -1, langID, StrPath)
            lh1 = ListLangData(0).Lang
            lh2 = ListLangData(1).Lang
            lh3 = ListLangData(3).Lang
            lh4 = ListLangData(2).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10005, 5, -1, langID, StrPath)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckHQ = ListLangData(4).Lang

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renders the material grid as an HTML table into responseText. It has two sources. Without an
    ''' Action parameter it lists objData, with barcodes looked up in the materials table and
    ''' quantities restored from the session. With Action it lists the lines of one stored document
    ''' and ignores objData. Rows are paged 2000 at a time, with a page selector in the footer.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of POSInventoryPOROModule.ListMaterialDetail_Data))
        Dim checkAdd As String = ""
        Dim tpPage As Integer = 0
        Dim totalResult As Integer = 0
        Dim itemNOBegin As Integer = 0
        Dim itemNOEnd As Integer = 0
        Dim displayList As Integer
        Dim displayStatus As Integer

        ' Page number to show. It is 1 when the form has no ddlDisplay (first load), otherwise the
        ' posted selector value. The query string is a fallback only when the posted value is not
        ' numeric.
        If Request.Form("ddlDisplay") Is Nothing Then
            displayList = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then

            displayList = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then

            displayList = CInt(Request.QueryString("ddlDisplay"))
        End If

        ' Fixed page size of 2000 rows.
        displayStatus = 2000
        totalResult = 0
        tpPage = 0
        itemNOBegin = 0
        itemNOEnd = 0
        ' Relative link to requestFormID.aspx with selMaterial, ModeEdit and Action=2 plus
        ' pms_url, built from the current request.
        checkAdd = requestFormID & ".aspx?selMaterial=1&ModeEdit=1&Action=" & ActionForm.LoadNewDocument & pms_url


        Dim j As Integer = 0
        Dim sb As New StringBuilder
        Dim dtMaterial As New DataTable
        Dim sKey As String = ""
        Dim barcode As String = ""

        Dim dtData As New DataTable
        Dim sqlStr As String = ""

        Dim reportDocumentId As Integer = 0
        Dim reportDocumentShopId As Integer = 0
        Dim action As Integer = 0

        ' documentId and documentShopId are read unconditionally. Missing values convert to 0,
        ' which only matters in document mode.
        reportDocumentId = CInt(Request.QueryString("documentId"))
        reportDocumentShopId = CInt(Request.QueryString("documentShopId"))
        ' Action is treated as a flag: its presence selects document mode (1), whatever its value.
        If Request.QueryString("Action") Is Nothing Then
            action = 0
        Else
            action = 1
        End If


        Try
            ' All non-deleted materials, loaded here so list mode can find each row's barcode by
            ' material ID without a query per row.
            dtMaterial = objDB.List("SELECT * FROM materials WHERE Deleted=0", objCnn)
            If action = 1 Then
                ' Document mode joins document headers, detail lines and materials for one
                ' DocumentID and ShopID pair. Each line supplies code, name, barcode,
                ' ProductAmount and ExtraText1.
                sqlStr = "SELECT d.DocumentID,d.ShopID,d.DocumentMonth,d.DocumentYear,d.DocumentNumber,dd.ProductID,m.MaterialCode,m.MaterialName,m.MaterialBarCode,dd.ProductAmount,d.ExtraText1 FROM document d INNER JOIN docdetail dd ON d.DocumentID=dd.DocumentID AND d.ShopID=dd.ShopID INNER JOIN materials m ON dd.ProductID=m.MaterialID WHERE d.DocumentID = " & reportDocumentId & " And d.ShopID =" & reportDocumentShopId
                dtData = objDB.List(sqlStr, objCnn)
            End If

        Catch ex As Exception
            ' Rethrows the database error unchanged, so a failed query aborts the page instead of
            ' rendering an empty grid.
            Throw

        End Try


        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        ' Header checkbox with class chks_11. Each row checkbox below uses class chks_12 and posts
        ' its row index under the shared name "chk".
        sb.Append("<th style=""width:5%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></th>")
        sb.Append("<th style=""width:5%;"">#</th>")
        ' Column headings come from SetLanguage: lh1 code, lh2 name, lh3 barcode, lh4 quantity.
        sb.Append("<th nowrap=""nowrap"" style=""width:20%;"">" & lh1 & "</th>")
        sb.Append(" <th nowrap=""nowrap"">" & lh2 & "</th>")
        sb.Append(" <th nowrap=""nowrap"" style=""width:20%;"">" & lh3 & "</th>")
        sb.Append(" <th nowrap=""nowrap""style=""width:10%;"">" & lh4 & "</th>")
        sb.Append("<th style=""width:5%;""></th>")
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")

        Dim dtChk As New DataTable
        Try
            ' Quantities saved by btnPrintBarcode_ServerClick, a DataTable with MaterialId and Qty
            ' columns. A missing or wrong-typed session value leaves dtChk Nothing or unchanged,
            ' and the checks below handle Nothing.
            dtChk = CType(Session("sessionChkData"), DataTable)
        Catch ex As Exception

        End Try
        If action = 0 Then

            If objData.Count > 0 Then

                totalResult = objData.Count
                ' Page count is the ceiling of rows over 2000. For example, 4500 rows give
                ' Ceiling(2.25) = 3. That result goes through "N" formatting and back to a double
                ' before it lands in the Integer.
                tpPage = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(totalResult / displayStatus)))

                ' A requested page past the end is clamped to the last page. With 4500 rows, a
                ' request for page 5 becomes page 3, starting at index 4000.
                If displayList > tpPage Then

                    displayList = tpPage

                    itemNOBegin = (tpPage - 1) * displayStatus

                Else

                    itemNOBegin = (displayList - 1) * displayStatus
                End If

                ' Only the last page ends at the final row. Page 3 of 4500 covers 4000 to 4499,
                ' and page 1 covers 0 to 1999.
                If displayList = tpPage Then

                    itemNOEnd = totalResult - 1

                Else

                    itemNOEnd = itemNOBegin + (displayStatus - 1)
                End If

                ' i is the absolute index into objData, not a position on the page. Checkbox
                ' values and field suffixes stay unique across pages, and the print handlers read
                ' the txt_1_, hdf_m1_ and other fields by these indexes.
                For i = itemNOBegin To itemNOEnd
                    ' j alternates the row class between row1 and row0 for striping, starting with
                    ' row1.
                    If j = 0 Then
                        sb.Append("<tr class=""row1"" >")
                        j = 1
                    Else

                        sb.Append("<tr class=""row0"" >")
                        j = 0
                    End If
                    ' The checkbox value is the row index i, not the material ID. The print and
                    ' export handlers use it to locate that row's input fields.
                    sb.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & i & """></td>")
                    sb.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")

                    sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(objData(i).MaterialCode)) & "</td>")
                    sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(objData(i).MaterialName)) & "</td>")
                    sKey = "materialid=" & objData(i).MaterialID
                    ' Matches the material by ID in the preloaded table. No match, or a null
                    ' MaterialBarcode, shows an empty barcode.
                    Dim results As DataRow() = dtMaterial.Select(sKey)
                    If results.GetUpperBound(0) >= 0 Then
                        If Not IsDBNull(results(0)("MaterialBarcode")) Then
                            barcode = CType(results(0)("MaterialBarcode"), String)
                        Else
                            barcode = ""
                        End If

                    Else
                        barcode = ""
                    End If

                    Dim qty As Integer = 0
                    ' Restores the quantity typed before the last print, matched by material ID.
                    ' Rows with no saved entry get 0.
                    If Not dtChk Is Nothing Then
                        If dtChk.Rows.Count > 0 Then

                            sKey = "materialid=" & objData(i).MaterialID
                            Dim resultsChk As DataRow() = dtChk.Select(sKey)
                            If resultsChk.GetUpperBound(0) >= 0 Then
                                qty = CType(resultsChk(0)("qty"), Integer)

                            End If

                        End If

                    End If
                    Dim valueAttribute As String = ""
                    ' Zero shows as an empty box rather than "0". The print handlers then read the
                    ' empty box as quantity 0 and skip that row.
                    If qty = 0 Then
                        valueAttribute = " value="""""
                    Else
                        valueAttribute = " value=""" & qty & """"
                    End If
                    sb.Append("<td>" & HttpUtility.HtmlEncode(barcode) & "</td>")

                    ' Quantity box plus hidden fields keyed by i. hdf_m1 carries the material ID
                    ' and hdf_u1 the small unit ID. hdf_mtn1 and hdf_mtm1 are empty in list mode.
                    sb.Append("<td style=""text-align:center;""><input class=""txtMV"" name=""txt_1_" & i & """ type=""text"" id=""txt_1_" & i & """ " & valueAttribute & " style=""width:100%;"" ><input name=""hdf_m1_" & i & """ type=""hidden"" id=""hdf_m1_" & i & """ value=""" & objData(i).MaterialID & """><input name=""hdf_u1_" & i & """ type=""hidden"" id=""hdf_u1_" & i & """ value=""" & objData(i).UnitSmallID & """><input name=""hdf_mtn1_" & i & """ type=""hidden"" id=""hdf_mtn1_" & i & """ value=""""><input name=""hdf_mtm1_" & i & """ type=""hidden"" id=""hdf_mtm1_" & i & """></td>")
                    sb.Append("<td></td>")
                    sb.Append("</tr>")
                Next


            End If
            ' Removed after rendering, including when objData is empty, so saved quantities are
            ' restored only once, on the render that follows the print postback.
            Session.Remove("sessionChkData")

        Else

            Dim materialId As Integer = 0
            Dim lotNumberNew As String = ""
            Dim documentNumberNew As String = ""
            ' Document number and lot number come from the query string. The number is shown
            ' HTML-encoded as a heading above the grid. The lot number is copied into every row's
            ' hdf_mtn1 field.
            documentNumberNew = Request.QueryString("documentnumber")
            lotNumberNew = Request.QueryString("LotNumber")
            documentNumberText.InnerHtml = ("<h2> เลขที่เอกสาร : " & HttpUtility.HtmlEncode(documentNumberNew) & "</h2>")

            If dtData.Rows.Count > 0 Then

                totalResult = dtData.Rows.Count
                tpPage = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(totalResult / displayStatus)))

                If displayList > tpPage Then

                    displayList = tpPage

                    itemNOBegin = (tpPage - 1) * displayStatus

                Else

                    itemNOBegin = (displayList - 1) * displayStatus
                End If

                If displayList = tpPage Then

                    itemNOEnd = totalResult - 1

                Else

                    itemNOEnd = itemNOBegin + (displayStatus - 1)
                End If

                For i = itemNOBegin To itemNOEnd
                    ' ProductID from docdetail is the material ID, as shown by the join on
                    ' materials.MaterialID.
                    materialId = CInt(dtData.Rows(i)("ProductId"))
                    If j = 0 Then
                        sb.Append("<tr class=""row1"" >")
                        j = 1
                    Else

                        sb.Append("<tr class=""row0"" >")
                        j = 0
                    End If
                    sb.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & i & """></td>")
                    sb.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")

                    sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtData.Rows(i)("MaterialCode"))) & "</td>")
                    sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtData.Rows(i)("MaterialName"))) & "</td>")
                    ' In document mode the barcode comes straight from the joined materials row
                    ' instead of the preloaded table.
                    sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtData.Rows(i)("MaterialBarcode"))) & "</td>")
                    ' Quantity is pre-filled from ProductAmount with no decimals or separators,
                    ' for example 1200.0000 shows as 1200. hdf_u1 carries ExtraText1 instead of a
                    ' unit ID, and the print handlers read it back as the document number in
                    ' document mode.
                    sb.Append("<td style=""text-align:center;""><input class=""txtMV"" name=""txt_1_" & i & """ type=""text"" id=""txt_1_" & i & """ value=""" & (Format(dtData.Rows(i)("ProductAmount"), "###0")) & """  style=""width:100%;"" ><input name=""hdf_m1_" & i & """ type=""hidden"" id=""hdf_m1_" & i & """ value=""" & materialId & """><input name=""hdf_u1_" & i & """ type=""hidden"" id=""hdf_u1_" & i & """ value=""" & HttpUtility.HtmlEncode(Convert.ToString(dtData.Rows(i)("ExtraText1"))) & """><input name=""hdf_mtn1_" & i & """ type=""hidden"" id=""hdf_mtn1_" & i & """ value=""" & HttpUtility.HtmlEncode(lotNumberNew.ToString) & """><input name=""hdf_mtm1_" & i & """ type=""hidden"" id=""hdf_mtm1_" & i & """ value=""""></td>")
                    sb.Append("<td></td>")
                    sb.Append("</tr>")

                Next


            End If
        End If


        sb.Append("</tbody>")

        sb.Append("<tfoot>")

        sb.Append("<tr>")

        sb.Append("<td colspan=""7"">")

        sb.Append("<div class=""pagination"">")

        ' Page selector. Changing it submits the form, and the posted ddlDisplay value becomes
        ' displayList on the next ShowReport.
        sb.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")

        ' One option per page, with the current page pre-selected. When there are no rows, tpPage
        ' is 0 and the list is empty.
        For i = 1 To tpPage

            If (i = displayList) Then
                sb.Append("<option value=""" & i & """ selected=""selected"">" & i & "</option>")

            Else
                sb.Append("<option value=""" & i & """>" & i & "</option>")

            End If

        Next

        sb.Append("</select>")

        sb.Append("</div>")

        sb.Append("</td>")

        sb.Append("</tr>")

        sb.Append("</tfoot>")
        sb.Append("</table>")


        ' Replaces the whole grid. When several ShowReport calls happen in one request, the last
        ' one decides what is shown.
        responseText.InnerHtml = sb.ToString

    End Sub

    ''' <summary>
    ''' Fills the group dropdown for a document. Type 12 uses the pre-finish group list and every
    ''' other type uses the normal list. When the call fails or returns nothing, a single "-- Select
    ''' --" entry with value -1 is added. Its SelectedValue is then passed to LoadMaterialDept.
    ''' </summary>
    Sub LoadMaterialGroup(ByVal docData As POSInventoryPOROModule.Document_Data)
        Dim itemM As System.Web.UI.WebControls.ListItem
        Dim sortText As String = ""
        Dim listMaterialGroup As List(Of POSInventoryPOROModule.ListMaterialGroup_Data) = New List(Of POSInventoryPOROModule.ListMaterialGroup_Data)()

        ddlMaterialGroup.Items.Clear()
        Select Case documentTypeID
            Case 12

                If objInv.Material_ListPrefinishMaterialGroup(docData, listMaterialGroup, sortText) Then
                    If listMaterialGroup.Count > 0 Then
                        For i As Integer = 0 To listMaterialGroup.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialGroup(i).MaterialGroupName
                            itemM.Value = listMaterialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(itemM)
                        Next
                    Else
                        ' Placeholder value -1 is what LoadMaterialDept receives as the group ID
                        ' when no groups exist.
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialGroup(docData, listMaterialGroup, sortText) Then

                    If listMaterialGroup.Count > 0 Then
                        For i As Integer = 0 To listMaterialGroup.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialGroup(i).MaterialGroupName
                            itemM.Value = listMaterialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else

                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Template overload of the group loader. It picks the pre-finish list for document types 27,
    ''' 13 and 12, not only 12 as the Document_Data overload does.
    ''' </summary>
    Sub LoadMaterialGroup(ByVal docData As POSInventoryPOROModule.DocumentTemplate_Data)
        Dim itemM As System.Web.UI.WebControls.ListItem
        Dim sortText As String = ""
        Dim listMaterialGroup As List(Of POSInventoryPOROModule.ListMaterialGroup_Data) = New List(Of POSInventoryPOROModule.ListMaterialGroup_Data)()

        ddlMaterialGroup.Items.Clear()

        Select Case documentTypeID
            Case 27, 13, 12


                If objInv.Material_ListPrefinishMaterialGroup(docData, listMaterialGroup, sortText) Then
                    If listMaterialGroup.Count > 0 Then
                        For i As Integer = 0 To listMaterialGroup.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialGroup(i).MaterialGroupName
                            itemM.Value = listMaterialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If

            Case Else
                If objInv.Material_ListMaterialGroup(docData, listMaterialGroup, sortText) Then

                    If listMaterialGroup.Count > 0 Then
                        For i As Integer = 0 To listMaterialGroup.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialGroup(i).MaterialGroupName
                            itemM.Value = listMaterialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else

                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Refills the dept dropdown for the given group, using the same type-12 split and -1
    ''' placeholder as the group loader. It then searches with the dept that is now selected (the
    ''' first item after the refill), so the grid always follows the lists.
    ''' </summary>
    Sub LoadMaterialDept(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal materialGroupID As Integer)
        Dim itemM As System.Web.UI.WebControls.ListItem
        Dim sortText As String = ""
        Dim listMaterialDept As List(Of POSInventoryPOROModule.ListMaterialDept_Data) = New List(Of POSInventoryPOROModule.ListMaterialDept_Data)()

        ddlMaterialDept.Items.Clear()
        Select Case documentTypeID
            Case 12
                If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, listMaterialDept, sortText) Then
                    If listMaterialDept.Count > 0 Then
                        For i As Integer = 0 To listMaterialDept.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialDept(i).MaterialDeptName
                            itemM.Value = listMaterialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialDept(materialGroupID, docData, listMaterialDept, sortText) Then

                    If listMaterialDept.Count > 0 Then
                        For i As Integer = 0 To listMaterialDept.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialDept(i).MaterialDeptName
                            itemM.Value = listMaterialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
        End Select

        ' Chains the material search, which ends in ShowReport. A new group or dept list therefore
        ' redraws the grid in the same call.
        SearchMaterialByGroupAndDept(docData, ddlMaterialDept.SelectedValue)

    End Sub

    ''' <summary>
    ''' Template overload. It uses the pre-finish dept list for types 27, 13 and 12 and then
    ''' searches the same way.
    ''' </summary>
    Sub LoadMaterialDept(ByVal docData As POSInventoryPOROModule.DocumentTemplate_Data, ByVal materialGroupID As Integer)
        Dim itemM As System.Web.UI.WebControls.ListItem
        Dim sortText As String = ""
        Dim listMaterialDept As List(Of POSInventoryPOROModule.ListMaterialDept_Data) = New List(Of POSInventoryPOROModule.ListMaterialDept_Data)()

        ddlMaterialDept.Items.Clear()

        Select Case documentTypeID
            Case 27, 13, 12
                If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, listMaterialDept, sortText) Then
                    If listMaterialDept.Count > 0 Then
                        For i As Integer = 0 To listMaterialDept.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialDept(i).MaterialDeptName
                            itemM.Value = listMaterialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialDept(materialGroupID, docData, listMaterialDept, sortText) Then

                    If listMaterialDept.Count > 0 Then
                        For i As Integer = 0 To listMaterialDept.Count - 1
                            itemM = New System.Web.UI.WebControls.ListItem()
                            itemM.Text = listMaterialDept(i).MaterialDeptName
                            itemM.Value = listMaterialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(itemM)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
        End Select

        SearchMaterialByGroupAndDept(docData, ddlMaterialDept.SelectedValue)

    End Sub

    ''' <summary>
    ''' Lists materials of one dept for a document: pre-finish materials for type 12, the normal
    ''' list otherwise. The grid is redrawn only when the module call returns True, so a failed
    ''' lookup leaves the previous responseText in place.
    ''' </summary>
    Sub SearchMaterialByGroupAndDept(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal materialDept As Integer)

        Dim listMaterialDetail As List(Of POSInventoryPOROModule.ListMaterialDetail_Data) = New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)()
        Dim sortText As String = ""

        Select Case documentTypeID
            Case 12
                If objInv.Material_ListPrefinishMaterial(materialDept, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case Else
                If objInv.Material_ListMaterial(materialDept, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Template overload. Only type 12 uses the pre-finish material list here, even though the
    ''' template group and dept loaders also treat 27 and 13 as pre-finish.
    ''' </summary>
    Sub SearchMaterialByGroupAndDept(ByVal docData As POSInventoryPOROModule.DocumentTemplate_Data, ByVal materialDept As Integer)

        Dim listMaterialDetail As List(Of POSInventoryPOROModule.ListMaterialDetail_Data) = New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)()
        Dim sortText As String = ""

        Select Case documentTypeID
            Case 12
                If objInv.Material_ListPrefinishMaterial(materialDept, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case Else
                If objInv.Material_ListMaterial(materialDept, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Searches by the typed text according to the radio choice: "1" matches by code and "2" by
    ''' name. Any other selection renders nothing.
    ''' </summary>
    Sub SearchMaterialByCodeAndName(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal searchCode As String)

        Dim listMaterialDetail As List(Of POSInventoryPOROModule.ListMaterialDetail_Data) = New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)()
        Dim sortText As String = ""

        Select Case RdoSearch.SelectedValue
            Case 1
                If objInv.Material_SearchMaterialByCode(searchCode, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case 2
                If objInv.Material_SearchMaterialByName(searchCode, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Template overload of the code or name search, with the same radio mapping.
    ''' </summary>
    Sub SearchMaterialByCodeAndName(ByVal docData As POSInventoryPOROModule.DocumentTemplate_Data, ByVal searchCode As String)

        Dim listMaterialDetail As List(Of POSInventoryPOROModule.ListMaterialDetail_Data) = New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)()
        Dim sortText As String = ""

        Select Case RdoSearch.SelectedValue
            Case 1
                If objInv.Material_SearchMaterialByCode(searchCode, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case 2
                If objInv.Material_SearchMaterialByName(searchCode, docData, listMaterialDetail, sortText) Then
                    ShowReport(listMaterialDetail)
                End If
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Loads the document header into the docData field through the inventory module. The
    ''' resultText out value and the return flag are left to the caller.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, docData.DocumentID, docData.DocumentShopID, docData, resultText) Then

            Return True
        Else

            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads a template into the docDataTemplate passed by reference. Callers pass the
    ''' docDataTemplate field, so the field itself is filled.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String, ByRef docDataTemplate As POSInventoryPOROModule.DocumentTemplate_Data) As Boolean

        If objInv.Template_LoadTemplateDetail(DocID, ShopID, docDataTemplate.TemplateID, docDataTemplate.TemplateShopID, docDataTemplate, resultText) Then

            Return True
        Else

            Return False
        End If
    End Function


    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        ' Closes the connections at the end of every request, after all handlers and rendering
        ' have used them.
        objCnn.Close()

        Me.objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Changing the group reloads the document or template (docData is new on each request),
    ''' rebuilds the dept list and searches. LoadMaterialDept already searches once, and the
    ''' explicit search after it redraws the grid again with the same dept.
    ''' </summary>
    Protected Sub ddlMaterialGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlMaterialGroup.SelectedIndexChanged
        Dim sqlDoc As String = ""

        If Request.QueryString("from") Is Nothing Then
            ' The raw query-string IDs are converted implicitly to the Integer parameters.
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc)
            LoadMaterialDept(docData, ddlMaterialGroup.SelectedValue)
            SearchMaterialByGroupAndDept(docData, ddlMaterialDept.SelectedValue)
        Else
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc, docDataTemplate)
            LoadMaterialDept(docDataTemplate, ddlMaterialGroup.SelectedValue)
            SearchMaterialByGroupAndDept(docDataTemplate, ddlMaterialDept.SelectedValue)
        End If


    End Sub

    ''' <summary>
    ''' Changing the dept keeps the current dept list and only reloads the header and re-runs the
    ''' material search.
    ''' </summary>
    Protected Sub ddlMaterialDept_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlMaterialDept.SelectedIndexChanged
        If checkConHQ = True Then
            Dim sqlDoc As String = ""

            If Request.QueryString("from") Is Nothing Then
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc)
                SearchMaterialByGroupAndDept(docData, ddlMaterialDept.SelectedValue)
            Else
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc, docDataTemplate)
                SearchMaterialByGroupAndDept(docDataTemplate, ddlMaterialDept.SelectedValue)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Typing in the code box triggers the same code or name search as the button, using the
    ''' current radio choice.
    ''' </summary>
    Protected Sub txtMaterialCode_TextChanged(sender As Object, e As EventArgs) Handles txtMaterialCode.TextChanged
        If checkConHQ = True Then
            Dim sqlDoc As String = ""
            If Request.QueryString("from") Is Nothing Then
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc)
                SearchMaterialByCodeAndName(docData, txtMaterialCode.Text)
            Else
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc, docDataTemplate)
                SearchMaterialByCodeAndName(docDataTemplate, txtMaterialCode.Text)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Search button: reloads the header, then searches by code or name with the text box contents.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        If checkConHQ = True Then
            Dim sqlDoc As String = ""
            If Request.QueryString("from") Is Nothing Then
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc)
                SearchMaterialByCodeAndName(docData, txtMaterialCode.Text)
            Else
                LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), sqlDoc, docDataTemplate)
                SearchMaterialByCodeAndName(docDataTemplate, txtMaterialCode.Text)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Prints labels for the checked rows. Each checked index is resolved to its posted material ID
    ''' and quantity. The quantities are kept in the session for the redrawn grid. Rows with a
    ''' non-zero quantity are written to a uniquely named database table, and the barcode report is
    ''' opened with that table name. The report page is expected to read the table.
    ''' </summary>
    Protected Sub btnPrintBarcode_ServerClick(sender As Object, e As EventArgs) Handles btnPrintBarcode.ServerClick
        Dim materialChecked As String = ""
        ' Checked checkboxes share the name "chk", so the form posts their values as one
        ' comma-separated string of row indexes, for example "0,3,7". It is empty when nothing is
        ' checked.
        materialChecked = Request.Form("chk")
        Dim materialId As Integer = 0
        Dim qty As Integer = 0
        Dim dummyTabaleBarcodeInfo As String = ""
        Dim sqlFixDummyTabaleBarcodeInfo As StringBuilder
        Dim checkMaterialArray As String = ""
        Dim materialArray() As String
        Dim materialIdArray() As Integer
        Dim i As Integer
        Dim dr As DataRow
        Dim dt As DataTable
        Dim script As String = ""
        Dim loadDocType As Integer = 0
        Dim documentNumberNew As String = ""
        Dim lotNumberNew As String = ""
        Dim dateNow As DateTime = DateTime.Now
        Dim formatCulture As System.Globalization.CultureInfo = Nothing

        ' Document mode is detected the same way as in ShowReport. It decides whether lot and
        ' document numbers are read from the hidden fields.
        If Request.QueryString("Action") Is Nothing Then
            loadDocType = 0
        Else
            loadDocType = 1
        End If
        If materialChecked <> "" Then
            checkMaterialArray = materialChecked
            If checkMaterialArray.IndexOf(",") >= 0 Then


                ' Split gives strings that are converted one by one into a growing array. The
                ' array starts empty (bound -1) and each ReDim Preserve adds one slot. "0,3,7"
                ' becomes {0, 3, 7}.
                materialArray = checkMaterialArray.Split(",")
                ReDim materialIdArray(-1)
                For i = 0 To materialArray.Length() - 1
                    ReDim Preserve materialIdArray(materialIdArray.Length())
                    materialIdArray(materialIdArray.Length() - 1) = CInt(materialArray(i))
                Next
            Else
                ' A single checked row skips the split. The array gets one slot, and the string is
                ' converted implicitly on assignment.
                ReDim materialIdArray(-1)
                ReDim Preserve materialIdArray(materialIdArray.Length())
                materialIdArray(materialIdArray.Length() - 1) = checkMaterialArray
            End If
            dt = New DataTable()
            dt.Columns.Add("MaterialId")
            dt.Columns.Add("Qty")
            If materialIdArray.Length > 0 Then
                ''Creat dummy table
                dummyTabaleBarcodeInfo = "dummymaterialdataforprintbarcode_" & dateNow.ToString("yyyyMMddHHmmss", formatCulture) & Guid.NewGuid().ToString("N").Substring(16)
                sqlFixDummyTabaleBarcodeInfo = New StringBuilder
                For i = 0 To materialIdArray.Length() - 1
                    ' Fields are addressed by row index, so the txt_1_ suffix here is the checkbox
                    ' value, not a material ID. Non-numeric or empty quantity text counts as 0.
                    If IsNumeric(Request.Form("txt_1_" & materialIdArray(i))) Then
                        qty = CInt(Request.Form("txt_1_" & materialIdArray(i)))
                    Else
                        qty = 0
                    End If

                    ' The real material ID comes from the row's hidden hdf_m1 field.
                    materialId = CInt(Request.Form("hdf_m1_" & materialIdArray(i)))
                    If loadDocType = 1 Then
                        ' In document mode, hdf_u1 holds the document's ExtraText1 and hdf_mtn1
                        ' holds the lot number, both written by ShowReport. In list mode both are
                        ' stored as empty strings.
                        documentNumberNew = Request.Form("hdf_u1_" & materialIdArray(i))
                        lotNumberNew = Request.Form("hdf_mtn1_" & materialIdArray(i))
                    Else
                        lotNumberNew = ""
                        documentNumberNew = ""
                    End If

                    ' Every checked row goes into the session table, including quantity 0.
                    ' ShowReport can then restore all typed quantities after the postback.
                    dr = dt.NewRow()
                    dr("MaterialId") = materialId
                    dr("Qty") = qty
                    dt.Rows.Add(dr)
                    ' Only non-zero quantities become label rows. The first builds "INSERT INTO …
                    ' VALUES(…)" and the rest append ",(…)", giving one multi-row insert. Text
                    ' values go through MySqlHelper.EscapeString.
                    If qty <> 0 Then
                        If sqlFixDummyTabaleBarcodeInfo.Length = 0 Then

                            sqlFixDummyTabaleBarcodeInfo.Append("INSERT INTO " & dummyTabaleBarcodeInfo & "(MaterialID,Qty,DocumentLOT,DocumentNumber)")
                            sqlFixDummyTabaleBarcodeInfo.Append("VALUES(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")


                        Else
                            sqlFixDummyTabaleBarcodeInfo.Append(",(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")
                        End If
                    End If

                Next

                ' Read and then removed by the next ShowReport in list mode.
                Session("sessionChkData") = dt

                ' The table is created and filled only when at least one row had a quantity. If
                ' all are zero, no table exists, but the report is still pointed at its name.
                If sqlFixDummyTabaleBarcodeInfo.ToString <> "" Then
                    Dim strTableSqlMaterial As String = ""
                    ' Quantity is stored as DECIMAL(18,4). Document number and lot are limited to
                    ' 20 characters.
                    strTableSqlMaterial = "CREATE TABLE IF NOT EXISTS " & dummyTabaleBarcodeInfo & "(MaterialID INT(11)NOT NULL DEFAULT'0',Qty DECIMAL(18,4) NOT NULL DEFAULT'0',DocumentNumber NVARCHAR(20)NULL,DocumentLOT NVARCHAR(20)NULL);"
                    objDB.sqlExecute(strTableSqlMaterial, objCnn)
                    objDB.sqlExecute(sqlFixDummyTabaleBarcodeInfo.ToString, objCnn)
                End If

                If Request.QueryString("PB") Is Nothing Then
                    ' Without PB, the report opens in a named window through a startup script, and
                    ' the grid is redrawn with the document data. The URL goes through
                    ' JavaScriptStringEncode so it fits inside the quoted window.open argument.
                    script = "window.open('" & HttpUtility.JavaScriptStringEncode("Report/CRPrintBarcode.aspx?dummyTabaleBarcodeInfo=" & dummyTabaleBarcodeInfo & pms_url) & "','printbarcode')"
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
                    ' Rebuilding the dept list triggers ShowReport, which restores the typed
                    ' quantities from the session just stored.
                    LoadMaterialDept(docData, ddlMaterialGroup.SelectedValue)
                Else
                    ' With PB in the query string, the page navigates to the report directly
                    ' instead of opening a new window.
                    Response.Redirect("Report/CRPrintBarcode.aspx?dummyTabaleBarcodeInfo=" & dummyTabaleBarcodeInfo & pms_url)
                End If
            End If
        Else


            ' No row was checked. A fixed alert message is shown and nothing is written.
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "chkData", "alert('! ตรวจสอบการเลือกวัตถุที่ต้องพิมพ์บาร์โค้ดใหม่อีกครั้ง');", True)
        End If

    End Sub

    Protected Sub btnSearchDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchDocument.ServerClick
        Dim script As String = ""

        ' The "?0=0" placeholder gives the URL a query part, so pms_url, which starts with "&",
        ' can be appended directly.
        script = "window.open('" & HttpUtility.JavaScriptStringEncode("SearchDocumentForPrintBarcode.aspx?0=0" & pms_url) & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEYSEARCH", script, True)
    End Sub


    ''' <summary>
    ''' Expands the label table into one export row per label. The table is joined to barcode,
    ''' product, sale-mode-1 price, supplier and company data, and each joined row is repeated Qty
    ''' times: a material with Qty 3 and one barcode yields three identical rows. The table is
    ''' dropped afterwards.
    ''' </summary>
    Function GenerateDataForExport(ByVal dummyTabaleBarcodeInfo As String) As DataTable
        Dim rowC As DataRow
        Dim dtXls As DataTable = New DataTable()
        Dim dtDataBarcodeTemp As DataTable
        dtXls.Clear()
        dtXls.TableName = "dtBarcodeDetail"
        dtXls.Columns.Add("ProductID", GetType(String))
        dtXls.Columns.Add("MaterialID", GetType(String))
        dtXls.Columns.Add("ProductSupplierID", GetType(String))
        dtXls.Columns.Add("CompanyID", GetType(String))
        dtXls.Columns.Add("ProductCode", GetType(String))
        dtXls.Columns.Add("ProductName1", GetType(String))
        dtXls.Columns.Add("ProductName2", GetType(String))
        dtXls.Columns.Add("ProductBarcode", GetType(String))
        dtXls.Columns.Add("ProductPrice", GetType(String))
        dtXls.Columns.Add("BarcodeProductType", GetType(Integer))
        dtXls.Columns.Add("BarcodeProductTypeName", GetType(String))
        dtXls.Columns.Add("SupplierName", GetType(String))
        dtXls.Columns.Add("SupplierInfo", GetType(String))
        dtXls.Columns.Add("CompanyName", GetType(String))
        dtXls.Columns.Add("CompanyAddress", GetType(String))
        dtXls.Columns.Add("ProductTypeText", GetType(String))
        dtXls.Columns.Add("BarcodeAmount", GetType(String))
        dtXls.Columns.Add("BarcodeUnit", GetType(String))
        dtXls.Columns.Add("BarcodeReferenceNumber", GetType(String))
        dtXls.Columns.Add("DocumentNumber", GetType(String))
        dtXls.Columns.Add("LotNumber", GetType(String))


        dtDataBarcodeTemp = New DataTable
        Dim sqlStr As String = ""
        ' LEFT JOIN to barcodedetail, but the INNER JOINs to products and productprice that follow
        ' drop materials with no barcode product or no price in sale mode 1.
        sqlStr = "SELECT * FROM " & dummyTabaleBarcodeInfo & " m LEFT JOIN barcodedetail b ON m.MaterialID=b.MaterialID INNER JOIN products p  ON b.ProductID=p.ProductID AND p.Deleted=0 INNER JOIN productprice pr ON p.ProductID=pr.ProductID AND pr.SaleMode=1 LEFT JOIN barcodesupplierinfo bs ON b.ProductSupplierID=bs.BarcodeSupplierID LEFT JOIN companyprofile cp ON b.CompanyID=cp.CompanyID"
        dtDataBarcodeTemp = objDB.List(sqlStr, objCnn)
        Dim g As Integer
        Dim m As Integer
        If dtDataBarcodeTemp.Rows.Count > 0 Then
            For g = 0 To dtDataBarcodeTemp.Rows.Count - 1
                ' Qty comes back as DECIMAL and is converted with CInt to the repeat count. A Qty
                ' of 0 or less adds no rows.
                m = CInt(dtDataBarcodeTemp.Rows(g)("qty"))
                For h = 1 To m
                    rowC = dtXls.NewRow
                    ' The four ID columns are copied only when CompanyID is not null. Otherwise
                    ' they are written as empty strings, whatever their own values are.
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyID")) Then
                        rowC("ProductID") = dtDataBarcodeTemp.Rows(g)("ProductID")
                    Else
                        rowC("ProductID") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyID")) Then
                        rowC("MaterialID") = dtDataBarcodeTemp.Rows(g)("MaterialID")
                    Else
                        rowC("MaterialID") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyID")) Then
                        rowC("ProductSupplierID") = dtDataBarcodeTemp.Rows(g)("ProductSupplierID")
                    Else
                        rowC("ProductSupplierID") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyID")) Then
                        rowC("CompanyID") = dtDataBarcodeTemp.Rows(g)("CompanyID")
                    Else
                        rowC("CompanyID") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductCode")) Then
                        rowC("ProductCode") = dtDataBarcodeTemp.Rows(g)("ProductCode")
                    Else
                        rowC("ProductCode") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductName1")) Then
                        rowC("ProductName1") = dtDataBarcodeTemp.Rows(g)("ProductName1")
                    Else
                        rowC("ProductName1") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductName2")) Then
                        rowC("ProductName2") = dtDataBarcodeTemp.Rows(g)("ProductName2")
                    Else
                        rowC("ProductName2") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductBarcode")) Then
                        rowC("ProductBarcode") = dtDataBarcodeTemp.Rows(g)("ProductBarcode")
                    Else
                        rowC("ProductBarcode") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductPrice")) Then
                        ' Price is stored as formatted text with thousands separators and two
                        ' decimals, for example 1234.5 becomes "1,234.50".
                        rowC("ProductPrice") = Format(dtDataBarcodeTemp.Rows(g)("ProductPrice"), "#,##0.00")
                    Else
                        rowC("ProductPrice") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("BarcodeProductType")) Then
                        rowC("BarcodeProductType") = dtDataBarcodeTemp.Rows(g)("BarcodeProductType")
                    Else
                        ' BarcodeProductType is an Integer column, so a missing value stays DBNull
                        ' instead of an empty string.
                        rowC("BarcodeProductType") = DBNull.Value
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("BarcodeProductTypeName")) Then
                        rowC("BarcodeProductTypeName") = dtDataBarcodeTemp.Rows(g)("BarcodeProductTypeName")
                    Else
                        rowC("BarcodeProductTypeName") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("SupplierName")) Then
                        rowC("SupplierName") = dtDataBarcodeTemp.Rows(g)("SupplierName")
                    Else
                        rowC("SupplierName") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("SupplierInfo")) Then
                        rowC("SupplierInfo") = dtDataBarcodeTemp.Rows(g)("SupplierInfo")
                    Else
                        rowC("SupplierInfo") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyName")) Then
                        rowC("CompanyName") = dtDataBarcodeTemp.Rows(g)("CompanyName")
                    Else
                        rowC("CompanyName") = ""
                    End If
                    ' The address is assembled as Address1, then Address2 and City with all spaces
                    ' removed, then a fixed region suffix, then the zip code. Each part after
                    ' Address1 is preceded by one space when present.
                    Dim companyAddressTemp As String = ""

                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyAddress1")) Then
                        companyAddressTemp &= dtDataBarcodeTemp.Rows(g)("CompanyAddress1")
                    Else
                        companyAddressTemp &= ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyAddress2")) Then
                        companyAddressTemp &= " " & dtDataBarcodeTemp.Rows(g)("CompanyAddress2").ToString.Replace(" ", "")
                    Else
                        companyAddressTemp &= ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyCity")) Then
                        companyAddressTemp &= " " & dtDataBarcodeTemp.Rows(g)("CompanyCity").ToString.Replace(" ", "")
                    Else
                        companyAddressTemp &= ""
                    End If
                    companyAddressTemp &= " กทม."
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyZipcode")) Then
                        companyAddressTemp &= " " & dtDataBarcodeTemp.Rows(g)("CompanyZipcode")
                    Else
                        companyAddressTemp &= ""
                    End If

                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("CompanyAddress1")) Then
                        rowC("CompanyAddress") = companyAddressTemp
                    Else
                        rowC("CompanyAddress") = ""
                    End If
                    ' This unconditional assignment follows the Address1 check. The export
                    ' therefore always gets the assembled text, even when Address1 is null.
                    rowC("CompanyAddress") = companyAddressTemp
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("ProductTypeText")) Then
                        rowC("ProductTypeText") = dtDataBarcodeTemp.Rows(g)("ProductTypeText")
                    Else
                        rowC("ProductTypeText") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("BarcodeAmount")) Then
                        rowC("BarcodeAmount") = dtDataBarcodeTemp.Rows(g)("BarcodeAmount")
                    Else
                        rowC("BarcodeAmount") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("BarcodeUnit")) Then
                        rowC("BarcodeUnit") = dtDataBarcodeTemp.Rows(g)("BarcodeUnit")
                    Else
                        rowC("BarcodeUnit") = ""
                    End If
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("BarcodeReferenceNumber")) Then
                        rowC("BarcodeReferenceNumber") = dtDataBarcodeTemp.Rows(g)("BarcodeReferenceNumber")
                    Else
                        rowC("BarcodeReferenceNumber") = ""
                    End If

                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("DocumentNumber")) Then
                        rowC("DocumentNumber") = dtDataBarcodeTemp.Rows(g)("DocumentNumber")
                    Else
                        rowC("DocumentNumber") = ""
                    End If

                    ' DocumentLOT from the label table feeds the LotNumber column.
                    If Not IsDBNull(dtDataBarcodeTemp.Rows(g)("DocumentLOT")) Then
                        rowC("LotNumber") = dtDataBarcodeTemp.Rows(g)("DocumentLOT")
                    Else
                        rowC("LotNumber") = ""
                    End If

                    dtXls.Rows.Add(rowC)
                Next
            Next
        End If
        ' The label table is dropped once its rows are read. A failure to drop is ignored, so the
        ' export still returns its data.
        Try
            Dim sqlDropTable As String = "DROP TABLE " & dummyTabaleBarcodeInfo & ";"
            objDB.sqlExecute(sqlDropTable, objCnn)
        Catch ex As Exception

        End Try
        Return dtXls
    End Function
    ''' <summary>
    ''' Converts the export rows into an Excel XML worksheet named "Data". It has a fixed header row
    ''' and one row per label, with every cell typed as String. The sheet is placed into the
    ''' workbook template. With no rows the workbook has no worksheet.
    ''' </summary>
    Public Function getWorksheets(ByVal objData As DataTable) As String

        Dim workbookTemplate As String = getWorkbookTemplate()
        Dim resultText As String = ""
        Dim sb As New StringBuilder()

        If objData.Rows.Count > 0 Then
            sb.Append("<Worksheet ss:Name=""Data"">")

            sb.Append(vbCrLf & "<Table>")
            sb.Append(vbCrLf & "<Row>")
            ' The header captions are fixed text, not taken from the language file.
            sb.Append("<Cell><Data ss:Type=""String"">No.</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">รหัสสินค้า</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">รหัสบาร์โค้ด</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ราคา</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ชื่อสินค้าภาษาไทย 1</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ชื่อสินค้าภาษาไทย 2</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ประเภท</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ปริมาณ</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">หน่วย</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">วันที่ผลิตและวันหมดอายุ</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ผู้ผลิต</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">จัดจำหน่ายโดย</Data></Cell>")
            sb.Append("<Cell><Data ss:Type=""String"">ที่อยู่ผู้จัดจำหน่าย</Data></Cell>")
            sb.Append("</Row>")

            For i As Integer = 0 To objData.Rows.Count - 1
                sb.Append(vbCrLf & "<Row>")
                sb.Append("<Cell><Data ss:Type=""String"">" & (i + 1) & "</Data></Cell>")
                ' HtmlEncode escapes &, <, > and quotes, which keeps cell text valid XML. Price is
                ' written unencoded because it is already formatted numeric text.
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("ProductCode")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("ProductBarCode")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & objData.Rows(i)("ProductPrice") & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("ProductName1")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("ProductName2")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("BarcodeProductTypeName")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("BarcodeAmount")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("BarcodeUnit")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("ProductTypeText")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("SupplierName")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("CompanyName")) & "</Data></Cell>")
                sb.Append("<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(objData.Rows(i)("CompanyAddress")) & "</Data></Cell>")
                sb.Append("</Row>")
            Next

            sb.Append(vbCrLf & "</Table>")

            sb.Append(vbCrLf & "</Worksheet>")
        End If
        ' The template's only format placeholder is the "{0}" before </Workbook>, so String.Format
        ' inserts the worksheet there.
        resultText = String.Format(workbookTemplate, sb.ToString())

        Return resultText
    End Function
    ''' <summary>
    ''' Builds the workbook shell: XML declaration, Excel processing instruction, namespaces and
    ''' styles. The style lines use AppendFormat only to append a newline, and the final Append
    ''' leaves a literal "{0}" for getWorksheets to fill.
    ''' </summary>
    Private Function getWorkbookTemplate() As String

        ' 818 is only the initial buffer capacity. The builder grows as needed.
        Dim sbWorkbook As New StringBuilder(818)
        sbWorkbook.AppendFormat("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("<?mso-application progid=""Excel.Sheet""?>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet""{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" xmlns:o=""urn:schemas-microsoft-com:office:office""{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" xmlns:x=""urn:schemas-microsoft-com:office:excel""{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" xmlns:html=""http://www.w3.org/TR/REC-html40"">{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" <Styles>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  <Style ss:ID=""Default"" ss:Name=""Normal"">{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Alignment ss:Vertical=""Bottom""/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Borders/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Font ss:FontName=""Calibri"" x:Family=""Swiss"" ss:Size=""11"" ss:Color=""#000000""/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Interior/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <NumberFormat/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Protection/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  </Style>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  <Style ss:ID=""s62"">{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <Font ss:FontName=""Calibri"" x:Family=""Swiss"" ss:Size=""11"" ss:Color=""#000000""{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("    ss:Bold=""1""/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  </Style>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  <Style ss:ID=""s63"">{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("   <NumberFormat ss:Format=""Short Date""/>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  </Style>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat("  <Style ss:ID=""s64""><Font ss:FontName=""Calibri"" x:Family=""Swiss"" ss:Size=""11"" ss:Color=""#FF0000""/></Style>{0}", Environment.NewLine)
        sbWorkbook.AppendFormat(" </Styles>{0}", Environment.NewLine)
        sbWorkbook.Append("{0}</Workbook>")

        Return sbWorkbook.ToString()
    End Function

    ''' <summary>
    ''' Exports the checked rows as a downloadable spreadsheet. The checked indexes are parsed and
    ''' the label table is filled exactly as in the print handler, then GenerateDataForExport
    ''' expands and drops it and getWorksheets renders it. Typed quantities are not kept in the
    ''' session here.
    ''' </summary>
    Protected Sub btnExportToExcel_ServerClick(sender As Object, e As EventArgs) Handles btnExportToExcel.ServerClick
        Dim materialChecked As String = ""
        materialChecked = Request.Form("chk")
        Dim materialId As Integer = 0
        Dim qty As Integer = 0
        Dim dummyTabaleBarcodeInfo As String = ""
        Dim sqlFixDummyTabaleBarcodeInfo As StringBuilder
        Dim checkMaterialArray As String = ""
        Dim materialArray() As String
        Dim materialIdArray() As Integer
        Dim i As Integer
        Dim loadDocType As Integer = 0
        Dim documentNumberNew As String = ""
        Dim lotNumberNew As String = ""
        Dim dateNow As DateTime = DateTime.Now
        Dim formatCulture As System.Globalization.CultureInfo = Nothing

        If Request.QueryString("Action") Is Nothing Then
            loadDocType = 0
        Else
            loadDocType = 1
        End If
        If materialChecked <> "" Then
            checkMaterialArray = materialChecked
            If checkMaterialArray.IndexOf(",") >= 0 Then


                materialArray = checkMaterialArray.Split(",")
                ReDim materialIdArray(-1)
                For i = 0 To materialArray.Length() - 1
                    ReDim Preserve materialIdArray(materialIdArray.Length())
                    materialIdArray(materialIdArray.Length() - 1) = CInt(materialArray(i))
                Next
            Else
                ReDim materialIdArray(-1)
                ReDim Preserve materialIdArray(materialIdArray.Length())
                materialIdArray(materialIdArray.Length() - 1) = checkMaterialArray
            End If

            If materialIdArray.Length > 0 Then
                ''Creat dummy table
                dummyTabaleBarcodeInfo = "dummymaterialdataforexportbarcode_" & dateNow.ToString("yyyyMMddHHmmss", formatCulture) & Guid.NewGuid().ToString("N").Substring(16)
                sqlFixDummyTabaleBarcodeInfo = New StringBuilder
                For i = 0 To materialIdArray.Length() - 1
                    If IsNumeric(Request.Form("txt_1_" & materialIdArray(i))) Then
                        qty = CInt(Request.Form("txt_1_" & materialIdArray(i)))
                    Else
                        qty = 0
                    End If

                    materialId = CInt(Request.Form("hdf_m1_" & materialIdArray(i)))
                    If loadDocType = 1 Then
                        documentNumberNew = Request.Form("hdf_u1_" & materialIdArray(i))
                        lotNumberNew = Request.Form("hdf_mtn1_" & materialIdArray(i))
                    Else
                        lotNumberNew = ""
                        documentNumberNew = ""
                    End If

                    If qty <> 0 Then
                        If sqlFixDummyTabaleBarcodeInfo.Length = 0 Then

                            sqlFixDummyTabaleBarcodeInfo.Append("INSERT INTO " & dummyTabaleBarcodeInfo & "(MaterialID,Qty,DocumentLOT,DocumentNumber)")
                            sqlFixDummyTabaleBarcodeInfo.Append("VALUES(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")
                        Else
                            sqlFixDummyTabaleBarcodeInfo.Append(",(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")
                        End If
                    End If

                Next

                ' Stays an empty table when every quantity is 0. getWorksheets then produces a
                ' workbook with no worksheet.
                Dim dtData As New DataTable
                If sqlFixDummyTabaleBarcodeInfo.ToString <> "" Then
                    Dim strTableSqlMaterial As String = ""
                    strTableSqlMaterial = "CREATE TABLE IF NOT EXISTS " & dummyTabaleBarcodeInfo & "(MaterialID INT(11)NOT NULL DEFAULT'0',Qty DECIMAL(18,4) NOT NULL DEFAULT'0',DocumentNumber NVARCHAR(20)NULL,DocumentLOT NVARCHAR(20)NULL);"
                    objDB.sqlExecute(strTableSqlMaterial, objCnn)
                    objDB.sqlExecute(sqlFixDummyTabaleBarcodeInfo.ToString, objCnn)
                    ' Must run after the insert, because GenerateDataForExport reads the table and
                    ' then drops it.
                    dtData = GenerateDataForExport(dummyTabaleBarcodeInfo)
                End If


                Dim contents As String = ""
                Dim dirName As String = Server.MapPath("~/App_Data//Temp")
                If Not System.IO.Directory.Exists(dirName) Then
                    System.IO.Directory.CreateDirectory(dirName)
                End If
                Dim fileName As String = ""
                ' The download name uses the same timestamp as the table, for example
                ' barcode_yyyyMMddHHmmss.xls.
                fileName = "barcode_" & dateNow.ToString("yyyyMMddHHmmss", formatCulture)

                contents = getWorksheets(dtData)
                Dim httpResponse = System.Web.HttpContext.Current.Response
                httpResponse.ContentType = "text/csv"
                httpResponse.Charset = "utf-8"
                httpResponse.ContentEncoding = System.Text.Encoding.GetEncoding("utf-8")
                ' attachment makes the browser save the response as a file with the .xls name.
                httpResponse.AppendHeader("Content-Disposition", "attachment; filename=" & fileName & ".xls")
                httpResponse.Write(contents)
                ' Ends the response right after the workbook is written, so no page markup follows
                ' the file contents.
                httpResponse.End()
            End If
        Else


            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "chkData", "alert('! ตรวจสอบการเลือกวัตถุที่ต้องพิมพ์บาร์โค้ดใหม่อีกครั้ง');", True)
        End If
    End Sub


    ''' <summary>
    ''' Prints material labels. It reuses the print handler's parsing and table filling, but opens
    ''' the material report in a new blank window. It does not store quantities in the session or
    ''' redraw the grid afterwards.
    ''' </summary>
    Protected Sub btnPrintBarcodeMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnPrintBarcodeMaterial.ServerClick
        Dim materialChecked As String = ""
        materialChecked = Request.Form("chk")
        Dim materialId As Integer = 0
        Dim qty As Integer = 0
        Dim dummyTabaleBarcodeInfo As String = ""
        Dim sqlFixDummyTabaleBarcodeInfo As StringBuilder
        Dim checkMaterialArray As String = ""
        Dim materialArray() As String
        Dim materialIdArray() As Integer
        Dim i As Integer
        Dim script As String = ""
        Dim loadDocType As Integer = 0
        Dim documentNumberNew As String = ""
        Dim lotNumberNew As String = ""
        Dim dateNow As DateTime = DateTime.Now
        Dim formatCulture As System.Globalization.CultureInfo = Nothing

        If Request.QueryString("Action") Is Nothing Then
            loadDocType = 0
        Else
            loadDocType = 1
        End If
        If materialChecked <> "" Then
            checkMaterialArray = materialChecked
            If checkMaterialArray.IndexOf(",") >= 0 Then


                materialArray = checkMaterialArray.Split(",")
                ReDim materialIdArray(-1)
                For i = 0 To materialArray.Length() - 1
                    ReDim Preserve materialIdArray(materialIdArray.Length())
                    materialIdArray(materialIdArray.Length() - 1) = CInt(materialArray(i))
                Next
            Else
                ReDim materialIdArray(-1)
                ReDim Preserve materialIdArray(materialIdArray.Length())
                materialIdArray(materialIdArray.Length() - 1) = checkMaterialArray
            End If
            If materialIdArray.Length > 0 Then
                ''Creat dummy table
                dummyTabaleBarcodeInfo = "dummymaterialdataforprintbarcode_" & dateNow.ToString("yyyyMMddHHmmss", formatCulture) & Guid.NewGuid().ToString("N").Substring(16)
                sqlFixDummyTabaleBarcodeInfo = New StringBuilder
                For i = 0 To materialIdArray.Length() - 1
                    If IsNumeric(Request.Form("txt_1_" & materialIdArray(i))) Then
                        qty = CInt(Request.Form("txt_1_" & materialIdArray(i)))
                    Else
                        qty = 0
                    End If

                    materialId = CInt(Request.Form("hdf_m1_" & materialIdArray(i)))
                    If loadDocType = 1 Then
                        documentNumberNew = Request.Form("hdf_u1_" & materialIdArray(i))
                        lotNumberNew = Request.Form("hdf_mtn1_" & materialIdArray(i))
                    Else
                        lotNumberNew = ""
                        documentNumberNew = ""
                    End If

                    If qty <> 0 Then
                        If sqlFixDummyTabaleBarcodeInfo.Length = 0 Then

                            sqlFixDummyTabaleBarcodeInfo.Append("INSERT INTO " & dummyTabaleBarcodeInfo & "(MaterialID,Qty,DocumentLOT,DocumentNumber)")
                            sqlFixDummyTabaleBarcodeInfo.Append("VALUES(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")


                        Else
                            sqlFixDummyTabaleBarcodeInfo.Append(",(" & materialId & "," & qty & ",'" & MySqlHelper.EscapeString(lotNumberNew.ToString) & "','" & MySqlHelper.EscapeString(documentNumberNew & "") & "')")
                        End If
                    End If

                Next

                If sqlFixDummyTabaleBarcodeInfo.ToString <> "" Then
                    Dim strTableSqlMaterial As String = ""
                    strTableSqlMaterial = "CREATE TABLE IF NOT EXISTS " & dummyTabaleBarcodeInfo & "(MaterialID INT(11)NOT NULL DEFAULT'0',Qty DECIMAL(18,4) NOT NULL DEFAULT'0',DocumentNumber NVARCHAR(20)NULL,DocumentLOT NVARCHAR(20)NULL);"
                    objDB.sqlExecute(strTableSqlMaterial, objCnn)
                    objDB.sqlExecute(sqlFixDummyTabaleBarcodeInfo.ToString, objCnn)

                End If

                If Request.QueryString("PB") Is Nothing Then
                    ' The material report receives the table name plus pms_url. Without PB it
                    ' opens through a startup script.
                    script = "window.open('" & HttpUtility.JavaScriptStringEncode("Report/CRPrintBarcodeMaterial.aspx?dummyTabaleBarcodeInfo=" & dummyTabaleBarcodeInfo & pms_url) & "','_blank')"
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
                Else
                    ' With PB set, the page navigates straight to the material report instead of
                    ' opening a window.
                    Response.Redirect("Report/CRPrintBarcodeMaterial.aspx?dummyTabaleBarcodeInfo=" & dummyTabaleBarcodeInfo & pms_url)
                End If

            End If
        Else


            ' Nothing was checked, so the same fixed alert as the other handlers is shown and no
            ' table is created.
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "chkData", "alert('! ตรวจสอบการเลือกวัตถุที่ต้องพิมพ์บาร์โค้ดใหม่อีกครั้ง');", True)
        End If
    End Sub
End Class
