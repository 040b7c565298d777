<%@ Page Language="VB" %>
<%@ Register TagPrefix="uc" TagName="v_schedule" Src="v_schedule.ascx" %>
<script runat="server">
    ' The Acao query value picks the view: AgendaMes (month), AgendaSemana (week), none (search).
    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        Dim vista As String = "m_maintenance_schedulesearchresult.ascx"
        Select Case Request.QueryString("Acao")
            Case "AgendaMes" : vista = "m_maintenance_scheduleMonth.ascx"
            Case "AgendaSemana" : vista = "m_maintenance_scheduleWeek.ascx"
        End Select
        Dim controle As Control = LoadControl(vista)
        controle.ID = "ucVista"
        phVista.Controls.Add(controle)
    End Sub
</script>
<html>
<head><title>Maintenance Schedule</title></head>
<body>
<form id="frmMaintenanceSchedule" runat="server">
  <uc:v_schedule id="ucSchedule" runat="server" />
  <asp:PlaceHolder id="phVista" runat="server" />
</form>
</body>
</html>
