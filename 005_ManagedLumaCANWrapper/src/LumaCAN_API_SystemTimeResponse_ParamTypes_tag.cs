/*
 * System time response. Each daylight-savings property keeps its value in its own byte field and
 * copies the low bit into bitvector1, at bit 0 or bit 1. reservedFlags occupies bits 4–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_SystemTimeResponse_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public byte hour;
    public byte minute;
    public byte second;
    public byte wDaylightSavingsActive;
    public byte wDaylightSavingsType;
    public uint daylightSavingsActive
    {
        get
        {
            // Reads the byte field, not bitvector1, so writing bitvector1 directly does not change
            // what this returns.
            return wDaylightSavingsActive;
        }

        set
        {
            bitvector1 = (byte)((bitvector1 & 0xFEu) | (value & 1));
            wDaylightSavingsActive = (byte)value;
        }
    }

    public uint daylightSavingsType
    {
        get
        {
            return wDaylightSavingsType;
        }

        set
        {
            // Only the low bit of value reaches bit 1: value 2 clears that bit yet stores 2 in
            // wDaylightSavingsType.
            bitvector1 = (byte)((bitvector1 & 0xFDu) | ((value & 1) * 2));
            wDaylightSavingsType = (byte)value;
        }
    }

    public uint reservedFlags
    {
        get
        {
            return (byte)((byte)((bitvector1) & (byte)(240)) / (byte)(16));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (16)) | (byte)((bitvector1) & (15))));
        }
    }
}
