Imports System.IO
Imports System.Web
Imports AssetView

' Needs the ASP session stand-in (stubs/AspSession) served at http://localhost/AssetView/ on port 80.
Public Class SessaoTests
    Private Shared Function Conversor(ParamArray cookies() As HttpCookie) As clsConversorSessao
        ' A bare HttpContext is built for the search-results page, carrying only the given
        ' cookies, for clsConversorSessao to read.
        Dim req As New HttpRequest("", "http://localhost/AssetView/m_maintenance_schedulesearchresult.aspx", "")
        For Each c In cookies : req.Cookies.Add(c) : Next
        Return New clsConversorSessao(New HttpContext(req, New HttpResponse(New StringWriter)))
    End Function

    <Fact> Public Sub ReadsTheAspSessionOfTheCookie()
        ' The session is found through the cookie whose name starts with ASPSESSIONID, and other
        ' cookies are ignored. The two values come from the session served at that address.
        EmOutroDominio(Sub()
                           Dim s = Conversor(New HttpCookie("Outro", "1"), New HttpCookie("ASPSESSIONIDQSTBRDCA", "PKDLMHAFBGLCNJEIOPAMCDKE"))
                           Assert.Equal("Maria Silva", s.ObterVariavelSessao("UserName"))
                           Assert.Equal("Manutenção", s.ObterVariavelSessao("UserGroup"))
                       End Sub)
    End Sub

    <Fact> Public Sub NoAspCookieGivesEmpty()
        ' Without an ASPSESSIONID cookie, any variable reads as "".
        EmOutroDominio(Sub() Assert.Equal("", Conversor(New HttpCookie("ASP.NET_SessionId", "x")).ObterVariavelSessao("UserName")))
    End Sub
End Class
