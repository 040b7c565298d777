' Stand-in for the OPC Automation COM library and the plant's OPC server (a device server, not
' rebuilt). It lets AssetView's OPC classes run: one set of device parameters for the whole process,
' by tag name, each a number (Single); a tag not seen before reads 0. A write sets the tag it names,
' and a block's READBACK.VALUE follows that block's OUT.VALUE, as a valve moves to its setpoint.
' A removed group, and every group of a disconnected server, raises no more DataChange.
Namespace OPCAutomation

    Public Class OPCServer
        Public ReadOnly OPCGroups As New OPCGroups

        ' 1-based, as OPC Automation hands back its lists; element 0 is unused.
        Public Function GetOPCServers() As Object
            Return New String() {"", "Smar.DfiOleServer.0"}
        End Function

        Public Sub Connect(ByVal ProgID As String)
        End Sub

        ' The groups of this client end with its connection.
        Public Sub Disconnect()
            For Each Name As String In New System.Collections.Generic.List(Of String)(OPCGroups.Groups.Keys)
                OPCGroups.Remove(Name)
            Next
        End Sub
    End Class

    Public Class OPCServerClass
        Inherits OPCServer
    End Class

    Public Class OPCGroups
        Friend ReadOnly Groups As New System.Collections.Generic.Dictionary(Of String, OPCGroup)

        Public Function Add(ByVal Name As String) As OPCGroup
            Groups(Name) = New OPCGroup
            Return Groups(Name)
        End Function

        ' A removed group is no longer active, so it raises no more DataChange.
        Public Sub Remove(ByVal Name As Object)
            Dim Group As OPCGroup = Nothing
            If Groups.TryGetValue(CStr(Name), Group) Then
                Group.IsActive = False
                Groups.Remove(CStr(Name))
            End If
        End Sub
    End Class

    Public Class OPCItems
        Public DefaultIsActive As Boolean
        Friend ReadOnly Tags As New System.Collections.Generic.List(Of String)
        Friend ReadOnly ClientHandles As New System.Collections.Generic.List(Of Integer)

        Public Sub AddItems(ByVal NumItems As Integer, ByRef ItemIDs As Array, ByRef ClientHandles As Array, ByRef ServerHandles As Array, ByRef Errors As Array)
            ServerHandles = New Integer(NumItems) {}
            Errors = New Integer(NumItems) {}
            For i As Integer = 1 To NumItems
                Tags.Add(CStr(ItemIDs.GetValue(i)))
                Me.ClientHandles.Add(CInt(ClientHandles.GetValue(i)))
                ServerHandles.SetValue(Tags.Count, i)
            Next
        End Sub
    End Class

    Public Class OPCGroup
        Private Shared ReadOnly Device As New System.Collections.Generic.Dictionary(Of String, Single)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly OPCItems As New OPCItems
        Public IsActive As Boolean
        Private m_IsSubscribed As Boolean

        Public Event DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef ItemValues As Array, ByRef Qualities As Array, ByRef TimeStamps As Array)
        Public Event AsyncWriteComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef Errors As Array)

        Public Property IsSubscribed() As Boolean
            Get
                Return m_IsSubscribed
            End Get
            Set(ByVal Value As Boolean)
                m_IsSubscribed = Value
                If Value And IsActive Then RaiseDataChange(0, OPCItems.Tags)
            End Set
        End Property

        Public Sub AsyncWrite(ByVal NumItems As Integer, ByRef ServerHandles As Array, ByRef Values As Array, ByRef Errors As Array, ByVal TransactionID As Integer, ByRef CancelID As Integer)
            Dim alteradas As New System.Collections.Generic.List(Of String)
            Dim clientes(NumItems) As Integer
            Errors = New Integer(NumItems) {}
            SyncLock Device
                For i As Integer = 1 To NumItems
                    Dim tag As String = OPCItems.Tags(CInt(ServerHandles.GetValue(i)) - 1)
                    clientes(i) = OPCItems.ClientHandles(CInt(ServerHandles.GetValue(i)) - 1)
                    Dim valor As Single = CSng(Values.GetValue(i))
                    Gravar(tag, valor, alteradas)
                    If tag.EndsWith(".OUT.VALUE", StringComparison.OrdinalIgnoreCase) Then
                        Gravar(tag.Substring(0, tag.Length - "OUT.VALUE".Length) & "READBACK.VALUE", valor, alteradas)
                    End If
                Next
            End SyncLock
            RaiseEvent AsyncWriteComplete(TransactionID, NumItems, CType(clientes, Array), Errors)
            RaiseDataChange(TransactionID, alteradas)
        End Sub

        Private Shared Sub Gravar(ByVal tag As String, ByVal valor As Single, ByVal alteradas As System.Collections.Generic.List(Of String))
            Dim antigo As Single = 0
            Device.TryGetValue(tag, antigo)
            If antigo <> valor Then alteradas.Add(tag)
            Device(tag) = valor
        End Sub

        ' Raises DataChange for the items of this group whose tag is in the given list.
        Private Sub RaiseDataChange(ByVal TransactionID As Integer, ByVal tags As System.Collections.Generic.List(Of String))
            If Not (IsActive And m_IsSubscribed) Then Exit Sub
            Dim indices As New System.Collections.Generic.List(Of Integer)
            For i As Integer = 0 To OPCItems.Tags.Count - 1
                If tags.Contains(OPCItems.Tags(i), StringComparer.OrdinalIgnoreCase) Then indices.Add(i)
            Next
            If indices.Count = 0 Then Exit Sub
            Dim clientes As Array = New Integer(indices.Count) {}
            Dim valores As Array = New Object(indices.Count) {}
            Dim qualidades As Array = New Short(indices.Count) {}
            Dim momentos As Array = New Date(indices.Count) {}
            SyncLock Device
                For n As Integer = 1 To indices.Count
                    Dim valor As Single = 0
                    Device.TryGetValue(OPCItems.Tags(indices(n - 1)), valor)
                    clientes.SetValue(OPCItems.ClientHandles(indices(n - 1)), n)
                    valores.SetValue(valor, n)
                    qualidades.SetValue(CShort(192), n)
                    momentos.SetValue(Now, n)
                Next
            End SyncLock
            RaiseEvent DataChange(TransactionID, indices.Count, clientes, valores, qualidades, momentos)
        End Sub
    End Class

End Namespace
