/*
 * Channel status query with a native channel list; bit 0 of bitvector1 is isLevelWithFade, and its
 * setter ORs its value unmasked, so it expects 0 or 1.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelStatusQueryType_tag
{
    public byte bitvector1;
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
}
