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
End Class
