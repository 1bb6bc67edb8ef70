''' <summary>
''' A reply that an outgoing collection waits for: frames whose identifier matches Identifier
''' (DataLinkLayer.MaskIdentityComparison) from the addresses in ExpectedReplies.
''' </summary>
Friend Class DataLLFilter
    Public Identifier As Integer
    Public ExpectedReplies As New List(Of LumaCanAddress)
    Private Responded As New List(Of LumaCanAddress)

    ''' <summary>
    ''' Returns 1 and records the sender when the frame is one of the expected replies, else 0.
    ''' </summary>
    Public Function CompareTo(ByVal IncomingMsg As DataLLMSG) As Integer
        Dim src As LumaCanAddress = IncomingMsg.Source
        If (IncomingMsg.ID And &HFFFF001F) <> (Identifier And &HFFFF001F) OrElse Not ExpectedReplies.Contains(src) Then Return 0
        SyncLock Responded
            If Not Responded.Contains(src) Then Responded.Add(src)
        End SyncLock
        Return 1
    End Function

    Public Function HasResponded(ByVal Address As LumaCanAddress) As Boolean
        SyncLock Responded
            Return Responded.Contains(Address)
        End SyncLock
    End Function

    Public ReadOnly Property isComplete As Boolean
        Get
            Return ExpectedReplies.All(AddressOf HasResponded)
        End Get
    End Property
End Class
