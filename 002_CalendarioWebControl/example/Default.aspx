<%@ Page Language="VB" %>
<%@ Import Namespace="System.Data" %>
<%@ Register TagPrefix="cal" Namespace="CalendarioWebControl" Assembly="CalendarioWebControl" %>
<script runat="server">
    Sub Page_Load(sender As Object, e As EventArgs)
        ' The control keeps its styles in fields (the templates come from the markup below), so
        ' they are set on every request; the table lives in ViewState and is set only once.
        Calendario.DiaComEventoEstilo = New TableItemStyle With {.CssClass = "comEvento"}
        Calendario.DiaSemEventoEstilo = New TableItemStyle With {.CssClass = "semEvento"}
        If Not IsPostBack Then
            Dim tabela As New DataTable
            tabela.Columns.Add("Dia", GetType(DateTime))
            tabela.Columns.Add("Titulo")
            tabela.Rows.Add(New DateTime(2024, 3, 5), "Aula")
            tabela.Rows.Add(New DateTime(2024, 3, 5), "Prova")
            tabela.Rows.Add(New DateTime(2024, 3, 14, 14, 30, 0), "Visita 14:30")
            tabela.Rows.Add(New DateTime(2024, 3, 15), "Entrega 00:00")
            tabela.Rows.Add(New DateTime(2024, 4, 2), "Viagem")
            Calendario.DataSource = tabela
            Calendario.VisibleDate = New DateTime(2024, 3, 1)
        End If
    End Sub
</script>
<html>
<head>
    <title>wcCalendario</title>
    <style>.comEvento { background: #cfc; } .semEvento { color: #999; } .evento { font-size: small; }</style>
</head>
<body>
    <form id="form1" runat="server">
        <cal:wcCalendario id="Calendario" runat="server" DiaColunaNome="Dia">
            <DiaComEventoTemplate><div class="evento"><%# Container.DadoItem("Titulo") %></div></DiaComEventoTemplate>
            <DiaSemEventoTemplate><div class="evento">-</div></DiaSemEventoTemplate>
        </cal:wcCalendario>
    </form>
</body>
</html>
