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
End Class
