namespace CRC4
{
	/// <summary>
	/// This class defines the command message structure for the messages
	/// to and from the PQTRCO.
	/// </summary>
	public class pCmdMsg_t
	{
		/// <summary>
		/// Enumeration of MSG_MASK values
		/// </summary>
		public enum MSG_MASK : byte
		{
			/// <summary>
			/// The bit mask used for masking out the the CRC when 
			/// receiving command messages from the PQTRCO.
			/// </summary>
			MSG_CRC_MASK = 0xF0,

			/// <summary>
			/// The bit mask used for masking out the the status bits when 
			/// receiving command messages from the PQTRCO.
			/// </summary>
			MSG_STATUSBIT_MASK = 0x0F
		}

		/// <summary>
		/// The serial number address used in the command message.
		/// </summary>
		public byte SnAddress;

		/// <summary>
		/// The serial number command used in the command message.
		/// </summary>
		public byte SnCommand;

		/// <summary>
		/// The crc status used in the command message.
		/// The high nibble therefore is the crc and
		/// the low nibble is the status.
		/// </summary>
		public byte CrcStatus;

		/// <summary>
		/// This is used when requesting variables to
		/// ensure the proper command message
		/// is returned.
		/// </summary>
		public byte SnReply;

		/// <summary>
		/// The CRC 4 bit value. This is the high nibble
		/// of the crc status byte,
		/// </summary>
		public byte CRC
		{
			get
			{
				return (byte)(CrcStatus >> 4);
			}
			set
			{
				// Clear the old CRC first. The addition below cannot carry, because the two halves
				// never overlap.
				CrcStatus = (byte)(CrcStatus & 0x0F);
				// Casting to byte keeps only the low nibble of value. For example, 0x3A with value
				// 0x5 gives 0x0A + 0x50 = 0x5A.
				CrcStatus = (byte)(CrcStatus + (byte)((byte)(value) << 4));
			}
		}

		/// <summary>
		/// The status bits. This is the low nibble of the crcStatus byte.
		/// </summary>
		public byte StatusBits
		{
			get
			{
				return (byte)(CrcStatus & 0x0F);
			}
			set
			{
				// Masking value to 0x0F keeps the CRC half intact. For example, 0x5A with value
				// 0x13 gives 0x53.
				CrcStatus = (byte)(CrcStatus & 0xF0);
				CrcStatus = (byte)(CrcStatus + (byte)(value & 0x0F));
			}
		}
	}
}
