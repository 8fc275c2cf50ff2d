<%@ Page Inherits="dynamicmenu.MenuAdmin" AutoEventWireup="false" ValidateRequest="false" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<html>
<head><title>Menu admin</title></head>
<body>
<form runat="server">
<ie:TreeView id="TreeView1" runat="server" />
<p>Name <asp:TextBox id="txtname" runat="server" /> URL <asp:TextBox id="txturl" runat="server" /></p>
<p><asp:Button id="btadd" runat="server" Text="Add" /> <asp:Button id="bth" runat="server" Text="Hide" /> <asp:Button id="btv" runat="server" Text="Show" /></p>
<p><asp:Label id="msg2" runat="server" /> <asp:Label id="Label1" runat="server" /></p>
</form>
</body>
</html>
