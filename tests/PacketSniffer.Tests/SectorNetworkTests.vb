Imports System.Threading
Imports PacketSniffer

Public Class SectorNetworkTests
    <Fact>
    Public Sub FrameWrittenAtTheOtherEndOfASerialPairIsDecoded()
        ' The network's worker runs on; under xunit's context the test would wait for it.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        ' A fresh temporary directory per run keeps the two pty link names apart from other runs,
        ' and the Finally block deletes it along with the links.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim a As String = IO.Path.Combine(dir, "a"), b As String = IO.Path.Combine(dir, "b")
        ' socat joins two raw pseudo-terminals with echo off, so bytes written to b reach the port
        ' opened on a unchanged.
        Dim socat As Process = Process.Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", a, b))
        Dim net As New SectorNetwork(New ComponentModel.Container, "Sectornet")
        Dim pkt As SectorPacket = Nothing
        Try
            ' socat creates the links only after it starts, so this waits up to 50 × 100 ms = 5 s
            ' for both to exist.
            For i As Integer = 1 To 50
                If IO.File.Exists(a) AndAlso IO.File.Exists(b) Then Exit For
                Thread.Sleep(100)
            Next
            net.SerialPort1.PortName = a
            net.InitializeNetwork()
            ' The frame is written only after the port reports open, again waiting at most 5 s.
            For i As Integer = 1 To 50
                If net.SerialPort1.IsOpen Then Exit For
                Thread.Sleep(100)
            Next

            ' Start marker, then QUERY_ACTUAL_LEVEL to short address 3 (as in SectorPacketTests).
            IO.File.WriteAllText(b, "S" & "00000100" & "1" & "00000111" & "10100000" & "1111" & "I" & "00001000" & "0010")
            For i As Integer = 1 To 50
                ' Decoded packets land in the shared GenericNetwork.testque; it is read under its
                ' lock and filtered by network, so packets from other networks are ignored.
                SyncLock GenericNetwork.testque
                    pkt = GenericNetwork.testque.OfType(Of SectorPacket).FirstOrDefault(Function(p) p.network Is net)
                End SyncLock
                If pkt IsNot Nothing Then Exit For
                Thread.Sleep(100)
            Next
        Finally
            net.SerialPort1.Close()
            socat.Kill()
            IO.Directory.Delete(dir, True)
        End Try

        ' If nothing arrived within 5 s, pkt is still Nothing and this line throws instead of
        ' failing the assertion.
        Assert.Equal("QUERY_ACTUAL_LEVEL", pkt.Text)
    End Sub
End Class
