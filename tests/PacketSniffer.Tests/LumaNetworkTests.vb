Imports System.Net
Imports System.Threading
Imports PacketSniffer

Public Class LumaNetworkTests
    <Fact>
    Public Sub PacketReportedByTheBridgeIsDecoded()
        ' The network's workers run on; under xunit's context the test would wait for them.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim net As New LumaNetwork(New ComponentModel.Container, "Lumanet")
        net.ifmode = LumaNetwork.i_ifmode.i_npc_a
        net.npcAddr = "127.0.0.1"
        net.npcPort = CType(listener.LocalEndpoint, IPEndPoint).Port
        net.InitializeNetwork()

        Dim accept As Tasks.Task(Of Sockets.TcpClient) = listener.AcceptTcpClientAsync()
        Assert.True(accept.Wait(5000))
        Dim pkt As LumanetPacket = Nothing
        Using bridge As Sockets.TcpClient = accept.Result
            ' Length 16, eight header bytes (the third, dest domain, is 4), then a button press.
            Dim report() As Byte = {0, 16, 0, 5, 4, 8, 10, 0, 3, 1, &H20, &HDF, 5, 5, 7, 1, 0, 0}
            ' It arrives in two pieces, split inside the header.
            bridge.GetStream().Write(report, 0, 6)
            Thread.Sleep(300)
            bridge.GetStream().Write(report, 6, report.Length - 6)
            For i As Integer = 1 To 50
                SyncLock GenericNetwork.testque
                    pkt = GenericNetwork.testque.OfType(Of LumanetPacket).FirstOrDefault(Function(p) p.network Is net)
                End SyncLock
                If pkt IsNot Nothing Then Exit For
                Thread.Sleep(100)
            Next
        End Using
        listener.Stop()

        Assert.Equal("CMD_BUTTON_PRESS", pkt.Text)
        Assert.Equal("20-DF-05-05-07-01-00-00", pkt.Raw)
    End Sub

    ' A Lumanet network in the mode given on one end of a socat serial pair; the test gets the
    ' network, the other end's path and socat, and the pair is closed after it.
    Private Shared Sub OnSerialPair(ByVal mode As LumaNetwork.i_ifmode, ByVal test As Action(Of LumaNetwork, String, Process))
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim a As String = IO.Path.Combine(dir, "a"), b As String = IO.Path.Combine(dir, "b")
        Dim socat As Process = Process.Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", a, b))
        Dim net As New LumaNetwork(New ComponentModel.Container, "Lumanet " & mode.ToString())
        Try
            For i As Integer = 1 To 50
                If IO.File.Exists(a) AndAlso IO.File.Exists(b) Then Exit For
                Thread.Sleep(100)
            Next
            net.ifmode = mode
            net.SerialPort1.PortName = a
            net.InitializeNetwork()
            test(net, b, socat)
        Finally
            net.SerialPort1.Close()
            If Not socat.HasExited Then socat.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' The network's packets that pass keep, once there are as many as expected or 5 s have passed.
    Private Shared Function Packets(ByVal net As LumaNetwork, ByVal keep As Func(Of GenericPacket, Boolean), ByVal expected As Integer) As List(Of GenericPacket)
        Dim pkts As New List(Of GenericPacket)
        For i As Integer = 1 To 50
            SyncLock GenericNetwork.testque
                pkts = GenericNetwork.testque.Cast(Of GenericPacket).Where(Function(p) p.network Is net AndAlso keep(p)).ToList()
            End SyncLock
            If pkts.Count >= expected Then Exit For
            Thread.Sleep(100)
        Next
        Return pkts
    End Function

    <Fact>
    Public Sub TimestampsGoOnAfterTheLowBitsWrap()
        Dim pkts As List(Of GenericPacket) = Nothing
        OnSerialPair(LumaNetwork.i_ifmode.i_smart_timer,
            Sub(net, b, socat)
                ' Button presses stamped &HFF00, then &H0010 once the low 16 bits have wrapped.
                Using port As New IO.FileStream(b, IO.FileMode.Open, IO.FileAccess.Write)
                    port.Write(New Byte() {&H20, &HDF, 0, &HFF, 5, 5, 7, 1, 0, 0, &H20, &HDF, &H10, 0, 5, 5, 7, 1, 0, 0}, 0, 20)
                End Using
                pkts = Packets(net, Function(p) p.Text = "CMD_BUTTON_PRESS", 2)
            End Sub)

        Assert.Equal(2, pkts.Count)
        Assert.Equal(&HFF00 - &H10, (pkts(0).pkttime - pkts(1).pkttime).TotalMilliseconds)
    End Sub

    <Fact>
    Public Sub FailedSendIsReportedAndTheNextIsTried()
        Dim failures As List(Of GenericPacket) = Nothing
        OnSerialPair(LumaNetwork.i_ifmode.i_smart,
            Sub(net, b, socat)
                ' The other end of the pair goes away, so each write fails.
                socat.Kill()
                socat.WaitForExit()
                net.sendcmd(LumanetPacket.t_cmd.CMD_BUTTON_PRESS, GenericPacket.check_type.c_NONE, 5, 5)
                net.sendcmd(LumanetPacket.t_cmd.CMD_BUTTON_PRESS, GenericPacket.check_type.c_NONE, 5, 6)
                failures = Packets(net, Function(p) p.cmd = GenericPacket.command.portname AndAlso Not p.Text.StartsWith("Smart TX"), 2)
            End Sub)

        Assert.Equal(2, failures.Count)
    End Sub
End Class
