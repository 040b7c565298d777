<%@ Page Language="VB" AutoEventWireup="false" Inherits="AssetView.mainGraph" %>
<html>
<head><title>Graph</title></head>
<body>
<% imgGraph2.ImageUrl = Session.SessionID & ".gif" %>
<asp:Image ID="imgGraph2" runat="server" AlternateText="graph" />
</body>
</html>
