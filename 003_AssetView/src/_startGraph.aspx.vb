' Page code starts a valve test graph on a background call and reports its progress through
' Session("Thread"). Page_Load reads the graph type, delay and HART flag from the query string,
' and sIniciar hands the work to fInvokeValve through BeginInvoke on a delegate. fInvokeComplete
' runs when that call ends. The flag reads "True" while the graph runs, "False" when it finishes,
' "Limpa" five seconds later, and "Error" on any failure.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Management

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Public Class StartGraph
    Inherits System.Web.UI.Page

    Private newThread As System.Threading.Thread
    ''' <summary>
    ''' Kept as fields so fInvokeComplete can call EndInvoke on the same delegate that started the
    ''' work.
    ''' </summary>
    Private DelegateCallback As AsyncCallback


    ''' <summary>
    ''' Signature of fInvokeValve, so that it can be run asynchronously through BeginInvoke.
    ''' </summary>
    Private Delegate Sub delValve(ByVal iTypeGraph As Integer, ByVal strDeviceID As String, _
                          ByVal strUser As String, ByVal strUserGroup As String, _
                          ByVal strCSV As String, ByVal strSessionID As String)

    Private MyInvoke As delValve

    ''' <summary>
    ''' Passed as the state object of BeginInvoke and never set to a value, so it is Nothing.
    ''' </summary>
    Dim obj As Object
    Dim delay As Integer

    ''' <summary>
    ''' Set in Page_Load before the background call starts, and read by fInvokeValve on the same
    ''' page instance.
    ''' </summary>
    Dim isHart As Boolean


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
    ''' A missing TypeGraph converts to 0, so no graph is started. A non-numeric value throws, and
    ''' the flag is set to "Error". A missing isHart converts to False.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Response.Cache.SetNoServerCaching()

            System.Diagnostics.Debug.WriteLine("Chamando Funcao - sIniciar")

            'Pega o tipo do Grafico a ser executado
            Dim TypeGraph As Integer = CInt(Request.QueryString("TypeGraph"))

            'Tempo de delay para exibir a tela de simulacao do valvula.
            delay = CInt(Request.QueryString("delay"))

            isHart = CBool(Request.QueryString("isHart"))

            System.Diagnostics.Debug.WriteLine("Meu Delay --- " + CStr(delay))
            If TypeGraph <> 0 Then
                sIniciar(TypeGraph)
            End If
        Catch ex As Exception
            Session("Thread") = "Error"
        End Try
    End Sub


    Private Sub sIniciar(ByVal iTypeGraph As Integer)

        Try
            DelegateCallback = New AsyncCallback(AddressOf fInvokeComplete)
            MyInvoke = New delValve(AddressOf fInvokeValve)

            System.Diagnostics.Debug.WriteLine("Chamando Begin Invoke")


            ' The flag is set before BeginInvoke so a poller never sees an old value while the
            ' work is starting.
            Session("Thread") = "True"


            ' BeginInvoke returns at once, and fInvokeValve runs on a thread-pool thread while the
            ' page request completes.
            MyInvoke.BeginInvoke(iTypeGraph, _
            CStr(Session("DeviceID")), CStr(Session("User")), CStr(Session("UserGroup")), _
            CStr(Session("CSV")), Session.SessionID, _
            DelegateCallback, obj)

            System.Diagnostics.Debug.WriteLine("Begin Invoke Efetuado")
            System.Diagnostics.Debug.WriteLine("Session Thread === " & Session("Thread"))

        Catch ex As Exception
            Session("Thread") = "Error"
        End Try
    End Sub

    Private Sub fInvokeComplete(ByVal ar As IAsyncResult)
        Try

            System.Diagnostics.Debug.WriteLine("Call Back Acionado")

            ' EndInvoke rethrows any exception raised in fInvokeValve, so a failed graph ends in
            ' the Catch block with "Error".
            MyInvoke.EndInvoke(ar)

            Session("Thread") = "False"
            System.Diagnostics.Debug.WriteLine("False")
            System.Diagnostics.Debug.WriteLine("CallBack Finalizado com Sucesso")

            ' The sleep holds "False" in place for five seconds so a polling page can notice
            ' completion before the flag is reset to "Limpa".
            System.Threading.Thread.Sleep(5000)

            Session("Thread") = "Limpa"

        Catch ex As Exception

            Session("Thread") = "Error"

        Finally

            ' The fields are released once the call has finished, whether it succeeded or failed.
            MyInvoke = Nothing
            DelegateCallback = Nothing
            obj = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Picks the graph routine from iTypeGraph: 1 to 7 call characterization, step response, valve
    ''' signature, hysteresis, travel deviation, trend and as-found/as-left, and any other value
    ''' calls nothing. Each routine receives the session's DeviceID, the delay and the session ID.
    ''' </summary>
    Private Sub fInvokeValve(ByVal iTypeGraph As Integer, ByVal strDeviceID As String, _
                          ByVal strUser As String, ByVal strUserGroup As String, _
                          ByVal strCSV As String, ByVal strSessionID As String)
        Dim Graphs As cMakeGraph

        Try


            Graphs = New cMakeGraph

            System.Diagnostics.Debug.WriteLine("Chamando fInvokeValve")


            ' The flag is only ever turned on here; a new cMakeGraph keeps its own initial value
            ' otherwise.
            If isHart = True Then
                Graphs.isHart = True
            End If


            If iTypeGraph = 1 Then
                Graphs.fCharacterization(CStr(Session("DeviceID")), delay,
                                         Session.SessionID)
            End If

            If iTypeGraph = 2 Then
                Graphs.fStepResponse(CStr(Session("DeviceID")), delay,
                                     Session.SessionID)
            End If

            If iTypeGraph = 3 Then
                Graphs.fValveSignature(CStr(Session("DeviceID")), delay,
                                       Session.SessionID)
            End If

            If iTypeGraph = 4 Then
                Graphs.fHysteresis(CStr(Session("DeviceID")), delay,
                                   Session.SessionID)
            End If

            If iTypeGraph = 5 Then
                Graphs.fTravelDeviation(CStr(Session("DeviceID")), delay,
                                        Session.SessionID)
            End If

            If iTypeGraph = 6 Then
                Graphs.fTrend(CStr(Session("DeviceID")), delay,
                              Session.SessionID)
            End If

            If iTypeGraph = 7 Then
                Graphs.fAsFoundAsLeft(CStr(Session("DeviceID")), delay,
                                      Session.SessionID)
            End If

        Catch ex As Exception
            Session("Thread") = "Error"
            ' Only the message is kept in the new exception. EndInvoke in fInvokeComplete then
            ' rethrows it to the callback.
            Throw New Exception(ex.Message)
        Finally
            Graphs = Nothing

        End Try
    End Sub



End Class
