' Stand-in for AVTerminal, the trace terminal that AssetView reports its steps to. Each line goes,
' with its time, source and colour, to the .NET trace (System.Diagnostics.Trace).
Namespace AVTerminal

    Public Enum enumColors
        Debug
        Red
        White
        Blue
        enumTRACE
        enumERROR
        enumWARNING
    End Enum

    Public Class IPageCommunicationClass
        Public Sub AddLineToReport(ByVal text As String, Optional ByVal color As enumColors = enumColors.Debug, Optional ByVal size As Integer = 8, Optional ByVal source As String = "")
            System.Diagnostics.Trace.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & source & vbTab & color.ToString() & vbTab & text)
        End Sub
    End Class

End Namespace
