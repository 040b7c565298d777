Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CalendarioWebControl

''' <summary>
''' Each test renders a wcCalendario over March 2024 and looks for fragments of the HTML, so the
''' expected strings depend on the exact attribute order and style text the control writes for a day
''' cell.
''' </summary>
Public Class CalendarioTests
    ' Writes "[T]" of the container's row, or "[-]" for an empty day.
    Private Class Modelo
        Implements ITemplate
        Public Sub InstantiateIn(c As Control) Implements ITemplate.InstantiateIn
            ' The cast fails with InvalidCastException if the control instantiates the template in
            ' any container other than clsCalendarioDadosItem.
            Dim row = CType(c, clsCalendarioDadosItem).DadoItem
            c.Controls.Add(New LiteralControl("[" & If(row Is Nothing, "-", row("T")) & "]"))
        End Sub
    End Class

    ''' <summary>
    ''' Arguments come in pairs of date then text. For example, Tabela(#3/5/2024#, "A", #3/5/2024#,
    ''' "B") gives two rows on 5 March. An odd count makes linhas(i + 1) run past the end and throw.
    ''' </summary>
    Private Shared Function Tabela(ParamArray linhas As Object()) As DataTable
        Dim t As New DataTable
        t.Columns.Add("Dia", GetType(DateTime))
        t.Columns.Add("T")
        For i = 0 To linhas.Length - 1 Step 2
            t.Rows.Add(linhas(i), linhas(i + 1))
        Next
        Return t
    End Function

    ' March 2024, rendered as the page renders it.
    Private Shared Function Render(tabela As DataTable) As String
        ' Both templates are Modelo, and each style only sets a CSS class, so "com" or "sem" in a
        ' cell shows which style the control chose for that day.
        Dim cal As New wcCalendario With {.DiaColunaNome = "Dia", .VisibleDate = #3/1/2024#, .DiaComEventoTemplate = New Modelo, .DiaSemEventoTemplate = New Modelo,
            .DiaComEventoEstilo = New TableItemStyle With {.CssClass = "com"}, .DiaSemEventoEstilo = New TableItemStyle With {.CssClass = "sem"}}
        ' With no table, DataSource stays unassigned, so the render test meets the render-time
        ' error rather than the one the setter raises.
        If tabela IsNot Nothing Then cal.DataSource = tabela
        Dim sw As New StringWriter
        cal.RenderControl(New HtmlTextWriter(sw))
        Return sw.ToString()
    End Function

    <Fact> Public Sub MarksDaysWithRowsOneTemplatePerRow()
        EmOutroDominio(Sub()
                           Dim html = Render(Tabela(#3/5/2024#, "A", #3/5/2024#, "B"))
                           ' Two rows on one date give one cell: the day number, then one template
                           ' output per row in row order.
                           Assert.Contains("<td class=""com"" align=""center"" style=""width:14%;"">5[A][B]</td>", html)
                           Assert.Contains("<td class=""sem"" align=""center"" style=""width:14%;"">6[-]</td>", html)
                       End Sub)
    End Sub

    <Fact> Public Sub TimeOfDayStaysOnItsDayMidnightGoesToTheNext()
        EmOutroDominio(Sub()
                           ' Row C carries a time of 14:30 and row D midnight; the asserts check
                           ' that each lands in the cell of its own date.
                           Dim html = Render(Tabela(#3/14/2024 2:30:00 PM#, "C", #3/15/2024#, "D"))
                           Assert.Contains(">14[C]</td>", html)
                           Assert.Contains(">15[D]</td>", html)
                       End Sub)
    End Sub

    <Fact> Public Sub ColumnNameWithoutDataSourceThrowsOnRender()
        EmOutroDominio(Sub()
                           ' Assert.Throws(Of Exception) passes only for the exact type
                           ' System.Exception, not a subclass.
                           Dim ex = Assert.Throws(Of Exception)(Sub() Render(Nothing))
                           Assert.Equal("Um erro foi encontrado no DataSource. Por favor verifique a propriedade DataSource!", ex.Message)
                       End Sub)
    End Sub

    <Fact> Public Sub NothingAsDataSourceThrows()
        Dim cal As New wcCalendario
        ' Here the failure comes from assigning the property itself, before any rendering.
        Dim ex = Assert.Throws(Of Exception)(Sub() cal.DataSource = Nothing)
        Assert.Equal("O DataSource necessita ser um objeto do tipo DataTable.", ex.Message)
    End Sub
End Class
