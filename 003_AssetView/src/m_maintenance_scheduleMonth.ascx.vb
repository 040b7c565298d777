' Shows a month calendar of maintenance schedule alarms and sends the user to a weekly schedule
' page when a single day is picked. On the first request it fills missing session values and loads
' the current month. Each change of visible month reloads data for the new month. Loading builds
' the first and last day of the month as dd/MM/yyyy text, reads the numbers back out, and queries
' a COM schedule manager between ConnectDB and DisconnectDB. It then converts the ADODB recordset
' to a DataSet and binds its first table to the calendar by its DueDate column. Errors are written
' as HTML into ltrMsgErro by ExibirMsgErro, and the public helpers at the end format titles,
' status images, times and tooltips.
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class m_maintenance_scheduleMonth
    Inherits System.Web.UI.UserControl

    Protected WithEvents wcCalendario As CalendarioWebControl.wcCalendario
    Protected WithEvents ltrMsgErro As System.Web.UI.WebControls.Literal
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Data is loaded only on the first request; on postbacks the calendar events below reload it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            '-- Obter variaveis de sessão
            ObterVariaveisSessao()
            '-- Obter agenda de manuteção
            ObterAgendaManutencao(Now())
        End If
    End Sub

    '*********************************************************************************
    'Descrição: Sub chamada quando o mês é alterado
    'Parâmetros:
    '           e - evento 
    '*********************************************************************************
    Private Sub wcCalendario_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles wcCalendario.VisibleMonthChanged
        ' Only the month and year of e.NewDate matter, because the helpers below rebuild the day
        ' as the first and last of that month.
        ObterAgendaManutencao(e.NewDate)
    End Sub

    '*********************************************************************************
    'Descrição: Sub chamada quando um dia é selecionado 
    'Parâmetros:
    '           e - evento 
    '*********************************************************************************
    Private Sub wcCalendario_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wcCalendario.SelectionChanged
        ' No dates selected gives a message, exactly one redirects, and any larger count falls
        ' through with no action because there is no Case Else.
        Select Case wcCalendario.SelectedDates.Count
            Case 0
                ExibirMsgErro("No dates are currently selected")
            Case 1
                Dim dataSelecionada As Date = wcCalendario.SelectedDate
                ' Date.ToString uses the current culture's default date and time format, so the
                ' DataInicial text follows the server's culture.
                Dim data As String = dataSelecionada.ToString()
                Try
                    ' Response.Redirect with one argument ends the response by raising an
                    ' exception; the empty Catch keeps that from reaching ExibirMsgErro.
                    Response.Redirect("../Maintenance/c_maintenance_schedule.aspx?Acao=AgendaSemana&DataInicial=" & data)
                Catch excessao As Exception

                End Try
        End Select
    End Sub

    Public Function ObterAgendaManutencao(ByVal DataPesquisa As DateTime) As DataSet
        Dim DayBegin As Integer
        Dim YearBegin As Integer
        Dim DayEnd As Integer
        Dim YearEnd As Integer
        Dim MonthBegin As Integer
        Dim MonthEnd As Integer
        Dim m_oSchedule As Object
        Dim o_RecordSet As ADODB.Recordset
        Dim AssetTag As String
        Dim Description As String
        Dim pdsDataSet As DataSet = Nothing

        Try
            Dim vDataStrInicial As String = ObterDataInicial(DataPesquisa)
            'obtendo o DayBegin
            DayBegin = vDataStrInicial.Substring(0, 2)
            MonthBegin = vDataStrInicial.Substring(3, 2)
            YearBegin = vDataStrInicial.Substring(6, 4)

            Dim vDataStrFinal As String = ObterDataFinal(DataPesquisa)
            'obtendo o DayEnd
            DayEnd = vDataStrFinal.Substring(0, 2)
            MonthEnd = vDataStrFinal.Substring(3, 2)
            YearEnd = vDataStrFinal.Substring(6, 4)

            'Criando objeto, fazendo conexão, executando instrução SQL e retornando
            'recordset.
            m_oSchedule = Server.CreateObject("zalmerenAVSchedule.CScheduleManager")
            o_RecordSet = Server.CreateObject("ADODB.Recordset")

            ' ConnectDB must run before the query, and the Finally below calls DisconnectDB even
            ' when GetScheduleAlarmsCustom throws.
            m_oSchedule.ConnectDB()
            Try

            ' The call is late-bound through Object and fills o_RecordSet, which is passed in to
            ' receive the rows.
            m_oSchedule.GetScheduleAlarmsCustom(DayBegin, _
                            MonthBegin, _
                            YearBegin, _
                            DayEnd, _
                            MonthEnd, _
                            YearEnd, _
                            AssetTag, _
                            Description, _
                            "0", _
                            "0", _
                            o_RecordSet)

            Finally
            m_oSchedule.DisconnectDB()
            End Try

            ' ConvRecordsetToDataset returns Nothing for an empty recordset, a zero-row fill or an
            ' error, so the check below then leaves the calendar's previous data source in place.
            pdsDataSet = ConvRecordsetToDataset(o_RecordSet)

            If (TypeOf (pdsDataSet) Is DataSet) Then
                o_RecordSet = Nothing
                m_oSchedule = Nothing
                ' Only the first table is bound, and the calendar reads each row's day from the
                ' DueDate column.
                wcCalendario.DataSource = pdsDataSet.Tables(0)
                wcCalendario.DiaColunaNome = "DueDate"
            End If

        Catch excecao As Exception
            ' The message may carry the ^*^ trace separator, which ExibirMsgErro splits into text
            ' and a trace link.
            ExibirMsgErro(excecao.Message)
        End Try
    End Function

    ''' <summary>
    ''' The day is always "01", so only the month and year of Data are used.
    ''' </summary>
    Public Function ObterDataInicial(ByVal Data As DateTime) As String
        Dim Dia As String = "01"
        Dim Mes As String = Data.Month.ToString.PadLeft(2, "0")
        Dim Ano As String = Data.Year.ToString.PadLeft(4, "0")
        Dim DataFormatada As String = Dia & "/" & Mes & "/" & Ano
        Return DataFormatada
    End Function

    Public Function ObterDataFinal(ByVal Data As DateTime) As String
        ' Taking the first day of the next month and subtracting one day gives the month's last
        ' day. For December, AddMonths(1) moves to January of the next year, so the result is
        ' 31/12 of the original year. For a February in a leap year, it gives 29/02.
        Dim dataInicio As New DateTime(Data.AddMonths(1).Year, Data.AddMonths(1).Month, 1)
        Dim dataFim As DateTime = dataInicio.AddDays(-1)
        Dim Dia As String
        Dim Mes As String
        Dim Ano As String

        Dia = dataFim.Day.ToString.PadLeft(2, "0")
        Mes = dataFim.Month.ToString.PadLeft(2, "0")
        Ano = dataFim.Year.ToString.PadLeft(4, "0")
        Dim DataFormatada As String = Dia & "/" & Mes & "/" & Ano
        Return DataFormatada
    End Function

    'Conversão de recordset para dataset, estemporizar
    Public Function ConvRecordsetToDataset(ByRef o_RecordSet As ADODB.Recordset) As DataSet
        Dim pRetVal As Integer
        Dim pdsDataSet = New DataSet()
        Dim pdaAdapter = New System.Data.OleDb.OleDbDataAdapter()

        Try
            ' BOF and EOF are both true only on an empty recordset; in that case, and when Fill
            ' returns 0 rows, the function ends without a Return and yields Nothing.
            If (Not (o_RecordSet.BOF And o_RecordSet.EOF)) Then
                ' This OleDbDataAdapter.Fill overload copies the ADO recordset's rows into a table
                ' named "ADODB.RecordSet", which becomes Tables(0) for the caller.
                pRetVal = pdaAdapter.Fill(pdsDataSet, o_RecordSet, "ADODB.RecordSet")
                If (pRetVal > 0) Then
                    Return pdsDataSet
                End If
            End If
        Catch excecao As Exception
            ExibirMsgErro(excecao.Message)
        End Try

    End Function

    Private Function ObterVariaveisSessao()
        Try
            Dim oSessao As New clsConversorSessao(Context)

            ' Each value is copied from clsConversorSessao only when the session lacks it, so
            ' values already in the session are never overwritten.
            If IsNothing(Session("offline")) Then Session("offline") = oSessao.ObterVariavelSessao("offline")
            If IsNothing(Session("accessUser")) Then Session("accessUser") = oSessao.ObterVariavelSessao("accessUser")
            If IsNothing(Session("UserName")) Then Session("UserName") = oSessao.ObterVariavelSessao("UserName")
            If IsNothing(Session("UserGroup")) Then Session("UserGroup") = oSessao.ObterVariavelSessao("UserGroup")

        Catch excecao As Exception
            ExibirMsgErro(excecao.Message)
        End Try
    End Function

    Public Function FormatStrTitle(ByVal Titulo As String) As String
        Dim Descricao = Titulo
        ' Titles over 15 characters are cut to 15 and followed by "...", so results are at most 18
        ' characters long; a 20-character title keeps its first 15.
        If (Titulo.Length > 15) Then
            Descricao = Titulo.Substring(0, 15) & "..."
        End If
        Return Descricao
    End Function

    Public Function MontarStatus(ByVal Status As String) As String
        Dim Imagem As String

        ' "1" maps to the green LED and "3" to the red one. "2" and every other value, including
        ' an empty string, map to the yellow LED.
        Select Case Status
            Case "1"
                Imagem = "images/LedVerde.gif"
            Case "2"
                Imagem = "images/LedAmarelo.gif"
            Case "3"
                Imagem = "images/LedVermelho.gif"
            Case Else
                Imagem = "images/LedAmarelo.gif"
        End Select
        Return Imagem
    End Function

    Public Function MontarHora(ByVal Data As DateTime) As String
        ' Hour is 0–23, so the result is 24-hour time, such as 09:05.
        Dim Hora As String = Data.Hour.ToString.PadLeft(2, "0")
        Dim Minuto As String = Data.Minute.ToString.PadLeft(2, "0")
        Dim DataFormatada As String = Hora & ":" & Minuto
        Return DataFormatada
    End Function

    Public Function ExibirToolTipDevice(ByVal PageLink As String, ByVal DeviceTag As String, ByVal DeviceID As String) As String
        ' Only DeviceTag and DeviceID make up the text, for example "TAG [7]".
        Return DeviceTag & " [" & DeviceID & "]"
    End Function

    Private Function ExibirMsgErro(ByVal MsgErro As String)
        ' ToCharArray makes Split break on each '^' and '*' separately, not on the
        ' three-character sequence. So "Msg^*^Trace" becomes "Msg", "", "", "Trace", and index
        ' 3 below is the text after the full separator; fewer than four parts mean no trace.
        Dim caseSeparator As String = "^*^"
        Dim arrayMsgs() As Char = caseSeparator.ToCharArray
        Dim vMsgErro As String
        Dim vMsgTraceErro As String
        Dim pLinkTrace As String
        Try
            pLinkTrace = ""
            Dim splitterMensagens As String() = MsgErro.Split(arrayMsgs)
            'OFFLINE
            If splitterMensagens.Length > 3 Then
                vMsgErro = splitterMensagens(0)
                vMsgTraceErro = splitterMensagens(3)
                ' The trace link starts from the ServidorWeb entry in the application settings.
                pLinkTrace = System.Configuration.ConfigurationSettings.AppSettings("ServidorWeb")
                'Link de Erro
                pLinkTrace = pLinkTrace & "/Geral/c_site.aspx?Acao=ExibirTrace&TraceErro=" & vMsgTraceErro
            Else
                vMsgErro = MsgErro
                vMsgTraceErro = ""
            End If

            ' With a trace link, the message ends in a "Tech Info" anchor; otherwise only the
            ' message text is shown in the list item.
            If pLinkTrace <> "" Then
                ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & vMsgErro & " - " & _
                "<A class='LinkTrace' href='" & pLinkTrace & "'>Tech Info</A></UL> "
            Else
                ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & vMsgErro & "</UL> "
            End If
        Catch excessao As Exception

        End Try
    End Function

End Class
