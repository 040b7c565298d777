' A user control that searches a maintenance schedule by date range, device and maintenance title,
' and shows the results in a paged grid. On first load it wires the two calendar buttons and fills
' both drop-downs from a COM schedule manager. The recordsets that component returns are turned
' into DataSets through an OLE DB adapter. The search button validates the dates, queries the
' schedule manager, numbers each returned row in an added Indice column and keeps the DataSet in
' Session. CarregarGrid then shows one ten-row page by filtering on that column. Paging events
' reuse the stored DataSet without a new query, and most errors are rendered into ltrMsgErro by
' ExibirMsgErro.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB
Imports Agenda
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Configuration

'*************************************************************************************************************************************
'
' Nome:	m_maintenance_schedulesearchresult
' 
' Descrição:	Classe que trata da pesquisa da Agenda de Manutenção
'
'*************************************************************************************************************************************
Public Class m_maintenance_schedulesearchresult
	Inherits System.Web.UI.UserControl

	'**********************************************************************************************************************************
	'																																								CONTROLES PAGINA
	'**********************************************************************************************************************************
    Protected WithEvents btnDataInicial As System.Web.UI.WebControls.ImageButton
	Protected WithEvents txtDataInicial As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDataFinal As System.Web.UI.WebControls.ImageButton
    Protected WithEvents txtDataFinal As System.Web.UI.WebControls.TextBox
    Protected WithEvents cboDevice As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboMaintenance As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSeach As System.Web.UI.WebControls.ImageButton
    Protected WithEvents MsgBoxWeb As MsgBoxWeb.MsgBoxWeb
    Protected WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents ltrMsgErro As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Required-field validators for the two dates; Page_Load disables them on every request, and
    ''' only the search handler turns them back on before validating.
    ''' </summary>
    Protected WithEvents vDataInicial As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vDataFinal As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents dtgManutencao As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnExecutar As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Paging control: CarregarGrid sets its total and current page, and it raises
    ''' EvEfetuarPesquisa with the page the user picks.
    ''' </summary>
    Protected WithEvents ucCrtlPaginacao As ControlePaginacao
    Protected WithEvents ltrMsgDados As System.Web.UI.WebControls.Literal
	'**********************************************************************************************************************************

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
	''' Controls are filled only on the first request and kept by view state afterwards; validators
	''' are disabled on every request so that paging and other postbacks are not blocked by empty
	''' date fields.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Put user code to initialize the page here

		If Not (Page.IsPostBack) Then

			' Liga os botões associados aos calendários de seleção de datas aos controles de data respectivos
			LigarBotaoCalendario()
            MontarComboDevice()
            MontarComboMaintenance()

		End If

		' Desabilita todas as validações associadas à página
		DesabilitarValidators()

	End Sub

#Region "Subrotinas  que auxiliam a montagem de combos"

	''' <summary>
	''' Wires each calendar button's client click to open Calendario.aspx in one named popup,
	''' passing the form name and the textbox's ClientID joined by a dot so the popup can address
	''' the field to fill. ClientID is used because the naming container prefixes the rendered id.
	''' </summary>
	Private Function LigarBotaoCalendario()

		Dim strCodigoEvento As New System.Text.StringBuilder
		Dim strClientID, strOrigem As String, intAno, intMes, intDia As Integer


		Try


			'Define Onclick para o botão que chama o calendário para seleção das datas 
			' Contendo o Form onde este controle se localiza o ID do controle a ser preenchido com
			' a Data selecionada como parâmetros da frmMaintenanceSchedule
			'Chama Calendário para seleção de Data
			strClientID = Me.FindControl("txtDataInicial").ClientID
			btnDataInicial.Attributes.Add("onclick", "javascript:calendar_window=window." & "open('" & "Calendario.aspx?NomeForm=" & "frmMaintenanceSchedule" & "." & strClientID & "','JanelaCalendario','width=210,height=220');calendar_window.focus();")
			strClientID = Me.FindControl("txtDataFinal").ClientID
			btnDataFinal.Attributes.Add("onclick", "javascript:calendar_window=window." & "open('" & "Calendario.aspx?NomeForm=" & "frmMaintenanceSchedule" & "." & strClientID & "','JanelaCalendario','width=210,height=220');calendar_window.focus();")


		Catch excErro As Exception

			MsgBoxWeb.ShowMessage(excErro.Message)

		End Try

	End Function

#End Region

	''' <summary>
	''' Checks that both dates are present and ordered, runs the query, and shows the first page
	''' when rows came back; ObterAgendaManutencao has already reset Session("Pagina_Manutencao") to
	''' 1 before CarregarGrid reads it.
	''' </summary>
	Private Sub btnSeach_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSeach.Click

		Dim DtFinal, DtInicial As Date
		Dim ds As DataSet

		Try

			' The argument is a dash-separated list of validator IDs; these two are enabled and
			' Page.Validate is run, so Page.IsValid below reflects only them.
			Call HabilitarValidators("vDataInicial-vDataFinal")

			If Page.IsValid Then
				' Fills missing session values that ObterLinkDevice later puts into the grid
				' links.
				ObterVariaveisSessao()
				' Both texts must be in dd/mm/yyyy form; a shorter or non-numeric text throws and
				' ends up in the Catch below.
				DtInicial = Me.ObterDataCampo(txtDataInicial.Text)
				DtFinal = Me.ObterDataCampo(txtDataFinal.Text)

				If (DtInicial > DtFinal) Then

					MsgBoxWeb.ShowMessage("A Data Final não pode ser MENOR que a data inicial.")

				Else

					ds = ObterAgendaManutencao()
					' Verifica se objeto retornado é dataset e carrega grid
					If TypeOf (ds) Is System.Data.DataSet Then

						' A Nothing result (no rows or an error) fails the TypeOf test, so the
						' grid stays hidden and any message set by ObterAgendaManutencao remains.
						CarregarGrid(CInt(Session("Pagina_Manutencao")))

					End If


				End If

			End If

		Catch excErro As Exception

			' Unlike most handlers here, the full exception text including the stack trace goes to
			' the message box.
			MsgBoxWeb.ShowMessage(excErro.ToString)

		End Try

	End Sub


#Region "Subrotinas  que auxiliam a montagem de combos"

	''' <summary>
	''' Loads the device list from the COM schedule manager and binds it sorted by DeviceTag, used
	''' as both text and value. The connection is opened and closed around the single GetAllDevices
	''' call, and the recordset variable is passed for the component to fill.
	''' </summary>
	Public Function MontarComboDevice()

		Dim objCtrlServer As Object
		Dim objRecordSet As ADODB.Recordset
		Dim ds As DataSet
		Dim dw As DataView

		Try


			objCtrlServer = Server.CreateObject("zalmerenAVSchedule.CScheduleManager")

			objCtrlServer.ConnectDB()

			Call objCtrlServer.GetAllDevices(objRecordSet)

			objCtrlServer.DisconnectDB()

			' Obitem DataSet
			ds = ConvRecordsetToDataset(objRecordSet)

			' Verifica se objeto retornado é dataset e carrega combo
			If TypeOf (ds) Is System.Data.DataSet Then

				dw = ds.Tables(0).DefaultView
				dw.Sort = "DeviceTag"

				' Carrega combo com dispositivos existentes
				cboDevice.DataSource = dw
				cboDevice.DataTextField = "DeviceTag"
				cboDevice.DataValueField = "DeviceTag"
				' After binding, an "All" entry is put at index 0; ObterAgendaManutencao compares
				' the selected text against "All" to drop the device filter.
				cboDevice.DataBind()


				' Adiciona item "All" para seleção de todos os dispositivos
				cboDevice.Items.Insert(0, New ListItem("All", "All"))


			End If

			objRecordSet = Nothing
			objCtrlServer = Nothing

		Catch err As Exception

			ExibirMsgErro(err.Message)

		End Try

	End Function

	''' <summary>
	''' Same steps as MontarComboDevice for maintenance titles, sorted by MaintenanceTitle, with
	''' "All" at index 0 meaning no title filter.
	''' </summary>
	Public Function MontarComboMaintenance()

		Dim objCtrlServer As Object
		Dim objRecordSet As ADODB.Recordset
		Dim ds As DataSet
		Dim dw As DataView

		Try


			objCtrlServer = Server.CreateObject("zalmerenAVSchedule.CScheduleManager")
			objRecordSet = Server.CreateObject("ADODB.Recordset")

			objCtrlServer.ConnectDB()

			Call objCtrlServer.GetAllMaintenancesTitles(objRecordSet)

			objCtrlServer.DisconnectDB()

			' Obitem DataSet
			ds = ConvRecordsetToDataset(objRecordSet)

			' Verifica se objeto retornado é dataset e carrega combo
			If TypeOf (ds) Is System.Data.DataSet Then

				dw = ds.Tables(0).DefaultView
				dw.Sort = "MaintenanceTitle"

				' Carrega combo com manutenções existentes
				cboMaintenance.DataSource = dw
				cboMaintenance.DataTextField = "MaintenanceTitle"
				cboMaintenance.DataValueField = "MaintenanceTitle"
				cboMaintenance.DataBind()

				' Adiciona item "All" para seleção de todas as manutenções
				cboMaintenance.Items.Insert(0, New ListItem("All", "All"))


			End If

			objRecordSet = Nothing
			objCtrlServer = Nothing

		Catch err As Exception

			ExibirMsgErro(err.Message)

		End Try

	End Function

	''' <summary>
	''' Parses a fixed-position dd/mm/yyyy text: day from characters 0-1, month from 3-4, year from
	''' 6-9. The separators are skipped but not checked, and an impossible day or month makes the
	''' Date constructor throw.
	''' </summary>
	Public Function ObterDataCampo(ByVal strData As String) As Date

		Dim intMes, intAno, intDia As Integer
		Dim DtObtida As Date

		intDia = CInt(strData.Substring(0, 2))
		intMes = CInt(strData.Substring(3, 2))
		intAno = CInt(strData.Substring(6, 4))
		DtObtida = New Date(intAno, intMes, intDia)

		Return DtObtida

	End Function

	''' <summary>
	''' Returns Nothing when the recordset is empty (BOF and EOF both true), when Fill adds no rows,
	''' or after showing an exception; otherwise it returns the filled DataSet. Callers tell these
	''' cases apart with a TypeOf test.
	''' </summary>
	Public Function ConvRecordsetToDataset(ByRef o_RecordSet As ADODB.Recordset) As DataSet

		Dim objDataSet As New DataSet
		Dim objDataAdapter As New OleDbDataAdapter
		Dim intQtdRecs As Int16

		Try

			If o_RecordSet.BOF And o_RecordSet.EOF Then

				'Recordset sem conteúdo
				Exit Function

			Else

				'Preenchimento do DataSet com o Recordset retornado
				intQtdRecs = objDataAdapter.Fill(objDataSet, o_RecordSet, "ADODB.RecordSet")

				' Fill with an ADODB recordset loads it into a table named "ADODB.RecordSet" and
				' returns the number of rows added.
				If intQtdRecs > 0 Then

					'Retorno do DataSet preenchido com Recordset
					Return objDataSet

				End If

			End If

		Catch err As Exception

			ExibirMsgErro(err.Message)

		End Try

	End Function

#End Region


	''' <summary>
	''' Runs the filtered schedule query and, on success, stores the rows in
	''' Session("AgendaManutencao") and returns them. It first resets the stored page and results
	''' and hides the grid, pager and no-data message, so an empty or failed search does not leave
	''' an earlier result on screen.
	''' </summary>
	Public Function ObterAgendaManutencao() As DataSet

		Dim objCtrlServer As Object
		Dim objRecordSet As ADODB.Recordset
		Dim DataSet As DataSet
		Dim DiaInicio, MesInicio, AnoInicio As Integer
		Dim DiaFim, MesFim, AnoFim, Indice As Integer
		Dim strDataInicio, strDataFim As String
		Dim deviceTag, maintenancetitle As String

		Try

			Session("Pagina_Manutencao") = 1
			Session("AgendaManutencao") = Nothing


			ucCrtlPaginacao.Visible = False
			ltrMsgDados.Visible = False
			dtgManutencao.DataSource = Nothing
			dtgManutencao.Visible = False
			dtgManutencao.DataBind()

			strDataInicio = txtDataInicial.Text
			' Same fixed dd/mm/yyyy positions as ObterDataCampo; the parts go to the component as
			' separate integers rather than as a Date.
			DiaInicio = CInt(strDataInicio.Substring(0, 2))
			MesInicio = CInt(strDataInicio.Substring(3, 2))
			AnoInicio = CInt(strDataInicio.Substring(6, 4))

			strDataFim = txtDataFinal.Text
			DiaFim = CInt(strDataFim.Substring(0, 2))
			MesFim = CInt(strDataFim.Substring(3, 2))
			AnoFim = CInt(strDataFim.Substring(6, 4))

			' Text is read rather than Value; they match here because both combos bind the same
			' field to each, and the "All" item uses the same string for both.
			deviceTag = cboDevice.Items(cboDevice.SelectedIndex).Text
			maintenancetitle = cboMaintenance.Items(cboMaintenance.SelectedIndex).Text

			objCtrlServer = Server.CreateObject("zalmerenAVSchedule.CScheduleManager")
			objRecordSet = Server.CreateObject("ADODB.Recordset")

			objCtrlServer.ConnectDB()
			Try

			' The two flags after the names tell the component whether to filter by device and by
			' title: "0" when All is selected, "1" otherwise. The four conditions exclude each
			' other, so exactly one call runs; a chosen device with All titles sends "1", "0".
			If deviceTag = "All" And maintenancetitle = "All" Then
				Call objCtrlServer.GetScheduleAlarmsCustom(DiaInicio, MesInicio, AnoInicio, DiaFim, MesFim, AnoFim, deviceTag, maintenancetitle, "0", "0", objRecordSet)
			End If

			If deviceTag = "All" And maintenancetitle <> "All" Then
				Call objCtrlServer.GetScheduleAlarmsCustom(DiaInicio, MesInicio, AnoInicio, DiaFim, MesFim, AnoFim, deviceTag, maintenancetitle, "0", "1", objRecordSet)
			End If

			If deviceTag <> "All" And maintenancetitle = "All" Then
				Call objCtrlServer.GetScheduleAlarmsCustom(DiaInicio, MesInicio, AnoInicio, DiaFim, MesFim, AnoFim, deviceTag, maintenancetitle, "1", "0", objRecordSet)
			End If

			If deviceTag <> "All" And maintenancetitle <> "All" Then
				Call objCtrlServer.GetScheduleAlarmsCustom(DiaInicio, MesInicio, AnoInicio, DiaFim, MesFim, AnoFim, deviceTag, maintenancetitle, "1", "1", objRecordSet)
			End If

			Finally
			' Placed in Finally so the connection closes even when the query throws; the exception
			' then reaches the outer Catch.
			objCtrlServer.DisconnectDB()
			End Try

			DataSet = Me.ConvRecordsetToDataset(objRecordSet)

			If TypeOf (DataSet) Is DataSet Then

                ' Adds a zero-based row number that CarregarGrid filters on to cut pages; it is
                ' filled in row order before the DataSet goes into Session.
                DataSet.Tables(0).Columns.Add("Indice", GetType(System.Int32))

                For Indice = 0 To DataSet.Tables(0).Rows.Count - 1
                    DataSet.Tables(0).Rows(Indice).Item("Indice") = Indice
                Next

                objRecordSet = Nothing
				objCtrlServer = Nothing

                ' Keeping the DataSet in Session lets paging postbacks rebuild the grid without
                ' querying the component again.
                Session("AgendaManutencao") = DataSet

                Return DataSet

			Else

				' Não há dados
                ltrMsgDados.Text = "Nenhum item encontrado!"

                ltrMsgDados.Visible = True

			End If

            ' Reached only when no rows came back; the outer Catch also leaves the result as
            ' Nothing.
            Return Nothing

		Catch excErro As Exception

			Me.ExibirMsgErro(excErro.Message)

		End Try

	End Function

	''' <summary>
	''' Basicamente faz o Skip e o Take dos dados para manipular o datagrid 
	''' </summary>
	''' <param name="PagCorrente">Qual é a página do dataset que tem que ficar na lista.</param>
	''' <remarks></remarks>
	Private Sub CarregarGrid(ByVal PagCorrente As Integer)

		Dim Ds As DataSet
		'Variáveis de Paginação
		Dim NumReg As Integer
		Dim IndiceIni As Integer
		Dim IndiceFin As Integer
		Dim SQuery As String
		Dim NumPags As Integer

		Try

			' Relies on the DataSet stored by ObterAgendaManutencao; if Session holds nothing, the
			' access below throws and is shown by ExibirMsgErro.
			Ds = Session("AgendaManutencao")
			Dim NumRows As Integer

            ' With ten rows per page, page P shows rows whose Indice lies above 10P-11 and at most
            ' 10P-1. Page 1 gives the filter Indice > -1 And Indice <= 9, so rows 0-9, and page 3
            ' gives rows 20-29.
            NumReg = 10
            NumRows = Ds.Tables(0).Rows.Count
            ' Fix plus one counts a partly filled last page: 25 rows gives Fix(2.5) + 1 = 3 pages.
            NumPags = Fix(NumRows / NumReg) + 1

            IndiceFin = (PagCorrente * NumReg) - 1
            IndiceIni = IndiceFin - NumReg

            SQuery = "Indice > " & IndiceIni.ToString & " And Indice <= " & IndiceFin.ToString

			' The RowFilter on the table's DefaultView limits the bound rows; it is replaced on
			' each call, so pages can be shown in any order.
			Ds.Tables(0).DefaultView.RowFilter = SQuery

			' When the count divides evenly, the plus one would add an empty page, so 20 rows
			' gives 20 / 10 = 2 pages instead.
			If NumRows Mod NumReg > 0 Then

				ucCrtlPaginacao.TotalPaginas = NumPags

			Else

                ucCrtlPaginacao.TotalPaginas = (NumRows / NumReg)

			End If

            ucCrtlPaginacao.PaginaCorrente = PagCorrente
            ucCrtlPaginacao.Visible = True

            Session("Pagina_Manutencao") = PagCorrente

			dtgManutencao.Visible = True
			dtgManutencao.DataSource = Ds.Tables(0).DefaultView
			dtgManutencao.DataBind()

		Catch err As Exception

			ExibirMsgErro(err.ToString)

		End Try

	End Sub

#Region "Controle de paginação"

	''' <summary>
	''' The paging control passes the chosen page; the search key and value are not used here, and
	''' the grid is rebuilt from the Session DataSet.
	''' </summary>
	Private Sub ucCrtlPaginacao_EvEfetuarPesquisa(ByVal PagCorrente As Integer, ByVal ChavePesquisa As String, ByVal ValorPesquisa As String) Handles ucCrtlPaginacao.EvEfetuarPesquisa

		CarregarGrid(PagCorrente)

	End Sub

#End Region

	' Subrotina para alterar as cores de cada item do grid
	Private Sub dtgManutencao_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dtgManutencao.ItemDataBound

        Dim strStatus As String
        Dim imgLuz As Image

		Try

			' Only data and alternating rows are handled; other row types are left untouched.
			If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then

				strStatus = CType(e.Item.FindControl("lblStatus"), Label).Text()

				imgLuz = CType(e.Item.FindControl("imgStatus"), Image)

				' Status text "1", "2" and "3" select LedVerde, LedAmarelo and LedVermelho; any
				' other value, including an empty label, falls back to LedAmarelo.
				Select Case strStatus

					Case "1" ' Normal

						imgLuz.ImageUrl = "images/LedVerde.gif"

					Case "2" ' Alerta

						imgLuz.ImageUrl = "images/LedAmarelo.gif"

					Case "3" ' Alerta

						imgLuz.ImageUrl = "images/LedVermelho.gif"

					Case Else 'Inconsistência

						imgLuz.ImageUrl = "images/LedAmarelo.gif"


				End Select

			End If

		Catch excErro As Exception

			ExibirMsgErro(excErro.Message)

		End Try

	End Sub

	''' <summary>
	''' Clears the last error and disables every validator, then enables those whose ID matches a
	''' piece of the dash-separated list; "vDataInicial-vDataFinal" enables two. Page.Validate runs
	''' at the end so the caller can read Page.IsValid right away.
	''' </summary>
	Private Sub HabilitarValidators(ByVal validateID As String)

		ltrMsgErro.Text = ""

		Dim Campos() As String = Split(validateID, "-")

		DesabilitarValidators()

		Dim validators As Object
		For Each validators In Page.Validators

			For Each strCampo As String In Campos

				If strCampo = validators.ID Then
					validators.Enabled = True
				End If

			Next

		Next

		Page.Validate()

	End Sub

	''' <summary>
	''' Called on every load and before enabling a subset, so only validators switched on in the
	''' current request take part in validation.
	''' </summary>
	Private Sub DesabilitarValidators()

		Dim validators As Object

		For Each validators In Page.Validators

			validators.Enabled = False

		Next

	End Sub

	''' <summary>
	''' PageLink is not used; the result is the tag followed by the ID in brackets, so tag P1 and ID
	''' 7 give "P1 [7]".
	''' </summary>
	Public Function ExibirToolTipDevice(ByVal PageLink As String, ByVal DeviceTag As String, ByVal DeviceID As String) As String

		' Retorna Device com ToolTip contendo TAG e Descrição
		Return DeviceTag & " [" & DeviceID & "]"

	End Function

	''' <summary>
	''' With a PageLink, returns an anchor to ../PageLink with the four session values URL-encoded
	''' and appended with "&amp;", so PageLink is expected to carry a query string already. The href
	''' and the shortened tag are HTML-encoded; without a PageLink, only the encoded, shortened tag
	''' is returned.
	''' </summary>
	Public Function ObterLinkDevice(ByVal PageLink As String, ByVal DeviceTag As String) As String

		If Not IsNothing(PageLink) AndAlso PageLink <> "" Then

			' Retorna Device com ToolTip contendo TAG e Descrição, usada para envio de parâmetros
			' para outras páginas chamadas via hiperlink
			Dim strHref As String = "../" & PageLink & "&offline=" & Server.UrlEncode(CStr(Session("offline"))) & "&accessuser=" & Server.UrlEncode(CStr(Session("accessUser"))) & "&username=" & Server.UrlEncode(CStr(Session("UserName"))) & "&usergroup=" & Server.UrlEncode(CStr(Session("UserGroup")))
			Return "<A HREF=""" & Server.HtmlEncode(strHref) & """ STYLE='COLOR:#000000; font-family: Verdana; font-size: 9px' >" & Server.HtmlEncode(FormatStrTag(DeviceTag)) & "</A>"

		Else

			Return Server.HtmlEncode(FormatStrTag(DeviceTag))

		End If

	End Function

#Region "Obtenção de Variáveis de Sessão "

	''' <summary>
	''' Copies each of the four values from clsConversorSessao only when Session lacks it, so values
	''' already present are kept; ObterLinkDevice reads all four.
	''' </summary>
	Private Function ObterVariaveisSessao()

		Dim clsSessao As clsConversorSessao

		Try

			' Obtém variáveis de sessão
			clsSessao = New clsConversorSessao(Me.Context)

			If IsNothing(Session("offline")) Then

				Session("offline") = clsSessao.ObterVariavelSessao("offline")

			End If

			If IsNothing(Session("accessUser")) Then

				Session("accessUser") = clsSessao.ObterVariavelSessao("accessUser")

			End If

			If IsNothing(Session("UserName")) Then

				Session("UserName") = clsSessao.ObterVariavelSessao("UserName")

			End If

			If IsNothing(Session("UserGroup")) Then

				Session("UserGroup") = clsSessao.ObterVariavelSessao("UserGroup")

			End If

		Catch excErro As Exception

			Me.ExibirMsgErro(excErro.Message)

		End Try

	End Function

#End Region

	''' <summary>
	''' Tags longer than eight characters are cut to eight and given "..."; a ten-character tag
	''' becomes its first eight characters plus "...", while tags of eight or fewer come back
	''' unchanged.
	''' </summary>
	Private Function FormatStrTag(ByVal Titulo As String) As String

		If Titulo.Length > 8 Then

			FormatStrTag = Titulo.Substring(0, 8) & "..."

			Exit Function

		End If

		FormatStrTag = Titulo

	End Function

	''' <summary>
	''' Titles over 60 characters show their first 60, encoded, then " . . ." and a blank image
	''' whose ALT holds the full encoded title, so the whole text appears as a tooltip.
	''' </summary>
	Public Function FormatStrTitle(ByVal Titulo As String) As String

		If Titulo.Length > 60 Then

			FormatStrTitle = Server.HtmlEncode(Titulo.Substring(0, 60)) & " . . .<IMG width=20 height=16 src='images/blank.gif' ALT=""" & Server.HtmlEncode(Titulo) & """>"

			Exit Function

		End If

		FormatStrTitle = Server.HtmlEncode(Titulo)

	End Function

	''' <summary>
	''' Interpretar string com erro separando a mensagem do Stack Trace para exibir
	''' em hiperlink para novas janelas e no tooltip da mensagem . 
	''' </summary>
	''' <param name="MsgErro">String com erro a ser interpretada</param>
	''' <remarks></remarks>
	Private Function ExibirMsgErro(ByVal MsgErro As String)

		Dim strTitError As String
		Dim strDescError As String
		Dim strTraceError As String
		Dim strURLTraceError As String
		Dim strSeparator As String
		Dim chrSeparator() As Char
		Dim strErrorVet() As String

		' Split with a Char array breaks on each '^' and '*' separately, so "A^*^B" gives "A", "",
		' "", "B": element 0 is the description and element 3 the trace. Fewer than four pieces
		' means a plain message with no trace link.
		strSeparator = "^*^"
		chrSeparator = strSeparator.ToCharArray()

		Try

			strURLTraceError = ""

			strErrorVet = MsgErro.Split(chrSeparator)

			If strErrorVet.Length > 3 Then

				strDescError = strErrorVet(0)
				strTraceError = strErrorVet(3)

				' The trace link is the ServidorWeb app setting plus a fixed path, with the trace
				' text appended to the query string.
				strURLTraceError = System.Configuration.ConfigurationSettings.AppSettings("ServidorWeb")
				strURLTraceError = strURLTraceError & "/Geral/c_site.aspx?Acao=ExibirTrace&TraceErro=" & strTraceError

			Else

				strDescError = MsgErro
				strTraceError = ""

			End If

			If strURLTraceError <> "" Then

				ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & strDescError & " - <A class='LinkTrace' href='" & strURLTraceError & "'>Tech Info</A></UL> "

			Else

				ltrMsgErro.Text = "<UL><LI class='TextoErro'>" & strDescError & "</UL> "

			End If

		Catch excErro As Exception

		End Try

	End Function

End Class
