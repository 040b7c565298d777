' Reads and writes process values through an OPC Automation server. read connects to the server,
' creates a group named after the object's creation time, and adds the tag list, using each tag's
' position as its client handle. It then subscribes, so the server pushes values through
' DataChange, which files them by client handle into svalue and raises ProvideValue with the whole
' array. Write sends one value asynchronously using a server handle saved by read, and
' AsyncWriteComplete logs when that finishes. FinalizeClass removes the group and disconnects, so
' read must run first for Write or cleanup to have anything to act on.
Imports OPCAutomation
Imports AVTerminal

Public Class IOPCCommunication

    Dim WithEvents theOPCGroup As OPCAutomation.OPCGroup
    Dim theOPCServer As OPCAutomation.OPCServer
    ''' <summary>
    ''' AddItems fills this with one server handle per added tag, and Write looks handles up here by
    ''' tag position.
    ''' </summary>
    Dim mlngServerHandles As Array = Array.CreateInstance(GetType(Integer), 3)
    ''' <summary>
    ''' The group name is fixed at construction from the current time, and FinalizeClass removes the
    ''' group by this same name.
    ''' </summary>
    Dim sOPCGroup As String = Now.ToString
    ''' <summary>
    ''' Holds the latest value of each tag as text, indexed by tag position; read replaces it and
    ''' DataChange updates it.
    ''' </summary>
    Public svalue As Array
    Private objTrace As New AVTerminal.IPageCommunicationClass
    Private cor As AVTerminal.enumColors

    Public Delegate Sub ProvideValueEventHandler(ByVal strValue As Array)
    Public Event ProvideValue As ProvideValueEventHandler

    Public Sub read(ByVal arrTags As Array)
        Dim conex As Boolean = False
        Dim cont As Integer
        ' Arrays follow OPC Automation's 1-based convention, so position 0 of arrTags and of every
        ' array below is left unused. For arrTags(0..3), NumItems is 4 and tags 1 to 3 are added.
        Dim NumItems As Integer = UBound(arrTags, 1) + 1
        Dim op_itens As Array = Array.CreateInstance(GetType(String), NumItems)
        Dim op_sensorId As Array = Array.CreateInstance(GetType(Integer), NumItems)
        Dim Errors As Array = Array.CreateInstance(GetType(Integer), NumItems)
        Dim TempValue As Object
        Dim sOPCServer As String


        objTrace = New AVTerminal.IPageCommunicationClass
        objTrace.AddLineToReport("Iniciando Read", enumColors.White, 8, "IOPCCommunication")

        Try
            svalue = Array.CreateInstance(GetType(String), NumItems)

            objTrace.AddLineToReport("Instance Created", enumColors.White, 8, "IOPCCommunication")
            sOPCServer = "Smar.DfiOleServer.0"
            objTrace.AddLineToReport("Server ProgID", enumColors.White, 8, "IOPCCommunication")

            'Get the reference to the server
            conex = False
            objTrace.AddLineToReport("Instanciando OPC Automation", enumColors.White, 8, "IOPCCommunication")
            theOPCServer = New OPCServerClass
            objTrace.AddLineToReport("Instancia OPC Automation Pronta", enumColors.White, 8, "IOPCCommunication")

            objTrace.AddLineToReport("Get OPC´s Servers", enumColors.White, 8, "IOPCCommunication")
            TempValue = theOPCServer.GetOPCServers()
            objTrace.AddLineToReport("Connects to OPC Server ItSelf", enumColors.White, 8, "IOPCCommunication")

            ' GetOPCServers returns a 1-based list of registered ProgIDs. The match ignores case,
            ' and Connect runs only when the ProgID is found.
            For cont = 1 To UBound(CType(TempValue, System.Array), 1)
                If UCase(TempValue(cont)) = UCase(sOPCServer) Then
                    conex = True
                    Exit For
                End If
            Next

            If conex = True Then
                objTrace.AddLineToReport("Connect to --- " & sOPCServer, enumColors.White, 8, "IOPCCommunication")
                theOPCServer.Connect(sOPCServer)
                objTrace.AddLineToReport("Connected OPCServer OK", enumColors.White, 8, "IOPCCommunication")
            End If


            objTrace.AddLineToReport("Add Group -- " & sOPCGroup, enumColors.White, 8, "IOPCCommunication")
            theOPCGroup = theOPCServer.OPCGroups.Add(sOPCGroup)
            objTrace.AddLineToReport("Group Added", enumColors.White, 8, "IOPCCommunication")

            For cont = 1 To NumItems - 1
                objTrace.AddLineToReport("Set Value -- " & CStr(arrTags(cont)), enumColors.White, 8, "IOPCCommunication")
                op_itens.SetValue(arrTags(cont), cont)
            Next

            For cont = 1 To NumItems - 1
                ' Each tag's client handle is its own position, which is how DataChange finds the
                ' svalue slot to update.
                op_sensorId.SetValue(cont, cont)
            Next
            objTrace.AddLineToReport("OPCItens DefaultIsActive", enumColors.White, 8, "IOPCCommunication")

            theOPCGroup.OPCItems.DefaultIsActive = True
            ' This is the count of real items, excluding the unused position 0.
            Dim arraySize As Integer = NumItems - 1
            objTrace.AddLineToReport("Add Itens in the group", enumColors.White, 8, "IOPCCommunication")

            theOPCGroup.OPCItems.AddItems(arraySize, _
                                          op_itens, _
                                          op_sensorId, _
                                          mlngServerHandles, _
                                          Errors)

            theOPCGroup.IsActive = True
            ' Subscribing is what makes the server raise DataChange; without it, values would
            ' never reach svalue.
            theOPCGroup.IsSubscribed = True
            objTrace.AddLineToReport("Active Group", enumColors.White, 8, "IOPCCommunication")

        Catch ex As Exception
            objTrace.AddLineToReport(ex.Message, enumColors.Red, 8, "IOPCCommunication")
            objTrace = Nothing
            cor = Nothing
            ' Callers receive only the message text, not the original exception type.
            Throw New Exception(ex.Message)
        End Try



    End Sub

    Public Sub Write(ByVal index As Integer, ByVal value As String)
        Dim xServerHandles As Array = Array.CreateInstance(GetType(Integer), 2)
        Dim xValue As Array = Array.CreateInstance(GetType(Object), 2)
        Dim xErrors As Array = Array.CreateInstance(GetType(Integer), 2)
        Dim cancelID As Integer
        Dim TransactionID As Integer

        objTrace = New AVTerminal.IPageCommunicationClass
        objTrace.AddLineToReport("Starting Write Parameter", enumColors.White, 8, "IOPCCommunication - Write")
        Try
            ' index is a tag position from read. Element 1 carries the single item because element
            ' 0 is ignored.
            xServerHandles(1) = mlngServerHandles(index)
            xValue(1) = value

            ' This returns without waiting, and the outcome arrives later through
            ' AsyncWriteComplete.
            theOPCGroup.AsyncWrite(1, xServerHandles, xValue, xErrors, TransactionID, cancelID)

            objTrace.AddLineToReport("Write Complete ", enumColors.White, 8, "IOPCCommunication")
        Catch ex As Exception
            objTrace.AddLineToReport(ex.Message, enumColors.Red, 8, "IOPCCommunication - Write")
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub theOPCGroup_DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array) Handles theOPCGroup.DataChange


        For i As Integer = 1 To NumItems
            ' ClientHandles(i) is the tag position set in read, so a change to the second tag with
            ' value 7.5 stores "7.5" in svalue(2).
            svalue(ClientHandles(i)) = CType(ItemValues(i), String)
            Debug.WriteLine("ClientHandles(i)=" & CType(ClientHandles(i), String))
            objTrace.AddLineToReport("ClientHandles(i)= " & CType(ClientHandles(i), String), enumColors.White, 8, "IOPCCommunication")
        Next

        ' The full array is passed, so slots not covered by this callback keep their earlier
        ' values.
        RaiseEvent ProvideValue(svalue)
    End Sub

    ''' <summary>
    ''' Removes the group and disconnects from the server, where read got that far.
    ''' </summary>
    Public Sub FinalizeClass()
        If Not theOPCGroup Is Nothing Then theOPCServer.OPCGroups.Remove(sOPCGroup)
        If Not theOPCServer Is Nothing Then theOPCServer.Disconnect()
        Me.Finalize()
    End Sub

    Private Sub theOPCGroup_AsyncWriteComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef Errors As Array) Handles theOPCGroup.AsyncWriteComplete
        Debug.WriteLine("write Complete!")
        objTrace = New AVTerminal.IPageCommunicationClass
        objTrace.AddLineToReport("Write Complete", enumColors.Blue, 8, "IOPCCommunication - theOPCGroup_AsyncWriteComplete")
    End Sub

    ''' <summary>
    ''' No setup happens here; the server connection is made only by read.
    ''' </summary>
    Public Sub New()
        Debug.Write("a")
    End Sub

End Class
