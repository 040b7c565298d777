''' <summary>
''' Pager of the schedule search: a list of the pages; picking one raises EvEfetuarPesquisa with
''' that page. Both numbers live in ViewState, so the list can be rebuilt on every request.
''' </summary>
Public Class ControlePaginacao
    Inherits System.Web.UI.UserControl

    Protected WithEvents cboPagina As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotal As Global.System.Web.UI.WebControls.Label

    Public Event EvEfetuarPesquisa(ByVal PagCorrente As Integer, ByVal ChavePesquisa As String, ByVal ValorPesquisa As String)

    Public Property TotalPaginas() As Integer
        Get
            Return CInt(IIf(IsNothing(ViewState("TotalPaginas")), 0, ViewState("TotalPaginas")))
        End Get
        Set(ByVal Value As Integer)
            ViewState("TotalPaginas") = Value
        End Set
    End Property

    Public Property PaginaCorrente() As Integer
        Get
            Return CInt(IIf(IsNothing(ViewState("PaginaCorrente")), 0, ViewState("PaginaCorrente")))
        End Get
        Set(ByVal Value As Integer)
            ViewState("PaginaCorrente") = Value
        End Set
    End Property

    Private Sub cboPagina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPagina.SelectedIndexChanged
        RaiseEvent EvEfetuarPesquisa(CInt(cboPagina.SelectedValue), "", "")
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        cboPagina.Items.Clear()
        For i As Integer = 1 To TotalPaginas
            cboPagina.Items.Add(i.ToString)
        Next
        cboPagina.SelectedValue = PaginaCorrente.ToString
        lblTotal.Text = TotalPaginas.ToString
    End Sub

End Class
