<%@ Control Language="VB" Inherits="AssetView.m_maintenance_scheduleMonth" %>
<%@ Register TagPrefix="cal" Namespace="CalendarioWebControl" Assembly="CalendarioWebControl" %>
<asp:Literal id="ltrMsgErro" runat="server" EnableViewState="False" />
<cal:wcCalendario id="wcCalendario" runat="server" Width="100%">
  <DiaComEventoTemplate>
    <div title='<%# ExibirToolTipDevice(Container.DadoItem("PageLink"), Container.DadoItem("DeviceTag"), Container.DadoItem("DeviceID")) %>'>
      <img src='<%# MontarStatus(Container.DadoItem("Status")) %>' alt="" />
      <%# MontarHora(Container.DadoItem("DueDate")) %> <%# Server.HtmlEncode(FormatStrTitle(Container.DadoItem("MaintenanceTitle"))) %>
    </div>
  </DiaComEventoTemplate>
</cal:wcCalendario>
<asp:DataGrid id="DataGrid1" runat="server" Visible="False" />
