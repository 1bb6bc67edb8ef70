''' <summary>
''' The frames of one outgoing message together with the replies it waits for, or a received
''' message handed up to the network layer.
''' </summary>
Friend Class DataLLMessageCollection
    Public outgoingMessageFrames As DataLLMSG()
    Public expectedReplyFrames As List(Of DataLLFilter)
    Public IncomingMessages As New List(Of DataLLMSG)
    Public G_CollectionMSGType As LumaCANTranslate.MsgTypes
    ''' <summary>
    ''' Milliseconds to wait for replies; a negative value starts the wait at once.
    ''' </summary>
    Public TimeTowait As Integer
    Public IsSuccessful As Boolean
    Public isunsolicited As Boolean
    Public UnknownResponseTimeout As Boolean
    Public GlobalTimeSent As Date
    Public GlobalRetryAttempts As Integer

    Public WriteOnly Property singlemessage As DataLLMSG
        Set(ByVal value As DataLLMSG)
            IncomingMessages.Add(value)
        End Set
    End Property

    ''' <summary>
    ''' Every address that some filter expects a reply from, each once.
    ''' </summary>
    Public ReadOnly Property SG_ReplyAddresses As List(Of LumaCanAddress)
        Get
            Return expectedReplyFrames.SelectMany(Function(f) f.ExpectedReplies).Distinct.ToList
        End Get
    End Property

    Public ReadOnly Property IsCompleted As Boolean
        Get
            Return expectedReplyFrames Is Nothing OrElse expectedReplyFrames.All(Function(f) f.isComplete)
        End Get
    End Property

    Public ReadOnly Property NumberOfRepliesExpected As Integer
        Get
            Return expectedReplyFrames.Sum(Function(f) f.ExpectedReplies.FindAll(Function(a) Not f.HasResponded(a)).Count)
        End Get
    End Property
End Class

Friend Class DataLLMessageCollectionPool
    Public Shared Function GetCollectionObjectFromPool(ByVal OutgoingFrames As DataLLMSG(), ByVal ExpectedReplies As List(Of DataLLFilter), _
                                                       ByVal MSGType As LumaCANTranslate.MsgTypes, ByVal Unsolicited As Boolean) As DataLLMessageCollection
        Dim c As New DataLLMessageCollection
        c.outgoingMessageFrames = OutgoingFrames
        c.expectedReplyFrames = ExpectedReplies
        c.G_CollectionMSGType = MSGType
        c.isunsolicited = Unsolicited
        Return c
    End Function
End Class
