Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports AssetView

' The maintenance schedule pages, served at ASSETVIEW_URL (default http://localhost/AssetView/). On Mono the
' schedule server's Server.CreateObject is refused, and the views show that refusal in their error display.
Public Class ScheduleTests
    ''' <summary>
    ''' ASSETVIEW_URL replaces the default base. "Maintenance/" is appended as is, so the value must
    ''' end with "/".
    ''' </summary>
    Private ReadOnly Base As String = If(Environment.GetEnvironmentVariable("ASSETVIEW_URL"), "http://localhost/AssetView/") & "Maintenance/"
    Private ReadOnly Web As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    ''' <summary>
    ''' This error item appears only once a page has gone on to query the schedule server. Its
    ''' presence shows that validation passed.
    ''' </summary>
    Private Const Recusa As String = "<LI class='TextoErro'>COM is not supported"
    ''' <summary>
    ''' Url and Html hold the current page. Abrir and Postar both replace them.
    ''' </summary>
    Private Url, Html As String

    Private Sub Abrir(ByVal pagina As String)
        Url = Base & pagina
        Html = Web.GetStringAsync(Url).Result
    End Sub

    ' Posts the page back with its hidden fields, the image button pressed (if any) and NAME=VALUE fields.
    Private Sub Postar(ByVal botao As String, ByVal ParamArray campos() As String)
        ' The hidden fields are copied without HTML decoding.
        Dim dados As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            dados(m.Groups(1).Value) = m.Groups(2).Value
        Next
        ' Posting botao.x and botao.y is how an image button reports a click.
        If botao <> "" Then dados(botao & ".x") = "1" : dados(botao & ".y") = "1"
        For Each c In campos
            ' Each field is split at its first "=", so a value may itself contain "=".
            dados(c.Split("="c)(0)) = c.Substring(c.IndexOf("=") + 1)
        Next
        Dim resposta = Web.PostAsync(Url, New FormUrlEncodedContent(dados)).Result
        ' The URL of the final request is kept, so a redirect answer, such as the one from a
        ' calendar day click, becomes the current page.
        Url = resposta.RequestMessage.RequestUri.ToString()
        Html = resposta.Content.ReadAsStringAsync().Result
    End Sub

    Private Function Caixa(ByVal nome As String) As String
        ' This relies on the value attribute coming before name. When nothing matches, it returns
        ' "".
        Return Regex.Match(Html, "value=""([^""]*)""[^>]*name=""ucVista\$" & nome & """").Groups(1).Value
    End Function

    Private Function Escolhido(ByVal lista As String) As String
        ' It returns the first selected option that follows the list's name.
        Return Regex.Match(Html, "name=""ucVista\$" & lista & """[\s\S]*?selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Dias(ByVal d As Date) As String
        ' The calendar's postback argument counts days from 1 January 2000. For example, 3 January
        ' 2000 gives "2", and a "V" prefix asks for that month.
        Return (d - #1/1/2000#).Days.ToString()
    End Function

    Private Shared Function Texto(ByVal d As Date) As String
        ' For example, 5 March 2024 gives "05/03/2024" in any culture.
        Return d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    <Fact> Public Sub ButtonsSwitchTheViews()
        Abrir("c_maintenance_schedule.aspx")
        Assert.Contains("ucVista$cboDevice", Html)
        Postar("ucSchedule$btnMonth")
        Assert.Contains("ucVista$wcCalendario", Html)
        Postar("ucSchedule$btnSemana")
        Assert.Contains("ucVista$cboSemana", Html)
        Postar("ucSchedule$btnSearch")
        Assert.Contains("ucVista$cboDevice", Html)
    End Sub

    <Fact> Public Sub MonthMovesAndOpensTheWeekOfTheDayClicked()
        ' seguinte is the first day of next month, and dia is the 15th of that month.
        Dim seguinte As Date = New Date(Today.Year, Today.Month, 1).AddMonths(1), dia As Date = seguinte.AddDays(14)
        Abrir("c_maintenance_schedule.aspx?Acao=AgendaMes")
        Assert.Contains("'ucVista$wcCalendario','" & Dias(Today) & "'", Html)
        Postar("", "__EVENTTARGET=ucVista$wcCalendario", "__EVENTARGUMENT=V" & Dias(seguinte))
        ' The previous-month link now leads to this month, and the reload asked the schedule server again.
        Assert.Contains("'ucVista$wcCalendario','V" & Dias(seguinte.AddMonths(-1)) & "'", Html)
        Assert.Contains(Recusa, Html)
        ' Clicking a day leads to the week view, with that day in DataInicial and in the date box.
        Postar("", "__EVENTTARGET=ucVista$wcCalendario", "__EVENTARGUMENT=" & Dias(dia))
        Assert.Contains("Acao=AgendaSemana&DataInicial=", Url)
        Assert.Equal(Texto(dia), Caixa("txtDataInicial"))
    End Sub

    <Fact> Public Sub WeekOpensAtDefaultsSearchesAgainAndTakesThePopupDate()
        ' Text that is no date leaves the week at today.
        Abrir("c_maintenance_schedule.aspx?Acao=AgendaSemana&DataInicial=amanha")
        Assert.Equal(Texto(Today), Caixa("txtDataInicial"))
        Abrir("c_maintenance_schedule.aspx?Acao=AgendaSemana")
        Assert.Equal(Texto(Today), Caixa("txtDataInicial"))
        ' The defaults are week 1, a division of 60, and 06:00 to 20:00.
        Assert.Equal(New String() {"1", "60", "06:00", "20:00"}, New String() {"cboSemana", "cboEscalaDivisao", "cboEscalaInicio", "cboEscalaFim"}.Select(AddressOf Escolhido).ToArray())
        ' The popup link is kept before posting, because the post replaces Html.
        Dim popup As String = Regex.Match(Html, "Calendario\.aspx\?NomeForm=[\w.]+").Value
        Postar("ucVista$btnSeach", "ucVista$txtDataInicial=05/03/2024", "ucVista$cboSemana=2", "ucVista$cboEscalaDivisao=30",
               "ucVista$cboEscalaInicio=06:00", "ucVista$cboEscalaFim=20:00", "ucVista$rdbModoExibicao=Horizontal")
        Assert.Contains(Recusa, Html)
        ' The posted date stays in the box even though the lookup is refused.
        Assert.Equal("05/03/2024", Caixa("txtDataInicial"))
        Abrir(popup)
        Postar("", "__EVENTTARGET=calData", "__EVENTARGUMENT=" & Dias(Today))
        ' Clicking a day in the popup writes that date into the schedule form's date box and
        ' closes the window.
        Assert.Contains("forms['frmMaintenanceSchedule'].elements['ucVista_txtDataInicial'].value='" & Texto(Today) & "';window.close();", Html)
    End Sub

    <Fact> Public Sub SearchChecksTheDatesBeforeTheLookup()
        Abrir("c_maintenance_schedule.aspx")
        Dim pesquisar = Sub(inicio As String, fim As String) Postar("ucVista$btnSeach", "ucVista$txtDataInicial=" & inicio,
            "ucVista$txtDataFinal=" & fim, "ucVista$cboDevice=All", "ucVista$cboMaintenance=All")
        ' Without a final date, only the validation message comes back and no lookup starts.
        pesquisar("01/03/2024", "")
        Assert.Contains("<li>Enter the final date.</li>", Html)
        Assert.DoesNotContain("TextoErro", Html)
        ' A final date before the initial one gives an alert and no lookup.
        pesquisar("10/03/2024", "01/03/2024")
        Assert.Contains("alert('A Data Final não pode ser MENOR que a data inicial.')", Html)
        Assert.DoesNotContain("TextoErro", Html)
        ' Equal dates pass the checks, so the lookup runs and is refused.
        pesquisar("01/03/2024", "01/03/2024")
        Assert.Contains(Recusa, Html)
    End Sub

    <Fact> Public Sub DateRules()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' The invariant culture fixes parsing and the first day of the week. The finally block
        ' restores the culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Dim pesquisa As New m_maintenance_schedulesearchresult
            ' The date is read as day/month/year. An impossible day such as 31 February raises an
            ' ArgumentException.
            Assert.Equal(#3/7/2024#, pesquisa.ObterDataCampo("07/03/2024"))
            Assert.ThrowsAny(Of ArgumentException)(Function() pesquisa.ObterDataCampo("31/02/2024"))
            For Each vista As Object In New Object() {New m_maintenance_scheduleMonth, New m_maintenance_scheduleWeek}
                ' Both views give the first and last day of the month as text: February 2024 ends
                ' on the 29th and December on the 31st.
                Assert.Equal("01/02/2024", vista.ObterDataInicial(#2/10/2024#))
                Assert.Equal("29/02/2024", vista.ObterDataFinal(#2/10/2024#))
                Assert.Equal("31/12/2023", vista.ObterDataFinal(#12/5/2023#))
            Next
            ' Invariant weeks start on Sunday: Wednesday 6 March 2024 belongs to the week of Sunday the 3rd.
            Assert.Equal("03/03/2024", New m_maintenance_scheduleWeek().CalcularPrimeiroDiaSemana(#3/6/2024#))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub
End Class
