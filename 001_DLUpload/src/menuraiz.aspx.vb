Imports System.IO
Imports System.Data.SqlClient

Public Class menuraiz : Inherits System.Web.UI.Page

#Region " Código gerado pelo Web Form Designer "

    'OBSERVAÇÃO: a seguinte declaração é exigida pelo Web Form Designer.
    'Não a modifique com o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblMensagem As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblPath As System.Web.UI.WebControls.Label
    Protected WithEvents lblRaiz As System.Web.UI.WebControls.Label
    Public rootPathroot As String
    Public manuf As String
    Public device As String
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents btnCreateDir As System.Web.UI.WebControls.Button
    Protected WithEvents txtNameDir As System.Web.UI.WebControls.TextBox

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: O método abaixo requer código de usuário para inicializar o objeto da página
        InitializeComponent()
    End Sub

#End Region

  'Remember that your page can be called with the parameters containing the Root, Device and Manufacturer
    'Everything empty will just work ok.
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put any initialization code here
        rootPathroot = Request.QueryString("rootPathroot")
        manuf = Request.QueryString("manuf")
        device = Request.QueryString("device")
        lblPath.Text = rootPathroot
    End Sub
    
    Private Sub btnCreateDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDir.Click
        lblError.Text = ""
        Try
            If txtNameDir.Text <> "" Then

                '----------------------*** Function for crete New Directory ***
                Dim NameDirectory As String = txtNameDir.Text
                If CreateDirectory(NameDirectory, lblPath.Text) Then
                    Response.Write("<script language=javascript>parent.mainDLFrame.location.href='defaultview.asp?manuf=" & Server.UrlEncode(manuf) & "&device=" & Server.UrlEncode(device) & "'; </script>")
                Else
                    lblError.Text = "Error Occurred in File Creation"
                End If
            Else
                lblError.Text = "Please, Insert the name of Directory!"
            End If

        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
    End Sub

    Public Function CreateDirectory(ByVal NameDirectory As String, ByVal PathCreate As String) As Boolean
        Try
            If Not WebForm1.IsInsideRoot(PathCreate & "\" & NameDirectory, Session("Raiz")) Then Return False
            Directory.CreateDirectory(PathCreate & "\" & NameDirectory)
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
End Class
