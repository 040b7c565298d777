<%@ Page Language="VB" AutoEventWireup="false" Inherits="DLUpload.WebForm1" %>
<html>
<head><title>Files</title></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
  <asp:Label id="lblRaiz" runat="server" /> &gt; <asp:Label id="lblPath" runat="server" />
  <a href="<%= IIf(link = "#", "#", "manage.aspx?rootPath=" & Server.UrlEncode(link) & "&device=" & Device & "&Manufact=" & Manufact) %>">Up</a><br>
  <asp:DataGrid id="gridDir" runat="server" AutoGenerateColumns="False" ShowHeader="False">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:Label id="lblP" runat="server" Text='<%# Container.DataItem("Path") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox id="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><img src='<%# Container.DataItem("Image") %>'> <a href='<%# Container.DataItem("Link") %>'><%# Container.DataItem("Name") %></a></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Button id="btnDelete" runat="server" Text="Delete" /><br>
  <input id="filUpload" type="file" runat="server">
  <asp:Button id="btnUpload" runat="server" Text="Upload" />
  <asp:Label id="lblMensagem" runat="server" /><br>
  <asp:TextBox id="txtNameDir" runat="server" />
  <asp:Button id="btnCreateDir" runat="server" Text="Create Folder" />
  <asp:Label id="lblError" runat="server" ForeColor="Red" />
</form>
</body>
</html>
