Imports PacketSniffer

''' <summary>
''' Checks that a running inclusive GenericFilter keyed to network a passes only a's packets to
''' eL3_rxpacket, and that Filter_Prefire on a passing packet brings back the newest held-back
''' packets before it. OnlyA builds each filter with a handler that records packet texts in shown.
''' Receive queues packets on a network, and nothing reaches the handler until
''' GenericNetwork.Process_L3 runs.
''' </summary>
Public Class GenericFilterTests
    Private Shared ReadOnly a As New GenericNetwork(New ComponentModel.Container, "FilterA")
    Private Shared ReadOnly b As New GenericNetwork(New ComponentModel.Container, "FilterB")
    ''' <summary>
    ''' xunit makes a new instance for each test, so shown starts empty every time while both
    ''' networks are shared.
    ''' </summary>
    Private ReadOnly shown As New List(Of String)

    ''' <summary>A running filter that shows only network a's packets.</summary>
    Private Function OnlyA() As GenericFilter
        Dim filter As New GenericFilter With {.run = True, .inclusive = True}
        filter.filters.Add(New GenericFilter.filteritem With {.network = a, .cmd = -1, .address = -1})
        AddHandler filter.eL3_rxpacket, Sub(p As GenericPacket) shown.Add(p.Text)
        Return filter
    End Function

    Private Sub Receive(ByVal net As GenericNetwork, ByVal text As String, Optional ByVal prefire As Integer = 0)
        net.ProcessPacket(New GenericPacket(net) With {.Text = text, .Filter_Prefire = prefire})
    End Sub

    <Fact>
    Public Sub PassesAMatchingPacketAndHoldsBackAnother()
        Dim filter As GenericFilter = OnlyA()
        Receive(b, "from b")
        Receive(a, "from a")
        ' Both packets are queued before this call, so b's packet is held back even though it
        ' arrived first.
        GenericNetwork.Process_L3()

        Assert.Equal({"from a"}, shown)
    End Sub

    <Fact>
    Public Sub PacketPrefireShowsTheNewestHeldBackPacketsFirst()
        Dim filter As GenericFilter = OnlyA()
        Receive(b, "b1")
        Receive(b, "b2")
        Receive(a, "a", 1)
        GenericNetwork.Process_L3()

        ' A separator line, then the one held-back packet that prefire asks for.
        Assert.Equal({"b2", "a"}, shown.Skip(1))
    End Sub
End Class
