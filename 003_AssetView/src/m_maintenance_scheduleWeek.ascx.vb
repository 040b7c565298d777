' Shows maintenance alarms for one or more weeks in a schedule calendar control. On the first
' request it restores session values, wires the date-picker button, fills the start date box with
' the request's DataInicial or today as dd/MM/yyyy, selects default dropdown values and loads the
' schedule; the search button reloads it from whatever the inputs then hold. Loading moves the
' start date back to the first day of its week, asks a COM schedule manager for alarms over the
' chosen number of weeks, converts the ADO recordset to a DataSet, adds
' StartTime/EndTime/EventDate columns snapped to the time-scale division, and binds that DataSet.
' Load errors are written into the literal as an HTML list. The remaining public helpers only turn
' their arguments into strings and touch no page state.
Imports System.Configuration

Public Class m_maintenance_scheduleWeek
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Receives the HTML error list built by ExibirMsgErro, which is where every load failure
    ''' caught inside ObterAgendaManutencao ends up.
    ''' </summary>
    Protected WithEvents ltrMsgErro As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents wcAgenda As Global.Agenda.rw.ScheduleCalendar
    Protected WithEvents txtDataInicial As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents vDataInicial As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents btnDataInicial As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSeach As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents MsgBoxWeb As Global.MsgBoxWeb.MsgBoxWeb
    ''' <summary>
    ''' Selected values of these dropdowns are read on every load: the week count, the scale start
    ''' and end (parsed as TimeSpan), and the division in minutes, which also controls the rounding
    ''' in AjustarDados.
    ''' </summary>
    Protected WithEvents cboSemana As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboEscalaInicio As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboEscalaFim As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboEscalaDivisao As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cbEscalaCompleta As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents rdbModoExibicao As Global.System.Web.UI.WebControls.RadioButtonList

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Variaveis"

#End Region

#Region "Eventos"

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Everything here runs once per visit; on postbacks the controls keep their posted state
        ' and only btnSeach_Click reloads the schedule.
        If Not Page.IsPostBack Then
            'Obter variáveis de sessão
            ObterVariaveisSessao()

            'Ligar botão e campo do calendário
            LigarBotaoCalendario()

            'Verificar a existencia de DataInicial

            If IsDate(Request("DataInicial")) Then
                ' The request value is converted to Date under the current culture, then rewritten
                ' as dd/MM/yyyy because ObterAgendaManutencao reads the box by position. Text that
                ' is no date there leaves today's date.
                Dim DtInicial As Date = Request("DataInicial")
                txtDataInicial.Text = DtInicial.ToString("dd/MM/yyyy")
            Else
                txtDataInicial.Text = Now.ToString("dd/MM/yyyy")
            End If


            'Carregando Caracteristicas Dropdowns

            cboSemana.SelectedIndex = cboSemana.Items.IndexOf(cboSemana.Items.FindByText("1"))

            ' If no item has the given text, FindByText returns Nothing, IndexOf gives -1, and
            ' SelectedIndex -1 clears the selection instead of failing.
            cboEscalaDivisao.SelectedIndex = cboEscalaDivisao.Items.IndexOf(cboEscalaDivisao.Items.FindByText("60"))
            cboEscalaInicio.SelectedIndex = cboEscalaInicio.Items.IndexOf(cboEscalaInicio.Items.FindByText("06:00"))
            cboEscalaFim.SelectedIndex = cboEscalaFim.Items.IndexOf(cboEscalaFim.Items.FindByText("20:00"))

            'Exibe a Escala
            Try
                ' ObterAgendaManutencao catches its own exceptions and reports them through
                ' ExibirMsgErro, so this handler only sees failures raised outside that inner Try.
                ObterAgendaManutencao()
            Catch ex As Exception
                Me.MsgBoxWeb.ShowMessage(ex.Message)
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Uses the current text box and dropdown values, so a date picked in the popup or a different
    ''' week count takes effect here.
    ''' </summary>
    Private Sub btnSeach_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSeach.Click
        Try
            ObterAgendaManutencao()
        Catch ex As Exception
            Me.MsgBoxWeb.ShowMessage(ex.Message)
        End Try
    End Sub


#End Region

#Region "Métodos"


    ''' <summary>
    ''' The control's ClientID carries the naming-container prefix, so the popup's query string gets
    ''' the id the browser actually uses for the box, together with the form name.
    ''' </summary>
    Private Function LigarBotaoCalendario()
        Try
            'Ligar o botão de calendário aos campos.
            'Navega na hieraquia do formulário procurando pelo control txtDataInicial... etc.

            Dim clientid As String
            clientid = Me.FindControl("txtDataInicial").ClientID
            btnDataInicial.Attributes.Add("onclick", "javascript:calendar_window=window.open('Calendario.aspx?NomeForm=frmMaintenanceSchedule." & clientid & "','JanelaCalendario','width=210,height=220');calendar_window.focus();")
        Catch ex As Exception
            Me.MsgBoxWeb.ShowMessage(ex.Message)
        End Try
    End Function


    Public Function ObterAgendaManutencao()
        Try

            'Carregando informações do Calendário/ Rw Calendário

            Dim MesInicio As Integer
            Dim AnoInicio As Integer
            Dim DiaInicio As Integer
            Dim sFiltro1 As String
            Dim sFiltro2 As String

            ' Reads day, month and year by fixed position, so the box must hold exactly
            ' dd/MM/yyyy; shorter text or a non-numeric part throws, and the outer Catch shows the
            ' message.
            DiaInicio = CInt(txtDataInicial.Text.Substring(0, 2))
            MesInicio = CInt(txtDataInicial.Text.Substring(3, 2))
            AnoInicio = CInt(txtDataInicial.Text.Substring(6, 4))

            Dim DataInicial As DateTime = New Date(AnoInicio, MesInicio, DiaInicio)
            ' Weekday with FirstDayOfWeek.System returns 1 for the system's first day of the week.
            ' With Sunday first and a Wednesday start date, Weekday is 4, so three days are
            ' subtracted and the range begins on that Sunday.
            Dim NewDate As Date = DateAdd("d", -(Weekday(DataInicial, FirstDayOfWeek.System) - 1), DataInicial)

            Dim DiaInicialPesq As Integer = NewDate.Day
            Dim MesInicialPesq As Integer = NewDate.Month
            Dim AnoInicialPesq As Integer = NewDate.Year

            Dim iWeeks As Integer = CInt(cboSemana.SelectedValue)
            Dim iDiasAdicionar As Integer = iWeeks * 7

            ' The end date is the week start plus 7 days per selected week; with 2 weeks, a Sunday
            ' start gives the Sunday 14 days later.
            Dim NewDateFinal As Date = NewDate.AddDays(iDiasAdicionar)

            Dim DiaFinalPesq As Integer = NewDateFinal.Day
            Dim MesFinalPesq As Integer = NewDateFinal.Month
            Dim AnoFinalPesq As Integer = NewDateFinal.Year

            ' Late-bound COM object, so its methods are resolved only at run time and a missing or
            ' misspelled member fails only when that line runs.
            Dim oAgendaManager As Object = Server.CreateObject("zalmerenAVSchedule.CScheduleManager")
            Dim RsEventos As ADODB.Recordset = Server.CreateObject("ADODB.Recordset")

            oAgendaManager.ConnectDB()
            ' DisconnectDB sits in Finally so the connection closes even when the query throws;
            ' the exception still reaches the outer Catch.
            Try
            oAgendaManager.GetScheduleAlarmsCustom(DiaInicialPesq, MesInicialPesq, AnoInicialPesq, DiaFinalPesq, MesFinalPesq, AnoFinalPesq, sFiltro1, sFiltro2, "0", "0", RsEventos)
            Finally
            oAgendaManager.DisconnectDB()
            End Try

            Dim dsPesquisa As DataSet = ConvRecordsetToDataset(RsEventos)

            ' ConvRecordsetToDataset returns Nothing for an empty result, and TypeOf Nothing Is
            ' DataSet is False, so with no alarms the calendar is not rebound and keeps its
            ' earlier state.
            If TypeOf (dsPesquisa) Is DataSet Then
                Dim ds As DataSet = AjustarDados(dsPesquisa)

                wcAgenda.Weeks = iWeeks
                ' The calendar starts on the same week-start date used for the query, so its grid
                ' covers exactly the fetched range.
                wcAgenda.StartDate = NewDate
                wcAgenda.TimeScaleInterval = CInt(cboEscalaDivisao.SelectedValue)
                wcAgenda.StartOfTimeScale = TimeSpan.Parse(cboEscalaInicio.SelectedValue)
                wcAgenda.EndOfTimeScale = TimeSpan.Parse(cboEscalaFim.SelectedValue)
                wcAgenda.FullTimeScale = cbEscalaCompleta.Checked

                If rdbModoExibicao.SelectedValue = "Horizontal" Then
                    wcAgenda.Layout = Global.Agenda.rw.LayoutEnum.Horizontal
                Else
                    wcAgenda.Layout = Global.Agenda.rw.LayoutEnum.Vertical
                End If

                wcAgenda.Visible = True
                wcAgenda.DataSource = ds
                wcAgenda.DataBind()
                'Desalocando a Memoria

                RsEventos = Nothing
                oAgendaManager = Nothing
            End If

        Catch ex As Exception
            ExibirMsgErro(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the three columns to the passed DataSet itself and returns that same object; on an
    ''' exception the message is shown and the function returns Nothing.
    ''' </summary>
    Private Function AjustarDados(ByRef dsPesquisa As DataSet) As DataSet
        Dim StartTime As DateTime
        Try
            Dim iDiv As Integer = CInt(cboEscalaDivisao.SelectedValue)

            dsPesquisa.Tables(0).Columns.Add("StartTime", GetType(System.DateTime))
            dsPesquisa.Tables(0).Columns.Add("EndTime", GetType(System.DateTime))
            dsPesquisa.Tables(0).Columns.Add("EventDate", GetType(System.DateTime))

            For i As Integer = 0 To dsPesquisa.Tables(0).Rows.Count - 1
                Dim iMin As Integer
                Dim DataAtual As Date = dsPesquisa.Tables(0).Rows(i)("DueDate")

                Select Case iDiv
                    Case 15
                        ' Math.Round rounds half to even. For minute 38, 38/15 is about 2.53,
                        ' which rounds to 3, giving 45; for minute 53 the result is 60, so
                        ' AddMinutes moves the start into the next hour.
                        iMin = (Math.Round(DataAtual.Minute / 15) * 15)

                        Dim DataNova As New Date(DataAtual.Year, DataAtual.Month, DataAtual.Day, DataAtual.Hour, 0, 0)
                        StartTime = DataNova.AddMinutes(iMin)

                    Case 30
                        ' For minute 15, 15/30 is 0.5, which rounds to 0 and keeps the hour; for
                        ' minute 45, 1.5 rounds to 2, giving 60 and the next hour.
                        iMin = (Math.Round(DataAtual.Minute / 30) * 30)
                        Dim DataNova As New Date(DataAtual.Year, DataAtual.Month, DataAtual.Day, DataAtual.Hour, 0, 0)
                        StartTime = DataNova.AddMinutes(iMin)

                    Case 60
                        ' An hourly scale simply drops the minutes, so 10:47 becomes 10:00.
                        iMin = 0
                        Dim DataNova As New Date(DataAtual.Year, DataAtual.Month, DataAtual.Day, DataAtual.Hour, iMin, 0)
                        StartTime = DataNova

                End Select

                dsPesquisa.Tables(0).Rows(i)("StartTime") = StartTime
                ' Every event is shown one hour long, whatever the division, starting at its
                ' snapped time.
                dsPesquisa.Tables(0).Rows(i)("EndTime") = StartTime.AddHours(1)
                dsPesquisa.Tables(0).Rows(i)("EventDate") = StartTime
            Next

            ' Aqui que o DataSet Ajustado é Resultado ´de Retorno
            Return dsPesquisa

        Catch ex As Exception
            'Enviando a mensagem de erro para o usuário
            ExibirMsgErro(ex.Message)
        End Try
    End Function


    Public Function ObterDataInicial(ByVal Data As DateTime) As String

        ' The day is always "01", so any date in a month yields that month's first day as
        ' dd/MM/yyyy.
        Dim sDia As String = "01"
        Dim sMes As String = Data.Month.ToString.PadLeft(2, "0")
        Dim sAno As String = Data.Year.ToString.PadLeft(4, "0")
        Dim sData As String

        sData = sDia & "/" & sMes & "/" & sAno

        Return sData

    End Function

    Public Function ObterDataFinal(ByVal Data As DateTime) As String


        ' Adding a month, taking day 1 and subtracting one day gives the last day of the original
        ' month: any day in February lands on the 28th or 29th, and a December date yields 31/12
        ' of the same year.
        Dim DataAux As DateTime = Data.AddMonths(1)

        Dim iDia As Integer = 1
        Dim iMes As Integer = DataAux.Month
        Dim iAno As Integer = DataAux.Year

        Dim DataFinal As New DateTime(iAno, iMes, iDia)
        Dim DataNova As DateTime = DataFinal.AddDays(-1)

        Dim sDia As String = DataNova.Day.ToString.PadLeft(2, "0")
        Dim sMes As String = DataNova.Month.ToString.PadLeft(2, "0")
        Dim sAno As String = DataNova.Year.ToString.PadLeft(4, "0")

        Dim sData As String

        sData = sDia & "/" & sMes & "/" & sAno

        Return sData

    End Function

    ''' <summary>
    ''' Returns Nothing, rather than an empty DataSet, when the recordset is empty, when Fill loads
    ''' no rows, or when an error occurs; callers must test for that.
    ''' </summary>
    Function ConvRecordsetToDataset(ByRef o_RecordSet As ADODB.Recordset) As DataSet
        Dim retorno As New DataSet
        Dim adp As New OleDb.OleDbDataAdapter

        Try
            'Verificar se há itens
            If Not (o_RecordSet.BOF And o_RecordSet.EOF) Then
                ' OleDbDataAdapter.Fill accepts an ADO Recordset and loads it into a table with
                ' this name; AjustarDados then reads it as Tables(0).
                Dim RecCount As Integer = adp.Fill(retorno, o_RecordSet, "ADODB.RecordSet")
                If RecCount > 0 Then
                    Return retorno
                End If
            End If

        Catch ex As Exception
            ExibirMsgErro(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only session keys that are still Nothing are filled, so values already in the session are
    ''' never overwritten.
    ''' </summary>
    Private Function ObterVariaveisSessao()
        Dim oConversor As clsConversorSessao

        Try
            'Criando o objeto
            oConversor = New clsConversorSessao(Context)

            'Resgatar OffLine
            If IsNothing(Session("offline")) Then
                Session("offline") = oConversor.ObterVariavelSessao("offline")
            End If


            'Resgatar accessUser
            If IsNothing(Session("accessUser")) Then
                Session("accessUser") = oConversor.ObterVariavelSessao("accessUser")
            End If

            'Resgatar UserName
            If IsNothing(Session("UserName")) Then
                Session("UserName") = oConversor.ObterVariavelSessao("UserName")
            End If

            'Resgatar UserGroup
            If IsNothing(Session("UserGroup")) Then
                Session("UserGroup") = oConversor.ObterVariavelSessao("UserGroup")
            End If

        Catch ex As Exception
            ExibirMsgErro(ex.Message)
        End Try
    End Function

    Public Function FormatStrTitle(ByVal Titulo As String) As String
        Dim NovoTitulo As String = Titulo
        ' Titles longer than 15 characters are cut to 15 and get "...", giving 18 characters; a
        ' Nothing title throws on Length.
        If Titulo.Length > 15 Then NovoTitulo = Titulo.Substring(0, 15) & "..."
        Return NovoTitulo
    End Function

    Public Function MontarStatus(ByVal Status As String) As String
        ' Codes "1", "2" and "3" map to three images; "2" and any other value, including an empty
        ' string, share the same image.
        Select Case Status
            Case "1"
                Return "images/LedVerde.gif"
            Case "2"
                Return "images/LedAmarelo.gif"
            Case "3"
                Return "images/LedVermelho.gif"
            Case Else
                Return "images/LedAmarelo.gif"
        End Select
    End Function

    Public Function MontarHora(ByVal Data As Date) As String
        ' Gives a zero-padded 24-hour time: 9:05 becomes "09:05", 21:30 stays "21:30".
        Dim Horas As String = Data.Hour.ToString.PadLeft(2, "0")
        Dim Minutos As String = Data.Minute.ToString.PadLeft(2, "0")
        Dim Hora As String
        Hora = Horas & ":" & Minutos
        Return Hora
    End Function

    Public Function ExibirToolTipDevice(ByVal PageLink As String, ByVal DeviceTag As String, ByVal DeviceID As String) As String
        ' Builds text like "TAG [7]" from the tag and ID.
        Return DeviceTag & " [" & DeviceID & "]"
    End Function

    Public Function CalcularPrimeiroDiaSemana(ByVal Dia As Date) As String
        Dim Retorno As String
        ' Same week-start arithmetic as ObterAgendaManutencao, returned in the dd/MM/yyyy form
        ' that method parses back.
        Dim NewDate As Date = DateAdd("d", -(Weekday(Dia, FirstDayOfWeek.System) - 1), Dia)
        Retorno = NewDate.ToString("dd/MM/yyyy")
        Return Retorno
    End Function

    ''' <summary>
    ''' Used as the single error sink for loading; the empty Catch at its end keeps a failure while
    ''' building the message from raising a new exception.
    ''' </summary>
    Private Function ExibirMsgErro(ByVal MsgErro As String)
        Dim separador As String = "^*^"
        Dim MensagemErro As String
        Dim LinkTrace As String
        Dim TraceErro As String
        Dim ServidorWeb As String
        Dim arrSeparador() As Char = separador.ToCharArray

        Dim oParametros() As String

        Try
            LinkTrace = ""

            ' Split on a Char array cuts at every '^' and every '*' separately. "msg^*^trace"
            ' gives "msg", "", "", "trace", which is why the trace is read from index 3; fewer than
            ' four parts mean no trace.
            oParametros = MsgErro.Split(arrSeparador)

            If oParametros.Length > 3 Then
                MensagemErro = oParametros(0)
                TraceErro = oParametros(3)

                'Obter o servidor web a partir da configuração
                ServidorWeb = ConfigurationSettings.AppSettings("ServidorWeb")
                ' The trace part is placed into the link's query string as it came.
                LinkTrace = ServidorWeb & "/Geral/c_site.aspx?Acao=ExibirTrace&TraceErro=" & TraceErro
            Else
                MensagemErro = MsgErro
                TraceErro = ""
            End If

            ' The Tech Info link appears only when the message held a trace part; otherwise just
            ' the message is listed.
            If LinkTrace <> "" Then
                ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & MensagemErro & " - <A class='LinkTrace' href='" & LinkTrace & "'>Tech Info</A></UL> "
            Else
                ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & MensagemErro & "</UL> "
            End If
        Catch EMsgErro As Exception
        End Try
    End Function

#End Region

End Class
