''' <summary>
''' Moves sector packets between the program and a bus controller over a serial port. Send queues
''' outgoing packets, and Sendcmd_realtime hands them one at a time to MyController as three CAN
''' bytes. Incoming bytes go through rxchar's state machine into SectorPacket objects, and finished
''' packets are passed to SendPacketToQueue. DoWork runs on the background worker and alternates
''' between reading the port and sending. OutstandingMessages counts packets sent but not yet
''' answered by a Forward packet, which limits how many are in flight; FlushTX waits on this count,
''' and InitializeNetwork must run first to start the worker.
''' </summary>
Public Class SectorNetwork
    Inherits GenericNetwork
    Const SYNC_BYTE As Byte = &HEE
    Const ESC_BYTE As Byte = &HED
    Enum rx_states
        IDLE = 0
        GET_START = 1
        GET_DATA = 2
        PKT_ERROR = 3
    End Enum
    Public buscontroller_address As Byte = 111
    Public buscontroller_wire As Byte = 0
    Public MyController As LumaCanNode = Nothing

    ''' <summary>
    ''' Goes up on each send and down on each received Forward packet; it is changed under the txque
    ''' lock.
    ''' </summary>
    Dim OutstandingMessages As Integer
    ''' <summary>
    ''' Auto-reset, so each Set wakes the worker's one-millisecond wait once, letting a newly queued
    ''' packet go out without waiting for the timeout.
    ''' </summary>
    Dim SignalSend As New System.Threading.AutoResetEvent(False)

    Public Overrides Function getNode() As GenericNode
        getNode = New PacketSniffer.SectorNode
        getNode.parent = Me
    End Function

    Public Overrides Function getPacket() As GenericPacket
        getPacket = New SectorPacket(Me)
    End Function

    ''' <summary>
    ''' Only queues the packet, and transmission happens later on the worker thread; throws when no
    ''' controller is selected, so nothing is queued in that case.
    ''' </summary>
    Public Overrides Sub Send(ByVal pkt As GenericPacket)

        If Not (MyController Is Nothing) Then
            SyncLock txque
                txque.Enqueue(pkt)
            End SyncLock
            SignalSend.Set()
        Else
            Throw New Exception("No Bus Controller Selected")
        End If

    End Sub


    ''' <summary>
    ''' Returns True only when a packet was dequeued and sent. It returns False when the queue is
    ''' empty or more than five packets are outstanding, so at most six are ever awaiting a reply.
    ''' </summary>
    Function Sendcmd_realtime() As Boolean

        Dim tempSectorPacket As SectorPacket = Nothing
        Dim tx_data(3) As Byte
        Sendcmd_realtime = False

        If OutstandingMessages > 5 Then Exit Function

        Dim Count As Integer
        SyncLock txque
            Count = txque.Count
        End SyncLock
        If Count > 0 Then
            SyncLock txque
                tempSectorPacket = DirectCast(txque.Dequeue, SectorPacket)
            End SyncLock
        Else
            Exit Function
        End If

        Sendcmd_realtime = True

        SyncLock txque
            OutstandingMessages = OutstandingMessages + 1
        End SyncLock

        ' Only the first three bytes of the packet's CAN data reach the controller.
        tx_data = tempSectorPacket.get_can_tx_data
        'Send the CAN sectornet message
        MyController.Send_Sectornet(tx_data(0), tx_data(1), tx_data(2))
    End Function

    Public Overrides Sub ProcessPacket(ByVal genpacket As GenericPacket)
        MyBase.ProcessPacket(genpacket)
    End Sub

    ''' <summary>
    ''' Cancels a running worker and pumps the message loop until it stops, so two read loops never
    ''' share the port; then it resets the count and restarts the worker and node-alive timer.
    ''' </summary>
    Sub InitializeNetwork()

        If (Me.BackgroundWorker1.IsBusy) Then
            Me.BackgroundWorker1.CancelAsync()
            While (Me.BackgroundWorker1.IsBusy)
                Me.BackgroundWorker1.CancelAsync()
                System.Windows.Forms.Application.DoEvents()
            End While
        End If

        OutstandingMessages = 0


        Me.BackgroundWorker1.RunWorkerAsync()
        Me.nodealliveTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' The state and current packet are static, so framing carries across calls and across read
    ''' batches.
    ''' </summary>
    Public Overrides Sub rxchar(ByVal inbyte As Byte)
        Static rx_state As rx_states
        Static pkt As New SectorPacket(Me)
        Static spare_pkt As New SectorPacket(Me)

        ' A byte of 83 restarts framing from any state; that byte goes to Start_Packet and is not
        ' given to process_packet.
        If inbyte = 83 Then
            rx_state = rx_states.GET_START
        End If

        Select Case rx_state
            Case rx_states.IDLE

            Case rx_states.GET_START
                rx_state = rx_states.GET_DATA
                pkt.Start_Packet()

            Case rx_states.GET_DATA
                pkt.process_packet(inbyte)

                If pkt.Next_P_state = SectorPacket.P_state.p_done Then
                    rx_state = rx_states.IDLE
                    If pkt.PacketType = SectorPacket.t_FrameType.Forward Then
                        SyncLock txque
                            If OutstandingMessages > 0 Then
                                OutstandingMessages = OutstandingMessages - 1
                            End If
                        End SyncLock
                    End If
                    ' The finished packet now belongs to the queue, so a new object takes its
                    ' place for the next frame.
                    SendPacketToQueue(pkt)
                    pkt = New SectorPacket(Me)
                End If
            Case rx_states.PKT_ERROR

        End Select

    End Sub


    Public Overrides Sub DoWork()

        Dim bytes(255) As Byte

        Try
            System.Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Normal
            SerialPort1.BaudRate = 115200

            If Not SerialPort1.IsOpen Then
                SerialPort1.Open()
            End If

            'eol as read returns 0 no more to read
            While SerialPort1.IsOpen And BackgroundWorker1.CancellationPending = False
                Dim numbytes As Int16
                If SerialPort1.BytesToRead > 0 Then
                    ' Reads at most 255 bytes per pass into the 256-byte buffer.
                    numbytes = CShort(SerialPort1.Read(bytes, 0, 255))

                    For xxx As Int16 = 0 To numbytes - 1

                        rxchar(bytes(xxx))

                    Next

                End If

                If Not MyController Is Nothing Then Sendcmd_realtime()

                SignalSend.WaitOne(1, True)
            End While
        Catch te As TimeoutException
            MsgBox("RX Timeout")
        Catch ex As IO.IOException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Runs on cancellation and on every caught error, so the port is released before the
            ' worker ends.
            If SerialPort1.IsOpen Then
                SerialPort1.Close()
            End If
            System.Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Normal
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the caller, polling every millisecond, until the queue is empty and every sent packet
    ''' has been answered.
    ''' </summary>
    Public Overrides Sub FlushTX()
        While True
            SyncLock txque
                If txque.Count = 0 And OutstandingMessages = 0 Then
                    Exit While
                End If
            End SyncLock
            System.Threading.Thread.Sleep(1)
        End While
    End Sub
    Public Sub New(ByVal Container As System.ComponentModel.IContainer, ByVal nme As String)
        MyBase.New(Container, nme)
    End Sub
End Class
