<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="PrintBarcode.aspx.vb" Inherits="PrintBarcode" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>Print Barcode</title>
    <script type="text/javascript">
        document.addEventListener('click', function (e) {
            if (e.target.id !== 'chks_11') return;
            var boxes = document.querySelectorAll('.chks_12');
            for (var i = 0; i < boxes.length; i++) boxes[i].checked = e.target.checked;
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <fieldset>
            <legend><asp:Label ID="lb1" runat="server" /></legend>
            <asp:Label ID="lb2" runat="server" />
            <asp:RadioButtonList ID="RdoSearch" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
                <asp:ListItem Value="1" Selected="True" />
                <asp:ListItem Value="2" />
            </asp:RadioButtonList>
            <asp:Label ID="lb3" runat="server" />
            <asp:TextBox ID="txtMaterialCode" runat="server" />
            <button id="btnSearch" runat="server" type="button"></button>
            <button id="btnSearchDocument" runat="server" type="button">Search document</button>
        </fieldset>
        <p>
            <asp:Label ID="lb4" runat="server" />
            <asp:DropDownList ID="ddlMaterialGroup" runat="server" AutoPostBack="true" />
            <asp:Label ID="lb5" runat="server" />
            <asp:DropDownList ID="ddlMaterialDept" runat="server" AutoPostBack="true" />
        </p>
        <p>
            <button id="btnPrintBarcode" runat="server" type="button">Print barcode</button>
            <button id="btnPrintBarcodeMaterial" runat="server" type="button">Print material barcode</button>
            <button id="btnExportToExcel" runat="server" type="button">Export to Excel</button>
        </p>
        <div id="documentNumberText" runat="server"></div>
        <div id="responseText" runat="server"></div>
        <div id="condition" runat="server"></div>
        <asp:Label ID="msgResponse" runat="server" />
    </form>
</body>
</html>
