<%@ Control Language="VB" Inherits="AssetView.ControlePaginacao" %>
<span class="Paginacao">Page <asp:DropDownList id="cboPagina" runat="server" AutoPostBack="True" /> of <asp:Label id="lblTotal" runat="server" /></span>
