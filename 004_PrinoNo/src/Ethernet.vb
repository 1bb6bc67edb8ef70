''' <summary>
''' Implements the physical-layer interface for an Ethernet link. Incoming frames go through push,
''' which raises NewMessageArrival and reports any subscriber exception through CanStackError rather
''' than letting it escape.
''' </summary>
Class Ethernet
    Implements IPhysical

    Public Event NewMessageArrival(ByVal ID As Integer, ByVal MSGReply As Byte()) Implements IPhysical.NewMessageArrival

    Shared IdleTime As Integer = 0


    Private Sub push(Id As Integer, msg As Byte())
        Try
            RaiseEvent NewMessageArrival(Id, msg)
        Catch ex As Exception
            ' A handler that throws is reported with its exception text and error code 0, so the
            ' exception never leaves push.
            RaiseEvent CanStackError("Error in push(): " & ex.ToString(), 0)
        End Try
    End Sub

    'find idle period of bus.
    Public ReadOnly Property GetBusIdleTime() As Int64 Implements IPhysical.GetBusIdleTime
        Get
            ' IdleTime is Shared, so every Ethernet instance reports the same value.
            Return IdleTime
        End Get
    End Property

    Public ReadOnly Property GetCurrent_Time() As Int64 Implements IPhysical.GetCurrent_Time
        Get
        End Get
    End Property

    Public Sub ExecuteMsg(ByVal Identifier As Integer, ByVal Msgbody() As Byte, Optional ByVal BodLength As Integer = 8) Implements IPhysical.ExecuteMsg
    End Sub

#Region "events"

    Public Event CanStackError As ManagedLumaCANWrapper.CanStackErrorEventHandler Implements IPhysical.CanStackError

    Public Event Peek As ManagedLumaCANWrapper.PeekEventHandler Implements IPhysical.Peek

    Private Event NewMessageArrival1 As ManagedLumaCANWrapper.NewMessageArrivalEventHandler

#End Region

End Class
