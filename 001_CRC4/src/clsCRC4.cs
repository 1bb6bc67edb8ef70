namespace CRC4
{
	/// <summary>
	/// Class for computing CRC-4 values on command messages
	/// </summary>
	public class clsCRC4
	{
		/// <summary>
		/// The table of CRC4 values used to compute CRC-4 values.
		/// </summary>
		public byte[] CRC4 = new byte[] {
							 0x00, 0x03, 0x06, 0x05,
							 0x0C, 0x0F, 0x0A, 0x09,
							 0x0B, 0x08, 0x0D, 0x0E,
							 0x07, 0x04, 0x01, 0x02
							};
		/// <summary>
		/// Computes the CRC-4 value based on the command message struct.
		/// Sets the CRC-4 value into the CmdMsg.CRC field.
		/// </summary>
		/// <param name="cmdMsg"></param>
		public void ComputeCrc(pCmdMsg_t cmdMsg)
		{
			byte lcCrc = 0x00;

			// Each table lookup yields 0 to 0x0F and each nibble is 0 to 0x0F, so the index always
			// stays within the 16 entries. The order is address high, address low, command high,
			// command low.
			lcCrc = CRC4[(lcCrc) ^ (byte)(cmdMsg.SnAddress >> 4)];
			lcCrc = CRC4[lcCrc ^ (byte)(cmdMsg.SnAddress & 0x0F)];

			lcCrc = CRC4[(lcCrc) ^ (byte)(cmdMsg.SnCommand >> 4)];
			lcCrc = CRC4[lcCrc ^ (byte)(cmdMsg.SnCommand & 0x0F)];

			// Only the upper half of CrcStatus changes, so the status bits are kept.
			cmdMsg.CRC = lcCrc;
		}
	}
}
