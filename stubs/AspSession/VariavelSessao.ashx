<%@ WebHandler Language="VB" Class="VariavelSessao" %>
' Stand-in for the classic ASP page VariavelSessao.asp of the site that AssetView runs beside
' (Classic ASP cannot run here). GET ?VarSessao=NAME answers the value that the caller's ASP
' session (its ASPSESSION... cookie) holds, empty when it has none. The sessions come from
' sessoes.txt beside this file.
Imports System.Web

Public Class VariavelSessao
    Implements IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim sessao As String = Nothing
        For Each nome As String In context.Request.Cookies.AllKeys
            If nome.StartsWith("ASPSESSION") Then sessao = context.Request.Cookies(nome).Value : Exit For
        Next
        If sessao = "" Then Exit Sub
        For Each linha As String In System.IO.File.ReadAllLines(context.Server.MapPath("sessoes.txt"))
            Dim partes() As String = linha.Split(New Char() {" "c}, 2)
            If partes(0) = sessao Then
                context.Response.Write(HttpUtility.ParseQueryString(If(partes.Length > 1, partes(1), ""))(context.Request.QueryString("VarSessao")))
                Exit Sub
            End If
        Next
    End Sub

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
End Class
