Imports AssetView

Public Class OPCTests
    ''' <summary>
    ''' read fills svalue by position and leaves slot 0 as Nothing. An unwritten tag reads "0". A
    ''' value written through one instance is read back by a second instance.
    ''' </summary>
    <Fact> Public Sub ReadFillsSvalueByPositionAndWriteFollows()
        Dim tags() As String = {"", "OPC1.A", "OPC1.B", "OPC1.C", "OPC1.D", "OPC1.E", "OPC1.F"}
        Dim opc As New IOPCCommunication
        opc.read(tags)
        Assert.Equal(New String() {Nothing, "0", "0", "0", "0", "0", "0"}, opc.svalue)
        opc.Write(6, "12")
        Assert.Equal("12", opc.svalue(6))
        Dim outro As New IOPCCommunication
        outro.read(New String() {"", "OPC1.F"})
        Assert.Equal("12", outro.svalue(1))
    End Sub

    <Fact> Public Sub WriteBeforeReadFails()
        ' Calling Write without an earlier read throws.
        Assert.Throws(Of Exception)(Sub() Call New IOPCCommunication().Write(1, "1"))
    End Sub

    <Fact> Public Sub ReadRaisesProvideValue()
        ' ProvideValue hands over the svalue array after read and again after Write. The handler
        ' clones it, so each check sees the array as it was at that event.
        Dim opc As New _IOPCCommunication, recebido As Array = Nothing
        AddHandler opc.ProvideValue, Sub(v) recebido = CType(v.Clone(), Array)
        opc.read(New String() {"", "OPC2.A", "OPC2.B"})
        Assert.Equal(New String() {Nothing, "0", "0"}, recebido)
        opc.Write(2, "7")
        Assert.Equal(New String() {Nothing, "0", "7"}, recebido)
    End Sub

    <Fact> Public Sub ConvertsFFDate()
        Dim opc As New _IOPCCommunication
        ' High bits outside the masks are dropped; the year counts from 1900; bytes 5-6 are 15000 ms, then 59999 ms.
        Assert.Equal("03/05/2024 14:30:15", opc.ConverterFFDataToStrData(New Byte() {124 + 128, 3 + 64, 5 + 96, 14 + 32, 30 + 64, &H98, &H3A}))
        Assert.Equal("03/05/2024 14:30:59", opc.ConverterFFDataToStrData(New Byte() {124, 3, 5, 14, 30, &H5F, &HEA}))
        ' A date that cannot exist must raise an exception instead of returning text.
        Assert.Throws(Of Exception)(Function() opc.ConverterFFDataToStrData(New Byte() {24, 13, 5, 14, 30, 0, 0}))
    End Sub
End Class
