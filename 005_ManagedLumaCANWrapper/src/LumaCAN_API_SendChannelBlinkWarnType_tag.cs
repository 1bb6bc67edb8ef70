/*
 * Blink-warn send parameters with a native channel list pointer and count; only bits 0–1 of
 * bitvector1 are exposed, as currentBlinkWarnState.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelBlinkWarnType_tag
{
    public byte bitvector1;
    public byte isFadeRate;
    public byte priority;
    public uint fade;
    public nint channelListPtr;
    public uint channelListCount;
    public byte overrideTime;
    public byte blinkTime;
    public byte warningTime;
    public byte isMoreChannel;
    public uint currentBlinkWarnState
    {
        get
        {
            return (byte)((byte)((bitvector1) & (3)));
        }

        set
        {
            // Clears bits 0–1, then ORs in the value masked to two bits, so 6 is stored as 2.
            bitvector1 = (byte)((byte)((bitvector1) & ~3u) | ((value) & 3u));
        }
    }
}
