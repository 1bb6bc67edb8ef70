' Decodes one bus frame at a time from a character stream captured by a sniffer, and can also
' build a forward frame from field values. Start_Packet resets the parser, then process_packet is
' called once per received character until it returns True. Characters arrive in this order: an
' 8-digit hex start time, the frame bits as "1"/"0", a terminator, an 8-digit hex end time and a
' 4-digit hex variance. The Shared fields Querypacket, DTR, DTR1 and Last_End carry state from one
' packet to the next, so packets must be processed in capture order. cmd_statetxt turns the
' decoded bytes into Raw and Text.
Imports System.Text

Public Class SectorPacket
    Inherits GenericPacket
    ''' <summary>
    ''' TextAddress names a device-type address by looking up its low nibble here.
    ''' </summary>
    Friend Enum SectornetDeviceType
        OSC = &H2
        Switch = &H3
        PhotocellIR = &H4
        Ballast = &H5
    End Enum
    Enum E_AddrType
        E_Short
        E_Device_Type
        E_Group
        E_Broadcast
        E_BroadcastSpecial
        E_Device_Response
        E_Unknown
    End Enum
    ''' <summary>
    ''' PacketType compares This_P_State, the state being handled by the current process_packet
    ''' call, with Next_P_state to tell whether the bits are still arriving.
    ''' </summary>
    Private This_P_State As P_state
    Private Save_P_State As P_state
    ''' <summary>
    ''' process_packet moves through these states in order: start time, data bits, end time, end
    ''' variance, done. The p_HWerr states and P_error are a detour taken after a frame error or a
    ''' bad bit count.
    ''' </summary>
    Public Enum P_state
        p_data = 1
        p_done = 2
        p_START_TIME = 4
        p_END_TIME = 5
        p_END_VAR = 9
        p_HWerr1 = 6
        p_HWerr2 = 7
        p_HWerr3 = 8
        P_error = 255
    End Enum
    ''' <summary>
    ''' Counts the bits received so far. Only 21 (forward frame) and 13 (backward frame) are
    ''' decoded.
    ''' </summary>
    Private i_length As Int16
    ''' <summary>
    ''' Indices 1 to 3 hold the frame. In a forward frame, (1) is the address byte, (2) the data
    ''' byte and (3) the 4-bit CRC. In a backward frame, (1) is the data byte and (2) the CRC.
    ''' </summary>
    Private i_data_store(4) As Byte
    Private i_Addressing As Byte
    ''' <summary>
    ''' Bit accumulator: each "1"/"0" shifts in at the low end, so the first bit received ends up
    ''' most significant.
    ''' </summary>
    Private i_loadstorage As UInt32
    ''' <summary>
    ''' Reported as the third byte of Data and as bit 7 of the third byte of get_can_tx_data.
    ''' </summary>
    Private i_Back_packet_expected As Boolean
    Public Enum t_FrameType
        Unknown
        Forward
        Backwards
        Nack
        Error_frame
    End Enum
    ''' <summary>
    ''' Frame errors and NACKs are recognised by cmd alone. Otherwise the result is Unknown only
    ''' while both the current and the next state are p_data, that is, while bits are still
    ''' streaming in.
    ''' </summary>
    Public ReadOnly Property PacketType() As t_FrameType
        Get
            If cmd = GenericPacket.t_cmd.FRAME_ERROR Then Return t_FrameType.Error_frame
            If cmd = t_cmd.NACKED_CMD_PACKET Then Return t_FrameType.Nack
            If (This_P_State <> P_state.p_data) Or (Next_P_state <> P_state.p_data) Then
                If cmd = t_cmd.BACK_PACKET Then Return t_FrameType.Backwards
                Return t_FrameType.Forward
            End If

            Return t_FrameType.Unknown
        End Get
    End Property
    ''' <summary>
    ''' Forward frames carry data in store(2) and backward frames in store(1). Any other frame type
    ''' yields 0.
    ''' </summary>
    Public ReadOnly Property Data_pkt() As Byte
        Get
            Dim o As Byte = 0
            If Me.PacketType = t_FrameType.Forward Then o = i_data_store(2)
            If Me.PacketType = t_FrameType.Backwards Then o = i_data_store(1)
            Return o
        End Get
    End Property
    Public ReadOnly Property Crc_pkt() As Byte
        Get
            Dim o As Byte = 0
            If Me.PacketType = t_FrameType.Forward Then o = i_data_store(3)
            If Me.PacketType = t_FrameType.Backwards Then o = i_data_store(2)
            Return o
        End Get
    End Property

    ''' <summary>
    ''' The S bit is bit 0 of the address byte. It is 0 for direct arc power control and 1 for an
    ''' ordinary command.
    ''' </summary>
    Public ReadOnly Property S_pkt() As Byte
        Get
            Return (i_data_store(1) And &H1S)
        End Get
    End Property
    ''' <summary>
    ''' The Y bit is bit 7 of the address byte. It is 0 for a short address.
    ''' </summary>
    Public ReadOnly Property Y_pkt() As Byte
        Get
            Return (i_data_store(1) And &H80S) / &H80S
        End Get
    End Property
    ''' <summary>
    ''' Bits 7 to 1 of the address byte shifted down. For example, 0xA3 gives 0x51.
    ''' </summary>
    Public ReadOnly Property Address_pkt() As Byte
        Get
            Return (i_data_store(1) And &HFES) / 2S
        End Get
    End Property
    Enum t_memxfer
        CMD_MEM_XFER_EEPROM = 2
        CMD_MEM_XFER_EOT = 3
        CMD_MEM_XFER_DOWNLOAD = 4
        CMD_MEM_XFER_UPLOAD = 5
        CMD_MEM_XFER_FLASH = 7
        CMD_MEM_XFER_COMPLETE = 8
    End Enum

    ''' <summary>
    ''' Forward frames are classified from the Y bit and the address bits, checked in the order
    ''' shown, so the first match wins. For example, special command addresses 0x50 to 0x5F have bit
    ''' 5 clear and bit 4 set, so they come out as E_BroadcastSpecial.
    ''' </summary>
    Public ReadOnly Property AddressType() As E_AddrType
        Get
            Select Case PacketType
                Case t_FrameType.Forward
                    If Y_pkt = 0 Then Return E_AddrType.E_Short
                    If Address_pkt = &H7F Then Return E_AddrType.E_Broadcast
                    If (Address_pkt And &H20S) = &H20S Then Return E_AddrType.E_Group
                    If (Address_pkt And &H10S) = &H10S Then Return E_AddrType.E_BroadcastSpecial
                    Return E_AddrType.E_Device_Type
                Case t_FrameType.Backwards
                    Return E_AddrType.E_Device_Response
                Case Else
                    Return E_AddrType.E_Unknown
            End Select
        End Get

    End Property
    ''' <summary>
    ''' The last forward frame parsed. The next 13-bit backward frame takes it as the query it
    ''' answers and clears it. A frame error only reads it.
    ''' </summary>
    Shared Querypacket As SectorPacket
    Public MyQueried_Pkt As SectorPacket
    ''' <summary>
    ''' DTR and DTR1 hold the most recent values written on the bus by S_DTR and S_SET_DTR1, shared
    ''' across all packets.
    ''' </summary>
    Shared DTR As Byte
    ''' <summary>
    ''' MyDTR and MyDTR1 are copied by Start_Packet before this packet can change the shared values,
    ''' so the property texts show the values in force when the command was sent.
    ''' </summary>
    Public MyDTR As Byte
    Shared DTR1 As Byte
    Public MyDTR1 As Byte
    Public Next_P_state As P_state
    Private Start_time_str As String
    ''' <summary>
    ''' End time of the previous packet, used to work out Front_idle_time.
    ''' </summary>
    Private Shared Last_End As Double
    Private MyLast_End As Double
    Private End_Variance_str As String
    Private Edgecount As Integer
    Private Lastbit As Byte
    Private End_Time_str As String
    Public End_time As Double
    ''' <summary>
    ''' Start_time and End_time are the raw hex counter values divided by 1250.
    ''' </summary>
    Public Start_time As Double
    ''' <summary>
    ''' Gap between the end of the previous packet and the start of this one, in the same units as
    ''' Start_time.
    ''' </summary>
    Public Front_idle_time As Double

    ''' <summary>
    ''' Returns "source,dest,label". For example, a short-addressed frame with address 4 gives
    ''' "-1,5,A 5".
    ''' </summary>
    Public Overrides Function TextAddress() As String
        Dim s As String
        Select Case Me.AddressType
            Case E_AddrType.E_Broadcast
                s = "Broadcast"
            Case E_AddrType.E_BroadcastSpecial
                s = "Broadcast"
            Case E_AddrType.E_Device_Type
                ' Enum.GetName returns Nothing for an undefined nibble, and the concatenation then
                ' leaves just "D ".
                s = "D " + [Enum].GetName(GetType(SectornetDeviceType), Me.Address_pkt And &HF)
            Case E_AddrType.E_Group
                s = "G " + (&H1FS And Me.Address_pkt).ToString
            Case E_AddrType.E_Short
                ' For a short address, DestID was set to Address_pkt + 1 during parsing.
                s = "A " + Me.DestID.ToString
            Case E_AddrType.E_Device_Response
                s = "Response"
            Case Else
                s = ""
        End Select

        Return Me.SourceID.ToString + "," + Me.DestID.ToString + "," + s
    End Function
    ''' <summary>
    ''' Code layout used by process_packet and set_cmd. Ordinary commands are 0x100 plus the data
    ''' byte. Special commands are 0x200 plus the low nibble of the address, plus 0x10 when S is 0.
    ''' 0x300 is direct arc power control and 0x400 is a backward frame.
    ''' </summary>
    Enum t_cmd
        NACKED_CMD_PACKET = &H10
        BACK_PACKET = &H400
        DIRECT_ARC_POWER_CONTROL = &H300
        OFF = &H100
        UP = &H101
        DOWN = &H102
        STEP_UP = &H103
        STEP_DOWN = &H104
        RECALL_MAX_LEVEL = &H105
        RECALL_MIN_LEVEL = &H106
        STEP_DOWN_AND_OFF = &H107
        ON_AND_STEP_UP = &H108
        RELEASE_OVERRIDE = &H10A
        LOCATE_ENABLE = &H10B
        LOCATE_DISABLE = &H10C
        SET_TO_PARTITION_B = &H10D
        INITIATE_BLINK_WARD = &H10E
        RESTORE_FACTORY_DEFAULTS = &H120
        STORE_ACTUAL_LEVEL_IN_THE_DTR = &H121
        RESET = &H122
        STORE_THE_DTR_AS_MAX_LEVEL = &H12A
        STORE_THE_DTR_AS_MIN_LEVEL = &H12B
        STORE_THE_DTR_AS_SYSTEM_FAILURE_LEVEL = &H12C
        STORE_THE_DTR_AS_POWER_ON_LEVEL = &H12D
        STORE_THE_DTR_AS_FADE_TIME = &H12E
        STORE_THE_DTR_AS_FADE_RATE = &H12F
        STORE_DTR_AS_PROPERTY_AT_DTR1 = &H130
        STORE_DTR_AS_OUTPUT = &H131
        STORE_DTR_AS_OVERRIDE_FADE_RATE = &H132
        STORE_DTR_AS_SHORT_ADDRESS = &H180
        QUERY_NET_STATUS = &H190
        QUERY_DEVICE_STATUS = &H191
        QUERY_LAMP_FAILURE = &H192
        QUERY_LAMP_POWER_ON = &H193
        QUERY_LIMIT_ERROR = &H194
        QUERY_RESET_STATE = &H195
        QUERY_MISSING_SHORT_ADDRESS = &H196
        QUERY_VERSION_NUMBER = &H197
        QUERY_CONTENT_DTR = &H198
        QUERY_DEVICE_TYPE = &H199
        QUERY_POWER_FAILURE = &H19B
        QUERY_CONTENT_DTR1 = &H19C
        QUERY_CHANGE_OF_PROPERTY = &H19D
        QUERY_CHANGE_OF_STATE = &H19E
        QUERY_DUPLICATE_SNID = &H19F
        QUERY_ACTUAL_LEVEL = &H1A0
        QUERY_MAX_LEVEL = &H1A1
        QUERY_MIN_LEVEL = &H1A2
        QUERY_POWER_ON_LEVEL = &H1A3
        QUERY_SYSTEM_FAILURE_LEVEL = &H1A4
        QUERY_FADE_TIME_RATE = &H1A5
        QUERY_OVERRIDE = &H1A6
        QUERY_INPUT_STATE = &H1A7
        QUERY_OUTPUT_STATE = &H1A8
        QUERY_NEXT_INPUT_STATE = &H1A9
        QUERY_GROUPS_0_7 = &H1C0
        QUERY_GROUPS_8_15 = &H1C1
        QUERY_PROPERTY_at_DTR1 = &H1C6
        QUERY_GROUPS_16_23 = &H1C7
        QUERY_GROUPS_24_32 = &H1C8
        QUERY_BALLAST_WATTAGE = &H1C9
        APPLICATION_EXTENDED = &H1E0
        ADD_TO_GROUP_16_31 = &H140
        REMOVE_FROM_GROUP_16_31 = &H150
        ADD_TO_GROUP = &H160
        REMOVE_FROM_GROUP = &H170
        APP_CMD_AF = &H1AF
        APP_CMD_AE = &H1AE
        APP_CMD_AD = &H1AD
        APP_CMD_AC = &H1AC
        APP_CMD_AB = &H1AB
        APP_CMD_AA = &H1AA

        'Special
        S_TERMINATE = &H200
        S_DTR = &H201
        S_INITIALIZE = &H202
        S_COMPARE = &H204
        S_WITHDRAW = &H205
        S_TIMEOFDAY = &H206
        S_SET_LOAD_SHED = &H207
        S_SEARCHADDRH = &H208
        S_SEARCHADDRM = &H209
        S_SEARCHADDRL = &H20A
        S_PGM_SHORT_ADDRESS = &H20B
        S_VERIFY_SHORT_ADDRESS = &H20C
        S_QUERY_SHORT_ADDRESS = &H20D
        S_SET_DTR1 = &H20F
        S_SET_FIRE_LEVEL2 = &H219
    End Enum
    ''' <summary>
    ''' Lookup table for the 4-bit CRC. Each nibble is XORed into the running value and then mapped
    ''' through the table.
    ''' </summary>
    Private Crc4Table As Byte() = {0, 3, &H6, &H5, &HC, &HF, _
                            &HA, &H9, &HB, &H8, &HD, _
                            &HE, &H7, &H4, &H1, &H2}
    ''' <summary>
    ''' Adds every t_cmd name from OFF to BACK_PACKET to the base list, keyed by value. Values with
    ''' no name are skipped. Dictionary.Add raises an exception if a key is already present, so the
    ''' base list must not use these codes.
    ''' </summary>
    Public Overrides ReadOnly Property Filterlist() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            Dim rv As Dictionary(Of Integer, String) = MyBase.Filterlist
            Dim s As String
            For o As Integer = t_cmd.OFF To t_cmd.BACK_PACKET
                s = [Enum].GetName(GetType(t_cmd), o)
                If Not s = "" Then rv.Add(o, s)
            Next
            Return rv
        End Get
    End Property
    ''' <summary>
    ''' The getter returns address, data, back-expected flag and CRC. The data byte is reported only
    ''' for codes 0x200 and above, because in ordinary commands the data byte is the opcode itself.
    ''' </summary>
    Public Overrides Property Data() As Byte()
        Get
            Dim rv(3) As Byte
            rv(0) = Me.Address_pkt
            If Me.cmd >= &H200 Then
                rv(1) = Me.Data_pkt
            Else
                rv(1) = &H0S
            End If
            ' CByte of a Boolean gives 255 for True and 0 for False.
            rv(2) = CByte(Me.i_Back_packet_expected)
            rv(3) = Me.Crc_pkt
            Return rv
        End Get
        Set(ByVal value As Byte())
            ' Places a 7-bit address in bits 7 to 1 and keeps the S bit. value(0) must be 127 or
            ' less so the shifted sum still fits in a byte.
            If value.Count > 0 Then
                i_data_store(1) = (i_data_store(1) And &H1S) + (value(0) * 2)
            End If

            If value.Count > 1 Then
                If Me.PacketType = t_FrameType.Forward Then i_data_store(2) = value(1)
                If Me.PacketType = t_FrameType.Backwards Then i_data_store(1) = value(1)
            End If

            ' When the flag byte is absent, the back packet is marked as expected.
            If value.Count > 2 Then
                If value(2) > 0 Then
                    i_Back_packet_expected = True
                Else
                    i_Back_packet_expected = False
                End If
            Else
                i_Back_packet_expected = True
            End If
            ' cmd must already be set, because set_cmd re-encodes it into the bytes. For special
            ' commands this replaces the address from value(0), and for ordinary commands it
            ' replaces the data from value(1). set_cmd throws for BACK_PACKET or codes below OFF.
            Me.set_cmd(Me.cmd)
            Dim Calc_crc As Byte
            ' A supplied CRC is stored as given. Otherwise it is computed over the four nibbles of
            ' store(1) and store(2), high nibble first, starting from 0.
            If value.Count > 3 Then
                Calc_crc = value(3)
            Else
                Calc_crc = &H0S
                Calc_crc = Crc4Table(Calc_crc Xor CByte((i_data_store(1) >> 4) And &HFS))
                Calc_crc = Crc4Table(Calc_crc Xor CByte(i_data_store(1) And &HFS))
                Calc_crc = Crc4Table(Calc_crc Xor CByte((i_data_store(2) >> 4) And &HFS))
                Calc_crc = Crc4Table(Calc_crc Xor CByte(i_data_store(2) And &HFS))
            End If

            If Me.PacketType = t_FrameType.Forward Then i_data_store(3) = Calc_crc
            If Me.PacketType = t_FrameType.Backwards Then i_data_store(2) = Calc_crc
            ' Called for its side effect of rebuilding Raw from the new bytes.
            Me.cmd_statetxt()
        End Set
    End Property
    ''' <summary>
    ''' Start_time * 1250 / 12 is the raw counter divided by 12. For example, raw 0x4B0 (1200)
    ''' displays as "000100.000us".
    ''' </summary>
    Public Overrides ReadOnly Property timestring() As String
        Get
            Return (Me.Start_time * 1250 / 12).ToString("000000.000us") + " Idle=" + Me.Front_idle_time.ToString("000.00te")
        End Get
    End Property
    ''' <summary>
    ''' True only while Next_P_state still has its default value 0, which no P_state member uses.
    ''' This applies to a packet built through Data; a fully parsed packet ends at p_done.
    ''' </summary>
    Public Overrides Function valid_packet() As Boolean
        Return (Next_P_state = 0)
    End Function
    ''' <summary>
    ''' Returns address byte, data byte and CRC, plus a fourth byte left at 0.
    ''' </summary>
    Public Function get_can_tx_data() As Byte()
        Dim rv(3) As Byte
        rv(0) = i_data_store(1)
        rv(1) = i_data_store(2)
        rv(2) = i_data_store(3)
        ' The CRC uses only the low nibble, so bit 7 is free to carry the back-expected flag.
        If Me.i_Back_packet_expected Then rv(2) = rv(2) Or &H80S
        Return rv
    End Function
    ''' <summary>
    ''' Encodes a t_cmd value into store(1) and store(2), the inverse of the decoding in
    ''' process_packet.
    ''' </summary>
    Public Sub set_cmd(ByVal mycmd As Integer)

        Me.cmd = mycmd
        If Me.cmd = t_cmd.BACK_PACKET Or Me.cmd < t_cmd.OFF Then Throw New Exception("Cannot make Packet :" + Me.cmd_statetxt)

        If Me.cmd = t_cmd.DIRECT_ARC_POWER_CONTROL Then
            i_data_store(1) = i_data_store(1) And &HFES
        ElseIf Me.cmd >= t_cmd.S_TERMINATE Then
            ' For example, S_DTR (0x201) gives (0x50 + 1) * 2 + 1 = 0xA3, and S_SET_FIRE_LEVEL2
            ' (0x219) gives 0x59 * 2 + 0 = 0xB2.
            i_data_store(1) = ((&H50S + (Me.cmd And &HFS)) * 2) + If((Me.cmd And &H10S) = 0, 1, 0)
        Else
            i_data_store(1) = i_data_store(1) Or &H1S
            ' Sets S to 1 and writes the opcode. For example, QUERY_ACTUAL_LEVEL (0x1A0) gives
            ' data 0xA0.
            i_data_store(2) = Me.cmd And &HFFS
        End If

    End Sub
    ''' <summary>
    ''' Must run before the first process_packet call: it clears the per-packet buffers and counters
    ''' and sets the parser to expect the start time.
    ''' </summary>
    Public Overrides Sub Start_Packet()
        MyBase.Start_Packet()
        Me.Raw = "S"
        Me.Text = ""
        Me.Next_P_state = P_state.p_START_TIME
        Me.i_loadstorage = &H0S
        Me.i_length = 0
        Me.SourceID = 0
        Me.Start_time_str = ""
        Me.End_Time_str = ""
        Me.End_Variance_str = ""
        Me.Lastbit = Asc("1"c)
        Me.Edgecount = 0
        Me.MyDTR = DTR
        Me.MyDTR1 = DTR1
    End Sub

    ''' <summary>
    ''' Consumes one captured character, advances the state machine, and returns True once the
    ''' variance digits are complete. At that point Text holds the decoded description.
    ''' </summary>
    Public Overrides Function process_packet(ByRef data As Byte) As Boolean
        This_P_State = Next_P_state
        Select Case This_P_State
            ' After an error, characters are kept in Raw until an "I", which resumes with the
            ' end-time field.
            Case P_state.P_error
                Me.Raw = Me.Raw & Chr(data)
                If data = Asc("I"c) Then
                    Me.Next_P_state = P_state.p_END_TIME
                    Me.End_Time_str = ""
                End If
            Case P_state.p_data
                Select Case data
                    Case Asc("1"c)
                        Edgecount = Edgecount + 1
                        i_length = i_length + 1
                        ' Shifts one bit in. For example, "1","0","1" gives 0b101 = 5 after three
                        ' calls.
                        i_loadstorage = (i_loadstorage * 2) + 1

                        Next_P_state = P_state.p_data
                        Me.Raw &= Chr(data)
                    Case Asc("0"c)
                        Edgecount = Edgecount + 1
                        i_length = i_length + 1
                        i_loadstorage = (i_loadstorage * 2)
                        Next_P_state = P_state.p_data
                        Me.Raw &= Chr(data)
                    ' On a frame error the bits are dropped. If the pending query was
                    ' short-addressed, the source is taken as the device it addressed.
                    Case Asc("E"c) 'Frame error
                        Me.cmd = GenericPacket.t_cmd.FRAME_ERROR
                        Me.Text = cmd_statetxt()
                        Me.Next_P_state = P_state.p_HWerr1
                        Me.Raw &= Chr(data)
                        Me.DestID = -1
                        Me.SourceID = -1
                        If Not Querypacket Is Nothing Then
                            If (Querypacket.AddressType = E_AddrType.E_Short) Then
                                Me.SourceID = Querypacket.DestID
                            End If
                        End If

                    Case Asc("N"c)
                        Me.Raw &= Chr(data)
                        Me.cmd = t_cmd.NACKED_CMD_PACKET
                        Me.Next_P_state = P_state.p_END_TIME

                        ' A NACKed 21-bit frame is unpacked the same way as a forward frame, so
                        ' cmd_statetxt can display and CRC-check it.
                        Select Case i_length
                            Case 21
                                i_data_store(1) = (i_loadstorage >> 12) And &HFFs
                                i_data_store(2) = (i_loadstorage >> 4) And &HFFs
                                i_data_store(3) = (i_loadstorage) And &HFs
                        End Select


                    ' "I" ends the bit stream. The bit count decides whether this is a forward
                    ' frame (21 bits) or a backward frame (13 bits).
                    Case Asc("I"c) 'Still waiting on Back packet
                        Me.Next_P_state = P_state.p_END_TIME

                        Select Case i_length
                            ' The top bit (bit 20) is dropped. Bits 19 to 12 are the address, bits
                            ' 11 to 4 the data and bits 3 to 0 the CRC.
                            Case 21
                                i_data_store(1) = (i_loadstorage >> 12) And &HFFs
                                i_data_store(2) = (i_loadstorage >> 4) And &HFFs
                                i_data_store(3) = (i_loadstorage) And &HFs
                                ' Addresses 0x50 to 0x5F are special commands. For example,
                                ' address 0x51 with S = 1 decodes as 0x201, S_DTR.
                                If (Address_pkt And &H70S) = &H50S Then
                                    Me.cmd = t_cmd.S_TERMINATE + (Address_pkt And &HFS)
                                    If Me.S_pkt = 0 Then Me.cmd += &H10S

                                ElseIf Me.S_pkt = 0 Then
                                    Me.cmd = t_cmd.DIRECT_ARC_POWER_CONTROL
                                Else
                                    ' Opcodes 0x40 to 0x7F lose their low nibble, so all group
                                    ' numbers share one code, and anything above 0xE0 folds into
                                    ' 0xE0. For example, data 0x65 decodes as 0x160, ADD_TO_GROUP.
                                    Me.cmd = i_data_store(2)
                                    If Me.cmd >= &H40S And Me.cmd <= &H7FS Then
                                        Me.cmd = Me.cmd And &HF0S
                                    End If
                                    If Me.cmd > &HE0S Then
                                        Me.cmd = &HE0S
                                    End If
                                    Me.cmd = Me.cmd + &H100S
                                End If
                                ' Remembered so the following backward frame can be linked to this
                                ' query.
                                Querypacket = Me
                                Me.MyQueried_Pkt = Nothing
                                If Me.AddressType = E_AddrType.E_Short Then
                                    ' Short addresses are shown 1-based.
                                    Me.DestID = Me.Address_pkt + 1
                                ElseIf Me.AddressType = E_AddrType.E_Group Then
                                ElseIf Me.AddressType = E_AddrType.E_Device_Type Then
                                End If
                                Me.SourceID = -1
                            ' Backward frame: bit 12 is dropped, bits 11 to 4 are the data and
                            ' bits 3 to 0 the CRC.
                            Case 13
                                i_data_store(1) = (i_loadstorage >> 4) And &HFFs
                                i_data_store(2) = (i_loadstorage) And &HFs
                                Me.cmd = t_cmd.BACK_PACKET
                                Me.DestID = -1
                                If Not Querypacket Is Nothing Then

                                    If (Querypacket.AddressType = E_AddrType.E_Short) Then
                                        Me.SourceID = Querypacket.DestID
                                    Else
                                        Me.SourceID = -1
                                    End If
                                    Me.MyQueried_Pkt = Querypacket
                                    Querypacket = Nothing
                                Else
                                    ' With no pending query, a placeholder marked NO_QUERY keeps
                                    ' MyQueried_Pkt non-null for Isfilter.
                                    Me.MyQueried_Pkt = New SectorPacket(network)
                                    Me.MyQueried_Pkt.cmd = GenericPacket.t_cmd.NO_QUERY
                                End If
                            ' The end-time state set above is overridden here, so parsing waits in
                            ' P_error for a later "I".
                            Case Else
                                Me.Text = "Bad packet Count"
                                Me.Next_P_state = P_state.P_error
                        End Select
                End Select
            ' After a frame error: one character goes to Raw, the next four form the "Diff" text,
            ' and one more is skipped before P_error.
            Case P_state.p_HWerr1
                Me.Raw &= Chr(data)

                Next_P_state = P_state.p_HWerr2
            Case P_state.p_HWerr2
                Me.End_Time_str &= Chr(data)

                If Len(End_Time_str) < 4 Then
                    Next_P_state = P_state.p_HWerr2
                Else
                    Next_P_state = P_state.p_HWerr3
                    Me.Raw &= " Diff=" + Me.End_Time_str
                End If
            Case P_state.p_HWerr3
                Next_P_state = P_state.P_error
            Case P_state.p_START_TIME

                Start_time_str = Start_time_str & Chr(data)
                If Len(Start_time_str) < 8 Then
                    Next_P_state = P_state.p_START_TIME
                Else
                    Next_P_state = P_state.p_data
                    ' The 8 hex digits are read as an unsigned 32-bit counter.
                    Start_time = Convert.ToUInt32(Start_time_str, 16) / 1250
                    MyLast_End = Last_End
                    ' A start at or before the last end is treated as counter wraparound. For
                    ' example, last end 3435973.0 and start 0.5 give (4294967296 / 1250 -
                    ' 3435973.0) + 0.5 ≈ 1.337.
                    If Start_time > MyLast_End Then
                        Front_idle_time = (Start_time - MyLast_End)
                    Else
                        Front_idle_time = (&H100000000L / 1250 - MyLast_End) + Start_time
                    End If
                End If

            Case P_state.p_END_TIME
                End_Time_str = End_Time_str & Chr(data)
                If Len(End_Time_str) < 8 Then
                    Next_P_state = P_state.p_END_TIME
                Else
                    Next_P_state = P_state.p_END_VAR
                    End_time = Convert.ToUInt32(End_Time_str, 16) / 1250
                    ' Shared, so the next packet measures its idle time from here.
                    Last_End = End_time
                End If

            Case P_state.p_END_VAR
                End_Variance_str = End_Variance_str & Chr(data)
                If Len(End_Variance_str) < 4 Then
                    Next_P_state = P_state.p_END_VAR
                Else
                    Next_P_state = P_state.p_done
                    If Not (Me.cmd = GenericPacket.t_cmd.FRAME_ERROR) Then
                        ' Four hex digits are parsed as a signed 16-bit value, so 8000 to FFFF
                        ' come out negative. This value is averaged per bit edge and divided by
                        ' 24. For example, 0x30 over 21 edges gives about 0.095.
                        Me.Raw = ((Convert.ToInt16(End_Variance_str, 16)) / Edgecount / 24).ToString & Me.Raw

                    End If
                End If
            Case Else
        End Select
        ' Bus-wide DTR tracking is updated only when a packet completes, after MyDTR and MyDTR1
        ' were captured in Start_Packet.
        If (Next_P_state = P_state.p_done) Then

            If Me.cmd = t_cmd.S_DTR Then
                SectorPacket.DTR = Me.Data_pkt
            End If
            If Me.cmd = t_cmd.S_SET_DTR1 Then
                SectorPacket.DTR1 = Me.Data_pkt
            End If
            If Me.cmd = t_cmd.QUERY_PROPERTY_at_DTR1 Then
                ' Each property query steps DTR1 on, wrapping from 255 to 0.
                SectorPacket.DTR1 = (SectorPacket.DTR1 + &H1S) And &HFFS
            End If
            Me.Text = Me.cmd_statetxt
        End If
        Return Next_P_state = P_state.p_done
    End Function
    ''' <summary>
    ''' Rebuilds Raw as a hex and field dump for the frame type, and returns the command description
    ''' that becomes Text.
    ''' </summary>
    Private Function cmd_statetxt() As String
        Dim output As String = ""
        Dim o As New StringBuilder
        Dim Calc_crc As Byte = &H0S
        ' Recomputes the CRC from the received address and data so it can be compared with the
        ' received nibble in store(3).
        Calc_crc = Crc4Table(Calc_crc Xor CByte((i_data_store(1) >> 4) And &HFS))
        Calc_crc = Crc4Table(Calc_crc Xor CByte(i_data_store(1) And &HFS))
        Calc_crc = Crc4Table(Calc_crc Xor CByte((i_data_store(2) >> 4) And &HFS))
        Calc_crc = Crc4Table(Calc_crc Xor CByte(i_data_store(2) And &HFS))

        output = "(Unknown error)"
        Select Case Me.PacketType
            Case t_FrameType.Forward
                o.Append("F (")
                o.Append(i_data_store(1).ToString("X2"))
                o.Append(i_data_store(2).ToString("X2"))
                o.Append(i_data_store(3).ToString("X1"))
                o.Append(") ")
                o.Append(Me.Y_pkt)
                o.Append(",")
                o.Append(Me.Address_pkt)
                o.Append(",")
                o.Append(Me.S_pkt)
                o.Append(",")
                o.Append(Me.Data_pkt)
                o.Append(",")
                o.Append(Me.Crc_pkt)
                If Not (Calc_crc = i_data_store(3)) Then o.Append("(crc error)")

                Me.Raw = o.ToString
                ' GetName returns Nothing for an undefined value, and in VB Nothing compares equal
                ' to "", so lookup falls through to the base enum and then to the numeric form.
                output = [Enum].GetName(GetType(t_cmd), Me.cmd)
                If output = "" Then output = [Enum].GetName(GetType(GenericPacket.t_cmd), Me.cmd)
                If output = "" Then output = "Unknown Cmd=" + Me.cmd.ToString
                Select Case Me.cmd
                    Case t_cmd.DIRECT_ARC_POWER_CONTROL
                        output = output + " Level = " + Me.Data_pkt.ToString()
                    Case t_cmd.S_DTR
                        output = output + " DTR= " + Me.Data_pkt.ToString()
                    Case t_cmd.S_INITIALIZE
                        output = output + " MASK= " + Me.Data_pkt.ToString()
                    Case t_cmd.S_TIMEOFDAY
                        ' The top two bits select the field and the low six bits give its value.
                        ' For example, 0x45 gives "Time Hours=5".
                        Dim InDTR As Integer
                        InDTR = Me.Data_pkt And &HC0S
                        If InDTR = 0 Then
                            output = "Time Min=" + (Me.Data_pkt And &H3FS).ToString()
                        ElseIf InDTR = &H40S Then
                            output = "Time Hours=" + (Me.Data_pkt And &H3FS).ToString
                        ElseIf InDTR = &H80S Then
                            output = "Time DayofWeek=" + (Me.Data_pkt And &H3FS).ToString
                        ElseIf InDTR = &HC0S Then
                            output += " Invalid"
                        End If
                    Case t_cmd.S_SET_LOAD_SHED
                        ' Bit 3 selects fire level (bit 0) over load shed level (bits 1 to 0).
                        If (Me.Data_pkt And &H8S) = &H8S Then
                            output = "SET_FIRE_LEVEL " + (Me.Data_pkt And &H1S).ToString
                        Else
                            output = "SET_LOAD_SHED_LEVEL " + (Me.Data_pkt And &H3S).ToString
                        End If

                    Case t_cmd.S_SEARCHADDRH
                        output = output + " = " + Me.Data_pkt.ToString()
                    Case t_cmd.S_SEARCHADDRM
                        output = output + " = " + Me.Data_pkt.ToString()
                    Case t_cmd.S_SEARCHADDRL
                        output = output + " = " + Me.Data_pkt.ToString()
                    Case t_cmd.S_PGM_SHORT_ADDRESS
                        output = output + " Addr = " + (Me.Data_pkt \ 2).ToString()
                    Case t_cmd.S_SET_DTR1
                        output = output + " = " + Me.Data_pkt.ToString()
                    Case t_cmd.S_SET_FIRE_LEVEL2
                        output = output + " = " + (Me.Data_pkt And &H1S).ToString()
                    Case t_cmd.QUERY_PROPERTY_at_DTR1
                        ' Uses the DTR1 value captured at packet start, before this query's
                        ' increment.
                        output = "Property " + Me.MyDTR1.ToString() + " Queried"
                    Case t_cmd.STORE_DTR_AS_PROPERTY_AT_DTR1
                        output = "Property " + Me.MyDTR1.ToString() + " Set to :" + Me.MyDTR.ToString()
                End Select

            Case t_FrameType.Backwards
                o.Append("B (")
                o.Append(i_data_store(1).ToString("X2"))
                o.Append(i_data_store(2).ToString("X1"))
                o.Append(") ")
                o.Append(Me.Data_pkt)
                o.Append(",")
                o.Append(Me.Crc_pkt)

                Me.Raw = o.ToString
                output = "Data = " + Me.Data_pkt.ToString()
            Case t_FrameType.Error_frame
                ' If the pending query went to a single short address, one device answered.
                ' Otherwise several devices may have answered together and garbled the frame.
                If Not Querypacket Is Nothing Then
                    If (Querypacket.AddressType = E_AddrType.E_Short) Then
                        output = "Frame Error"
                    Else
                        output = "Frame Error (Multiple Devices Responded)"
                    End If

                Else
                    output = "Frame Error"
                End If
            Case t_FrameType.Nack
                output = "NACK"
                If Not (Calc_crc = i_data_store(3)) Then output = "NACK (crc error)"
                o.Append("N (")
                o.Append(i_data_store(1).ToString("X2"))
                o.Append(i_data_store(2).ToString("X2"))
                o.Append(i_data_store(3).ToString("X1"))
                o.Append(") ")
                o.Append(Me.Y_pkt)
                o.Append(",")
                o.Append(Me.Address_pkt)
                o.Append(",")
                o.Append(Me.S_pkt)
                o.Append(",")
                o.Append(Me.Data_pkt)
                o.Append(",")
                o.Append(Me.Crc_pkt)
                Me.Raw = o.ToString
        End Select

        Return output
    End Function

    ''' <summary>
    ''' A backward frame also matches any filter that its query matches. MyQueried_Pkt is always set
    ''' for frames decoded as backward by process_packet.
    ''' </summary>
    Public Overrides Function Isfilter(ByVal Filter As GenericFilter.filteritem) As Boolean

        If cmd = t_cmd.BACK_PACKET Then
            If MyQueried_Pkt.Isfilter(Filter) Then Return (True)
        End If

        Return (MyBase.Isfilter(Filter))
    End Function
    ''' <summary>
    ''' Passes the network to the base class. Backward frames without a query use it to create their
    ''' placeholder.
    ''' </summary>
    Public Sub New(ByVal net As GenericNetwork)
        MyBase.New(net)
    End Sub

    Public Sub New()
    End Sub
End Class
