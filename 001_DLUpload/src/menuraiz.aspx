<%@ Page Language="VB" AutoEventWireup="false" Inherits="DLUpload.menuraiz" %>
<html>
<head><title>Menu</title></head>
<body>
<form id="Form1" method="post" runat="server">
  <asp:Label id="lblPath" runat="server" /><br>
  <asp:TextBox id="txtNameDir" runat="server" />
  <asp:Button id="btnCreateDir" runat="server" Text="Create Folder" /><br>
  <asp:Label id="lblError" runat="server" ForeColor="Red" />
</form>
</body>
</html>
