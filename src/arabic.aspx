<%@ Page Inherits="dynamicmenu.arabic" AutoEventWireup="false" %>
<html dir="rtl" lang="ar">
<head><title>Menu</title></head>
<body><div id="divmenu" runat="server"></div></body>
</html>
