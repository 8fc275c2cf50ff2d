<%@ Page Inherits="dynamicmenu.english" AutoEventWireup="false" %>
<html lang="en">
<head><title>Menu</title></head>
<body><div id="divmenu" runat="server"></div></body>
</html>
