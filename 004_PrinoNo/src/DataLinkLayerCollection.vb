Imports System.Threading

''' <summary>
''' The data link layers, one per subnet (or the multicast one), sharing one physical layer. Only
''' one layer at a time holds the stack to send.
''' </summary>
Friend Class DataLinkLayerCollection
    Private Shared objSingle As DataLinkLayerCollection
    Private Subnets As New Dictionary(Of Integer, DataLinkLayer)
    Private StackOwner As DataLinkLayer
    Public lockstateLock As New Object
    Public mcastsubnet As DataLinkLayer
    Public PhysicalLayer As IPhysical
    Public setgetIdleTime As Integer
    Public setgetIsWatchingRetries As Boolean

    Public Event SubnetCollectionStackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)

    Public Shared Function GetObject() As DataLinkLayerCollection
        If objSingle Is Nothing Then objSingle = New DataLinkLayerCollection
        Return objSingle
    End Function

    ''' <summary>
    ''' The layer of the source's subnet, made on first use.
    ''' </summary>
    Public Function FindSubnet(ByVal Source As LumaCanAddress, ByVal Channel As Integer) As DataLinkLayer
        SyncLock Subnets
            If Not Subnets.ContainsKey(Source.Subnet) Then Subnets(Source.Subnet) = New DataLinkLayer("Subnet " & Source.Subnet & " channel " & Channel, Me)
            Return Subnets(Source.Subnet)
        End SyncLock
    End Function

    ''' <summary>
    ''' Waits up to Timeout ms for the stack; False when another layer still holds it.
    ''' </summary>
    Public Function Lock_Stack(ByVal Requester As DataLinkLayer, ByVal Item As DataLLMessageCollection, ByVal Timeout As Integer) As Boolean
        Dim giveUp As Date = Date.Now.AddMilliseconds(Timeout)
        SyncLock lockstateLock
            While StackOwner IsNot Nothing AndAlso StackOwner IsNot Requester
                Dim left As Integer = CInt((giveUp - Date.Now).TotalMilliseconds)
                If left <= 0 OrElse Not Monitor.Wait(lockstateLock, left) Then Return False
            End While
            StackOwner = Requester
            Return True
        End SyncLock
    End Function

    Public Sub Unlock_Stack(ByVal Requester As DataLinkLayer, ByVal Caller As String)
        SyncLock lockstateLock
            If StackOwner Is Requester Then
                StackOwner = Nothing
                Monitor.PulseAll(lockstateLock)
            End If
        End SyncLock
    End Sub

    Public Sub transmit(ByVal Msg As DataLLMSG)
        Try
            PhysicalLayer.ExecuteMsg(Msg.ID, Msg.Payload, Msg.Payload.Length)
        Catch ex As Exception
            RaiseEvent SubnetCollectionStackError("Error in transmit(): " & ex.ToString, CanStackErrorType.fault)
        End Try
    End Sub
End Class
