''' <summary>
''' The Interface specific to a can hardware implimentation.
''' </summary>
Public Interface IPhysical

    Event CanStackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
    Event NewMessageArrival(ByVal ID As Integer, ByVal MSGReply As Byte())
    Event Peek(ByVal ID As Integer, ByVal MSGReply As Byte())

    ReadOnly Property GetBusIdleTime() As Long
    ''' <summary>
    ''' BodLength is the number of data bytes sent; the default is a full 8-byte frame.
    ''' </summary>
    Sub ExecuteMsg(ByVal Identifier As Integer, ByVal Msgbody As Byte(), Optional BodLength As Integer = 8)

End Interface
