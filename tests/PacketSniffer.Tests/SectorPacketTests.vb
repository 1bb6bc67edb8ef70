Imports PacketSniffer

Public Class SectorPacketTests
    ''' <summary>
    ''' Start time, start bit, address &amp;H07 (short address 3), data &amp;HA0
    ''' (QUERY_ACTUAL_LEVEL), the CRC nibble, then end marker, end time and variance.
    ''' </summary>
    Private Shared Function Feed(ByVal crc As String, Optional ByVal addressAndData As String = "00000111" & "10100000") As SectorPacket
        Dim pkt As New SectorPacket
        For Each c As Char In "00000100" & "1" & addressAndData & crc & "I" & "00001000" & "0010"
            pkt.process_packet(CByte(AscW(c)))
        Next
        Return pkt
    End Function

    <Fact>
    Public Sub CrcFourFlagsOnlyTheFrameWithTheWrongNibble()
        Dim good As SectorPacket = Feed("1111")
        Dim bad As SectorPacket = Feed("1110")

        Assert.Equal("QUERY_ACTUAL_LEVEL", good.Text)
        Assert.DoesNotContain("(crc error)", good.Raw)
        Assert.Contains("(crc error)", bad.Raw)
    End Sub

    <Fact>
    Public Sub SpecialCommandsAreBuiltAsTheyDecode()
        For Each cmd As SectorPacket.t_cmd In {SectorPacket.t_cmd.S_TERMINATE, SectorPacket.t_cmd.S_SET_FIRE_LEVEL2}
            Dim pkt As New SectorPacket
            pkt.cmd = cmd
            pkt.Data = New Byte() {0, 1}
            Dim tx() As Byte = pkt.get_can_tx_data()
            Dim decoded As SectorPacket = Feed(Convert.ToString(tx(2) And &HF, 2).PadLeft(4, "0"c),
                                              Convert.ToString(tx(0), 2).PadLeft(8, "0"c) & Convert.ToString(tx(1), 2).PadLeft(8, "0"c))
            Assert.StartsWith(cmd.ToString(), decoded.Text)
            Assert.DoesNotContain("(crc error)", decoded.Raw)
        Next

        ' Program short address &H5B with S set; the data byte holds short address 3 as 3 * 2 + 1.
        Assert.Equal("S_PGM_SHORT_ADDRESS Addr = 3", Feed("0000", "10110111" & "00000111").Text)
    End Sub
End Class
