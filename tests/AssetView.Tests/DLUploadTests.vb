Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' Needs the site served: stubs/IIS/serve.sh start 8081 /DLUpload/:001_DLUpload/src (or its URL in DLUPLOAD_URL).
Public Class DLUploadTests
    Implements IDisposable
    ''' <summary>
    ''' When set, the environment variable replaces the default address; it must end with "/"
    ''' because page names are appended to it directly.
    ''' </summary>
    Private ReadOnly Base As String = If(Environment.GetEnvironmentVariable("DLUPLOAD_URL"), "http://127.0.0.1:8081/DLUpload/")
    Private ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random folder under the
    ''' temp path, and Dispose deletes it with everything inside.
    ''' </summary>
    Private ReadOnly Root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Root goes into the query unencoded. The manage link uses rootPathRoot and manufact, while
    ''' the menu link uses rootPathroot and manuf; AddView's asserts compare these exact strings.
    ''' </summary>
    Private ReadOnly Manage As String = "manage.aspx?rootPathRoot=" & Root & "&device=d1&manufact=m1"
    Private ReadOnly Menu As String = "menuraiz.aspx?rootPathroot=" & Root & "&device=d1&manuf=m1"

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    Private Function Send(page As String, Optional body As Byte() = Nothing, Optional type As String = Nothing) As String
        Dim req = CType(WebRequest.Create(Base & page), HttpWebRequest)
        ' One CookieContainer per instance lets every request of a test share any cookies the site
        ' sets, including the page load and the postback that follows it.
        req.CookieContainer = Cookies
        If body IsNot Nothing Then
            req.Method = "POST" : req.ContentType = type
            Using s = req.GetRequestStream() : s.Write(body, 0, body.Length) : End Using
        End If
        ' GetResponse throws WebException on an error status, so a server error fails the test at
        ' this point.
        Using r = req.GetResponse(), rd As New StreamReader(r.GetResponseStream())
            Return rd.ReadToEnd()
        End Using
    End Function

    ' Opens page and posts its form back as a browser does (multipart): the hidden state, the "name=value" fields and,
    ' where the form has the file input, the file a "filUpload=name" field names (content "data"), else an empty one.
    Private Function PostBack(page As String, ParamArray fields() As String) As String
        ' b is a fresh random multipart boundary, so it does not occur inside any field value.
        Dim html = Send(page), b = "dl" & Guid.NewGuid().ToString("N"), sb As New StringBuilder, file = ""
        Dim all As New List(Of String)(fields)
        ' The pattern takes inputs named with a leading "__", such as __VIEWSTATE, and needs name,
        ' id and value in that order on the tag.
        For Each m As Match In Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            all.Add(m.Groups(1).Value & "=" & m.Groups(2).Value)
        Next
        For Each f In all
            ' A limit of 2 keeps any later "=" inside the value, so "txtNameDir=a=b" posts "a=b".
            Dim kv = f.Split({"="c}, 2)
            ' The filUpload entry is held back here and written once, as the file part, below.
            If kv(0) = "filUpload" Then file = kv(1) Else sb.Append($"--{b}{vbCrLf}Content-Disposition: form-data; name=""{kv(0)}""{vbCrLf}{vbCrLf}{kv(1)}{vbCrLf}")
        Next
        ' A named file gets the body "data". With no name, an empty filename and body are sent, as
        ' a browser does for an untouched file input.
        If html.Contains("name=""filUpload""") Then sb.Append($"--{b}{vbCrLf}Content-Disposition: form-data; name=""filUpload""; filename=""{file}""{vbCrLf}Content-Type: application/octet-stream{vbCrLf}{vbCrLf}{If(file = "", "", "data")}{vbCrLf}")
        Return Send(page, Encoding.UTF8.GetBytes(sb.Append($"--{b}--{vbCrLf}").ToString()), "multipart/form-data; boundary=" & b)
    End Function

    Private Shared Function Span(html As String, id As String) As String
        ' Captures the text up to the first "<" after the element with that id; with no such
        ' element the result is "".
        Return Regex.Match(html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value
    End Function

    ' The name of the checkbox in the grid row of the item at path p.
    Private Function Check(p As String) As String
        ' Reloads the manage page and takes the first input after the cell holding path p,
        ' returning "name=on" as a checked box posts. If p is not listed, the result is just
        ' "=on".
        Return Regex.Match(Send(Manage), ">" & Regex.Escape(p) & "</span></td><td><input[^>]*name=""([^""]+)""").Groups(1).Value & "=on"
    End Function

    <Fact> Public Sub AddViewOpensMenuAndMainFramesForTheRoot()
        Dim html = Send("addview.aspx?rootPathRoot=" & Root & "&device=d1&manufact=m1")
        Assert.Contains("src=""" & Menu & """", html)
        Assert.Contains("name=""mainDLFrame"" src=""" & Manage & """", html)
    End Sub

    <Fact> Public Sub ListsFoldersAndFilesAndFollowsFolderLinks()
        Directory.CreateDirectory(Root & "/sub")
        File.WriteAllText(Root & "/sub/in.txt", "x")
        File.WriteAllText(Root & "/a.txt", "x")
        Dim html = Send(Manage)
        ' lblPath holds the folder being listed, here the root itself.
        Assert.Equal(Root, Span(html, "lblPath"))
        Assert.Contains($"<img src='images/file.gif'> <a href='#'>a.txt</a>", html)
        ' The page encodes "/" as %2f; HttpUtility is not used here, as it would start ASP.NET's
        ' configuration in this process (see Setup.vb). Root has no other character to encode.
        Dim sublink = $"manage.aspx?rootPath={(Root & "/sub").Replace("/", "%2f")}&device=d1&Manufact=m1"
        Assert.Contains($"<img src='images/folder.gif'> <a href='{sublink}'>sub</a>", html)
        html = Send(sublink)
        Assert.Equal(Root & "/sub", Span(html, "lblPath"))
        Assert.Contains($">{Root}/sub/in.txt</span>", html)
        Assert.Contains($"<a href=""manage.aspx?rootPath={Root.Replace("/", "%2f")}&device=d1&Manufact=m1"">", html)
        ' A folder outside the root is not listed.
        Assert.DoesNotContain($">{Root}</span></td>", Send($"manage.aspx?rootPath={Path.GetDirectoryName(Root)}&device=d1&Manufact=m1"))
    End Sub

    <Fact> Public Sub UploadSavesTheFileIntoTheFolder()
        Dim html = PostBack(Manage, "filUpload=up.txt", "btnUpload=Upload")
        Assert.Equal("data", File.ReadAllText(Root & "/up.txt"))
        Assert.Contains($">{Root}/up.txt</span>", html)
        ' Opened on a folder outside the root, the page writes nothing there.
        Dim nome = Path.GetFileName(Root) & ".txt", fora = Path.GetDirectoryName(Root) & "/" & nome
        ' Posts from Root's parent folder a file named after Root plus ".txt"; line below checks
        ' that neither that folder nor the filesystem root received it.
        PostBack($"manage.aspx?rootPath={Path.GetDirectoryName(Root)}&device=d1&Manufact=m1", "filUpload=" & nome, "btnUpload=Upload")
        Assert.False(File.Exists(fora) Or File.Exists("/" & nome))
    End Sub

    <Fact> Public Sub UploadWithoutFileShowsError()
        Assert.Equal("Select a File!", Span(PostBack(Manage, "btnUpload=Upload"), "lblMensagem"))
        ' No entry at all may appear in Root, so not even an empty file was saved.
        Assert.Empty(Directory.GetFileSystemEntries(Root))
    End Sub

    <Fact> Public Sub CreatesFolder()
        Assert.Contains($">{Root}/nova</span>", PostBack(Manage, "txtNameDir=nova", "btnCreateDir=x"))
        Assert.True(Directory.Exists(Root & "/nova"))
        ' "../" plus Root's name plus "x" points at a sibling of Root; the page must show the
        ' creation error and leave no such folder.
        Assert.Equal("Error Occurred in File Creation", Span(PostBack(Manage, "txtNameDir=../" & Path.GetFileName(Root) & "x", "btnCreateDir=x"), "lblError"))
        Assert.False(Directory.Exists(Root & "x"))
    End Sub

    <Fact> Public Sub CreateFolderWithoutNameShowsError()
        Assert.Equal("Please, Insert the name of Directory!", Span(PostBack(Manage, "txtNameDir=", "btnCreateDir=x"), "lblError"))
    End Sub

    <Fact> Public Sub DeletesCheckedFileAndEmptyFolder()
        Directory.CreateDirectory(Root & "/vazia")
        File.WriteAllText(Root & "/a.txt", "x")
        File.WriteAllText(Root & "/b.txt", "x")
        Dim html = PostBack(Manage, Check(Root & "/vazia"), Check(Root & "/a.txt"), "btnDelete=Delete")
        ' Exactly one entry remains, so both the checked empty folder and a.txt were removed in
        ' one post.
        Assert.Equal({Root & "/b.txt"}, Directory.GetFileSystemEntries(Root))
        Assert.DoesNotContain("a.txt", html)
        Assert.Contains("b.txt", html)
    End Sub

    <Fact> Public Sub DeletingFolderNotEmptyShowsError()
        File.WriteAllText(Directory.CreateDirectory(Root & "/cheia").FullName & "/in.txt", "x")
        ' Only a non-empty error is required; its wording is not checked.
        Assert.NotEqual("", Span(PostBack(Manage, Check(Root & "/cheia"), "btnDelete=Delete"), "lblError"))
        Assert.True(File.Exists(Root & "/cheia/in.txt"))
    End Sub

    <Fact> Public Sub MenuCreatesFolderInTheRootAndReloadsMainFrame()
        ' The menu page is opened after addview, in the same cookie session, as the frameset would
        ' load it.
        Send("addview.aspx?rootPathRoot=" & Root & "&device=d1&manufact=m1")
        Dim html = PostBack(Menu, "txtNameDir=nova", "btnCreateDir=x")
        Assert.True(Directory.Exists(Root & "/nova"))
        Assert.Contains("parent.mainDLFrame.location.href='defaultview.asp?manuf=m1&device=d1'", html)
        ' An apostrophe in the manufacturer must appear as %27 in the reload URL, so it cannot
        ' close the quoted JavaScript string.
        Assert.Contains("defaultview.asp?manuf=O%27Neil&device=d1'", PostBack(Menu.Replace("m1", "O'Neil"), "txtNameDir=outra", "btnCreateDir=x"))
        Assert.Equal("Error Occurred in File Creation", Span(PostBack(Menu, "txtNameDir=../" & Path.GetFileName(Root) & "x", "btnCreateDir=x"), "lblError"))
        Assert.False(Directory.Exists(Root & "x"))
        ' An empty name on the menu page gets the same message as on the manage page.
        Assert.Equal("Please, Insert the name of Directory!", Span(PostBack(Menu, "txtNameDir=", "btnCreateDir=x"), "lblError"))
    End Sub
End Class
