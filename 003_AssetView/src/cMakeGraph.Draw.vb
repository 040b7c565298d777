Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization

Partial Public Class cMakeGraph

    ' The plot area inside the 500 x 340 image, the series colours in order and the titles by test
    ' type (1 to 7, as StartGraph numbers them).
    Private Shared ReadOnly rPlot As New Rectangle(40, 30, 440, 270)
    Private Shared ReadOnly aColors() As Color = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange}
    Private Shared ReadOnly aTitles() As String = {"", "Characterization", "Step Response", "Valve Signature", "Hysteresis", "Travel Deviation", "Trend", "As Found / As Left"}

    ''' <summary>
    ''' Draws one line per series (";"-separated readings, "." as decimal point) over a grid from 0
    ''' to iMaxValue with a line every iStep, and saves it as zalmerenGraf/&lt;strSessionID&gt;.gif.
    ''' Points lie one grid step apart while they fit, so a curve grows from the left as readings
    ''' come; a field that is not a number is skipped. With bOverlay the series are drawn, from the
    ''' second colour on, over the image already saved. Returns True or throws.
    ''' </summary>
    Public Function makeGraf(ByVal aSeries() As String, ByVal iTypeGraph As Integer, ByVal strSessionID As String, Optional ByVal iMaxValue As Integer = 100, Optional ByVal iStep As Integer = 10, Optional ByVal bOverlay As Boolean = False) As Boolean
        Dim iPoints As Integer = 0
        For Each strSerie As String In aSeries
            iPoints = Math.Max(iPoints, Split("" & strSerie, ";").Length)
        Next
        Dim fX As Single = rPlot.Width / Math.Max(iPoints - 1, iMaxValue \ iStep)

        Using bmp As Bitmap = fStartImage(strSessionID, iTypeGraph, iMaxValue, iStep, bOverlay), g As Graphics = Graphics.FromImage(bmp)
            g.SetClip(rPlot)
            For i As Integer = 0 To UBound(aSeries)
                Dim aValues() As String = Split("" & aSeries(i), ";")
                Dim pLast As PointF, bLast As Boolean = False, dValue As Double
                Using oPen As New Pen(aColors((i + If(bOverlay, 1, 0)) Mod aColors.Length), 2)
                    For j As Integer = 0 To UBound(aValues)
                        If Double.TryParse(aValues(j), NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then
                            Dim p As New PointF(rPlot.Left + j * fX, fY(dValue, iMaxValue))
                            g.DrawEllipse(oPen, p.X - 2, p.Y - 2, 4, 4)
                            If bLast Then g.DrawLine(oPen, pLast, p)
                            pLast = p : bLast = True
                        End If
                    Next
                End Using
            Next
            bmp.Save(fGraphFile(strSessionID), ImageFormat.Gif)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Draws one bar per reading of the first series over the same grid, in as many slots as
    ''' strTime has ";"-separated labels (or readings, if more), each slot labelled below with its
    ''' time, and saves it as makeGraf does. Returns True or throws.
    ''' </summary>
    Public Function makeGrafBAR(ByVal aSeries() As String, ByVal iTypeGraph As Integer, ByVal strSessionID As String, ByVal iMaxValue As Integer, ByVal iStep As Integer, ByVal strTime As String) As Boolean
        Dim aValues() As String = Split("" & aSeries(0), ";"), aLabels() As String = Split("" & strTime, ";")
        Dim fW As Single = rPlot.Width / Math.Max(aValues.Length, aLabels.Length), dValue As Double

        Using bmp As Bitmap = fStartImage(strSessionID, iTypeGraph, iMaxValue, iStep, False), g As Graphics = Graphics.FromImage(bmp), oFont As New Font(FontFamily.GenericSansSerif, 8)
            For j As Integer = 0 To UBound(aLabels)
                g.DrawString(aLabels(j), oFont, Brushes.Black, rPlot.Left + j * fW + fW / 4, rPlot.Bottom + 4)
            Next
            g.SetClip(rPlot)
            For j As Integer = 0 To UBound(aValues)
                If Double.TryParse(aValues(j), NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then
                    Dim y As Single = fY(dValue, iMaxValue), y0 As Single = fY(0, iMaxValue)
                    g.FillRectangle(Brushes.Blue, rPlot.Left + j * fW + fW / 4, Math.Min(y, y0 - 1), fW / 2, Math.Max(Math.Abs(y0 - y), 1))
                End If
            Next
            bmp.Save(fGraphFile(strSessionID), ImageFormat.Gif)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' A new image with the title and the grid, or with bOverlay (and an image saved already) a
    ''' copy of that image.
    ''' </summary>
    Private Function fStartImage(ByVal strSessionID As String, ByVal iTypeGraph As Integer, ByVal iMaxValue As Integer, ByVal iStep As Integer, ByVal bOverlay As Boolean) As Bitmap
        Dim bmp As New Bitmap(500, 340)
        Using g As Graphics = Graphics.FromImage(bmp), oFont As New Font(FontFamily.GenericSansSerif, 8), oBold As New Font(oFont, FontStyle.Bold)
            If bOverlay AndAlso IO.File.Exists(fGraphFile(strSessionID)) Then
                ' Read through memory so the file stays free for the save that follows.
                Using oOld As Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(fGraphFile(strSessionID))))
                    g.DrawImage(oOld, 0, 0, bmp.Width, bmp.Height)
                End Using
                Return bmp
            End If
            g.Clear(Color.White)
            g.DrawString(aTitles(iTypeGraph), oBold, Brushes.Black, rPlot.Left, 8)
            For iValue As Integer = 0 To iMaxValue Step iStep
                Dim x As Single = rPlot.Left + rPlot.Width * iValue / iMaxValue
                g.DrawLine(Pens.LightGray, rPlot.Left, fY(iValue, iMaxValue), rPlot.Right, fY(iValue, iMaxValue))
                g.DrawLine(Pens.LightGray, x, rPlot.Top, x, rPlot.Bottom)
                g.DrawString(CStr(iValue), oFont, Brushes.Black, 5, fY(iValue, iMaxValue) - 7)
            Next
            g.DrawRectangle(Pens.Black, rPlot)
        End Using
        Return bmp
    End Function

    Private Function fY(ByVal dValue As Double, ByVal iMaxValue As Integer) As Single
        Return CSng(rPlot.Bottom - dValue / iMaxValue * rPlot.Height)
    End Function

    Private Function fGraphFile(ByVal strSessionID As String) As String
        Return String.Concat(AppDomain.CurrentDomain.BaseDirectory, "zalmerenGraf/", strSessionID, ".gif")
    End Function
End Class
