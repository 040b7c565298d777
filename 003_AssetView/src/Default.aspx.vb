' Page code lets a user pick a graph type, fills two drop-down lists with the stored graphs of
' that type, and then draws the two chosen graphs next to each other. Changing dropTypes reloads
' both lists from one query result. The compare button then looks up each selected entry by its
' display text and builds an array of up to four stored values from it. It hands that array to the
' session's objGraph, which draws it into a GIF named after the session ID.
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class _Default
    Inherits System.Web.UI.Page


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
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Both lists are rebuilt from the same DataTable, so they always offer the same set of graphs
    ''' for the chosen type.
    ''' </summary>
    Private Sub dropTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropTypes.SelectedIndexChanged

        Dim Comm As New cCommonDatabase
        Dim dtGraficos As System.Data.DataTable

        Try
            ' Clearing first keeps entries from a previously selected type from remaining when the
            ' query fails or returns no table.
            dropGraph1.Items.Clear()
            dropGraph2.Items.Clear()

            'Procura a relacao de graficos no banco de dados.
            dtGraficos = Comm.fGetInformationOfGraphs(CInt(dropTypes.SelectedValue))

            ' A Nothing result fails this check, which leaves both lists empty, and the compare
            ' button then exits early.
            If TypeOf dtGraficos Is System.Data.DataTable Then
                dropGraph1.DataSource = dtGraficos
                dropGraph1.DataTextField = "eventmoment"
                dropGraph1.DataValueField = "idGrafico"

                dropGraph2.DataSource = dtGraficos
                dropGraph2.DataTextField = "eventmoment"
                dropGraph2.DataValueField = "idGrafico"

                ' Binding the whole page is what actually loads the two lists from the DataSource
                ' settings made above.
                Page.DataBind()
            End If
        Catch ex As Exception

        Finally

            Comm = Nothing
            dtGraficos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Disabling the button while the two graphs are generated keeps a second click in the same
    ''' postback from starting another render.
    ''' </summary>
    Private Sub btnCompareGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompareGraph.Click
        Dim objDB As New cCommonDatabase
        Dim MyArXValues As String()

        btnCompareGraph.Enabled = False

        ' When either list is empty there is no selection to look up, so the button is re-enabled
        ' and nothing is drawn.
        If dropGraph1.Items.Count = 0 Or dropGraph2.Items.Count = 0 Then
            btnCompareGraph.Enabled = True
            Exit Sub
        End If

        'Pega informacoes do grafico 2
        Dim vCompare As Object = objDB.fGetGraphIntoDB(dropGraph1.SelectedItem.Text)
        ' Positions 2 to 5 of the record hold the values to plot, and the highest filled position
        ' decides how many are kept. For example, if position 5 is a single space, position 4 is
        ' empty and position 3 is filled, the array gets positions 2 and 3.
        If vCompare(5) <> " " Then  'Possui signature

            ReDim MyArXValues(3)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)
            MyArXValues(2) = vCompare(4)
            MyArXValues(3) = vCompare(5)

        ElseIf vCompare(4) <> "" Then
            ReDim MyArXValues(2)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)
            MyArXValues(2) = vCompare(4)

        ElseIf vCompare(3) <> "" Then
            ReDim MyArXValues(1)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)
        ElseIf vCompare(2) <> "" Then
            ReDim MyArXValues(0)
            MyArXValues(0) = vCompare(2)

        End If
        vCompare(1) = Replace(vCompare(1), ":", "_")
        vCompare(1) = Replace(vCompare(1), "/", "_")

        ' The third argument is the base name of the output file. The image URL on the next line
        ' appends ".gif" to that same name.
        Session("objGraph").makeGraf(MyArXValues, CInt(dropTypes.SelectedValue), Session.SessionID)
        imgGraph2.ImageUrl = Session.SessionID & ".gif"
        imgGraph2.Visible = True
        imgGraph2.DataBind()

        'Carrega grafico 1.
        vCompare = Nothing
        ' The second selection repeats the same value selection and is drawn under the session ID
        ' plus "1", so it does not overwrite the first image.
        vCompare = objDB.fGetGraphIntoDB(dropGraph2.SelectedItem.Text)
        If vCompare(5) <> " " Then  'Possui signature
            ReDim MyArXValues(3)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)
            MyArXValues(2) = vCompare(4)
            MyArXValues(3) = vCompare(5)


        ElseIf vCompare(4) <> "" Then
            ReDim MyArXValues(2)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)
            MyArXValues(2) = vCompare(4)

        ElseIf vCompare(3) <> "" Then
            ReDim MyArXValues(1)
            MyArXValues(0) = vCompare(2)
            MyArXValues(1) = vCompare(3)

        ElseIf vCompare(2) <> "" Then
            ReDim MyArXValues(0)
            MyArXValues(0) = vCompare(2)

        End If
        vCompare(1) = Replace(vCompare(1), ":", "_")
        vCompare(1) = Replace(vCompare(1), "/", "_")


        Session("objGraph").makeGraf(MyArXValues, CInt(dropTypes.SelectedValue), Session.SessionID & "1")

        imgGraph1.ImageUrl = Session.SessionID & "1.gif"
        imgGraph1.Visible = True
        imgGraph1.DataBind()


        ' The button is only re-enabled here, once both images have been requested.
        btnCompareGraph.Enabled = True

        objDB = Nothing


    End Sub

End Class
