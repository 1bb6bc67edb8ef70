/*
 * Status response record; bitvector1 holds isLevelWithFade at bit 0, isFadeRate at bit 1 and a
 * two-bit currentBlinkWarnState in bits 2–3.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelStatusResponseType_tag
{
    public byte bitvector1;
    public byte priority;
    public uint fade;
    public nint channelListPtr;
    public uint channelListCount;
    public byte isMoreChannel;
    public uint isLevelWithFade
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            bitvector1 = (byte)((byte)((value) | (byte)((bitvector1) & (254))));
        }
    }

    public uint isFadeRate
    {
        get
        {
            return (byte)((byte)((bitvector1) & (2)) / (byte)(2));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (253))));
        }
    }

    public uint currentBlinkWarnState
    {
        get
        {
            // Masks bits 2–3 and divides by 4, so a byte of 0x0D gives 0x0C / 4 = 3.
            return (byte)((byte)((bitvector1) & (12)) / (byte)(4));
        }

        set
        {
            // The value is shifted by multiplying by 4 and masked to 12, so 5 becomes 20 & 12 = 4
            // and reads back as 1.
            bitvector1 = (byte)((byte)((bitvector1) & ~12) | (byte)((byte)((value) * (4)) & (12)));
        }
    }
}
