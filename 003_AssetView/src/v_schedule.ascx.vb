''' <summary>
''' Buttons that switch schedule views. Each one redirects to the same schedule page, and the Acao
''' query value selects the view.
''' </summary>
Public Class v_schedule
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnMonth As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSemana As Global.System.Web.UI.WebControls.ImageButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Eventos"

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSearch.Click
        ' With no Acao value, the page shows its default view.
        Response.Redirect("~/Maintenance/c_maintenance_schedule.aspx")
    End Sub

    Private Sub btnMonth_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnMonth.Click
        ' Response.Redirect ends the current response, so nothing after this line runs.
        Response.Redirect("~/Maintenance/c_maintenance_schedule.aspx?Acao=AgendaMes")
    End Sub
    Private Sub btnSemana_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSemana.Click
        Response.Redirect("~/Maintenance/c_maintenance_schedule.aspx?Acao=AgendaSemana")
    End Sub

#End Region

#Region "Métodos"

#End Region

End Class
