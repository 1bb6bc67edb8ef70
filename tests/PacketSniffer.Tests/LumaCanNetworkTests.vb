Imports System.Threading
Imports canlibCLSNET
Imports PacketSniffer

Public Class LumaCanNetworkTests
    <Fact>
    Public Sub NodeIdReplyOnTheBusArrivesWithTheFieldsConfigurationMgrReads()
        Environment.SetEnvironmentVariable("CANLIB_PORT", "47811")
        ' The network's workers run on; under xunit's context the test would wait for them.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim net As New LumaCanNetwork(New ComponentModel.Container, "LumaCan")
        LumaCanPacket.isLC3 = True
        net.usingkvasser = True
        net.InitializeNetwork()
        Thread.Sleep(500)

        Dim h As Integer = Canlib.canOpenChannel(0, 0)
        net.QueryNetwork()
        Dim id, dlc, flag As Integer, time As Long, buf(7) As Byte
        Assert.Equal(Canlib.canStatus.canOK, Canlib.canReadWait(h, id, buf, dlc, flag, time, 5000))
        Assert.Equal(&H71, (id >> 19) And &HFF)

        ' Node 12 answers as an inherent broadcast (routing 5), single frame (linking 31):
        ' type 6, subtype 1, version 2.3.4.
        Canlib.canWrite(h, (&H72 << 19) Or (5 << 13) Or (12 << 5) Or 31, New Byte() {0, 0, 6, 1, 2, 3, 4}, 7, Canlib.canMSG_EXT)
        Dim pkt As LumaCanPacket = Nothing
        For i As Integer = 1 To 50
            SyncLock GenericNetwork.testque
                pkt = GenericNetwork.testque.OfType(Of LumaCanPacket).FirstOrDefault(Function(p) p.cmd = LumaCanPacket.t_cmd.MISC___NODE_ID___)
            End SyncLock
            If pkt IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Canlib.canClose(h)

        Assert.Equal(12, pkt.SourceID)
        Assert.Equal({"6", "1", "2", "3", "4"}, pkt.Raw.Split(","c).Skip(4).Take(5))
    End Sub

    <Fact>
    Public Sub UdpPacketsAreStampedWithTheTimeTheyArrived()
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim net As New LumaCanNetwork(New ComponentModel.Container, "LumaCanUdp")
        net.usingnetwork = True
        net.EthernetPeer = New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, 47812)
        net.InitializeNetwork()
        ' A second start closes the first socket and binds the port again.
        Thread.Sleep(500)
        net.InitializeNetwork()

        ' A parameter value response (&H78) from node 13 as LumaCAN over UDP lays it out: the
        ' identifier in bytes 15 to 18, the data length in 19, the data from 20 and one trailing byte.
        Dim id As Integer = (&H78 << 19) Or (5 << 13) Or (13 << 5) Or 31
        Dim datagram() As Byte = {&H81, 11, 0, 28, 1, 0, 16, 4, 9, &H6F, 25, 1, 46, 101, 7, 0, 0, 0, 0, 7, 0, 0, 6, 1, 2, 3, 4, &H2F}
        Array.Copy(BitConverter.GetBytes(id).Reverse().ToArray(), 0, datagram, 15, 4)
        Dim heard As Func(Of List(Of LumaCanPacket)) =
            Function()
                SyncLock GenericNetwork.testque
                    Return GenericNetwork.testque.OfType(Of LumaCanPacket).Where(Function(p) p.FromEth).ToList()
                End SyncLock
            End Function
        Using sender As New System.Net.Sockets.UdpClient()
            ' The network binds its port on a worker of its own: the datagram goes again until it is heard.
            For i As Integer = 1 To 100
                sender.Send(datagram, datagram.Length, "127.0.0.1", 47808)
                Thread.Sleep(100)
                If heard().Count > 0 Then Exit For
            Next
            Thread.Sleep(1000)
            Dim count As Integer = heard().Count
            sender.Send(datagram, datagram.Length, "127.0.0.1", 47808)
            For i As Integer = 1 To 50
                If heard().Count > count Then Exit For
                Thread.Sleep(100)
            Next
        End Using

        Assert.True(heard().Last().pkttime > heard().First().pkttime)
    End Sub
End Class
