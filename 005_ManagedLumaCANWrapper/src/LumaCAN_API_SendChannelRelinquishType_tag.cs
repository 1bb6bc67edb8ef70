/*
 * Relinquish send parameters; bits 0–2 of bitvector1 back reserved1, isFadeRate and isWaitForGo.
 * Bits 3–7 are kept by every setter while the values given are 0 or 1.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelRelinquishType_tag
{
    public byte bitvector1;
    public byte priority;
    public uint fade;
    public nint channelListPtr;
    public uint channelListCount;
    public byte isMoreChannel;
    public uint reserved1
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // Unmasked OR: a value of 0 or 1 keeps bits 1–7, and anything larger spills into them.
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
            // ~(2) is the int -3, so after the byte cast the AND clears only bit 1 before the
            // shifted value is OR'd in.
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & ~(2))));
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
            bitvector1 = (byte)((byte)((byte)((value) * (4)) | (byte)((bitvector1) & ~(4))));
        }
    }
}
