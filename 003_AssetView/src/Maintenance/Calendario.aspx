<%@ Page Language="VB" %>
<script runat="server">
    ' Date popup of the schedule views: NomeForm is "form.field" of the opener window; the day picked
    ' is written into that field as dd/MM/yyyy and the popup closes.
    Private Sub calData_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim destino() As String = Request.QueryString("NomeForm").Split(New Char() {"."c}, 2)
        ltrScript.Text = "<script type=""text/javascript"">window.opener.document.forms['" & HttpUtility.JavaScriptStringEncode(destino(0)) & _
            "'].elements['" & HttpUtility.JavaScriptStringEncode(destino(1)) & "'].value='" & calData.SelectedDate.ToString("dd/MM/yyyy") & _
            "';window.close();</" & "script>"
    End Sub
</script>
<html>
<head><title>Calendar</title></head>
<body>
<form id="frmCalendario" runat="server">
  <asp:Calendar id="calData" runat="server" OnSelectionChanged="calData_SelectionChanged" />
  <asp:Literal id="ltrScript" runat="server" EnableViewState="False" />
</form>
</body>
</html>
