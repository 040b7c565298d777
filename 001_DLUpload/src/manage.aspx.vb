Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class WebForm1 : Inherits System.Web.UI.Page
    Protected WithEvents gridDir As System.Web.UI.WebControls.DataGrid
    ' Variable called from addview.aspx to accept a valid root in file manager   
    Public link As String
    Protected WithEvents btnUpload As System.Web.UI.WebControls.Button
    Public Root As String
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents lblMensagem As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblPath As System.Web.UI.WebControls.Label
    Protected WithEvents lblRaiz As System.Web.UI.WebControls.Label
    Protected WithEvents filUpload As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblInsent As System.Web.UI.WebControls.Label
    Protected WithEvents txtNameDir As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnCreateDir As System.Web.UI.WebControls.Button
    Public Device As String
    Public Manufact As String

#Region " Código gerado pelo Web Form Designer "

    'OBSERVAÇÃO: a seguinte declaração é exigida pelo Web Form Designer.
    'Não a modifique com o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: O método abaixo requer código de usuário para inicializar o objeto da página
        InitializeComponent()
    End Sub

#End Region


    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        '----------------------*** Function for upload ***-----------------------
        ' Verifies if InputFile exists a file selected
        Try
            If Not IsNothing(filUpload.PostedFile) AndAlso filUpload.PostedFile.FileName <> "" Then
                ' Recuperat SourceFile
                Dim oFileInfo As New FileInfo(filUpload.PostedFile.FileName)
                ' nameDestinationFile = pathDisk("form")+sourceFile("displayForUser")
                Dim NameDestinationFile As String = lblPath.Text & "\" & oFileInfo.Name
                If Not IsInsideRoot(NameDestinationFile, Session("Raiz")) Then Throw New Exception("The folder is outside the root.")
                filUpload.PostedFile.SaveAs(NameDestinationFile)
                lblMensagem.Text = "File Uploaded with Success!"
                link = lblPath.Text ' Beginning root path
                Response.Redirect("manage.aspx?rootPath=" & Server.UrlEncode(lblPath.Text) & "&device=" & Device & "&Manufact=" & Manufact) ' pass path in querystring
            Else
                lblMensagem.Text = "Select a File!"
            End If
        Catch exc As Exception
            lblMensagem.Text = "Error!. " & exc.Message
        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        '-----*** Function for delete Dir or File ***-----
        Try
            Dim Item As DataGridItem
            For Each Item In gridDir.Items
                Dim chk As CheckBox = CType(Item.Cells(1).FindControl("chkSelect"), CheckBox)
                ' Get File or Folder, Full Name     
                Dim StrFN As String = (CType(Item.Cells(0).FindControl("lblP"), Label).Text)
                ' Verifies if item was selected in DataGrid
                If chk.Checked = True AndAlso IsInsideRoot(StrFN, Session("Raiz")) Then
                    Dim objDir As New DirectoryInfo(StrFN)
                    Dim objFile As New FileInfo(StrFN)
                    ' Verifies if is Directory or File Object
                    If objDir.Exists Then
                        objDir.Delete()
                    End If
                    If objFile.Exists Then
                        objFile.Delete()
                    End If
                    objDir = Nothing
                End If
            Next

            ' Reload
            Response.Redirect("manage.aspx?rootPath=" & Server.UrlEncode(lblPath.Text) & "&device=" & Device & "&Manufact=" & Manufact)
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try

    End Sub

    Private Sub btnCreateDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDir.Click
        '-----*** Function for crete New Directory ***-----
        Try
            If txtNameDir.Text <> "" Then
                ' Name of new Directory
                Dim NameDirectory As String = txtNameDir.Text
                If CreateDirectory(NameDirectory, lblPath.Text) Then
                    '***** Reload
                    Response.Redirect("manage.aspx?rootPath=" & Server.UrlEncode(lblPath.Text) & "&device=" & Device & "&Manufact=" & Manufact)
                Else
                    lblError.Text = "Error Occurred in File Creation"
                End If
            Else
                lblError.Text = "Please, Insert the name of Directory!"
                link = lblPath.Text
            End If

        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
    End Sub
    Public Function CreateDirectory(ByVal NameDirectory As String, ByVal PathCreate As String) As Boolean
        Try
            If Not IsInsideRoot(PathCreate & "\" & NameDirectory, Session("Raiz")) Then Return False
            Directory.CreateDirectory(PathCreate & "\" & NameDirectory)
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    ' True when PathCheck is RootPath or lies under it, "\" counting as a folder separator as in the
    ' paths built here; False when there is no root.
    Public Shared Function IsInsideRoot(ByVal PathCheck As String, ByVal RootPath As String) As Boolean
        If RootPath = "" Then Return False
        Dim Sep As Char = Path.DirectorySeparatorChar
        Dim RootFull As String = Path.GetFullPath(RootPath.Replace("\"c, Sep)).TrimEnd(Sep)
        Dim PathFull As String = Path.GetFullPath(PathCheck.Replace("\"c, Sep)).TrimEnd(Sep)
        Return PathFull = RootFull Or PathFull.StartsWith(RootFull & Sep, StringComparison.Ordinal)
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put any initialization code here 

        '***** Verifies the existence of parameters Device and Manufact in Session()
        Device = Request.QueryString("device")
        Manufact = Request.QueryString("manufact")
        If Device <> "" Then
            Session("device") = Device
        End If
        If Manufact <> "" Then
            Session("manufact") = Manufact
        End If

        If Not Page.IsPostBack Then
            '***** Pass a Root Path to Session()
            Root = Request.QueryString("rootPathRoot")
            Dim rootPath As String = Request.QueryString("rootPath")
            If Root <> "" Then
                Session("Raiz") = Root
                FillDataGrid(Root)
                lblPath.Text = Root
                link = "#"
            End If
            If rootPath <> "" Then
                If rootPath <> lblRaiz.Text AndAlso IsInsideRoot(rootPath, Session("Raiz")) Then
                    FillDataGrid(rootPath)
                    lblPath.Text = rootPath
                End If
            End If
        End If

        lblRaiz.Text = Session("Raiz")

    End Sub
    Public Sub FillDataGrid(ByVal RootVal As String)
        '-----*** Function for show file manager with data of ResultSet ***-----
        If Not Page.IsPostBack Then
            Dim dataView As DataView
            dataView = New DataView()
            '***** Data Used as reference
            Dim ds As DataSet = AddMyRow(RootVal) 'Passes value example: C:\developer\...
            dataView.Table = ds.Tables("SearchResults")

            Me.gridDir.CurrentPageIndex = 0

            gridDir.DataSource = dataView

            gridDir.DataBind()

        End If

    End Sub 'FillDataGrid

    Private Function CreateDataSet() As DataSet
        Dim ds As DataSet
        ds = New DataSet("Messages")

        ds.Tables.Add(CreateMyTable())
        Return ds

    End Function


    Private Function CreateMyTable() As DataTable
        Dim dt As New DataTable("SearchResults")

        dt.Columns.Add(New DataColumn("Name", GetType(String)))
        dt.Columns.Add(New DataColumn("Path", GetType(String)))
        dt.Columns.Add(New DataColumn("Image", GetType(String)))
        dt.Columns.Add(New DataColumn("Link", GetType(String)))

        Return dt

    End Function 'CreateMyTable

    Public Function AddMyRow(ByVal RootDirec As String) As DataSet
        '-----*** Function for add row in DataSet ResultSet with datas of Files or Folders ***-----
        Dim objDir As New DirectoryInfo(RootDirec)
        Dim r1, r2 As DataRow
        Dim iDr, iFi As Integer

        Dim dirs As DirectoryInfo
        Dim archivo As FileInfo
        ' Verifies if Directory is a Subdirectory of the default
        If objDir.FullName <> Session("Raiz") AndAlso Not objDir.Parent Is Nothing Then
            link = objDir.Parent.FullName
        Else
            ' Is the default Root
            link = objDir.FullName
        End If

        Dim ds As DataSet = CreateDataSet()

        '-----*** Contains the directories present into main Root ***-----
        iDr = 0
        For Each dirs In objDir.GetDirectories
            r1 = ds.Tables("SearchResults").NewRow
            '*** Populate DataSet with Dirs
            r1("Name") = dirs.Name
            r1("Path") = dirs.FullName
            r1("Image") = "images/folder.gif"
            r1("link") = "manage.aspx?rootPath=" & Server.UrlEncode(dirs.FullName) & "&device=" & Device & "&Manufact=" & Manufact
            ds.Tables("SearchResults").Rows.Add(r1)
            iDr += 1
        Next

        '-----*** Contains the files present into the main Root ***-----
        iFi = 0
        For Each archivo In objDir.GetFiles("*.*")
            r2 = ds.Tables("SearchResults").NewRow
            '*** Populate DataSet with Files
            r2("Name") = archivo.Name
            r2("Path") = archivo.FullName
            r2("Image") = "images/file.gif"
            r2("Link") = "#"
            ds.Tables("SearchResults").Rows.Add(r2)
            iFi += 1
        Next
        Return ds
    End Function
End Class
