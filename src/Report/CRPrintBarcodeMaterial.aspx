<%-- Stands in for the Crystal Reports page Report/CRPrintBarcodeMaterial.aspx of the full program (a renderer that is not rebuilt here): the material labels as an HTML table. --%>
<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="CRPrintBarcodeMaterial.aspx.vb" Inherits="CRPrintBarcodeMaterial" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Material barcode labels</title></head>
<body><asp:Literal ID="labels" runat="server" /></body>
</html>
