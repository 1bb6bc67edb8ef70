''' <summary>
''' One data link message: a 29-bit identifier laid out as LumaCANTranslate's bit-field enums give
''' it (message type bits 23-26, sub-command bits 19-22, routing bits 13-15, node bits 5-12, linking
''' bits 0-4 holding the sequence number in bits 0-3 and the start bit in bit 4) and its payload.
''' </summary>
Friend Class DataLLMSG
    ''' <summary>
    ''' Message type and sub-command together, (id &gt;&gt; 19) And &amp;HFF: Node (7) with
    ''' NodeIDQuery (1) is &amp;H71.
    ''' </summary>
    Public Enum t_Command
        NODE___ID_QUERY_ = &H71
    End Enum

    Public ID As Integer
    Public Payload As Byte()

    Public Sub New(ByVal ID As Integer, ByVal Msg As Byte(), ByVal Length As Integer)
        Me.ID = ID
        Payload = New Byte(Length - 1) {}
        Array.Copy(Msg, Payload, Length)
    End Sub

    Public ReadOnly Property G_MessageType As Integer
        Get
            Return (ID >> 23) And 15
        End Get
    End Property

    Public ReadOnly Property G_SubCommand As Integer
        Get
            Return (ID >> 19) And 15
        End Get
    End Property

    Public ReadOnly Property G_Command As t_Command
        Get
            Return (ID >> 19) And &HFF
        End Get
    End Property

    ''' <summary>
    ''' 15 marks the last (or only) frame of a message.
    ''' </summary>
    Public ReadOnly Property G_SequenceNumber As Integer
        Get
            Return ID And 15
        End Get
    End Property

    Public ReadOnly Property G_SequenceNumberStartBit As Boolean
        Get
            Return (ID And 16) <> 0
        End Get
    End Property

    ''' <summary>
    ''' The identifier without its linking bits, shared by every fragment of one message.
    ''' </summary>
    Public Function getFragmentKey() As UInt32
        Return CUInt(ID And &H1FFFFFE0)
    End Function

    ''' <summary>
    ''' Appends a following fragment's bytes and takes over its sequence number.
    ''' </summary>
    Public Function InsertFragment(ByVal Fragment As DataLLMSG) As DataLLMSG
        Payload = Payload.Concat(Fragment.Payload).ToArray
        ID = (ID And Not 15) Or Fragment.G_SequenceNumber
        Return Me
    End Function

    ''' <summary>
    ''' The node field: the sender of a broadcast, the target of a unicast. Subnets are not carried
    ''' (the local subnet 0).
    ''' </summary>
    Public ReadOnly Property Source As LumaCanAddress
        Get
            Return New LumaCanAddress((ID >> 5) And &HFF, 0)
        End Get
    End Property

    ''' <summary>
    ''' The node field of a unicast (routing 0-2), else node 255; setting it makes a unicast.
    ''' </summary>
    Public Property Destination As LumaCanAddress
        Get
            Return New LumaCanAddress(If(((ID >> 13) And 7) <= 2, (ID >> 5) And &HFF, 255), 0)
        End Get
        Set(ByVal value As LumaCanAddress)
            ID = (ID And Not &HFFE0) Or ((value.NodeId And &HFF) << 5)
        End Set
    End Property
End Class
