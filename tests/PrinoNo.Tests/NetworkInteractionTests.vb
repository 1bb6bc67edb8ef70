Imports System.Diagnostics
Imports System.IO

' The tests share the one Kvaser channel of this process and the bus, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' NetworkInteraction on the virtual bus with the device stand-in playing stubs/LumaCANDevice/devices.txt
''' (relay panel 0:10 with channels 0-7, AI board 0:20, digital switch 0:30).
''' </summary>
Public Class DeviceBus
    Implements IDisposable

    ''' <summary>
    ''' Every NetworkInteractionTests instance gets this network through the class fixture.
    ''' </summary>
    Public ReadOnly Net As NetworkInteraction
    Private ReadOnly device As Process

    Public Sub New()
        ' This process uses the same port value that the device process is given below.
        Environment.SetEnvironmentVariable("CANLIB_PORT", "47861")
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' mono runs LumaCANDevice.exe with devices.txt, and both are taken from the test
        ' assembly's directory and quoted.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "LumaCANDevice.exe") & """ """ & Path.Combine(dir, "devices.txt") & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("CANLIB_PORT") = "47861"
        device = Process.Start(info)
        ' No test starts until the device prints "on the bus", so the device can answer the first
        ' query.
        Do
        Loop Until device.StandardOutput.ReadLine() = "on the bus"
        ' Standard output stays redirected, so a background thread keeps reading it; without that,
        ' a full pipe could stall the device when it writes.
        Dim drain As New Thread(Sub() device.StandardOutput.ReadToEnd())
        drain.IsBackground = True
        drain.Start()
        Net = NetworkInteraction.GetObject(PhysicalLayerTypes.Kvaser.ToString, ClientType.UseDefault, 1, 0, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xunit calls this once after all tests in the class, and ending the device stops its
        ' replies.
        device.Kill()
    End Sub
End Class

Public Class NetworkInteractionTests
    Implements IClassFixture(Of DeviceBus)

    Private ReadOnly net As NetworkInteraction

    Public Sub New(ByVal bus As DeviceBus)
        net = bus.Net
    End Sub

    <Fact>
    Public Sub DiscoverSubnetDevicesHearsEveryDevice()
        Dim replies As New List(Of String)
        Dim handler As NetworkInteraction.NodeRepliedEventHandler =
            Sub(subnet, nodeId, type, subType, major, minor, maint, running)
                SyncLock replies
                    replies.Add(String.Format("{0}:{1} {2}/{3} {4}.{5}.{6}", subnet, nodeId, type, subType, major, minor, maint))
                End SyncLock
            End Sub
        AddHandler net.NodeReplied, handler
        ' Replies come back asynchronously; the test waits a fixed second, then detaches the
        ' handler. After sorting, "0:10 1/1 2.1.0" reads subnet:node type/subtype
        ' major.minor.maint.
        net.DiscoverSubnetDevices(0, Guid.NewGuid())
        Thread.Sleep(1000)
        RemoveHandler net.NodeReplied, handler
        replies.Sort()
        Assert.Equal(New String() {"0:10 1/1 2.1.0", "0:20 6/0 1.4.2", "0:30 3/40 1.0.5"}, replies.ToArray())
    End Sub

    <Fact>
    Public Sub CanSetAddressFromRefusesAnAddressADeviceHolds()
        ' Node 20 belongs to the AI board, so it is refused; node 200 belongs to no listed device.
        Assert.False(net.CanSetAddressFrom(New LumacanDeviceAddress With {.Subnet = 0, .NodeId = 20}))
        Assert.True(net.CanSetAddressFrom(New LumacanDeviceAddress With {.Subnet = 0, .NodeId = 200}))
    End Sub

    <Fact>
    Public Sub ChannelStatusQueryGivesTheLevelTheDeviceKeeps()
        Dim levels As New Dictionary(Of Integer, Integer)
        Dim handler As NetworkInteraction.ChannelLevelChangedEventHandler =
            Sub(channel, level)
                SyncLock levels
                    levels(channel) = level
                End SyncLock
            End Sub
        AddHandler net.ChannelLevelChanged, handler
        ' Channel 3 is first faded to 200, so the query has a non-zero level to report.
        net.ChannelFade(LumaCANTranslate.FadePriority.Lowest, 0, New List(Of LumaCANTranslate.ChannelLevel) From {New LumaCANTranslate.ChannelLevel With {.Channel = 3, .Level = 200}})
        Thread.Sleep(200)
        ' Only 3 and 4 fall within the relay panel's channels 0-7, and the test expects exactly
        ' two entries, with 4 at 0.
        net.ChannelStatusQuery(New List(Of Short) From {3, 4, 20})
        Thread.Sleep(1000)
        RemoveHandler net.ChannelLevelChanged, handler
        Assert.Equal(2, levels.Count)
        Assert.Equal(200, levels(3))
        Assert.Equal(0, levels(4))
    End Sub

    <Fact>
    Public Sub SysTimeBroadcastSendsTheDateThenTheTime()
        Dim frames As New List(Of String)
        ' Bits 19-26 of the identifier give the frame type byte (53 or 51 below), followed by the
        ' data bytes in hex.
        Dim handler As NetworkInteraction.PeekEventHandler = Sub(id, msg) frames.Add(((id >> 19) And &HFF).ToString("X2") & ":" & BitConverter.ToString(msg))
        AddHandler net.Peek, handler
        ' The handler is removed right after this call, so both frames must be raised before it
        ' returns. For Sunday 29 March 2026 with DST, the date frame carries &H11 = 1 + (1 << 4),
        ' then &H1A = 26, &H03 and &H1D = 29.
        net.SysTimeBroadcast(True, New Date(2026, 3, 29, 1, 2, 3))
        RemoveHandler net.Peek, handler
        ' Date (&H53) then time (&H51): flags DST + day of week << 4 (Sunday = 1), year - 2000.
        Assert.Equal(New String() {"53:00-11-1A-03-1D", "51:00-01-01-02-03"}, frames.ToArray())
    End Sub
End Class
