' Stand-in for the MsgBoxWeb web control: ShowMessage(text) makes the page that holds the control
' show the text in a browser alert when it renders.
Namespace MsgBoxWeb

    Public Class MsgBoxWeb
        Inherits System.Web.UI.Control

        Private m_Mensagem As String

        Public Sub ShowMessage(ByVal text As String)
            m_Mensagem = text
        End Sub

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            If m_Mensagem <> "" Then
                writer.Write("<script type=""text/javascript"">alert('" & System.Web.HttpUtility.JavaScriptStringEncode(m_Mensagem) & "');</script>")
            End If
        End Sub
    End Class

End Namespace
