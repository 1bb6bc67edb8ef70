/*
 * Fade send parameters with a native channel list; bitvector1 packs four one-bit flags,
 * isRelativeLevel at bit 0, isFadeRate at bit 1, isWaitForGo at bit 2 and isHighestTakePrecedence
 * at bit 3, and no accessor covers bits 4–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelFadeType_tag
{
    public byte bitvector1;
    public byte priority;
    public uint fade;
    public nint channelListPtr;
    public uint channelListCount;
    public byte isMoreChannel;
    public uint isRelativeLevel
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // Only bit 0 is cleared before the OR, so the value must be 0 or 1.
            bitvector1 = (byte)((byte)((value) | (byte)((bitvector1) & ~1u)));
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
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & ~2u)));
        }
    }

    public uint isWaitForGo
    {
        get
        {
            return (byte)((byte)((bitvector1) & (4)) / (byte)(4));
        }

        set
        {
            // Each flag setter multiplies by its bit weight; here value 1 gives 4, which is bit 2.
            bitvector1 = (byte)((byte)((byte)((value) * (4)) | (byte)((bitvector1) & ~4u)));
        }
    }

    public uint isHighestTakePrecedence
    {
        get
        {
            return (byte)((byte)((bitvector1) & (8)) / (byte)(8));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (8)) | (byte)((bitvector1) & ~8u)));
        }
    }
}
