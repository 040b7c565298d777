Public Class frameView : Inherits System.Web.UI.Page
    Public Root As String
    Public strDevice As String
    Public strManuf As String

#Region " Código gerado pelo Web Form Designer "

    'OBSERVAÇÃO: a seguinte declaração é exigida pelo Web Form Designer.
    'Não a modifique com o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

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
        '***** Verifies the existence of parameters Device and Manufact in Session()
        Dim Device As String
        Dim Manufact As String

        Device = Request.QueryString("device")
        Manufact = Request.QueryString("manufact")
        strDevice = Device
        strManuf = Manufact
        If Device <> "" Then
            Session("device") = Device
        End If
        If Manufact <> "" Then
            Session("manufact") = Manufact
        End If

        'Since RootPath has name passed in QueryString must be kept in Session
        '***** Pass a Root Path to Session()
        Root = Request.QueryString("rootPathRoot")
        Dim strRaiz As String = Request.QueryString("rootPath")
        If Root <> "" Then
            Session("Raiz") = Root
        ELSE
            Session("Raiz") = strRaiz
        End If
        Session("Refresh") = Root

    End Sub

End Class
