<%@ Control Language="VB" Inherits="AssetView.v_schedule" %>
<div class="BotoesAgenda">
  <asp:ImageButton id="btnSearch" runat="server" ImageUrl="images/btnSearch.gif" AlternateText="Search" CausesValidation="False" />
  <asp:ImageButton id="btnMonth" runat="server" ImageUrl="images/btnMonth.gif" AlternateText="Month" CausesValidation="False" />
  <asp:ImageButton id="btnSemana" runat="server" ImageUrl="images/btnSemana.gif" AlternateText="Week" CausesValidation="False" />
</div>
