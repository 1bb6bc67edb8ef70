' Decides, for each received packet, whether to pass it on through this object's own eL3_rxpacket
' event, using a list of filter items in inclusive or exclusive mode. Packets arrive through a
' shared event handler that the constructor subscribes, and custom_filter can switch it to a
' different shared source. Packets that are not shown are kept in a queue capped at 1000, or
' passed on while a post-match countdown lasts. On a match, the newest queued packets are raised
' first, then the matching packet.
Imports canlibCLSNET
Public Class GenericFilter
    Public Class filteritem
        Public cmd As Integer
        Public address As Integer
        Public sourceaddressonly As Boolean
        Public network As GenericNetwork
        ''' <summary>
        ''' Builds a display label from the network name, then adds the command and node names only
        ''' when the lookup tables contain them.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim pkt As GenericPacket
            Dim obja As String = ""
            If network Is Nothing Then Return obja
            pkt = network.getPacket
            obja = network.name
            If pkt.Filterlist.ContainsKey(cmd) Then obja = obja & ", " & pkt.Filterlist(cmd)
            If network.nodes.ContainsKey(address) Then obja = obja & ", " & network.nodes(address).ToString
            If sourceaddressonly Then obja = obja & " SrcAddr Only"
            Return obja
        End Function
        ''' <summary>
        ''' The text form is "name,cmd,address" and leaves out sourceaddressonly, so setting it back
        ''' restores only those three fields.
        ''' </summary>
        Public Property StrVal As String
            Get
                Dim pkt As GenericPacket
                Dim obja As String = ""
                If network Is Nothing Then Return obja
                pkt = network.getPacket
                obja = network.name
                obja = obja & "," & cmd.ToString
                obja = obja & "," & address.ToString
                Return obja
            End Get
            Set(ByVal value As String)
                ' If no network has a matching name, the current network is kept; a string with
                ' fewer than three fields throws.
                Dim val() As String = value.Split(","c)
                For Each a As GenericNetwork In GenericNetwork.Networks.Components
                    If a.name = val(0) Then Me.network = a
                Next
                Me.cmd = Convert.ToInt32(val(1))
                Me.address = Convert.ToInt32(val(2))
            End Set
        End Property
    End Class
    Public Scopetrigger As Boolean ' this enables the triggering capability for the scope
    Public prefire As Integer = 0
    Public postfire As Integer = 0
    Public seperator As Boolean = True
    Dim filtered_pkts As New Queue(Of GenericPacket)
    Friend nofilter As Integer
    Friend breakallow As Boolean ' not used at this time
    Public run As Boolean
    Public Event eL3_rxpacket(ByVal packet As GenericPacket)
    Public filters As New List(Of filteritem)
    Public inclusive As Boolean
    Dim i_custom_filter As Boolean = False
    Friend Property custom_filter As Boolean
        Get
            Return i_custom_filter
        End Get
        Set(ByVal value As Boolean)
            ' The equality check stops the same handler from being added twice, so only one of the
            ' two event sources feeds this filter at a time.
            If value <> i_custom_filter Then
                i_custom_filter = value
                If value Then AddHandler Generictestif.eL3_customfilter, AddressOf Parent_eL3_rxpacket : RemoveHandler GenericNetwork.eL3_rxpacket, AddressOf Parent_eL3_rxpacket Else AddHandler GenericNetwork.eL3_rxpacket, AddressOf Parent_eL3_rxpacket : RemoveHandler Generictestif.eL3_customfilter, AddressOf Parent_eL3_rxpacket
            End If
        End Set
    End Property
    Private Sub Parent_eL3_rxpacket(ByVal packet As GenericPacket)
        Dim tx As Integer
        Dim show As Boolean
        Dim prefire As Integer
        ' In exclusive mode every packet is shown unless a filter matches it; in inclusive mode it
        ' is hidden unless one matches.
        If inclusive = False Then show = True
        For Each flrr As filteritem In filters
            If inclusive Then
                If packet.Isfilter(flrr) Then show = True
            Else
                If packet.Isfilter(flrr) Then show = False
            End If
        Next
        ' force_disp overrides the filters, but a stopped filter still hides everything.
        If packet.force_disp Then show = True
        If Not run Then show = False
        If show Then
            prefire = packet.Filter_Prefire
            If Scopetrigger Then
                tmctl.TmInitialize(3, "1", tx)
                tmctl.TmSend(tx, "Stop")
                tmctl.TmFinish(tx)

            End If
            ' Both windows take the larger of the filter's and the packet's values; with postfire
            ' 5 and packet postfire 2, the next 5 hidden packets are still raised.
            If prefire < Me.prefire Then prefire = Me.prefire
            nofilter = Me.postfire
            If packet.Filter_Postfire > nofilter Then nofilter = packet.Filter_Postfire
            ' A separator line is raised only when a window is active and earlier packets are
            ' queued.
            If (prefire <> 0 Or nofilter <> 0) Then
                If filtered_pkts.Count > 0 Then
                    If seperator Then  'and filtered pk count gt zero
                        Dim pkt As GenericPacket = packet.network.getPacket
                        pkt.Text = "-------------------------------"
                        pkt.cmd = 4
                        RaiseEvent eL3_rxpacket(pkt)
                    End If
                End If
            End If
            Do While filtered_pkts.Count > 0
                ' The queue is always emptied, but only the newest prefire entries are raised,
                ' oldest first. With 10 queued and prefire 3, seven are dropped and three are
                ' shown.
                If filtered_pkts.Count <= prefire Then RaiseEvent eL3_rxpacket(filtered_pkts.Dequeue) Else filtered_pkts.Dequeue()
            Loop
            RaiseEvent eL3_rxpacket(packet)
        Else
            ' While the post-match count lasts, hidden packets are raised anyway and are not
            ' queued.
            If nofilter > 0 Then nofilter -= 1 : RaiseEvent eL3_rxpacket(packet) : Return
            ' At 1000 entries the oldest packet is dropped to make room for the new one.
            If filtered_pkts.Count < 1000 Then filtered_pkts.Enqueue(packet) Else If filtered_pkts.Count = 1000 Then filtered_pkts.Enqueue(packet) : filtered_pkts.Dequeue() : Return


        End If
    End Sub
    Public Sub New()
        MyBase.New()
        ' Subscribing here matches custom_filter starting False.
        AddHandler GenericNetwork.eL3_rxpacket, AddressOf Parent_eL3_rxpacket
        inclusive = False
    End Sub
End Class
