' Extends the standard calendar control so that each day cell is styled and filled from the rows
' of a DataTable whose date column matches that day. For each day, OnDayRender filters the table
' and chooses either the with-event or the without-event style and template. ConfigurarCelula
' creates one clsCalendarioDadosItem container per template instance and passes it the matched
' row, or Nothing, for data binding. DataSource and DiaColunaNome persist in ViewState, but the
' templates and styles are plain fields, so they must be assigned again on every request. Render
' validates the source before the base rendering, which is what calls OnDayRender for each day.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Container handed to the day templates. Binding expressions inside a template reach the current
''' row through its DadoItem property.
''' </summary>
Public Class clsCalendarioDadosItem
    Inherits System.Web.UI.Control
    Implements System.Web.UI.INamingContainer

    Private m_rowDado As System.Data.DataRow


    Public Sub New()
        ViewState("DadoItem") = Nothing
    End Sub


    Public Sub New(ByRef row As System.Data.DataRow)
        ViewState("DadoItem") = row
    End Sub


    Public Property DadoItem() As System.Data.DataRow
        Get
            ' Returns Nothing when no row was stored, which is the case for every day rendered
            ' with the without-event template.
            If IsNothing(ViewState("DadoItem")) Then
                Return Nothing
            Else
                Return CType(ViewState("DadoItem"), System.Data.DataRow)
            End If
        End Get
        Set(ByVal Value As System.Data.DataRow)
            ViewState("DadoItem") = Value
        End Set
    End Property


End Class

<System.Web.UI.ToolboxData("<{0}:wcCalendario runat=server></{0}:wcCalendario>")> _
Public Class wcCalendario
    Inherits System.Web.UI.WebControls.Calendar
    Implements System.Web.UI.INamingContainer

    Private m_DiaComEventoTemplate As ITemplate
    Private m_DiaComEventoEstilo As TableItemStyle

    Private m_DiaSemEventoTemplate As ITemplate
    Private m_DiaSemEventoEstilo As TableItemStyle


    ''' <summary>
    ''' These are defaults only; attributes set in the page markup are applied after the constructor
    ''' and can override them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.SelectionMode = CalendarSelectionMode.Day
        MyBase.ShowGridLines = True
    End Sub


    Public Shadows Property DataSource() As System.Data.DataTable
        Get
            If IsNothing(ViewState("DataSource")) Then
                Return Nothing
            Else
                Return CType(ViewState("DataSource"), System.Data.DataTable)
            End If
        End Get
        Set(ByVal Value As System.Data.DataTable)
            ' TypeOf on Nothing is False, so assigning Nothing throws. Once a table has been set,
            ' it cannot be cleared this way.
            If TypeOf (Value) Is System.Data.DataTable Then
                ViewState("DataSource") = Value
            Else
                Throw New Exception("O DataSource necessita ser um objeto do tipo DataTable.")
            End If
        End Set
    End Property


    ''' <summary>
    ''' While this is empty, no filtering happens and every day is rendered as a day without events.
    ''' </summary>
    Public Property DiaColunaNome() As String
        Get
            If IsNothing(ViewState("DiaColunaNome")) Then
                Return String.Empty
            Else
                Return CType(ViewState("DiaColunaNome"), String)
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("DiaColunaNome") = Value
        End Set
    End Property


    Public Property DiaComEventoEstilo() As System.Web.UI.WebControls.TableItemStyle
        Get
            Return m_DiaComEventoEstilo
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.TableItemStyle)
            m_DiaComEventoEstilo = Value
        End Set
    End Property


    ''' <summary>
    ''' Tells the page parser the container type, so Container.DadoItem is typed as a DataRow inside
    ''' this template's binding expressions.
    ''' </summary>
    <System.Web.UI.TemplateContainer(GetType(clsCalendarioDadosItem))> _
    Public Property DiaComEventoTemplate() As System.Web.UI.ITemplate
        Get
            Return m_DiaComEventoTemplate
        End Get
        Set(ByVal Value As System.Web.UI.ITemplate)
            m_DiaComEventoTemplate = Value
        End Set
    End Property

    <System.Web.UI.TemplateContainer(GetType(clsCalendarioDadosItem))> _
    Public Property DiaSemEventoTemplate() As System.Web.UI.ITemplate
        Get
            Return m_DiaSemEventoTemplate
        End Get
        Set(ByVal Value As System.Web.UI.ITemplate)
            m_DiaSemEventoTemplate = Value
        End Set
    End Property

    Public Property DiaSemEventoEstilo() As System.Web.UI.WebControls.TableItemStyle
        Get
            Return m_DiaSemEventoEstilo
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.TableItemStyle)
            m_DiaSemEventoEstilo = Value
        End Set
    End Property


    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        ' The check runs only when a column name is set. An unset DataSource reads as Nothing,
        ' fails the TypeOf test, and throws before any day is drawn.
        If DiaColunaNome <> String.Empty Then
            If Not TypeOf (DataSource) Is System.Data.DataTable Then
                Throw New Exception("Um erro foi encontrado no DataSource. Por favor verifique a propriedade DataSource!")
            End If
        End If
        MyBase.Render(writer)
    End Sub


    Protected Overrides Sub OnDayRender(ByVal cell As System.Web.UI.WebControls.TableCell, ByVal day As System.Web.UI.WebControls.CalendarDay)

        If TypeOf DataSource Is System.Data.DataTable And DiaColunaNome <> String.Empty Then
            ' A new view is built for every day cell, so a month grid of 42 visible days filters
            ' the table 42 times.
            Dim dataview As New DataView(DataSource)
            ' The range from midnight of this day up to, but not including, midnight of the next
            ' keeps rows whose column also holds a time of day. A row at 14:30 on this day
            ' matches, and one at 00:00 the next day does not. AddDays also rolls the upper bound
            ' into the next month or year. The dates are written in the invariant culture, as the
            ' filter reads them.
            dataview.RowFilter = String.Format("{0} >= #{1}# and {0} < #{2}#", DiaColunaNome, day.Date.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture), day.Date.AddDays(1).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            ' If three rows fall on this day, the style is applied once and the template is
            ' instantiated three times, stacked in the cell in view order.
            If dataview.Count > 0 Then
                If (Not IsNothing(DiaComEventoEstilo)) Then
                    cell.ApplyStyle(DiaComEventoEstilo)
                End If
                If (Not IsNothing(DiaComEventoTemplate)) Then
                    For indice As Integer = 0 To dataview.Count - 1
                        ConfigurarCelula(cell, dataview.Item(indice).Row, DiaComEventoTemplate)
                    Next
                End If
            Else
                If (Not IsNothing(DiaSemEventoEstilo)) Then
                    cell.ApplyStyle(DiaSemEventoEstilo)
                End If
                If (Not IsNothing(DiaSemEventoTemplate)) Then
                    ' The row is Nothing here, so bindings in the without-event template must not
                    ' read columns from DadoItem.
                    ConfigurarCelula(cell, Nothing, DiaSemEventoTemplate)
                End If
            End If

        Else
            ' Reached when no table is set or no column name is given, so every day receives the
            ' without-event style and template.
            If (Not IsNothing(DiaSemEventoEstilo)) Then
                cell.ApplyStyle(DiaSemEventoEstilo)
            End If
            If (Not IsNothing(DiaSemEventoTemplate)) Then
                ConfigurarCelula(cell, Nothing, DiaSemEventoTemplate)
            End If
        End If

        ' The base call raises DayRender after the template controls are added, so page handlers
        ' see the cell with its added content.
        MyBase.OnDayRender(cell, day)
    End Sub


    ''' <summary>
    ''' The row is assigned before InstantiateIn and DataBind so that binding expressions read it.
    ''' Binding happens before the container joins the cell's controls.
    ''' </summary>
    Private Sub ConfigurarCelula(ByVal Celula As System.Web.UI.WebControls.TableCell, ByVal rowLinha As System.Data.DataRow, ByVal objTemplate As System.Web.UI.ITemplate)
        Dim objContainerItem As New clsCalendarioDadosItem
        objContainerItem.DadoItem = rowLinha
        objTemplate.InstantiateIn(objContainerItem)
        objContainerItem.DataBind()
        Celula.Controls.Add(objContainerItem)
    End Sub
End Class
