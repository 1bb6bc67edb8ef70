''' <summary>
''' One LumaCAN frame. The identifier follows LumaCANTranslate's bit fields: priority 27-28,
''' command (message type 23-26 and sub-command 19-22), flags 16-18, routing 13-15, node 5-12 and
''' linking 0-4 (bit 4 starts a message, bits 0-3 hold 15 minus the frames still to come).
''' </summary>
Public Class LumaCanPacket
    Inherits GenericPacket

    Public Shared isLC3 As Boolean

    Public Enum t_Priority
        REAL = 1
        NBAK = 2
        LC3_10 = 2
    End Enum

    Public Enum t_start
        FRAG_ = 0
        START_ = 1
    End Enum

    ''' <summary>
    ''' Message type times 16 plus sub-command, e.g. Node (7) and PropertyQuery (7) give &amp;H77.
    ''' </summary>
    Public Shadows Enum t_cmd
        ECAN_CMD_SOUND_IO = &H1
        ECAN_CMD_POWER_WRITE = &H4
        CAN_HEARTBEAT = &H70
        NODE___ID_QUERY_ = &H71
        LC3_NODEID = &H71
        MISC___NODE_ID___ = &H72
        CANPARAM_SET_VALUE_NO_RESPONSE = &H75
        CANPARAM_SET_VALUE_RESPONSE = &H76
        CANPARAM_VALUE_SET_REQUEST = &H77
        STS_QUERYPROP = &H77
        LCCMD_QUERYSYSDBMGMTPROP = &H77
        CANPARAM_VALUE_RESPONSE = &H78
        MISC___DEBUG____ = &HF1
        TERMINAL_RESP_ANSI = &HF2
        MISC___SECTORCMD = &HF3
    End Enum

    Public Structure LCheader
        Public SrcNode As Integer
        Public DestNode As Integer
        Public DestBroadcast As Boolean
        Public Acktype As check_type
        Public Priority As t_Priority
        Public Flags As Integer
        Public Command As t_cmd
    End Structure

    Const ROUTING_NONROUTED As Integer = 0
    Const ROUTING_EXPLICITBROADCAST As Integer = 6

    Public pkt_Data() As Byte = {}
    Public pkt_Start As t_start = t_start.START_
    Public pkt_Sequence As Integer
    Public FromEth As Boolean
    Public ethsource As String
    ''' <summary>
    ''' The whole message, set on its last frame; Nothing on the frames before.
    ''' </summary>
    Public message_data() As Byte
    Private priority, flags, routing, node As Integer

    ''' <summary>
    ''' Frames gathered so far per message, keyed by the identifier without its linking bits.
    ''' </summary>
    Private Shared fragments As New Dictionary(Of Integer, List(Of Byte))

    Public Property pkt_Identifier As Integer
        Get
            Return (priority << 27) Or ((cmd And &HFF) << 19) Or (flags << 16) Or (routing << 13) Or
                (node << 5) Or (pkt_Start << 4) Or (15 - pkt_Sequence)
        End Get
        Set(ByVal value As Integer)
            priority = (value >> 27) And 3
            cmd = (value >> 19) And &HFF
            flags = (value >> 16) And 7
            routing = (value >> 13) And 7
            node = (value >> 5) And &HFF
            pkt_Start = (value >> 4) And 1
            pkt_Sequence = 15 - (value And 15)
        End Set
    End Property

    ''' <summary>
    ''' A broadcast carries the sender (SrcNode -1 is this network's address), a unicast its
    ''' destination node.
    ''' </summary>
    Public Sub BuildPacket(ByVal hdr As LCheader, ByVal data() As Byte)
        priority = hdr.Priority
        cmd = hdr.Command
        flags = hdr.Flags
        If hdr.DestBroadcast Then
            routing = ROUTING_EXPLICITBROADCAST
            node = hdr.SrcNode
            If node = -1 Then node = CType(network, LumaCanNetwork).SourceAddress
        Else
            routing = ROUTING_NONROUTED
            node = hdr.DestNode
        End If
        node = node And &HFF
        pkt_Start = t_start.START_
        pkt_Sequence = 0
        pkt_Data = data
    End Sub

    ''' <summary>
    ''' Decodes the frame set through pkt_Identifier and pkt_Data.
    ''' </summary>
    Public Overloads Sub process_packet()
        SourceID = node
        If routing <= 2 Then DestID = node Else DestID = 255

        Dim key As Integer = pkt_Identifier And Not &H1F
        SyncLock fragments
            If pkt_Start = t_start.START_ Then fragments(key) = New List(Of Byte)
            If fragments.ContainsKey(key) Then
                fragments(key).AddRange(pkt_Data)
                If pkt_Sequence = 0 Then
                    message_data = fragments(key).ToArray
                    fragments.Remove(key)
                End If
            End If
        End SyncLock

        Raw = pkt_Identifier.ToString("X8") & "," & pkt_Data.Length
        For Each b As Byte In pkt_Data
            Raw &= "," & b
        Next
        Text = [Enum].GetName(GetType(t_cmd), cmd)
        If Text = "" Then Text = "CMD " & cmd.ToString("X2")
    End Sub

    ''' <summary>
    ''' Reads back a line written by ShortString: the last column is Raw.
    ''' </summary>
    Public Sub ParseShortString(ByVal str As String)
        Dim cols() As String = str.Split(";"c)
        Dim fields() As String = cols(cols.Length - 1).Trim.Split(","c)
        DateTime.TryParse(cols(0).Trim, pkttime)
        pkt_Identifier = Convert.ToInt32(fields(0), 16)
        ReDim pkt_Data(CInt(fields(1)) - 1)
        For i As Integer = 0 To pkt_Data.Length - 1
            pkt_Data(i) = CByte(fields(i + 2))
        Next
        process_packet()
    End Sub

    ''' <summary>
    ''' Property messages are: address length n, n address bytes, then the value.
    ''' </summary>
    Public ReadOnly Property propertyaddress As Byte()
        Get
            Return message_data.Skip(1).Take(message_data(0)).ToArray
        End Get
    End Property

    Public ReadOnly Property PropertyValue As Byte()
        Get
            Return message_data.Skip(1 + message_data(0)).ToArray
        End Get
    End Property

    Public Sub New(ByVal net As GenericNetwork)
        MyBase.New(net)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
End Class
