Imports System.Web
Imports System.Net
Imports System.IO
Imports System.Text

''' <summary>
''' Reads classic ASP session values. It requests an ASP page on the same host and sends the
''' caller's ASP session cookie, because ASP.NET session state and ASP session state are
''' separate.
''' </summary>
Public Class clsConversorSessao

    Private mo_Contexto As HttpContext
    Private m_PathPagVariavelSessao As String
    Private oURL As Uri

    Public Sub New(ByRef pagContexto As HttpContext)
        Dim subdiretorio As String = ""
        Me.mo_Contexto = pagContexto

        Me.m_PathPagVariavelSessao = "VariavelSessao.asp"

        Me.oURL = mo_Contexto.Request.Url
        ' On localhost the site is reached under /AssetView/, and on any other host at the
        ' root. Only Host is used, so a non-default port in the request is not carried over.
        If oURL.Host = "localhost" Then
            subdiretorio = "/AssetView/"
        End If
        Me.m_PathPagVariavelSessao = oURL.Scheme + "://" + oURL.Host + "/" + subdiretorio + m_PathPagVariavelSessao
    End Sub


    Public Function ObterVariavelSessao(ByVal NomeVariavelSessao As String) As String
        ' ---------------------------------------------------
        ' Método: ObterVariavelSessao
        '
        ' Objetivo:
        ' ObterVariavelSessao(string NomeVariavelSessao)
        '
        ' Parâmetro de entrada
        '     - NomeVariavelSessao: Nome da Variável de Sessão do ASP
        '
        ' Função de retorno:
        ' Retorna o valor da variável de sessão informado no parâmetro
        ' ---------------------------------------------------
        Dim aspCookieNome As String = ""
        Dim aspCookieValor As String = ""

        ' Without an ASP session cookie no request is made. An empty result can therefore mean
        ' no session as well as an empty value.
        If Not Me.ObterSessaoID(aspCookieNome, aspCookieValor) Then Return ""


        ' The variable name is appended as it stands, so it must already be safe inside a
        ' query string.
        Dim Url As String = Me.m_PathPagVariavelSessao + "?VarSessao=" + NomeVariavelSessao

        Dim oRequest As HttpWebRequest = DirectCast(WebRequest.Create(Url), HttpWebRequest)
        oRequest.Credentials = CredentialCache.DefaultCredentials


        ' Forwarding the browser's ASP cookie makes the ASP page read that user's session
        ' rather than start a new one.
        oRequest.Headers.Add("Cookie: " + aspCookieNome + "=" + aspCookieValor)

        ' GetResponse throws WebException on an error status or an unreachable page, and this
        ' method does not catch it.
        Dim response As HttpWebResponse = DirectCast(oRequest.GetResponse(), HttpWebResponse)

        Dim oStream As Stream = response.GetResponseStream()
        Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")

        Dim reader As New StreamReader(oStream, encode)
        Dim readContent As String = reader.ReadToEnd()

        response.Close()
        reader.Close()
        Return readContent
    End Function


    Private Function ObterSessaoID(ByRef ASPCookieNome As String, ByRef ASPCookieValor As String) As Boolean
        ' ------------------------------------------------------------------------
        ' Método: ObterSessaoID
        '
        ' Objetivo: 
        ' Verifica se o Cookie SessionID do ASP existe e preenche as variáveis
        '
        ' Parâmetros de entrada:
        '   - ASPCookieNome ByRef String - Variável que será preenchida com o Cookie Nome do SessionId ASP
        '   - ASPCookieValor ByRef String - Variável que será preenchida com o Cookie Valor do SessionId ASP
        '
        ' Função de retorno:
        ' Retorna um boolean com informando se foi encontrado ou não o SessionID.
        ' ------------------------------------------------------------------------
        Dim chaves() As String
        Dim i As Integer

        ASPCookieNome = ""
        ASPCookieValor = ""

        ' Only the first cookie whose name starts with ASPSESSION is used. The comparison is
        ' case-sensitive.
        chaves = mo_Contexto.Request.Cookies.AllKeys
        For i = 0 To chaves.Length - 1
            Dim obj As HttpCookie
            obj = mo_Contexto.Request.Cookies(chaves(i))
            If obj.Name.StartsWith("ASPSESSION") Then
                ASPCookieNome = obj.Name
                ASPCookieValor = obj.Value
                Return True
            End If
        Next

        Return False
    End Function

End Class
