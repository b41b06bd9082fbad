<%@ Page Inherits="DotNetNuke.Framework.DefaultPage" AutoEventWireup="false" %>
<%-- Stand-in for the DotNetNuke portal page: shows one module control (see DotNetNuke/DefaultPage.vb). --%>
<!DOCTYPE html>
<html>
<head runat="server"><title>Portal</title></head>
<body>
<form id="Form" runat="server"><asp:PlaceHolder ID="ContentPane" runat="server" /></form>
</body>
</html>
