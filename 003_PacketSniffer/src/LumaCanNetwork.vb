''' <summary>
''' Sends and receives LumaCanPacket frames over either a Kvaser CAN interface or UDP, and passes
''' each frame it transmits or receives through rxpkt so that it reaches the packet queue with a
''' timestamp. Send only queues packets. TXWorker wakes on SignalSend, or after a second, and drains
''' txque: on the Kvaser path it splits payloads over 8 bytes into fragments, and on the UDP path it
''' wraps each frame in a fixed header. Networker checks incoming datagrams against that same header
''' layout, and DoWork polls the Kvaser object, routing its arrivals and errors to rxpkt and
''' rxerror. InitializeNetwork must run first to stop old workers and start the ones that
''' usingnetwork and usingkvasser select.
''' </summary>
Public Class LumaCanNetwork
    Inherits GenericNetwork
    ''' <summary>
    ''' Recreated by InitializeNetwork; closing it is what ends Networker's blocking Receive.
    ''' </summary>
    Private Ethernetif As System.Net.Sockets.UdpClient
    Public usingnetwork As Boolean
    ' Where UDP mode sends its frames.
    Public EthernetPeer As New Net.IPEndPoint(Net.IPAddress.Broadcast, 47808)
    Public usingkvasser As Boolean
    Dim My_lasttime As Long
    Dim time_lock As New Object
    Dim lkBusIdleCall As New Object
    Private watch As Stopwatch = New Stopwatch
    ''' <summary>
    ''' File-time zero is a sentinel that tells rxpkt no reference point has been taken yet.
    ''' </summary>
    Private reftime As DateTime = System.DateTime.FromFileTimeUtc(0L)
    ''' <summary>
    ''' Hardware timestamp paired with reftime; later stamps are offsets from it.
    ''' </summary>
    Private reftime_hw As Long
    Private Const SYNC_BYTE As Byte = &HEE
    Private Const ESC_BYTE As Byte = &HED
    Private npc As NpcIF

    Public lastcmd, lastcmddata(1) As Byte

    Dim i_breakcount, i_invalidcount As Integer
    Dim intmutex As New Object
    Public SourceAddress As Integer = 254

    Friend WithEvents TXWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Auto-resets, so each Set from Send releases TXWorker's wait once.
    ''' </summary>
    Dim SignalSend As New System.Threading.AutoResetEvent(False)
    Friend WithEvents Networker As New System.ComponentModel.BackgroundWorker

    Public Overrides Function getNode() As GenericNode
        Dim n As GenericNode
        n = New LumaCanNode
        n.parent = Me
        Return n
    End Function
    Public Overrides Function getPacket() As GenericPacket
        Return New LumaCanPacket(Me)
    End Function
    ''' <summary>
    ''' Broadcasts a node-ID query to every node (DestNode &amp;HFFFF with the broadcast flag);
    ''' isLC3 selects the command, priority and ack type.
    ''' </summary>
    Public Sub QueryNetwork()
        Dim pkt As New LumaCanPacket(Me)
        Dim hdr As LumaCanPacket.LCheader
        pkt.pkt_Data = New Byte(2) {}
        hdr.SrcNode = -1
        hdr.DestNode = &HFFFF
        hdr.DestBroadcast = True

        If LumaCanPacket.isLC3 Then
            hdr.Acktype = PacketSniffer.GenericPacket.check_type.c_LC3_APP_ACK

            hdr.Priority = PacketSniffer.LumaCanPacket.t_Priority.LC3_10
            hdr.Flags = 0

            hdr.Command = PacketSniffer.LumaCanPacket.t_cmd.LC3_NODEID
            pkt.BuildPacket(hdr, {})
        Else
            hdr.Command = PacketSniffer.LumaCanPacket.t_cmd.NODE___ID_QUERY_

            hdr.Flags = 0

            hdr.Priority = PacketSniffer.LumaCanPacket.t_Priority.NBAK

            pkt.BuildPacket(hdr, {})
        End If


        Send(pkt)

    End Sub
    ''' <summary>
    ''' Sends a 3-byte payload of Addr, data and crc to a single node at REAL priority.
    ''' </summary>
    Public Sub Send_Sectornet(ByVal CANaddress As Integer, ByVal Addr As Byte, ByVal data As Byte, ByVal crc As Byte)
        Dim pkt As LumaCanPacket = Me.getPacket
        Dim hdr As LumaCanPacket.LCheader
        hdr.SrcNode = -1
        hdr.DestNode = CANaddress
        hdr.DestBroadcast = False
        hdr.Priority = PacketSniffer.LumaCanPacket.t_Priority.REAL
        hdr.Command = PacketSniffer.LumaCanPacket.t_cmd.MISC___SECTORCMD
        hdr.Flags = 0
        pkt.BuildPacket(hdr, {Addr, data, crc})
        Send(pkt)
    End Sub
    Public Overrides Sub Send(ByVal pkt As PacketSniffer.GenericPacket)

        ' Compares against a fresh packet's type, so only exact LumaCanPacket instances pass;
        ' subclasses throw.
        If pkt.GetType IsNot Me.getPacket.GetType Then Throw New Exception("Cannot process Packet")

        Dim lckt As LumaCanPacket = CType(pkt, LumaCanPacket)

        ' Only start frames with sequence 0, or payloads over 8 bytes, are queued; for example, a
        ' 4-byte packet with pkt_Sequence 2 is ignored.
        If (lckt.pkt_Sequence = 0 And lckt.pkt_Start = LumaCanPacket.t_start.START_) Or lckt.pkt_Data.Count > 8 Then
            SyncLock txque
                txque.Enqueue(pkt)
            End SyncLock
            SignalSend.Set()
        End If
    End Sub

    Public Overrides Sub FlushTX()
        SyncLock txque
            txque.Clear()
        End SyncLock
    End Sub
    Public Overrides Sub ProcessPacket(ByVal genpacket As GenericPacket)
        MyBase.ProcessPacket(genpacket)
        Dim pkt As LumaCanPacket
        If genpacket.GetType Is Type.GetType("PacketSniffer.LumaCanPacket") Then
            pkt = genpacket
        End If
    End Sub

    Public Sub New(ByVal Container As System.ComponentModel.IContainer, ByVal nme As String)
        MyBase.New(Container, nme)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Running workers are cancelled, the network receiver by closing its socket, and waited on
    ''' while DoEvents pumps messages. IsBusy clears
    ''' only after the completion event runs on this thread.
    ''' </summary>
    Public Sub InitializeNetwork()

        watch.Start()
        If TXWorker.IsBusy Then
            TXWorker.CancelAsync()
            While TXWorker.IsBusy
                TXWorker.CancelAsync()
                Application.DoEvents()
            End While
        End If
        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
            While BackgroundWorker1.IsBusy
                BackgroundWorker1.CancelAsync()
                Application.DoEvents()
            End While
        End If

        ' Closing the socket makes Networker's pending Receive fail, which ends its DoWork; the
        ' wait loop below relies on that.
        If Ethernetif IsNot Nothing Then Ethernetif.Close()
        While Networker.IsBusy
            Application.DoEvents()
        End While



        If usingnetwork Then
            ' A fresh socket must exist before Networker starts, because Networker binds it.
            Ethernetif = New System.Net.Sockets.UdpClient()
            Networker.RunWorkerAsync()
        End If

        If usingkvasser Then
            BackgroundWorker1.RunWorkerAsync()
        End If

        ' Starts even when neither transport is selected; queued packets are then dequeued and
        ' discarded.
        TXWorker.RunWorkerAsync()

        Me.nodealliveTimer.Enabled = True
    End Sub

    Private Sub InitializeComponent()
        Me.TXWorker = New System.ComponentModel.BackgroundWorker
        Me.Networker = New System.ComponentModel.BackgroundWorker
        '
        'TXWorker
        '
        Me.TXWorker.WorkerSupportsCancellation = True
    End Sub

    Sub rxerror(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
        Dim pkt As New GenericPacket
        pkt.Text = MsgDesc
        pkt.cmd = 3
        Me.SendPacketToQueue(pkt)
    End Sub
    ''' <summary>
    ''' Selects nodes by key bits 8–15 only and rekeys them by the low byte. For subnet 2, key
    ''' &amp;H0205 becomes entry 5; key &amp;H10205 also matches, and two matches with the same low
    ''' byte make Add throw.
    ''' </summary>
    Default Public ReadOnly Property SubnetNodes(subnet As Byte) As Dictionary(Of Integer, GenericNode)
        Get
            Dim rtval As New Dictionary(Of Integer, GenericNode)
            For Each n As KeyValuePair(Of Integer, GenericNode) In nodes
                If (n.Key And &HFF00) = (subnet * &H100) Then
                    rtval.Add(n.Key And &HFF, n.Value)
                End If
            Next
            Return rtval
        End Get
    End Property
    ''' <summary>
    ''' Each CR-separated line holds space-separated tokens: token 1 is a decimal id, token 3 the
    ''' byte count, then that many decimal bytes, then a time in seconds. Lines with fewer than 6
    ''' tokens are skipped.
    ''' </summary>
    Sub process_CanKing_text_packet(ByVal pkt_str As String)
        Dim datat(8) As Byte
        Dim id_CanKing As Integer
        Dim gb As Byte
        Dim toks() As String
        Dim datalen As Byte
        Dim sysid As Long

        Dim lines() As String = pkt_str.Split(vbCr, 5000, StringSplitOptions.RemoveEmptyEntries)


        For Each linestr As String In lines
            ' Trim strips the LF left after splitting on CR.
            linestr = linestr.Trim
            toks = linestr.Split(" ", 5000, StringSplitOptions.RemoveEmptyEntries)
            If toks.Count < 6 Then
                Continue For
            End If

            id_CanKing = Convert.ToInt32(toks(1), 10)
            datalen = Convert.ToByte(toks(3), 10)
            If datalen > 0 Then
                For gb = 0 To datalen - 1
                    datat(gb) = Convert.ToByte(toks(gb + 4), 10)
                Next
            End If

            ' For example, a time of "1.5" seconds becomes 150000.
            sysid = Convert.ToDouble(toks(4 + datalen)) * 100000L

            Me.rxpkt(id_CanKing, datat, datalen, sysid)

        Next
    End Sub

    ''' <summary>
    ''' Unlike the CanKing path, each parsed line goes straight to the queue without rxpkt's
    ''' timestamping.
    ''' </summary>
    Sub process_shortpacketsniffer_text_packet(ByVal pkt_str As String)
        Dim lines() As String = pkt_str.Split(vbCr, 5000, StringSplitOptions.RemoveEmptyEntries)
        Dim pkt As LumaCanPacket
        For Each linestr As String In lines
            pkt = getPacket()
            linestr = linestr.Trim
            pkt.ParseShortString(linestr)
            SendPacketToQueue(pkt)
        Next
    End Sub

    ''' <summary>
    ''' Copies dlc bytes into a new packet; dlc 0 gives ReDim to -1, an empty array. Hardware time
    ''' is in units of 1/100 ms: with reftime_hw 1000 and time 51000, pkttime is reftime plus 500
    ''' ms.
    ''' </summary>
    Public Function rxpkt(ByVal id As Integer, ByVal data() As Byte, ByVal dlc As Byte, ByVal time As Long, Optional ByVal eth As Boolean = False) As LumaCanPacket
        Dim packet As LumaCanPacket = getPacket()
        ' Assigning the function name sets the return value early, which Networker uses to set
        ' ethsource.
        rxpkt = packet
        With packet
            .FromEth = eth
            ReDim .pkt_Data(dlc - 1)
            .pkt_Identifier = id
            If dlc > 0 Then
                For i As Byte = 0 To dlc - 1
                    .pkt_Data(i) = data(i)
                Next
            End If
        End With
        SyncLock time_lock
            ' The reference is reset on the first packet or when time goes backwards. Time 0 from
            ' a UDP packet is below any positive lasttime, so it resets the reference too.
            If reftime = System.DateTime.FromFileTimeUtc(0L) Or time < lasttime Then
                reftime = System.DateTime.Now
                reftime_hw = time
            End If
            lasttime = time
            ' The mask is all ones as a Long (-1), so it leaves the difference unchanged.
            packet.pkttime = reftime.AddMilliseconds(((time - reftime_hw) And &HFFFFFFFFFFFFFFFFL) / 100.0)
        End SyncLock
        ' A UDP packet carries no hardware time: it is stamped with the time it arrived.
        If eth Then packet.pkttime = System.DateTime.Now
        packet.process_packet()
        Me.SendPacketToQueue(packet)
    End Function

    ''' <summary>
    ''' Last hardware time seen. TXWorker passes it back for echoed frames, so an echo never counts
    ''' as time going backwards.
    ''' </summary>
    Dim lasttime As Long


    ''' <summary>
    ''' The one-second wait bounds how long cancellation takes to notice. The txque lock is held for
    ''' the whole drain, including transmits, so Send and FlushTX block meanwhile. An exception is
    ''' reported through rxerror, and the loop continues.
    ''' </summary>
    Private Sub TXWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TXWorker.DoWork

        Do
            Try
                SignalSend.WaitOne(1000, True)
                SyncLock txque
                    While txque.Count > 0
                        Dim item As LumaCanPacket = txque.Dequeue
                        If usingkvasser Then
                            Dim kvaserIf As Kvaser = Kvaser.GetObject

                            If item.pkt_Data.Count > 8 Then
                                ' Sets pkt_Sequence to the index of the last fragment. For 20
                                ' bytes: (20 And 248)/8 = 2, plus 1 for the 4-byte remainder,
                                ' minus 1, gives 2. The result is 8, 8 and 4 bytes at seq 0–2. The
                                ' mask keeps bits 3–7, so this holds for payloads up to 255 bytes.
                                item.pkt_Sequence = ((item.pkt_Data.Count And 248) / 8)
                                If (item.pkt_Data.Count Mod 8) > 0 Then item.pkt_Sequence += 1
                                item.pkt_Sequence -= 1
                                Dim xferlen As Short = item.pkt_Sequence
                                item.pkt_Start = LumaCanPacket.t_start.START_
                                For seq As Short = 0 To xferlen
                                    ' The last fragment takes whatever remains. For 16 bytes,
                                    ' xferlen is 1, and seq 1 copies 16 - 8 = 8 bytes.
                                    If seq = xferlen Then
                                        Dim data((item.pkt_Data.Count - (seq * 8) - 1)) As Byte
                                        Array.Copy(item.pkt_Data, seq * 8, data, 0, item.pkt_Data.Count - (seq * 8))
                                        kvaserIf.Transmit(item.pkt_Identifier, data, item.pkt_Data.Count - (seq * 8))
                                        Me.rxpkt(item.pkt_Identifier, data, item.pkt_Data.Count - (seq * 8), Me.lasttime)
                                    Else
                                        Dim data(7) As Byte
                                        Array.Copy(item.pkt_Data, seq * 8, data, 0, 8)
                                        kvaserIf.Transmit(item.pkt_Identifier, data, data.Count)
                                        Me.rxpkt(item.pkt_Identifier, data, data.Count, Me.lasttime)
                                        ' After each full fragment, pkt_Sequence counts down and
                                        ' pkt_Start switches to FRAG_ before pkt_Identifier is
                                        ' read for the next fragment.
                                        item.pkt_Sequence -= 1
                                        item.pkt_Start = LumaCanPacket.t_start.FRAG_
                                    End If
                                Next

                            Else
                                kvaserIf.Transmit(item.pkt_Identifier, item.pkt_Data, item.pkt_Data.Count)
                                Me.rxpkt(item.pkt_Identifier, item.pkt_Data, item.pkt_Data.Count, Me.lasttime)
                            End If

                        ElseIf usingnetwork Then
                            ' The identifier is written big-endian into bytes 15–18, the payload
                            ' length into byte 19, and the payload from byte 20, followed by a
                            ' trailing &H2F. Byte 3 then receives the total length: a 5-byte
                            ' payload gives 26. Totals above 255 overflow byte 3 and go to
                            ' rxerror.
                            Dim eventdata() As Byte = {&H81, 11, 0, 23, 1, 0, 16, 4, 9, &H6F, 25, 1, 46, 101, 7, 0, 0, 0, 0, 0}
                            Dim Peer As Net.IPEndPoint = EthernetPeer
                            eventdata(18) = item.pkt_Identifier And 255
                            eventdata(17) = (item.pkt_Identifier And &HFF00) / &H100
                            eventdata(16) = (item.pkt_Identifier And &HFF0000) / &H10000
                            eventdata(15) = (item.pkt_Identifier And &HFF000000) / &H1000000


                            eventdata(19) = item.pkt_Data.Length
                            ReDim Preserve eventdata(20 + item.pkt_Data.Length)
                            Buffer.BlockCopy(item.pkt_Data, 0, eventdata, 20, item.pkt_Data.Length)
                            eventdata(20 + item.pkt_Data.Length) = &H2F
                            eventdata(3) = eventdata.Length

                            Me.Ethernetif.Send(eventdata, eventdata.Count, Peer)
                            Me.rxpkt(item.pkt_Identifier, item.pkt_Data, item.pkt_Data.Count, Me.lasttime)
                        End If
                    End While
                End SyncLock
            Catch ex As Exception
                rxerror(ex.Message, 0)
            End Try
        Loop While Not TXWorker.CancellationPending
    End Sub

    Private Sub Networker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Networker.DoWork
        ' &HBAC0 is 47808, the same port as EthernetPeer's default. Receive overwrites EthPeer
        ' with each sender's address.
        Dim EthPeer As Net.IPEndPoint = New System.Net.IPEndPoint(Net.IPAddress.Any, &HBAC0)
        Ethernetif.EnableBroadcast = True
        Ethernetif.MulticastLoopback = False
        Ethernetif.Client.Bind(EthPeer)
        Try
            ' Loops until Receive throws, which closing Ethernetif causes.
            While True
                Dim EthData() As Byte = Ethernetif.Receive(EthPeer)
                ' These checks mirror the layout TXWorker writes: lead byte &H81, byte 2 zero,
                ' byte 3 equal to the datagram length, and byte 9 &H6F. The declared payload must
                ' also fit. Jumping to EndPacket simply moves on to the next datagram.
                If EthData Is Nothing OrElse EthData.Length < 20 Then Continue While
                If EthData(0) <> 129 Then Continue While
                If EthData(2) <> 0 Then GoTo EndPacket
                If EthData(3) <> EthData.Length Then GoTo EndPacket
                If EthData(9) <> &H6F Then GoTo EndPacket
                If 20 + CInt(EthData(19)) > EthData.Length Then GoTo EndPacket
                Dim lcid As Integer = EthData(18) + EthData(17) * 256 + EthData(16) * 65536 + EthData(15) * 16777216&
                ' A declared length of 0 gives an empty array, which rxpkt accepts as dlc 0.
                Dim eventdata(EthData(19) - 1) As Byte
                Buffer.BlockCopy(EthData, 20, eventdata, 0, EthData(19))
                ' UDP packets pass time 0; rxpkt stamps them with the time they arrived.
                rxpkt(lcid, eventdata, EthData(19), 0, True).ethsource = EthPeer.Address.ToString

EndPacket:
            End While
        Catch ex As System.Threading.ThreadAbortException

        End Try
    End Sub

    ''' <summary>
    ''' Subscribes rxpkt and rxerror to the Kvaser object's events, then polls it in 10-unit reads
    ''' until BackgroundWorker1 is cancelled. Finally removes both handlers, so a later restart does
    ''' not subscribe twice.
    ''' </summary>
    Public Overrides Sub DoWork()
        Dim kvaserIf As Kvaser = Kvaser.GetObject()
        Try
            AddHandler kvaserIf.NewMessageArrival, AddressOf rxpkt
            AddHandler kvaserIf.CanStackError, AddressOf rxerror
            Do
                kvaserIf.CANReadMsgSync(10)
            Loop Until BackgroundWorker1.CancellationPending
        Catch ex As Exception
            Throw ex
        Finally
            RemoveHandler kvaserIf.NewMessageArrival, AddressOf rxpkt
            RemoveHandler kvaserIf.CanStackError, AddressOf rxerror
        End Try
    End Sub

End Class
