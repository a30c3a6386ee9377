<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchDocumentForPrintBarcode.aspx.vb" Inherits="SearchDocumentForPrintBarcode" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Search document</title></head>
<body><asp:Literal ID="documents" runat="server" /></body>
</html>
