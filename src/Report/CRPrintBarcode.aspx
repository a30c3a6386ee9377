<%-- Stands in for the Crystal Reports page Report/CRPrintBarcode.aspx of the full program (a renderer that is not rebuilt here): the product labels as an HTML table. --%>
<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="CRPrintBarcode.aspx.vb" Inherits="CRPrintBarcode" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Barcode labels</title></head>
<body><asp:Literal ID="labels" runat="server" /></body>
</html>
