Imports AssetView

' cCommonDatabase against the SQL Server stand-in, which run-tests.sh starts.
Public Class DatabaseTests

    ' A graph of one to four series is stored at the server's time; read back by its moment, as the
    ' compare page lists it, the series it lacks hold what Default.aspx tests for ("" and " ").
    <Fact> Public Sub StoresOneToFourSeriesAndReadsThemBackByMoment()
        ' Each helper gives its connection back, so more of them than the pool holds (100) still work.
        Dim ajudantes = Enumerable.Range(0, 101).Select(Function(i) New cCommonDatabase).ToList()
        Dim db = ajudantes(100)
        Dim ausentes() As String = {"", "", " "}
        For n = 1 To 4
            Dim tipo = 900 + n
            Executa("delete from SeriesGraficos where CodTipoGraf = cast(@p0 as int)", tipo)
            Threading.Thread.Sleep(1000) ' no other graph shares the moment
            Dim series = Enumerable.Range(1, n).Select(Function(i) i & ";" & i * 10).ToArray()
            Assert.Equal("Record Inserted Succefully", db.fInsertGraphIntoDB(series, tipo))
            Dim lista = db.fGetInformationOfGraphs(tipo)
            Assert.Equal(1, lista.Rows.Count)
            Assert.InRange(CDate(lista.Rows(0)("eventmoment")), Now.AddMinutes(-1), Now.AddMinutes(1))
            Dim g = db.fGetGraphIntoDB(lista.Rows(0)("eventmoment").ToString())
            Assert.Equal(CStr(tipo), g(0))
            For s = 0 To 3
                Assert.Equal(If(s < n, series(s), ausentes(s - 1)), g(2 + s))
            Next
        Next
    End Sub

    <Fact> Public Sub MissingGraphsAndAFailedInsertAnswerAsTheCodeSays()
        Dim db As New cCommonDatabase
        Assert.Equal("Record not Inserted", db.fInsertGraphIntoDB(New String() {"1", "2", "3", "4", "5"}, 1))
        Executa("delete from SeriesGraficos where CodTipoGraf = cast(@p0 as int)", 999)
        Assert.Null(db.fGetInformationOfGraphs(999))
        Assert.Null(db.fGetGraphIntoDB("01/01/2001 00:00:00"))
    End Sub

    ' fGetTagsHart gives the block pointing at the HART block first, then the HART block itself.
    <Fact> Public Sub FindsTheBlockTagsOfADeviceAndThrowsWithoutThem()
        Dim db As New cCommonDatabase
        Dim dev = "DB" & Now.Ticks
        Dim c = New Random().Next(1000000, 2000000000)
        Executa("insert into Devices (codDevice, DeviceID) values (cast(@p0 as int), @p1)", c, dev)
        Executa("insert into Blocks (CodBlock, codDevice, Mnemonic, BlockTag) values (cast(@p0 as int), cast(@p0 as int), 'AO', @p1)", c, dev & "-AO")
        Executa("insert into Blocks (CodBlock, codDevice, Mnemonic, BlockTag) values (cast(@p0 as int) + 1, cast(@p0 as int), 'HIRT', @p1)", c, dev & "-HIRT")
        Executa("insert into Blocks (CodBlock, codDevice, Mnemonic, BlockTag, CodHIRTBlock) values (cast(@p0 as int) + 2, cast(@p0 as int), 'HVT', @p1, cast(@p0 as int) + 1)", c, dev & "-HVT")
        Executa("insert into hart (CodBlock, DeviceID, DeviceTag) values (cast(@p0 as int) + 1, @p1, 'FY')", c, dev & "H")

        Assert.Equal(dev & "-AO", db.fGetTagComplete(dev, "AO"))
        Assert.Equal(New String() {dev & "-HVT", dev & "-HIRT"}, db.fGetTagsHart(dev & "H"))
        Assert.ThrowsAny(Of Exception)(Function() db.fGetTagComplete(dev, "TRD"))
        Assert.ThrowsAny(Of Exception)(Function() db.fGetTagsHart(dev))
    End Sub
End Class
