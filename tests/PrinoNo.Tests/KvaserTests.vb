Imports canlibCLSNET

Public Class KvaserTests
    <Fact>
    Public Sub FramesCrossBetweenKvaserAndAnotherChannel()
        ' This is the same CANLIB_PORT value that DeviceBus sets for itself and for its device
        ' process.
        Environment.SetEnvironmentVariable("CANLIB_PORT", "47861")
        Dim kv As PhysicalLayer.Kvaser = PhysicalLayer.Kvaser.GetObject()
        ' Channel 0 is opened and put on the bus as the peer for both directions of the test.
        Dim other As Integer = Canlib.canOpenChannel(0, 0)
        Canlib.canBusOn(other)

        ' Out: ExecuteMsg reaches the other channel as an extended frame.
        kv.ExecuteMsg(&H1234567, New Byte() {1, 2, 3}, 3)
        Dim id, dlc, flags As Integer
        Dim time As Long
        Dim buf(7) As Byte
        ' canReadWait waits up to 2000 ms, and dlc says how many of the eight buffer bytes were
        ' filled, so only those are compared.
        Assert.Equal(Canlib.canOK, Canlib.canReadWait(other, id, buf, dlc, flags, time, 2000))
        Assert.Equal(&H1234567, id)
        Assert.Equal(New Byte() {1, 2, 3}, buf.Take(dlc).ToArray)
        Assert.Equal(Canlib.canMSG_EXT, flags)

        ' In: a frame from the other channel comes up through NewMessageArrival.
        Dim got As Byte() = Nothing
        Dim gotId As Integer
        Dim arrived As New ManualResetEvent(False)
        ' The handler sets the event on whatever thread delivers the message, so the test blocks
        ' on WaitOne instead of polling.
        AddHandler kv.NewMessageArrival, Sub(i, m)
                                             gotId = i : got = m : arrived.Set()
                                         End Sub
        Canlib.canWrite(other, &H7654321, New Byte() {9, 8, 7, 6}, 4, Canlib.canMSG_EXT)
        Assert.True(arrived.WaitOne(2000))
        Assert.Equal(&H7654321, gotId)
        Assert.Equal(New Byte() {9, 8, 7, 6}, got)
        Canlib.canClose(other)
    End Sub
End Class
