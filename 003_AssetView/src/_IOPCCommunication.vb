Imports System
Imports System.Array
Imports System.Text

''' <summary>
''' Reads and writes live values through one OPC group. Values arrive through the DataChange
''' event and are passed on through ProvideValue, not returned by read.
''' </summary>
Public Class _IOPCCommunication

    Public Event ProvideValue(ByVal strValue As Array)
    Private WithEvents m_theOPCGroup As OPCAutomation.OPCGroup
    Private m_theOPCServer As OPCAutomation.OPCServer
    Private mlngServerHandles As Array = System.Array.CreateInstance(GetType(Integer), 3)
    Public m_strReturnValue As Array
    Public Sub New()

    End Sub

    ''' <summary>
    ''' OPC Automation arrays are 1-based, so element 0 of arrTags is ignored. For example, a
    ''' 3-element array adds the 2 items arrTags(1) and arrTags(2). Each item's client handle is
    ''' its index, so its value lands at that index of m_strReturnValue.
    ''' </summary>
    Public Sub read(ByVal arrTags As Array)

        Try

            Dim arrClientHandles As Array
            Dim lngNoOfItems As Integer
            Dim arrErrors As Array

            'Instance the organizing data structure
            arrClientHandles = System.Array.CreateInstance(GetType(Integer), arrTags.Length)
            arrErrors = System.Array.CreateInstance(GetType(Integer), arrTags.Length)
            m_strReturnValue = System.Array.CreateInstance(GetType(String), arrTags.Length)

            'Connect to an OPC server on the selected machine
            m_theOPCServer = New OPCAutomation.OPCServer
            Dim mlst_opcServers As Object
            mlst_opcServers = m_theOPCServer.GetOPCServers

            Dim i As Integer
            Dim mb_serverFound As Boolean
            Dim targetServer As String
            targetServer = "Smar.DfiOleServer.0"
            mb_serverFound = False
            ' GetOPCServers returns a 1-based list. If the target server is not listed, read
            ' returns without error and no DataChange events will ever arrive.
            For i = 1 To UBound(mlst_opcServers)
                If mlst_opcServers(i).ToString.ToUpper = targetServer.ToUpper Then
                    mb_serverFound = True
                    Exit For
                End If
            Next

            If (mb_serverFound) Then
                m_theOPCServer.Connect(targetServer)

                'Add new group with specified criteria
                m_theOPCGroup = m_theOPCServer.OPCGroups.Add("GRAPHCONTROL")
                'add server item handles

                For i = 1 To arrTags.Length - 1
                    ' Client handle i is set equal to i, which is what lets DataChange place
                    ' each value by position.
                    arrClientHandles.SetValue(i, i)
                Next

                m_theOPCGroup.OPCItems.DefaultIsActive = True
                lngNoOfItems = arrTags.Length - 1
                m_theOPCGroup.OPCItems.AddItems(lngNoOfItems, arrTags, arrClientHandles, mlngServerHandles, arrErrors)

                For i = 1 To UBound(arrErrors)
                    If (arrErrors(i) <> 0) Then
                        MsgBox(arrErrors(i))
                    End If
                Next

                'Make the group Active so DataChange events begin to happen
                m_theOPCGroup.IsActive = True
                'Make the group Subscribed so the server prepares to send us data
                m_theOPCGroup.IsSubscribed = True

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    'this event is called by server with DataChangeEvent
    Private Sub m_theOPCGroup_DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array) Handles m_theOPCGroup.DataChange

        Try
            Dim tipo As Type
            Dim item_cast As String
            Dim i As Integer
            For i = 1 To NumItems
                tipo = ItemValues(i).GetType

                ' Any other value type is passed on as its own text.
                Select Case tipo.FullName
                    Case "System.Single"
                        item_cast = ItemValues(i).ToString()

                    Case "System.Int32"
                        item_cast = ItemValues(i).ToString()

                    Case "System.Byte[]"
                        item_cast = ConverterArrayByteToString(ItemValues(i))

                    Case Else
                        item_cast = ItemValues(i).ToString()
                End Select

                Debug.WriteLine(tipo)
                Debug.WriteLine(ItemValues(i).ToString())
                m_strReturnValue(ClientHandles(i)) = item_cast

            Next
            RaiseEvent ProvideValue(m_strReturnValue)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The index is the same 1-based position used in read, and it picks the server handle. The
    ''' write is asynchronous, and its completion is only logged. Write needs read to have
    ''' connected first so that the group exists.
    ''' </summary>
    Public Sub Write(ByVal index As Integer, ByVal value As String)
        Dim CancelID As Integer
        Dim arrServerHandles As Array = System.Array.CreateInstance(GetType(Integer), 2)
        Dim TransactionID As Integer
        Dim strValues As Array = System.Array.CreateInstance(GetType(Object), 2)
        Dim arrErrors As Array = System.Array.CreateInstance(GetType(Integer), 2)

        arrServerHandles(1) = mlngServerHandles(index)
        strValues(1) = value

        m_theOPCGroup.AsyncWrite(1, arrServerHandles, strValues, arrErrors, TransactionID, CancelID)
    End Sub

    ''' <summary>
    ''' Each byte becomes the character with the same code, for example 65 becomes "A".
    ''' </summary>
    Private Function ConverterArrayByteToString(ByVal arrEntrada() As Byte) As String
        Try
            Dim sb As New System.Text.StringBuilder(arrEntrada.Length)
            Dim i As Integer

            For i = 0 To arrEntrada.Length - 1
                sb.Append(Chr(arrEntrada(i)))
            Next

            Return sb.ToString

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decodes a seven-byte date. The masks keep the low 7 bits for year, counted from 1900, 6 for
    ''' month, 5 for day, 5 for hour and 6 for minute. An out-of-range field makes New Date throw,
    ''' and the message is rethrown.
    ''' </summary>
    Public Function ConverterFFDataToStrData(ByVal arrEntrada() As Byte) As String
        Dim sdAno, sdMes, sdDia, sdHora, sdMin, sdSeg As Integer
        Dim datalida As Date
        Try
            sdAno = 1900 + (arrEntrada(0) And &B01111111)
            sdMes = arrEntrada(1) And &B00111111
            sdDia = arrEntrada(2) And &B00011111
            sdHora = arrEntrada(3) And &B00011111
            sdMin = arrEntrada(4) And &B00111111
            ' Bytes 5 and 6 form a little-endian millisecond count, cut to whole seconds. For
            ' example, 0x98 and 0x3A give 15000 ms, which is 15 seconds, and 59999 ms gives 59.
            sdSeg = (arrEntrada(5) + (arrEntrada(6) * 256)) \ 1000

            datalida = New Date(sdAno, sdMes, sdDia, sdHora, sdMin, sdSeg)
            If IsDate(datalida) Then
                Return datalida.ToString("MM/dd/yyyy HH:mm:ss")
            Else
                Return "01/01/2000 00:00:00"
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Sub theOPCGroup_AsyncWriteComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef Errors As System.Array) Handles m_theOPCGroup.AsyncWriteComplete
        Debug.WriteLine("write Complete!")
    End Sub

End Class
