<%@ Control Language="VB" Inherits="AssetView.m_maintenance_schedulesearchresult" %>
<%@ Register TagPrefix="msg" Namespace="MsgBoxWeb" Assembly="MsgBoxWeb" %>
<%@ Register TagPrefix="uc" TagName="ControlePaginacao" Src="ControlePaginacao.ascx" %>
<table>
  <tr>
    <td>Initial date</td>
    <td><asp:TextBox id="txtDataInicial" runat="server" Columns="10" MaxLength="10" />
      <asp:ImageButton id="btnDataInicial" runat="server" ImageUrl="images/btnCalendario.gif" AlternateText="Calendar" CausesValidation="False" />
      <asp:RequiredFieldValidator id="vDataInicial" runat="server" ControlToValidate="txtDataInicial" ErrorMessage="Enter the initial date." Text="*" /></td>
    <td>Final date</td>
    <td><asp:TextBox id="txtDataFinal" runat="server" Columns="10" MaxLength="10" />
      <asp:ImageButton id="btnDataFinal" runat="server" ImageUrl="images/btnCalendario.gif" AlternateText="Calendar" CausesValidation="False" />
      <asp:RequiredFieldValidator id="vDataFinal" runat="server" ControlToValidate="txtDataFinal" ErrorMessage="Enter the final date." Text="*" /></td>
  </tr>
  <tr>
    <td>Device</td>
    <td><asp:DropDownList id="cboDevice" runat="server"><asp:ListItem>All</asp:ListItem></asp:DropDownList></td>
    <td>Maintenance</td>
    <td><asp:DropDownList id="cboMaintenance" runat="server"><asp:ListItem>All</asp:ListItem></asp:DropDownList>
      <asp:ImageButton id="btnSeach" runat="server" ImageUrl="images/btnPesquisar.gif" AlternateText="Search" />
      <asp:Button id="btnExecutar" runat="server" Visible="False" /></td>
  </tr>
</table>
<asp:ValidationSummary id="ValidationSummary1" runat="server" />
<asp:Literal id="ltrMsgErro" runat="server" EnableViewState="False" />
<asp:Literal id="ltrMsgDados" runat="server" />
<asp:DataGrid id="dtgManutencao" runat="server" AutoGenerateColumns="False" Visible="False">
  <Columns>
    <asp:TemplateColumn HeaderText="Status"><ItemTemplate>
      <asp:Label id="lblStatus" runat="server" Visible="False" Text='<%# Container.DataItem("Status") %>' /><asp:Image id="imgStatus" runat="server" />
    </ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Device"><ItemTemplate>
      <span title='<%# ExibirToolTipDevice(Container.DataItem("PageLink"), Container.DataItem("DeviceTag"), Container.DataItem("DeviceID")) %>'><%# ObterLinkDevice(Container.DataItem("PageLink"), Container.DataItem("DeviceTag")) %></span>
    </ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Maintenance"><ItemTemplate><%# FormatStrTitle(Container.DataItem("MaintenanceTitle")) %></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="DueDate" HeaderText="Due date" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
  </Columns>
</asp:DataGrid>
<uc:ControlePaginacao id="ucCrtlPaginacao" runat="server" Visible="False" />
<msg:MsgBoxWeb id="MsgBoxWeb" runat="server" />
