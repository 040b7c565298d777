Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports AssetView

' cMakeGraph's valve tests on the OPC and SQL Server stand-ins; ComparesTwoStoredGraphs needs AssetView
' served at http://localhost/AssetView/.
Public Class GraphTests
    ' Made once per run: Dev has AO and TRD blocks, Dev & "H" is a HART device, Dev & "N" has no block.
    Private Shared ReadOnly Dev As String = "GT" & Now.Ticks, Base As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Rampa holds eleven values, 0 to 100 in steps of 10. Characterization and as-found/as-left
    ''' are expected to store exactly this in svalues, and it is also the rising half of hysteresis.
    ''' Url is the compare page that ComparesTwoStoredGraphs reads and posts back to.
    ''' </summary>
    Private Const Rampa As String = "0;10;20;30;40;50;60;70;80;90;100", Url As String = "http://localhost/AssetView/zalmerenGraf/Default.aspx"

    ''' <summary>
    ''' Runs once before the first test of the class. Each new key is one past the current maximum,
    ''' so reruns against the same database add rows instead of colliding. A table with a largest
    ''' codDevice of 41 gives Dev the key 42 and Dev &amp; "N" the key 43.
    ''' </summary>
    Shared Sub New()
        ' Under Mono xunit's BaseDirectory has no "/" at its end and the code adds "zalmerenGraf/" to it
        ' as it is: the placeholder goes where the code looks.
        Directory.CreateDirectory(Base & "zalmerenGraf/images")
        ' The copy is made only when the file is missing. Desenhou compares every drawn gt.gif
        ' with this file, so it must keep the bytes of the default picture.
        If Not File.Exists(Gif("images/default_graph")) Then File.Copy(Base & "/zalmerenGraf/images/default_graph.gif", Gif("images/default_graph"))
        Using cn As New SqlConnection(System.Configuration.ConfigurationManager.AppSettings("connStr"))
            cn.Open()
            ' Prefixing "" and applying Val turns the NULL that MAX returns on an empty table into
            ' 0, so the first key is 1.
            Dim d As Integer = Val("" & New SqlCommand("select max(codDevice) from Devices", cn).ExecuteScalar()) + 1
            Dim b As Integer = Val("" & New SqlCommand("select max(CodBlock) from Blocks", cn).ExecuteScalar()) + 1
            Const Bloco = "insert into Blocks (CodBlock, codDevice, Mnemonic, BlockTag, CodHIRTBlock) values (cast(@p0 as int), cast(@p1 as int), @p2, @p3, cast(@p4 as int))"
            Executa("insert into Devices (codDevice, DeviceID) values (cast(@p0 as int), @p1)", d, Dev)
            Executa("insert into Devices (codDevice, DeviceID) values (cast(@p0 as int), @p1)", d + 1, Dev & "N")
            ' A Nothing parameter reaches the database as DBNull, so the AO and TRD blocks have no
            ' CodHIRTBlock.
            Executa(Bloco, b, d, "AO", Dev & "-AO", Nothing)
            Executa(Bloco, b + 1, d, "TRD", Dev & "-TRD", Nothing)
            ' The HIRT and HVT blocks share codDevice d + 2. HVT's CodHIRTBlock points at the HIRT
            ' block b + 2, and the hart row ties DeviceID Dev & "H" to that same block. This is
            ' the chain that fGetTagsHart follows.
            Executa(Bloco, b + 2, d + 2, "HIRT", Dev & "-HIRT", Nothing)
            Executa(Bloco, b + 3, d + 2, "HVT", Dev & "-HVT", b + 2)
            Executa("insert into hart (CodBlock, DeviceID, DeviceTag) values (cast(@p0 as int), @p1, 'FY-H')", b + 2, Dev & "H")
        End Using
    End Sub

    ''' <summary>
    ''' Write fails unless read ran first. read puts the tag in slot 1 and leaves slot 0 empty, so
    ''' Write(1, ...) changes that one tag.
    ''' </summary>
    Private Shared Sub Ajusta(tag As String, valor As String)
        Dim o As New IOPCCommunication
        o.read(New String() {"", tag})
        o.Write(1, valor)
    End Sub

    ''' <summary>
    ''' No separator is added between Base and "zalmerenGraf/". For example, "gt" gives Base &amp;
    ''' "zalmerenGraf/gt.gif".
    ''' </summary>
    Private Shared Function Gif(sid As String) As String
        Return Base & "zalmerenGraf/" & sid & ".gif"
    End Function

    ''' <summary>
    ''' fGetInformationOfGraphs returns Nothing when no graph of the type exists, and that is
    ''' counted as 0 rows.
    ''' </summary>
    Private Shared Function Linhas(tipo As Integer) As Integer
        Dim t = New cCommonDatabase().fGetInformationOfGraphs(tipo)
        Return If(t Is Nothing, 0, t.Rows.Count)
    End Function

    ''' <summary>
    ''' The graph counts as drawn when gt.gif no longer matches the default picture byte for byte.
    ''' </summary>
    Private Shared Sub Desenhou()
        Assert.NotEqual(File.ReadAllBytes(Gif("images/default_graph")), File.ReadAllBytes(Gif("gt")))
    End Sub

    ' Runs one valve test, checks it drew and stored one graph of its type, and returns that graph.
    Private Shared Function Stored(tipo As Integer, teste As Func(Of cMakeGraph, Boolean), Optional hart As Boolean = False) As DataRow
        ' The count is taken first so the later check holds even when earlier runs left graphs of
        ' the same type.
        Dim antes = Linhas(tipo)
        Assert.True(teste(New cMakeGraph With {.isHart = hart}))
        Desenhou()
        Dim t = New cCommonDatabase().fGetInformationOfGraphs(tipo)
        Assert.Equal(antes + 1, t.Rows.Count)
        ' The row with the largest idGrafico is taken as the one just stored.
        Return t.Select("", "idGrafico desc")(0)
    End Function

    <Fact> Public Sub CharacterizationFollowsTheRamp()
        Assert.Equal(Rampa, Stored(1, Function(g) g.fCharacterization(Dev, 0, "gt"))("svalues"))
    End Sub

    ''' <summary>
    ''' The AO output is set to 40 first, so the first sample must read 40. The range of 11 to 13
    ''' samples leaves room for timing.
    ''' </summary>
    <Fact> Public Sub StepResponseSamplesForTwoMinutes()
        Ajusta(Dev & "-AO.OUT.VALUE", "40")
        Dim s = Stored(2, Function(g) g.fStepResponse(Dev, 10, "gt"))
        Assert.InRange(Split(s("svalues"), ";").Length, 11, 13)
        Assert.Equal(s("svalues"), s("svalues1"))
        Assert.Equal("40", Split(s("svalues"), ";")(0))
    End Sub

    <Fact> Public Sub ValveSignatureStoresTheThreeSensors()
        ' With the inlet pressure at 3, every one of the 22 values in svalues2 must be "3".
        Ajusta(Dev & "-TRD.SENSOR_PRESS_IN.VALUE", "3")
        Dim s = Stored(3, Function(g) g.fValveSignature(Dev, 0, "gt"))
        Assert.Equal(22, Split(s("svalues"), ";").Length)
        Assert.Equal(String.Join(";", Enumerable.Repeat("3", 22)), s("svalues2"))
    End Sub

    <Fact> Public Sub HysteresisGoesUpAndDown()
        ' The ramp goes up, then comes back from 100, so 100 appears twice and the series has 22
        ' values.
        Assert.Equal(Rampa & ";100;90;80;70;60;50;40;30;20;10;0", Stored(4, Function(g) g.fHysteresis(Dev, 0, "gt"))("svalues"))
    End Sub

    ''' <summary>
    ''' Travel deviation draws a picture but stores nothing, so the row count for type 5 must not
    ''' change.
    ''' </summary>
    <Fact> Public Sub TravelDeviationOnlyDraws()
        Dim antes = Linhas(5)
        Assert.True(New cMakeGraph().fTravelDeviation(Dev, 0, "gt"))
        Desenhou()
        Assert.Equal(antes, Linhas(5))
        ' On a HART device it reads that device's blocks: the bars stand 60 - 10 = 50 high.
        Ajusta(Dev & "-HIRT.A4_VAL.VALUE", "60") : Ajusta(Dev & "-HVT.FLOAT_ARRAY_2[1]", "10")
        ' The bar stands 50 high. On the 270 px scale its top lies at y = 300 - 135 = 165. The
        ' point (62, 250) is inside the bar and (62, 120) is above it.
        Assert.True(New cMakeGraph With {.isHart = True}.fTravelDeviation(Dev & "H", 0, "gtr"))
        Assert.True(Tem(62, 250, Color.Blue) And Not Tem(62, 120, Color.Blue))
    End Sub

    <Fact> Public Sub TrendSamplesTheHartValues()
        ' The trend of a HART device samples the HIRT block's PV_VAL. Eleven samples of 37 are
        ' expected in svalues1.
        Ajusta(Dev & "-HIRT.PV_VAL.VALUE", "37")
        Assert.Equal(String.Join(";", Enumerable.Repeat("37", 11)), Stored(6, Function(g) g.fTrend(Dev & "H", 0, "gt"), True)("svalues1"))
    End Sub

    <Fact> Public Sub AsFoundAsLeftStoresTheSteps()
        Assert.Equal(Rampa, Stored(7, Function(g) g.fAsFoundAsLeft(Dev, 0, "gt"))("svalues"))
    End Sub

    ''' <summary>
    ''' Assert.Throws needs the exact type Exception. Dev &amp; "N" has no AO block, and Dev itself
    ''' has no hart row.
    ''' </summary>
    <Fact> Public Sub FailsWithoutAOBlockOrHart()
        Assert.Throws(Of Exception)(Function() New cMakeGraph().fCharacterization(Dev & "N", 0, "gt"))
        Assert.Equal("Error - This Device is not HART", Assert.Throws(Of Exception)(Function() New cMakeGraph().fTrend(Dev, 0, "gt")).Message)
    End Sub

    ' True when a pixel within 2 of (x, y) has about the colour c.
    Private Shared Function Tem(x As Integer, y As Integer, c As Color) As Boolean
        ' The Using releases the file, so the next makeGraf can overwrite gtr.gif.
        Using b As New Bitmap(Gif("gtr"))
            For i = x - 2 To x + 2
                For j = y - 2 To y + 2
                    Dim p = b.GetPixel(i, j)
                    ' Colours are compared by the sum of the absolute channel differences, so a
                    ' pixel within 39 of c counts as that colour.
                    If Math.Abs(CInt(p.R) - c.R) + Math.Abs(CInt(p.G) - c.G) + Math.Abs(CInt(p.B) - c.B) < 40 Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    <Fact> Public Sub DrawsEachSeriesOverlaysAndBars()
        ' Plot area x 40-480, y 30-300 for 100-0; ten slots of 44 px while the points fit.
        Dim g As New cMakeGraph
        ' Plotting 270 px per 100, the blue line from (40, 300) to (84, 165) crosses x 62 at a
        ' value of 25, which is y ≈ 232. The red series at 20 lies at y = 300 - 54 = 246.
        g.makeGraf({"0;50", "20;20"}, 1, "gtr")
        Assert.True(Tem(62, 232, Color.Blue) And Tem(60, 246, Color.Red))
        ' With True the earlier picture stays, so blue at 232 remains, and the new series at 80 (y
        ' = 84) is drawn red.
        g.makeGraf({"80;80"}, 1, "gtr", 100, 10, True)
        Assert.True(Tem(60, 84, Color.Red) And Tem(62, 232, Color.Blue))
        ' With False drawing starts afresh, so the series at 80 is blue and the old blue line is
        ' gone.
        g.makeGraf({"80;80"}, 1, "gtr", 100, 10, False)
        Assert.True(Tem(60, 84, Color.Blue) And Not Tem(62, 232, Color.Blue))
        ' Four slots of 110 px; the bars are 50 and 10 high, the last two slots empty.
        g.makeGrafBAR({"50;10"}, 5, "gtr", 100, 10, "a;b;c;d")
        ' In the first slot (40 to 150) the bar of 50 reaches y 165, so y 200 is inside it and y
        ' 150 is above it.
        Assert.True(Tem(95, 200, Color.Blue) And Not Tem(95, 150, Color.Blue))
        ' The bar of 10 in the second slot has its top at y = 273, so y 290 is inside and y 250 is
        ' not. The third slot (330 to 440) stays empty.
        Assert.True(Tem(205, 290, Color.Blue) And Not Tem(205, 250, Color.Blue) And Not Tem(370, 290, Color.Blue))
    End Sub

    <Fact> Public Sub DeleteFileGraphStaysInTheApplicationFolder()
        Dim dentro = Base & "/zalmerenGraf/x.gif", fora = Base & "/../x.gif"
        File.WriteAllText(dentro, "") : File.WriteAllText(fora, "")
        Dim g As New cMakeGraph
        ' One request names a file inside zalmerenGraf, the other two point at Base's parent
        ' folder. Only the first file is expected to go.
        g.sDeleteFileGraph("/zalmerenGraf/x.gif") : g.sDeleteFileGraph("..\x.gif") : g.sDeleteFileGraph("/../x.gif")
        Assert.False(File.Exists(dentro))
        Assert.True(File.Exists(fora))
        ' The file outside is removed here because sDeleteFileGraph leaves it.
        File.Delete(fora)
    End Sub

    ''' <summary>
    ''' One client with a cookie container keeps the page's session cookie from the first GET
    ''' through every later post.
    ''' </summary>
    Private Shared ReadOnly Web As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})

    ' Posts the page back with its hidden fields and the given name/value pairs.
    Private Shared Function Post(html As String, ParamArray campos() As String) As String
        Dim f As New Dictionary(Of String, String)
        ' This collects the hidden ASP.NET fields whose names start with "__". Their values are
        ' HTML-decoded, since they are read from attributes.
        For Each m As Match In Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            f(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' The arguments are taken as name/value pairs. Later pairs override hidden fields, and an
        ' odd count throws at the last pair.
        For i = 0 To campos.Length - 1 Step 2 : f(campos(i)) = campos(i + 1) : Next
        Return Web.PostAsync(Url, New FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact> Public Sub ComparesTwoStoredGraphs()
        ' Two graphs of type 1 are stored, so dropGraph1 lists at least two entries.
        Call New cCommonDatabase().fInsertGraphIntoDB({"0;50;100"}, 1)
        Call New cCommonDatabase().fInsertGraphIntoDB({"100;50;0", "10;10;10"}, 1)
        ' Naming dropTypes in __EVENTTARGET acts like its auto-postback, which fills the graph
        ' lists for type 1.
        Dim html = Post(Web.GetStringAsync(Url).Result, "__EVENTTARGET", "dropTypes", "dropTypes", "1")
        Dim ids = Regex.Matches(Regex.Match(html, "id=""dropGraph1"">(.*?)</select>", RegexOptions.Singleline).Value, "value=""(\d+)""")
        Assert.True(ids.Count >= 2)
        ' The first and last entries of the list are compared.
        html = Post(html, "dropTypes", "1", "dropGraph1", ids(0).Groups(1).Value, "dropGraph2", ids(ids.Count - 1).Groups(1).Value, "btnCompareGraph", "Compare")
        For Each img In {"imgGraph1", "imgGraph2"}
            Dim src = Regex.Match(html, "id=""" & img & """ src=""(\w+\.gif)""").Groups(1).Value
            ' Each image src is a file name relative to the page. Its first three bytes must be
            ' the GIF signature.
            Assert.Equal("GIF", System.Text.Encoding.ASCII.GetString(Web.GetByteArrayAsync(Url.Replace("Default.aspx", src)).Result, 0, 3))
        Next
        ' No travel deviation graph is ever stored: the lists stay empty and compare draws nothing.
        html = Post(Web.GetStringAsync(Url).Result, "__EVENTTARGET", "dropTypes", "dropTypes", "5")
        Assert.DoesNotContain("imgGraph", Post(html, "dropTypes", "5", "btnCompareGraph", "Compare"))
    End Sub
End Class
