<%@ Control Language="VB" Inherits="AssetView.m_maintenance_scheduleWeek" %>
<%@ Register TagPrefix="msg" Namespace="MsgBoxWeb" Assembly="MsgBoxWeb" %>
<%@ Register TagPrefix="rw" Namespace="Agenda.rw" Assembly="Agenda" %>
<table>
  <tr>
    <td>Date</td>
    <td><asp:TextBox id="txtDataInicial" runat="server" Columns="10" MaxLength="10" />
      <asp:ImageButton id="btnDataInicial" runat="server" ImageUrl="images/btnCalendario.gif" AlternateText="Calendar" CausesValidation="False" />
      <asp:RequiredFieldValidator id="vDataInicial" runat="server" ControlToValidate="txtDataInicial" ErrorMessage="Enter the date." Text="*" /></td>
    <td>Weeks</td>
    <td><asp:DropDownList id="cboSemana" runat="server">
      <asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
    </asp:DropDownList></td>
    <td>Minutes</td>
    <td><asp:DropDownList id="cboEscalaDivisao" runat="server">
      <asp:ListItem>15</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>60</asp:ListItem>
    </asp:DropDownList></td>
  </tr>
  <tr>
    <td>From</td>
    <td><asp:DropDownList id="cboEscalaInicio" runat="server">
      <asp:ListItem>00:00</asp:ListItem><asp:ListItem>01:00</asp:ListItem><asp:ListItem>02:00</asp:ListItem><asp:ListItem>03:00</asp:ListItem><asp:ListItem>04:00</asp:ListItem><asp:ListItem>05:00</asp:ListItem>
      <asp:ListItem>06:00</asp:ListItem><asp:ListItem>07:00</asp:ListItem><asp:ListItem>08:00</asp:ListItem><asp:ListItem>09:00</asp:ListItem><asp:ListItem>10:00</asp:ListItem><asp:ListItem>11:00</asp:ListItem>
      <asp:ListItem>12:00</asp:ListItem><asp:ListItem>13:00</asp:ListItem><asp:ListItem>14:00</asp:ListItem><asp:ListItem>15:00</asp:ListItem><asp:ListItem>16:00</asp:ListItem><asp:ListItem>17:00</asp:ListItem>
      <asp:ListItem>18:00</asp:ListItem><asp:ListItem>19:00</asp:ListItem><asp:ListItem>20:00</asp:ListItem><asp:ListItem>21:00</asp:ListItem><asp:ListItem>22:00</asp:ListItem><asp:ListItem>23:00</asp:ListItem>
    </asp:DropDownList></td>
    <td>To</td>
    <td><asp:DropDownList id="cboEscalaFim" runat="server">
      <asp:ListItem>01:00</asp:ListItem><asp:ListItem>02:00</asp:ListItem><asp:ListItem>03:00</asp:ListItem><asp:ListItem>04:00</asp:ListItem><asp:ListItem>05:00</asp:ListItem><asp:ListItem>06:00</asp:ListItem>
      <asp:ListItem>07:00</asp:ListItem><asp:ListItem>08:00</asp:ListItem><asp:ListItem>09:00</asp:ListItem><asp:ListItem>10:00</asp:ListItem><asp:ListItem>11:00</asp:ListItem><asp:ListItem>12:00</asp:ListItem>
      <asp:ListItem>13:00</asp:ListItem><asp:ListItem>14:00</asp:ListItem><asp:ListItem>15:00</asp:ListItem><asp:ListItem>16:00</asp:ListItem><asp:ListItem>17:00</asp:ListItem><asp:ListItem>18:00</asp:ListItem>
      <asp:ListItem>19:00</asp:ListItem><asp:ListItem>20:00</asp:ListItem><asp:ListItem>21:00</asp:ListItem><asp:ListItem>22:00</asp:ListItem><asp:ListItem>23:00</asp:ListItem>
    </asp:DropDownList></td>
    <td colspan="2"><asp:CheckBox id="cbEscalaCompleta" runat="server" Text="Whole day" /></td>
  </tr>
  <tr>
    <td colspan="5"><asp:RadioButtonList id="rdbModoExibicao" runat="server" RepeatDirection="Horizontal">
      <asp:ListItem Selected="True">Horizontal</asp:ListItem><asp:ListItem>Vertical</asp:ListItem>
    </asp:RadioButtonList></td>
    <td><asp:ImageButton id="btnSeach" runat="server" ImageUrl="images/btnPesquisar.gif" AlternateText="Search" /></td>
  </tr>
</table>
<asp:Literal id="ltrMsgErro" runat="server" EnableViewState="False" />
<rw:ScheduleCalendar id="wcAgenda" runat="server" Visible="False" DateField="EventDate" StartTimeField="StartTime" EndTimeField="EndTime">
  <ItemTemplate>
    <span title='<%# ExibirToolTipDevice(Container.DataItem("PageLink"), Container.DataItem("DeviceTag"), Container.DataItem("DeviceID")) %>'>
      <img src='<%# MontarStatus(Container.DataItem("Status")) %>' alt="" />
      <%# MontarHora(Container.DataItem("DueDate")) %> <%# Server.HtmlEncode(FormatStrTitle(Container.DataItem("MaintenanceTitle"))) %></span>
  </ItemTemplate>
</rw:ScheduleCalendar>
<msg:MsgBoxWeb id="MsgBoxWeb" runat="server" />
