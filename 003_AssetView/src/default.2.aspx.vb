Imports System.Web.UI
Imports System.Data.Odbc
Imports System.Web.UI.WebControls
Imports System.Threading
Imports System.Timers
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports MsgBoxWeb.MsgBoxWeb_NET

''' <summary>
''' Copies the device details from the query string into session state for the pages that follow.
''' </summary>
Public Class default2
    Inherits System.Web.UI.Page

    Dim newThread As System.Threading.Thread
    Dim debug As System.Diagnostics.Debug

    Public pathImage As String
    Public pathFound As String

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


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Response.Cache.SetNoServerCaching()

        pathImage = Session.SessionID & ".gif"
        pathFound = Session.SessionID & "found.gif"

        ' deviceid, isHart and deviceTAG are stored as Nothing when absent.
        Session("DeviceID") = Request.QueryString("deviceid")
        Session("isHart") = Request.QueryString("isHart")
        Session("DeviceTAG") = Request.QueryString("deviceTAG")

        System.Diagnostics.Debug.WriteLine("------------------------")
        System.Diagnostics.Debug.WriteLine("------------------------")
        System.Diagnostics.Debug.WriteLine("--- INICIANDO PAGINA ---")

        ' Every load resets the thread state to "Limpa", the idle value that StartGraph also
        ' writes after a run.
        Session("Thread") = "Limpa"

    End Sub


    Private Sub timerGraph_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        System.Diagnostics.Debug.WriteLine(Session("Thread"))
    End Sub



End Class
