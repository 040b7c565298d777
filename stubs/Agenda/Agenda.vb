' Stand-in for the Agenda schedule control (Agenda.rw.ScheduleCalendar): a table of Weeks x 7 days from
' StartDate against time slots of TimeScaleInterval minutes (StartOfTimeScale to EndOfTimeScale, or the whole
' day when FullTimeScale); DataBind puts each data row's ItemTemplate in the cell of its day (DateField) and
' start slot (StartTimeField). Horizontal layout runs the days across, Vertical runs them down.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Agenda.rw

    Public Enum LayoutEnum
        Horizontal
        Vertical
    End Enum

    ''' <summary>Container of one ItemTemplate instance; DataItem is the data row.</summary>
    Public Class ScheduleItem
        Inherits Control
        Implements INamingContainer
        Public Property DataItem As System.Data.DataRow
    End Class

    Public Class ScheduleCalendar
        Inherits WebControl

        Public Property Weeks As Integer = 1
        Public Property StartDate As Date = Date.Today
        Public Property TimeScaleInterval As Integer = 60
        Public Property StartOfTimeScale As TimeSpan = New TimeSpan(8, 0, 0)
        Public Property EndOfTimeScale As TimeSpan = New TimeSpan(18, 0, 0)
        Public Property FullTimeScale As Boolean
        Public Property Layout As LayoutEnum
        Public Property DataSource As Object
        Public Property DateField As String
        Public Property StartTimeField As String
        Public Property EndTimeField As String
        <TemplateContainer(GetType(ScheduleItem))> Public Property ItemTemplate As ITemplate

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Public Overrides Sub DataBind()
            Dim inicio As TimeSpan = If(FullTimeScale, TimeSpan.Zero, StartOfTimeScale)
            Dim fim As TimeSpan = If(FullTimeScale, TimeSpan.FromDays(1), EndOfTimeScale)
            Dim dias As Integer = Weeks * 7
            Dim faixas As Integer = CInt(Math.Ceiling((fim - inicio).TotalMinutes / TimeScaleInterval))
            Dim horizontal As Boolean = (Layout = LayoutEnum.Horizontal)
            Dim celulas(dias - 1, faixas - 1) As TableCell
            Dim tabela As New Table With {.GridLines = GridLines.Both}

            ' The header row holds the days (Horizontal) or the slots (Vertical); each other row starts with the other.
            For linha As Integer = -1 To If(horizontal, faixas, dias) - 1
                Dim tr As New TableRow
                For coluna As Integer = -1 To If(horizontal, dias, faixas) - 1
                    Dim dia As Integer = If(horizontal, coluna, linha)
                    Dim faixa As Integer = If(horizontal, linha, coluna)
                    If dia >= 0 And faixa >= 0 Then
                        celulas(dia, faixa) = New TableCell
                        tr.Cells.Add(celulas(dia, faixa))
                    ElseIf dia >= 0 Then
                        tr.Cells.Add(New TableHeaderCell With {.Text = StartDate.AddDays(dia).ToString("ddd dd/MM")})
                    ElseIf faixa >= 0 Then
                        tr.Cells.Add(New TableHeaderCell With {.Text = Date.MinValue.Add(inicio).AddMinutes(faixa * TimeScaleInterval).ToString("HH:mm")})
                    Else
                        tr.Cells.Add(New TableHeaderCell)
                    End If
                Next
                tabela.Rows.Add(tr)
            Next

            Dim dados As System.Data.DataTable = If(TypeOf DataSource Is System.Data.DataSet, DataSource.Tables(0), DataSource)
            If dados IsNot Nothing And ItemTemplate IsNot Nothing Then
                For Each row As System.Data.DataRow In dados.Rows
                    Dim dia As Integer = CDate(row(DateField)).Date.Subtract(StartDate.Date).Days
                    Dim faixa As Double = Math.Floor((CDate(row(StartTimeField)).TimeOfDay - inicio).TotalMinutes / TimeScaleInterval)
                    If dia >= 0 And dia < dias And faixa >= 0 And faixa < faixas Then
                        Dim item As New ScheduleItem With {.DataItem = row}
                        ItemTemplate.InstantiateIn(item)
                        celulas(dia, CInt(faixa)).Controls.Add(item)
                        item.DataBind()
                    End If
                Next
            End If

            Controls.Clear()
            Controls.Add(tabela)
        End Sub
    End Class

End Namespace
