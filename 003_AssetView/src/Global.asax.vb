Imports System.Web
Imports System.Web.SessionState
Imports System.Diagnostics

Public Class [Global]
    Inherits System.Web.HttpApplication


#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
    End Sub

    ''' <summary>
    ''' Every new session gets its own cMakeGraph stored under the key "objGraph". Pages that
    ''' read Session("objGraph") depend on this having run.
    ''' </summary>
    Public Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
        ' cria o objeto grafico por sessao

        Debug.WriteLine(Now & vbTab & "Session_Start = " & Session.SessionID)
        Dim o_graf As New cMakeGraph
        Session("objGraph") = o_graf
    End Sub

    Public Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Public Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Public Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    ''' <summary>
    ''' Session_End fires only with in-process session state. Nothing stored under "objGraph" is
    ''' released here.
    ''' </summary>
    Public Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        Debug.WriteLine(Now & vbTab & "Session_End = " & Session.SessionID)
    End Sub

    Public Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub


End Class
