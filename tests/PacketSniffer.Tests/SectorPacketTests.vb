Imports PacketSniffer

Public Class SectorPacketTests
    ''' <summary>
    ''' Start time, start bit, address &amp;H07 (short address 3), data &amp;HA0
    ''' (QUERY_ACTUAL_LEVEL), the CRC nibble, then end marker, end time and variance.
    ''' </summary>
    Private Shared Function Feed(ByVal crc As String) As SectorPacket
        Dim pkt As New SectorPacket
        For Each c As Char In "00000100" & "1" & "00000111" & "10100000" & crc & "I" & "00001000" & "0010"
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
End Class
