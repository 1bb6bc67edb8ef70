''' <summary>
''' Tracks one node on a LumaCan network from sniffed packets whose source matches its node_id.
''' process_packet counts heartbeats and identity messages, keeps per-address property values and
''' counters in propertydata as Lumacan_property entries, and buffers ANSI terminal text, which
''' Process_L3 later passes to eL3_Termrx listeners. The counters, ethsource and the terminal buffer
''' are shared between the packet path and the display, reset and layer-3 paths, so each of those
''' sections locks on the node itself. SendTerminal sends text to the node through the parent
''' network, one character per debug packet.
''' </summary>
Public Class LumaCanNode
    Inherits GenericNode

    Event eL3_Termrx(ByVal data As String)
    Dim L3_Termdata As String
    Dim pktcount As Integer
    Dim ethcount As Integer
    Dim ethsource As String

    Public Overrides ReadOnly Property node_id_text As String
        Get
            ' Shows bits 8-15 and bits 0-7 of node_id in decimal, joined by a colon; for example
            ' 0x0102 gives "1:2".
            Dim rval As String = ((node_id >> 8) And 255).ToString
            rval = rval & ":" & (node_id And 255).ToString
            Return rval
        End Get
    End Property

    Public Shadows ReadOnly Property parent As LumaCanNetwork
        Get
            ' CType throws if the base parent is not a LumaCanNetwork.
            Return CType(MyBase.parent, LumaCanNetwork)
        End Get
    End Property

    Overrides Sub Process_L3()
        MyBase.Process_L3()
        ' Raising the event and clearing the buffer under one lock keeps text appended by
        ' process_packet from being lost in between.
        SyncLock Me
            ' The buffer is cleared after each raise, so each chunk of terminal text is delivered
            ' once.
            If Not L3_Termdata = "" Then
                RaiseEvent eL3_Termrx(L3_Termdata)
                L3_Termdata = ""
            End If
        End SyncLock

    End Sub
    Default Overloads Overrides ReadOnly Property DisplayProperty(ByVal index As Integer) As String
        Get
            SyncLock Me
                ' Indexes 0 to 2 match the labels in Displayitems; any other index gives "Not
                ' Assigned".
                Dim rval As String = "Not Assigned"
                If index = 0 Then rval = ethsource
                If index = 1 Then rval = pktcount.ToString
                If index = 2 Then rval = ethcount.ToString
                Return rval
            End SyncLock
        End Get
    End Property
    Public Overrides ReadOnly Property Displayitems(ByVal index As Integer) As String
        Get
            Dim rval As String
            rval = "N/A"
            ' Indexes here pair with DisplayProperty: source, CAN count, Ethernet count.
            If index = 0 Then rval = "Ethernet Source"
            If index = 1 Then rval = "Can Count"
            If index = 2 Then rval = "Eth Count"
            Return rval
        End Get
    End Property

    Private Shared Function BytesText(ByVal data() As Byte) As String
        ' Nothing maps to an empty string, so a missing array compares equal to an empty one in
        ' the checks below.
        If data Is Nothing Then Return ""
        Return BitConverter.ToString(data)
    End Function

    Overrides Sub process_packet(ByRef genPacket As PacketSniffer.GenericPacket)

        Dim datalen As Integer
        Dim temp(8) As Byte
        Dim tempchar(15) As Byte
        Try
            ' Packets from other nodes are ignored.
            If Not (genPacket.SourceID = node_id) Then Exit Sub ' do nothing  
            ' Requires the exact runtime type, so a class derived from LumaCanPacket is skipped as
            ' well.
            If Not (genPacket.GetType() Is System.Type.GetType("PacketSniffer.LumaCanPacket")) Then Exit Sub
            Dim pkt As LumaCanPacket = genPacket
            Dim property1 As Lumacan_property
            ' Despite its name, datalen holds the command code that picks the branch below.
            datalen = pkt.cmd
            If (datalen = LumaCanPacket.t_cmd.CAN_HEARTBEAT) Then
                SyncLock Me
                    If pkt.FromEth Then
                        ethcount += 1
                        ethsource = pkt.ethsource
                    Else
                        pktcount += 1
                    End If
                    ' Marks the node for a display refresh at the next layer-3 pass.
                    L3_updatenode = True
                End SyncLock
            ElseIf (datalen = LumaCanPacket.t_cmd.MISC___NODE_ID___) Then
                ' The device type is read big-endian from bytes 2 and 3; for example 0x01, 0x2C
                ' gives 300.
                node_type = (pkt.pkt_Data(2) * 256) + pkt.pkt_Data(3)
                node_type_text = [Enum].GetName(GetType(t_devtype), node_type)
                ' Enum.GetName returns Nothing for an unlisted value, and VB treats Nothing as
                ' equal to "". A nonzero value then falls back to its number, while zero leaves
                ' the text unset.
                If node_type_text = "" Then
                    If node_type <> 0 Then
                        node_type_text = node_type.ToString
                    End If
                End If

                ' Builds the revision as "major.minor" from message bytes 4 and 5; for example 2
                ' and 7 give "2.7".
                revision = pkt.message_data(4).ToString & "." & pkt.message_data(5).ToString
                SyncLock Me
                    If pkt.FromEth Then
                        ethcount += 1
                        ethsource = pkt.ethsource
                    Else
                        pktcount += 1
                    End If
                    L3_updatenode = True
                End SyncLock
            ElseIf (datalen = LumaCanPacket.t_cmd.CANPARAM_VALUE_SET_REQUEST) Then
                ' A value-set request counts as a read. A new entry is seeded with the value
                ' carried by the packet.
                property1 = propertydata.SearchProp(pkt.propertyaddress)
                If property1 Is Nothing Then
                    property1 = New Lumacan_property
                    property1.readval = pkt.PropertyValue
                End If
                property1.rdcount += 1
                propertydata.publish(property1, pkt.propertyaddress)
            ElseIf (datalen = LumaCanPacket.t_cmd.CANPARAM_SET_VALUE_NO_RESPONSE) Then
                property1 = propertydata.SearchProp(pkt.propertyaddress)
                If property1 Is Nothing Then
                    property1 = New Lumacan_property
                    property1.readval = pkt.PropertyValue
                End If
                ' Records the written value so later responses can be checked against it.
                property1.wrcount += 1
                property1.writeval = pkt.PropertyValue
                propertydata.publish(property1, pkt.propertyaddress)
            ElseIf (datalen = LumaCanPacket.t_cmd.CANPARAM_VALUE_RESPONSE) Then
                Try
                    ' Address 00 FF carries an error code, which Checkerror reports. Failures
                    ' here, such as an address that is too short, are swallowed so the packet is
                    ' still handled.
                    If pkt.propertyaddress(0) = 0 And pkt.propertyaddress(1) = &HFF Then
                        Checkerror(pkt.PropertyValue)

                    End If
                Catch ex As Exception

                End Try
                ' Addresses ending in FF are not stored as properties.
                If pkt.propertyaddress(pkt.propertyaddress.Count - 1) = &HFF Then

                    Exit Sub
                End If
                property1 = propertydata.SearchProp(pkt.propertyaddress)
                If property1 Is Nothing Then
                    property1 = New Lumacan_property
                    property1.readval = pkt.PropertyValue
                    property1.writeval = New Byte() {0, 0}
                End If
                property1.respcount += 1
                ' Arrays are compared by their hex text, because = on arrays would compare
                ' references and not contents.
                If Not BytesText(property1.readval) = BytesText(pkt.PropertyValue) Then
                    GenericNetwork.testmsg("Property Changed", parent, node_id)
                    property1.changecount += 1
                End If
                property1.readval = pkt.PropertyValue
                ' Verification only runs once a write has been seen. After that, any read that
                ' differs from the last written value counts as a verify error.
                If property1.wrcount > 0 Then
                    If Not BytesText(property1.writeval) = BytesText(property1.readval) Then
                        GenericNetwork.testmsg("Property Verify Error", parent, node_id)
                        property1.errorval += 1
                    End If

                End If
                propertydata.publish(property1, pkt.propertyaddress)


            ElseIf (datalen = LumaCanPacket.t_cmd.CANPARAM_SET_VALUE_RESPONSE) Then
                Try
                    If pkt.propertyaddress(0) = 0 And pkt.propertyaddress(1) = &HFF Then
                        Checkerror(pkt.PropertyValue)
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' A message byte at the position equal to the address length that reads FF
                    ' stops processing. An index error here is ignored.
                    If pkt.message_data(pkt.propertyaddress.Count) = &HFF Then
                        Exit Sub
                    End If
                Catch

                End Try
                property1 = propertydata.SearchProp(pkt.propertyaddress)
                If property1 Is Nothing Then
                    property1 = New Lumacan_property
                    property1.writeval = pkt.PropertyValue
                    ' The read value is seeded with two zero bytes, so ToString and comparisons
                    ' have data.
                    property1.readval = New Byte() {0, 0}
                End If
                property1.respcount += 1
                ' A change is counted when the confirmed value differs from the last known written
                ' value.
                If Not BytesText(property1.writeval) = BytesText(pkt.PropertyValue) Then
                    GenericNetwork.testmsg("Property Changed", parent, node_id)
                    property1.changecount += 1
                End If
                property1.writeval = pkt.PropertyValue
                propertydata.publish(property1, pkt.propertyaddress)
            ElseIf (datalen = LumaCanPacket.t_cmd.TERMINAL_RESP_ANSI) Then
                SyncLock Me
                    ' Line feeds are dropped and every other byte is appended as a character, to
                    ' be delivered by Process_L3.
                    For Each byte1 In pkt.message_data
                        If Not byte1 = &HA Then
                            L3_Termdata = L3_Termdata & Chr(byte1)
                        End If
                    Next
                End SyncLock
            End If
        Catch ex As Exception

        End Try
    End Sub
    Sub Checkerror(ByVal data() As Byte)
        Dim errors As New BLDecryptErrorCodes
        ' The error name is looked up from the first data byte only.
        GenericNetwork.testmsg(errors.getErrorName(data(0)), parent, node_id)
    End Sub
    Sub Send_Sectornet(ByVal Addr As Byte, ByVal data As Byte, ByVal crc As Byte)
        ' Adds this node's id and forwards to the parent network.
        parent.Send_Sectornet(node_id, Addr, data, crc)
    End Sub
    Sub New()
        pktcount = 0
        ethcount = 0
        ethsource = ""
        ' propertydata is given a reference back to this node.
        propertydata = New Nodeproperty(Me)
        node_type_text = "Unknown"
    End Sub

    Public Overrides Function getDatabaseType(ParamArray ByVal cmd2() As Byte) As Integer
        ' Returns 254 whatever bytes are passed.
        Return 254 'all canparams
    End Function

    Public Overrides Function getDatabasenumber(ParamArray ByVal cmd2() As Byte) As UInteger
        ' A single byte gives 255. Any other count falls through to the default value, 0.
        If cmd2.Count = 1 Then 'do not know how to access partial subitems yet
            Return 255
        End If

    End Function
    Public Overrides Sub Query_AllProperties()
        Dim Pkt As New LumaCanPacket
    End Sub
    Public Sub SendTerminal(ByVal data As String)
        Dim header As LumaCanPacket.LCheader
        Dim Pkt As LumaCanPacket = parent.getPacket
        header.SrcNode = -1
        header.DestNode = node_id
        header.DestBroadcast = False
        header.Command = LumaCanPacket.t_cmd.MISC___DEBUG____
        header.Flags = 1
        ' An empty string still sends one packet with an empty payload.
        If data = "" Then
            Pkt.BuildPacket(header, New Byte(-1) {})
            parent.Send(Pkt)

        Else

            ' Each character goes out in its own packet, built into the same Pkt object from its
            ' Asc code.
            For Each ichar In data.ToCharArray
                Pkt.BuildPacket(header, New Byte() {CByte(Asc(ichar))})
                parent.Send(Pkt)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Only the two counters are reset. ethsource and the property statistics are kept.
    ''' </summary>
    Public Overrides Sub ResetStatistics()
        SyncLock Me
            ethcount = 0
            pktcount = 0
            L3_updatenode = True
        End SyncLock
    End Sub

End Class

''' <summary>
''' Holds the last read and written values and the activity counters for one property address.
''' </summary>
Public Class Lumacan_property
    Public readval() As Byte
    Public writeval() As Byte
    Public writeresp As Byte
    Public errorval As Integer
    Public changecount As Integer
    Public wrcount As Integer
    Public rdcount As Integer
    Public respcount As Integer

    Overrides Function ToString() As String
        ' The format is read hex : written hex or "-" : writeresp, then E errors, XC changes and
        ' RD reads; readval {1,2} with no writeval gives "01-02:-:0E0XC0RD0". respcount and
        ' wrcount are not shown.
        If writeval Is Nothing Then Return BitConverter.ToString(readval) & ":-:" & writeresp.ToString & "E" & errorval.ToString & "XC" & changecount.ToString & "RD" & rdcount.ToString
        Return BitConverter.ToString(readval) & ":" & BitConverter.ToString(writeval) & ":" & writeresp.ToString & "E" & errorval.ToString & "XC" & changecount.ToString & "RD" & rdcount.ToString
    End Function
End Class
