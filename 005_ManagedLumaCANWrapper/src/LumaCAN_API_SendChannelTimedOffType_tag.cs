/*
 * Timed-off send parameters with a native channel list and several time bytes. bitvector1 packs
 * seven one-bit flags at bits 0–6. Each getter masks its bit weight and divides by it. Each setter
 * clears that bit and ORs in the value times the weight.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SendChannelTimedOffType_tag
{
    public byte bitvector1;
    public byte priority;
    public uint fade;
    public nint channelListPtr;
    public uint channelListCount;
    public byte timedDelayed;
    public byte overrideTime;
    public byte blinkTime;
    public byte warningTime;
    public byte isMoreChannel;
    public uint isRelativeLevel
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // The value is not masked, so it must be 0 or 1 to leave bits 1–6 unchanged.
            bitvector1 = (byte)((byte)((value) | (byte)((bitvector1) & ~1)));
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
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & ~2)));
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
            bitvector1 = (byte)((byte)((byte)((value) * (4)) | (byte)((bitvector1) & ~4)));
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
            bitvector1 = (byte)((byte)((byte)((value) * (8)) | (byte)((bitvector1) & ~8)));
        }
    }

    public uint isInitialStateRelinquish
    {
        get
        {
            return (byte)((byte)((bitvector1) & (16)) / (byte)(16));
        }

        set
        {
            // Weight 16 is bit 4; passing 2 would yield 32, clearing bit 4 and setting bit 5,
            // isDelayedStateRelinquish, instead.
            bitvector1 = (byte)((byte)((byte)((value) * (16)) | (byte)((bitvector1) & ~16)));
        }
    }

    public uint isDelayedStateRelinquish
    {
        get
        {
            return (byte)((byte)((bitvector1) & (32)) / (byte)(32));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (32)) | (byte)((bitvector1) & ~32)));
        }
    }

    public uint isDelayedBlinkWarnEnabled
    {
        get
        {
            return (byte)((byte)((bitvector1) & (64)) / (byte)(64));
        }

        set
        {
            // Bit 6 is the highest flag here; bit 7 has no accessor and is kept by each setter
            // given 0 or 1, but value 2 times 64 would set it.
            bitvector1 = (byte)((byte)((byte)((value) * (64)) | (byte)((bitvector1) & ~64)));
        }
    }
}
