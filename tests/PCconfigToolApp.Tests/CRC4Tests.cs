/*
 * Checks that clsCRC4.ComputeCrc writes its checksum into the high nibble of CrcStatus and keeps
 * the low nibble of status bits, so status 0x0A comes out as 0xCA.
 */
using CRC4;
using Xunit;

namespace PCconfigToolApp.Tests
{
    public class CRC4Tests
    {
        // Worked by hand through the table: nibbles 1,2,3,4 give 03,03,00,0C; F,F,0,0 give 02,04,0C,07.
        [Theory]
        [InlineData(0x12, 0x34, 0x0A, 0xCA)]
        [InlineData(0xFF, 0x00, 0x05, 0x75)]
        public void ComputeCrcSetsHighNibbleAndKeepsStatusBits(byte address, byte command, byte status, byte expected)
        {
            var msg = new pCmdMsg_t { SnAddress = address, SnCommand = command, CrcStatus = status };
            new clsCRC4().ComputeCrc(msg);
            Assert.Equal(expected, msg.CrcStatus);
            Assert.Equal(status & 0x0F, msg.StatusBits);
        }
    }
}
