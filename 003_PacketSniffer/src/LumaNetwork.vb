' Connects to a Lumanet bus through a serial port or an NpcIF port, and turns the received byte
' stream into LumanetPacket objects. The serial port can be used passively or through a smart
' interface that frames its own commands. InitializeNetwork opens the port and restarts the
' receive and transmit workers. On the receive side, DoWork reads bytes, undoes the
' smart-interface framing and passes bus bytes to rxchar, whose state machine builds, timestamps
' and queues packets; ProcessSmartcmd handles interface status and time sync. On the send side,
' Send queues packets under txque and wakes TXWorker, which in non-passive modes sends each
' through Smartsend. ProcessPacket follows the bus between configuration and token passing.
Option Explicit On
Public Class LumaNetwork
    Inherits GenericNetwork

    ''' <summary>
    ''' On the smart interface, SYNC_BYTE starts an interface command or status. A byte equal to
    ''' SYNC_BYTE or ESC_BYTE is carried as ESC_BYTE followed by the byte's bitwise inverse.
    ''' </summary>
    Const SYNC_BYTE As Byte = &HEE
    Const ESC_BYTE As Byte = &HED

    Dim npc As NpcIF
    Public npcAddr As String
    Public npcPort As Integer = 7020

    Public lastcmd As Byte
    ''' <summary>
    ''' Upper 16 bits of the hardware timestamp. Time sync (status 9) sets it, and rxchar puts it
    ''' above the two timestamp bytes it reads.
    ''' </summary>
    Private hightimebyte As UInt32 = 0
    ''' <summary>
    ''' FromFileTimeUtc(0) marks the reference as not yet set. rxchar and ProcessSmartcmd compare
    ''' against it before taking Now() as the reference.
    ''' </summary>
    Private reftime As DateTime = DateTime.FromFileTimeUtc(0)
    ''' <summary>
    ''' Hardware tick count that corresponds to reftime.
    ''' </summary>
    Private reftime_hw As UInt32 = 0


#Region "Serial Port Control"


    Enum i_ifmode
        i_passive = 0
        i_smart = 1
        i_smart_timer = 2
        i_npc_a = 3
        i_npc_b = 4
    End Enum

    Public ifmode As i_ifmode

    ''' <summary>
    ''' Command and data last sent by Smartsend, kept so that a status of 81 can send them again.
    ''' </summary>
    Public lastcmddata() As Byte = {0, 0}
    Friend hastoken As LumanetNode
    Friend lasttoken As LumanetNode
    Public firmwares As New Collections.Specialized.StringDictionary
    Public PannelrequestID As Integer


    Private Shared WithEvents my_inst As LumaNetwork
    Private i_breakcount As Integer
    Private i_invalidcount As Integer
    ''' <summary>
    ''' Mutex object 
    ''' </summary>
    ''' <remarks></remarks>
    Dim intmutex As Object = New Object

#End Region

    Friend WithEvents TXWorker As New System.ComponentModel.BackgroundWorker
    Private m_parent As Form
    ''' <summary>
    ''' Send sets it after queuing and TXWorker waits on it. Being auto-reset, each Set wakes one
    ''' wait.
    ''' </summary>
    Private SignalSend As New System.Threading.AutoResetEvent(False)
    ''' <summary>
    ''' Whether, in smart timer mode, two timestamp bytes follow each packet's compare byte. Status
    ''' codes 1 to 7 clear it and 8 sets it.
    ''' </summary>
    Private Sendingtimestamps As Boolean = True

    Public Overrides Function getNode() As GenericNode
        getNode = New LumanetNode
        getNode.parent = Me
    End Function

    Public Overrides Function getPacket() As GenericPacket
        getPacket = New LumanetPacket(Me)
    End Function
#Region "Send"
    ''' <summary>
    ''' Builds a packet from the command and data bytes and hands it to Send, so it goes out through
    ''' the transmit queue.
    ''' </summary>
    Public Sub sendcmd(ByVal command As LumanetPacket.t_cmd, ByVal addcrc As GenericPacket.check_type, ByVal ParamArray cmd2() As Byte)
        Dim pkta As LumanetPacket = getPacket()
        pkta.BuildPacket(command, addcrc, cmd2)
        Send(pkta)
    End Sub

#End Region

    Public Overrides Sub ProcessPacket(ByVal genpacket As GenericPacket)
        MyBase.ProcessPacket(genpacket)
        If genpacket.GetType IsNot GetType(LumanetPacket) Then Exit Sub

        Dim rxpacket As LumanetPacket = genpacket

        ' Only packets seen while configuring count toward token passing. With the limit of 500,
        ' the 501st such packet enables the alive timer and changes the state.
        If state = network_states.n_config Then
            packetcounter += 1
        End If

        If packetcounter > 500 And state <> network_states.n_tokenpassing Then
            nodealliveTimer.Enabled = True
            state = network_states.n_tokenpassing
        End If

        ' Command 1 puts the network back into configuration, resets the counter and counts a
        ' break. It runs after the check above, so it wins when both apply.
        If rxpacket.cmd = 1 Then
            packetcounter = 0
            breakcount += 1
            state = network_states.n_config
            nodealliveTimer.Enabled = False
        End If

        ' Outside configuration, command 3 counts as invalid; 208 and 245 are matched but change
        ' nothing.
        If state <> network_states.n_config Then
            Select Case rxpacket.cmd
                Case 208
                    'powernodemask

                Case 245
                    'chksumerrors
                Case 3
                    invalidcount += 1
            End Select
        End If


    End Sub

#Region "SerialPort"

    Public Sub InitializeNetwork()
        Select Case ifmode
            Case i_ifmode.i_passive, i_ifmode.i_smart, i_ifmode.i_smart_timer
                Try
                    ' DoWork's serial loop runs only while the port is open, so closing it first
                    ' lets that loop end. The waits pump messages with DoEvents so worker
                    ' completion can be processed on this thread.
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    If BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.CancelAsync()
                        Do While BackgroundWorker1.IsBusy
                            Application.DoEvents()
                        Loop
                    End If

                    SerialPort1.Open()

                    If BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.CancelAsync()
                        Do While BackgroundWorker1.IsBusy
                            BackgroundWorker1.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If
                    BackgroundWorker1.RunWorkerAsync()

                    If TXWorker.IsBusy Then
                        TXWorker.CancelAsync()
                        Do While TXWorker.IsBusy
                            TXWorker.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If

                    TXWorker.RunWorkerAsync()
                    ' Command 6 is sent with data 1 in smart mode and 2 in smart timer mode, the
                    ' mode whose packets carry timestamps.
                    If ifmode = i_ifmode.i_smart Then Smartsend(6, New Byte() {&H1})
                    If ifmode = i_ifmode.i_smart_timer Then Smartsend(6, New Byte() {&H2})

                Catch ex As Exception
                    ' On any failure the port is closed and the workers are asked to stop. The
                    ' caller gets a generic exception that does not carry the original one.
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    If BackgroundWorker1.IsBusy Then BackgroundWorker1.CancelAsync()
                    If TXWorker.IsBusy Then TXWorker.CancelAsync()

                    Throw New Exception("Could not initialize")
                End Try
            Case i_ifmode.i_npc_a, i_ifmode.i_npc_b
                Try
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    npc = New NpcIF
                    npc.npcIpAddr = npcAddr
                    ' NPC A and B select port 1 or 2 on the NpcIF.
                    If ifmode = i_ifmode.i_npc_a Then npc.LumaNetPort = 1
                    If ifmode = i_ifmode.i_npc_b Then npc.LumaNetPort = 2
                    npc.npcPort = npcPort
                    npc.OpenPort()

                    If BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.CancelAsync()
                        Do While BackgroundWorker1.IsBusy
                            BackgroundWorker1.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If
                    BackgroundWorker1.RunWorkerAsync()

                    If TXWorker.IsBusy Then
                        TXWorker.CancelAsync()
                        Do While TXWorker.IsBusy
                            TXWorker.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If
                    TXWorker.RunWorkerAsync()


                Catch ex As Exception
                    ' Unlike the serial path, which only asks the workers to cancel, this path
                    ' waits for both to finish before throwing.
                    If BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.CancelAsync()
                        Do While BackgroundWorker1.IsBusy
                            BackgroundWorker1.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If
                    If TXWorker.IsBusy Then
                        TXWorker.CancelAsync()
                        Do While TXWorker.IsBusy
                            TXWorker.CancelAsync()
                            Application.DoEvents()
                        Loop
                    End If

                    Throw New Exception("Could not initialize")
                End Try

        End Select

    End Sub


    ''' <summary>
    ''' Receive order: command byte, compare byte, then two timestamp bytes in smart timer mode,
    ''' then data until the packet reports itself valid.
    ''' </summary>
    Public Enum rx_states
        Get_CMD
        GET_COMP
        GET_DATA
        GET_TS1
        GET_TS2
    End Enum

    Public Overrides Sub rxchar(ByVal inbyte As Byte)
        ' Static locals keep the half-built packets and the state between calls, one byte per
        ' call. NestedPacket_rx collects the whole packet. Nested_LumanetPacket_tx gets only the
        ' command and compare bytes, and is queued as invalid when they fail its check while the
        ' rx packet accepts them.
        Static NestedPacket_rx As LumanetPacket = getPacket()
        Static Nested_LumanetPacket_tx As LumanetPacket = getPacket()
        Static timestamp As UInt32
        Static rxstate As rx_states

        Select Case rxstate
            Case rx_states.Get_CMD
                Nested_LumanetPacket_tx.process_packet(inbyte)
                NestedPacket_rx.Start_Packet()
                NestedPacket_rx.process_packet(inbyte)
                ' Each byte restarts the rx packet until one moves it to the compare state, so
                ' bytes are skipped until a command byte is accepted.
                If NestedPacket_rx.Next_P_state = LumanetPacket.P_state.P_cmd_comp Then
                    'Hard coded Smart Mode suppress
                    rxstate = rx_states.GET_COMP
                Else

                End If

            Case rx_states.GET_COMP

                Nested_LumanetPacket_tx.process_packet(inbyte)
                NestedPacket_rx.process_packet(inbyte)
                ' A bad compare byte drops the packet; the next byte is treated as a new command
                ' byte.
                If NestedPacket_rx.Next_P_state = LumanetPacket.P_state.P_error Then

                    rxstate = rx_states.Get_CMD
                Else
                    ' GET STATE
                    If ifmode = i_ifmode.i_smart_timer And Sendingtimestamps = True Then
                        rxstate = rx_states.GET_TS1
                    Else
                        rxstate = rx_states.GET_DATA
                    End If
                    ' The invalid packet is replaced after queuing, so the queued object is not
                    ' fed further bytes.
                    If Nested_LumanetPacket_tx.Next_P_state = LumanetPacket.P_state.P_error Then
                        Nested_LumanetPacket_tx.Text = "Invalid Packet"
                        SendPacketToQueue(Nested_LumanetPacket_tx)
                        Nested_LumanetPacket_tx = getPacket()
                    End If
                End If

            Case rx_states.GET_DATA
                NestedPacket_rx.process_packet(inbyte)

            Case rx_states.GET_TS1
                ' The timestamp arrives low byte first.
                timestamp = inbyte
                rxstate = rx_states.GET_TS2

            Case rx_states.GET_TS2
                ' The two bytes give the low 16 bits and hightimebyte the upper 16. For example,
                ' bytes 0x50 then 0x01 with hightimebyte 2 give 80 + 256 + 131072 = 131408.
                timestamp = CUInt(timestamp + inbyte * 256 + hightimebyte * 65536L)
                ' The first timestamp seen sets the reference when no time sync has done so.
                If Date.Compare(reftime, DateTime.FromFileTimeUtc(0)) = 0 Then 'Reftime hasn't been 'set yet
                    reftime = Now()
                    reftime_hw = timestamp
                End If

                ' The packet time is the wall clock at the first reference plus the hardware ticks
                ' since then, taken as milliseconds. With reftime_hw 131072 and timestamp 131344,
                ' this is 272 ms after reftime. The difference is signed, so a timestamp below
                ' reftime_hw gives a time before reftime.
                NestedPacket_rx.pkttime = reftime.AddMilliseconds(CLng(timestamp) - reftime_hw)
                rxstate = rx_states.GET_DATA


        End Select

        ' valid_packet is checked after every byte, so a packet ends on the byte that completes
        ' it, whatever the state.
        If NestedPacket_rx.valid_packet Then 'Good Packet - Send a data summary
            rxstate = rx_states.Get_CMD
            SendPacketToQueue(NestedPacket_rx)
            ' Token tracking is done under the rxque lock. A command 224 packet passes the token
            ' to its destination, and in configuration no node holds it.
            SyncLock rxque
                'Convenient way to track token:
                If NestedPacket_rx.cmd = 224 Then
                    LumanetPacket.HasToken = NestedPacket_rx.DestID
                End If

                If state = network_states.n_config Then LumanetPacket.HasToken = 0

            End SyncLock

            ' A fresh packet replaces the queued one, and the compare-check packet is restarted
            ' for the next command byte.
            NestedPacket_rx = getPacket()

            Nested_LumanetPacket_tx.Start_Packet()

        End If

    End Sub

    Public Overrides Sub DoWork()


        ' Three bytes are enough, since ProcessSmartcmd reads up to two time-sync bytes into this
        ' same buffer.
        Dim parambyte(2) As Byte

        ' The raised priority is put back to Normal when the loop ends.
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.AboveNormal
        Do
            Try
                Select Case ifmode
                    Case i_ifmode.i_passive, i_ifmode.i_smart, i_ifmode.i_smart_timer
                        ' Serial modes read one byte at a time while the port is open, sleeping 1
                        ' ms when nothing waits.
                        Do While SerialPort1.IsOpen
                            While Me.SerialPort1.BytesToRead > 0
                                SerialPort1.Read(parambyte, 0, 1)

                                ' Passive mode passes every byte on. The smart modes treat
                                ' SYNC_BYTE as the start of an interface status and undo ESC_BYTE
                                ' escaping.
                                If ifmode = i_ifmode.i_passive Then
                                    rxchar(parambyte(0))

                                ElseIf parambyte(0) = SYNC_BYTE Then
                                    ProcessSmartcmd(parambyte)

                                ElseIf parambyte(0) = ESC_BYTE Then
                                    ' An escaped byte arrives inverted, so inverting it again
                                    ' restores the bus byte: ESC_BYTE then 0x11 yields 0xEE.
                                    SerialPort1.Read(parambyte, 0, 1)
                                    parambyte(0) = Not parambyte(0)

                                    rxchar(parambyte(0))
                                Else
                                    rxchar(parambyte(0))
                                End If
                            End While

                            Threading.Thread.Sleep(1)
                        Loop
                    Case i_ifmode.i_npc_a, i_ifmode.i_npc_b
                        ' NPC modes poll the NpcIF until the receive worker is cancelled, feeding
                        ' each byte of a report to rxchar.
                        Do Until BackgroundWorker1.CancellationPending
                            ' A one-byte array is recieve_thread's "no report".
                            Dim report() As Byte = npc.recieve_thread()
                            If report.Length > 1 Then
                                For Each b As Byte In report
                                    rxchar(b)
                                Next
                            End If
                        Loop
                End Select
            Catch ex As System.TimeoutException
                ' A timeout shows a message and ends receiving. An IOException restarts the outer
                ' loop, and a thread abort ends it quietly.
                MsgBox("RX Timeout")
            Catch exx As System.IO.IOException
                Continue Do
            Catch exxx As Threading.ThreadAbortException
            End Try
            ' Leaving the inner loops normally also ends the work.
            Exit Do

        Loop

        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Normal

    End Sub

    ''' <summary>
    ''' Reads the status code that follows a SYNC_BYTE straight from the port, without ESC_BYTE
    ''' handling, into the buffer DoWork passes.
    ''' </summary>
    Private Sub ProcessSmartcmd(ByVal inbyte() As Byte)

        SerialPort1.Read(inbyte, 0, 1)
        Select Case inbyte(0)

            Case 1
                breakmsg("Break Asserted (1)")
                ' Codes 1 to 7 turn timestamps off, so rxchar goes straight from the compare byte
                ' to data. Code 8 turns them back on.
                Sendingtimestamps = False

            Case 2
                breakmsg("Break Received (2)")
                Sendingtimestamps = False


            Case 3
                portmsg("Configuring (3)")
                Sendingtimestamps = False

            Case 4
                portmsg("Configuring (4)")
                Sendingtimestamps = False

            Case 5
                portmsg("Configuring (5)")
                Sendingtimestamps = False

            Case 6
                portmsg("Configuring (6)")
                Sendingtimestamps = False

            Case 7
                portmsg("Configuring (7)")
                Sendingtimestamps = False

            Case 8
                portmsg("Configuration Complete (8)")
                Sendingtimestamps = True

            Case 9
                portmsg("Time Sync")
                ' Time sync brings two bytes, high byte first, for the upper timestamp bits: 0x00
                ' then 0x02 gives hightimebyte 2.
                SerialPort1.Read(inbyte, 0, 2)

                ' The reference is reset when it is unset or hightimebyte was still 0, placing
                ' reftime_hw at the start of this 65536-tick block. Otherwise only the upper bits
                ' move on.
                If Date.Compare(reftime, DateTime.FromFileTimeUtc(0)) = 0 Or hightimebyte = 0 Then 'Reftime hasn't been 'set yet
                    reftime = Now()
                    hightimebyte = inbyte(0) * &H100 + inbyte(1)
                    reftime_hw = CUInt(hightimebyte) * &H10000
                Else
                    hightimebyte = inbyte(0) * &H100 + inbyte(1)
                End If

            Case Else
                ' Codes with bit 0x10 set report sniffer UART errors in the low four bits, which
                ' can combine. Other unknown codes are shown as numbers.
                If (inbyte(0) And &H10) Then
                    If inbyte(0) And 1 Then portmsg("Siffer Parity Error")
                    If inbyte(0) And 2 Then portmsg("Siffer Framing Error")
                    If inbyte(0) And 4 Then portmsg("Siffer Noise Flag Error")
                    If inbyte(0) And 8 Then portmsg("Siffer Overrun Error")

                Else
                    portmsg("Smart RX " & inbyte(0).ToString())
                End If

        End Select

        ' A status of 81 sends the last smart command again. 81 (&H51) also has bits &H10 and 1
        ' set, so the Case Else above reports a parity error first. txque is held, as the
        ' transmit worker holds it while it sends, so the two never write the port at once.
        If inbyte(0) = 81 Then
            SyncLock txque
                Smartsend(lastcmd, lastcmddata)
            End SyncLock
        End If

    End Sub

    Private Sub Smartsend(ByVal cmd As Byte, ByVal data() As Byte)
        Dim SmartCmd As LumanetPacket = getPacket()
        ' Frame layout: command, data length, a zero byte, the data, then a checksum, which is
        ' four bytes more than the data.
        Dim CmdPkt(data.Length + 3) As Byte
        Dim bytecount As Byte
        Dim chedata As Byte
        Dim chksum As Integer
        Dim Written(1) As Byte

        ' With the port closed nothing is sent or recorded. This includes the NPC modes, where
        ' InitializeNetwork leaves the serial port closed.
        If SerialPort1.IsOpen = False Then Exit Sub
        SyncLock lastcmddata
            lastcmd = cmd
            lastcmddata = data
        End SyncLock

        CmdPkt(0) = cmd
        CmdPkt(1) = CByte(data.Length)
        chksum = CByte(data.Length) + 2

        CmdPkt(2) = 0
        bytecount = 0
        For Each chedata In data
            CmdPkt(bytecount + 3) = chedata
            bytecount += 1
            chksum = &HFF And (chksum + chedata)
        Next

        CmdPkt(bytecount + 3) = 0
        ' The checksum is taken over the whole frame while its last byte is still zero, then
        ' chosen so all bytes sum to 0 modulo 256. Command 6 with data {1} sums 6+1+0+1 = 8,
        ' giving checksum 0xF8.
        chksum = 0
        For Each chedata In CmdPkt
            chksum = &HFF And (chksum + chedata)
        Next

        CmdPkt(CmdPkt.Length - 1) = &HFF And (&H100 - chksum)

        SmartCmd.Packet = CmdPkt

        portmsg("Smart TX " & SmartCmd.Raw)

        ' SYNC_BYTE opens the frame unescaped. Written(1) holds each single byte, and Written(0)
        ' holds the ESC_BYTE when a byte needs escaping.
        Written(1) = SYNC_BYTE
        SerialPort1.Write(Written, 1, 1)
        For Each chedata In CmdPkt
            Written(1) = chedata
            ' A frame byte equal to SYNC_BYTE or ESC_BYTE goes out as ESC_BYTE and the inverted
            ' byte, so SYNC_BYTE appears only at a frame start.
            If chedata = SYNC_BYTE Or chedata = ESC_BYTE Then
                Written(0) = ESC_BYTE
                Written(1) = Not Written(1)
                SerialPort1.Write(Written, 0, 2)
            Else
                SerialPort1.Write(Written, 1, 1)
            End If
        Next

    End Sub


    ''' <summary>
    ''' A line break discards unread input, including any partial packet received before it.
    ''' </summary>
    Private Sub SerialPort1_PinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles SerialPort1.PinChanged
        Select Case e.EventType

            Case System.IO.Ports.SerialPinChange.Break
                breakmsg("Break Received")
                SerialPort1.DiscardInBuffer()
        End Select
    End Sub

    ''' <summary>
    ''' Framing, overrun and receive-overflow errors also discard unread input; rxchar then
    ''' continues with whatever arrives next.
    ''' </summary>
    Private Sub SerialPort1_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPort1.ErrorReceived
        Select Case e.EventType
            Case System.IO.Ports.SerialError.Frame
                portmsg("Framing Error")
                SerialPort1.DiscardInBuffer()

            Case System.IO.Ports.SerialError.Overrun
                portmsg("Overrun Error")
                SerialPort1.DiscardInBuffer()

            Case System.IO.Ports.SerialError.RXOver
                portmsg("Receive buffer Overflow")
                SerialPort1.DiscardInBuffer()

        End Select
    End Sub


    ''' <summary>
    ''' InitializeComponent replaces TXWorker with one that supports cancellation. Without it,
    ''' InitializeNetwork's CancelAsync calls would throw InvalidOperationException.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer, ByVal nme As String)
        MyBase.New(Container, nme)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        TXWorker = New System.ComponentModel.BackgroundWorker
        TXWorker.WorkerSupportsCancellation = True
    End Sub
#End Region

    Overrides Sub Send(ByVal pkt As GenericPacket)
        ' Only packets of the type getPacket makes are accepted. The queue is filled under its
        ' lock, and SignalSend wakes TXWorker.
        If pkt.GetType IsNot getPacket.GetType Then Throw New Exception("Cannot process Packet")

        SyncLock txque
            txque.Enqueue(pkt)
        End SyncLock
        SignalSend.Set()

    End Sub
    ''' <summary>
    ''' Drops packets that TXWorker has not yet taken.
    ''' </summary>
    Public Overrides Sub FlushTX()
        SyncLock txque
            txque.Clear()
        End SyncLock
    End Sub

    Private Sub TXWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TXWorker.DoWork
        'Implements classic Lumanet Package 
        Do
            Try
                ' The one-second wait lets the loop check for cancellation even when nothing is
                ' sent.
                SignalSend.WaitOne(1000, True)

                ' The queue stays locked while the whole batch is sent, so Send and
                ' ProcessSmartcmd's resend wait until it is out.
                SyncLock txque
                    Do While txque.Count > 0
                        Dim lpacket As LumanetPacket = txque.Dequeue()
                        Select Case Me.ifmode
                            ' ifmode 7, which no i_ifmode member names, feeds each packet back
                            ' through rxchar as if received. Passive mode drops queued packets.
                            Case 7
                                For Each b As Byte In lpacket.Packet
                                    rxchar(b)
                                Next
                            Case LumaNetwork.i_ifmode.i_passive

                            Case Else
                                ' Each packet goes out as smart command 2, with the packet's
                                ' PktDelay placed in front of its bytes.
                                Dim paket_raw(lpacket.Length) As Byte

                                paket_raw(0) = lpacket.PktDelay
                                Dim y As Integer = 1
                                For Each b As Byte In lpacket.Packet
                                    paket_raw(y) = b
                                    y += 1
                                Next
                                Smartsend(2, paket_raw)
                            End Select
                    Loop
                End SyncLock
                ' A failed send is reported and the loop goes on with the packets queued after it.
            Catch ex As Exception
                portmsg(ex.Message)
            End Try
        Loop Until TXWorker.CancellationPending


    End Sub

    Private Sub Networker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

    End Sub

End Class
