''' <summary>
''' One Lumanet serial frame: command, its complement, data count n, then n data bytes. It is fed a
''' byte at a time through process_packet or built with BuildPacket.
''' </summary>
Public Class LumanetPacket
    Inherits GenericPacket

    Public Shared HasToken As Integer
    ''' <summary>
    ''' The last memory transfer request seen; memory packets answer it.
    ''' </summary>
    Private Shared lastmemreq As LumanetPacket
    Public PktDelay As Byte
    Public Next_P_state As P_state
    Private bytes As New List(Of Byte)

    Public Enum P_state
        P_cmd
        P_cmd_comp
        P_count
        P_data
        P_done
        P_error
    End Enum

    Public Shadows Enum t_cmd
        CMD_REQUEST_PANEL_ID = &H10
        CMD_RESP_PANEL_ID = &H11
        CMD_BUTTON_PRESS = &H20
        CMD_LED_UPDATE = &H21
        CMD_DIGITAL_INSTRUMENTS = &H22
        CMD_REQ_MEM_XFER = &H30
        CMD_MEMORY_PACKET = &H31
        CMD_EXTENDED_REMOTE_DATABASE = &H40
        CMD_EXTENDED_REMOTE_PROPERTY = &H41
    End Enum

    Public Sub BuildPacket(ByVal command As t_cmd, ByVal addcrc As check_type, ByVal data() As Byte)
        Start_Packet()
        For Each b As Byte In New Byte() {command, (Not command) And &HFF, data.Length}.Concat(data)
            process_packet(b)
        Next
    End Sub

    Public Property Packet As Byte()
        Get
            Return bytes.ToArray
        End Get
        Set(ByVal value As Byte())
            bytes = New List(Of Byte)(value)
            Raw = BitConverter.ToString(value)
        End Set
    End Property

    Public ReadOnly Property Length As Integer
        Get
            Return bytes.Count
        End Get
    End Property

    Public Overrides Sub Start_Packet()
        MyBase.Start_Packet()
        Next_P_state = P_state.P_cmd
        bytes = New List(Of Byte)
        datacount = 0
    End Sub

    Public Overrides Function process_packet(ByRef data As Byte) As Boolean
        bytes.Add(data)
        Select Case Next_P_state
            Case P_state.P_cmd
                cmd = data
                Next_P_state = P_state.P_cmd_comp
            Case P_state.P_cmd_comp
                If data = ((Not cmd) And &HFF) Then Next_P_state = P_state.P_count Else Next_P_state = P_state.P_error
            Case P_state.P_count
                datacount = data
                If datacount = 0 Then Next_P_state = P_state.P_done Else Next_P_state = P_state.P_data
            Case P_state.P_data
                packetdata(bytes.Count - 4) = data
                If bytes.Count - 3 = datacount Then Next_P_state = P_state.P_done
        End Select
        Raw = BitConverter.ToString(bytes.ToArray)
        If Next_P_state = P_state.P_done Then Decode()
        Return Next_P_state <> P_state.P_done And Next_P_state <> P_state.P_error
    End Function

    Public Overrides Function valid_packet() As Boolean
        Return Next_P_state = P_state.P_done
    End Function

    Private Sub Decode()
        dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Type = packetdata(0)
        dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Target = packetdata(1)
        dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Source = packetdata(2)
        If datacount > 0 Then DestID = packetdata(0)
        Select Case cmd
            Case t_cmd.CMD_REQUEST_PANEL_ID
                CType(network, LumaNetwork).PannelrequestID = packetdata(0)
            Case t_cmd.CMD_RESP_PANEL_ID
                SourceID = PannelrequestID
            Case t_cmd.CMD_REQ_MEM_XFER
                lastmemreq = Me
        End Select
        Text = [Enum].GetName(GetType(t_cmd), cmd)
        If Text = "" Then Text = "CMD " & cmd.ToString
    End Sub

    ''' <summary>
    ''' The panel that the last panel-ID request on this network asked for.
    ''' </summary>
    Public ReadOnly Property PannelrequestID As Integer
        Get
            Return CType(network, LumaNetwork).PannelrequestID
        End Get
    End Property

    ''' <summary>
    ''' A memory transfer request is count, node, mode, block high, block low; a memory packet
    ''' carries those of the request it answers.
    ''' </summary>
    Private ReadOnly Property memreq As LumanetPacket
        Get
            If cmd = t_cmd.CMD_REQ_MEM_XFER Then Return Me
            Return lastmemreq
        End Get
    End Property

    Public ReadOnly Property Memory_targetID As Integer
        Get
            Return memreq.packetdata(1)
        End Get
    End Property

    Public ReadOnly Property Memory_Mode As Integer
        Get
            Return memreq.packetdata(2)
        End Get
    End Property

    Public ReadOnly Property Memory_Block As Integer
        Get
            Return memreq.packetdata(3) * 256 + memreq.packetdata(4)
        End Get
    End Property

    ''' <summary>
    ''' Digital instruments data: line select in byte 1, the text after it.
    ''' </summary>
    Public ReadOnly Property LCDtext As String
        Get
            Return System.Text.Encoding.ASCII.GetString(packetdata, 2, Math.Max(0, datacount - 2))
        End Get
    End Property

    ''' <summary>
    ''' Panel-ID reply: device type, master, then the revision's major and minor byte.
    ''' </summary>
    Public ReadOnly Property nodetypetxt As String
        Get
            Return [Enum].GetName(GetType(t_devtype), CInt(dataunion.devtype))
        End Get
    End Property

    Public ReadOnly Property revision As String
        Get
            Return packetdata(2) & "." & packetdata(3)
        End Get
    End Property

    Public Sub New(ByVal net As GenericNetwork)
        MyBase.New(net)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
End Class
