Imports PrinoNo

''' <summary>
''' PrinoNo's NetworkInteraction on the virtual CAN bus: takes an address, lists the devices that answer
''' (start stubs/LumaCANDevice first) and fades one channel.
''' </summary>
Module Program
    Sub Main()
        Dim net As NetworkInteraction = NetworkInteraction.GetObject(PhysicalLayerTypes.Kvaser.ToString, ClientType.UseDefault, 1, 0, 0)
        AddHandler net.NodeReplied, Sub(subnet, nodeId, type, subType, major, minor, maint, running)
                                        Console.WriteLine("device {0}:{1} type {2} subtype {3} firmware {4}.{5}.{6}", subnet, nodeId, type, subType, major, minor, maint)
                                    End Sub
        AddHandler net.ChannelLevelChanged, Sub(channel, level) Console.WriteLine("channel {0} at level {1}", channel, level)

        Dim address As New LumacanDeviceAddress With {.Subnet = 0, .NodeId = 250}
        Console.WriteLine("address {0}:{1} {2}", address.Subnet, address.NodeId, If(net.CanSetAddressFrom(address), "set", "held by a device"))
        net.DiscoverSubnetDevices(0, Guid.NewGuid())
        Threading.Thread.Sleep(1000)

        net.ChannelFade(LumaCANTranslate.FadePriority.Lowest, 0, New List(Of LumaCANTranslate.ChannelLevel) From {New LumaCANTranslate.ChannelLevel With {.Channel = 1, .Level = 255}})
        net.ChannelStatusQuery(New List(Of Short) From {1})
        Threading.Thread.Sleep(1000)
        ' At the end of Main, Mono aborts the stack's background threads, which report each abort as a
        ' stack error; Exit stops them without that.
        Environment.Exit(0)
    End Sub
End Module
