<%@ Application Inherits="dynamicmenu.Global" %>
