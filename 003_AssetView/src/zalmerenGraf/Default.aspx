<%@ Page Language="VB" AutoEventWireup="false" Inherits="AssetView._Default" %>
<html>
<head><title>Compare graphs</title></head>
<body>
<form id="form1" runat="server">
Type
<asp:DropDownList ID="dropTypes" runat="server" AutoPostBack="True">
    <asp:ListItem Value="0" Text="(choose)" />
    <asp:ListItem Value="1" Text="Characterization" />
    <asp:ListItem Value="2" Text="Step Response" />
    <asp:ListItem Value="3" Text="Valve Signature" />
    <asp:ListItem Value="4" Text="Hysteresis" />
    <asp:ListItem Value="5" Text="Travel Deviation" />
    <asp:ListItem Value="6" Text="Trend" />
    <asp:ListItem Value="7" Text="As Found / As Left" />
</asp:DropDownList>
<asp:Button ID="btnCompareGraph" runat="server" Text="Compare" />
<table>
    <tr>
        <td><asp:DropDownList ID="dropGraph1" runat="server" /></td>
        <td><asp:DropDownList ID="dropGraph2" runat="server" /></td>
    </tr>
    <tr>
        <td><asp:Label ID="lblGraph2IMG" runat="server" Text="First graph" /><br />
            <asp:Image ID="imgGraph2" runat="server" Visible="False" /></td>
        <td><asp:Label ID="lblGraph1IMG" runat="server" Text="Second graph" /><br />
            <asp:Image ID="imgGraph1" runat="server" Visible="False" /></td>
    </tr>
</table>
</form>
</body>
</html>
