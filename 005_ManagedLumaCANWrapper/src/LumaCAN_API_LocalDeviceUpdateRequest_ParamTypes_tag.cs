/*
 * Update request carrying a native pointer and length for device numbers; bit 0 of bitvector1 is
 * written with a one-bit mask that leaves bits 1–7 alone.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag
{
    public byte bitvector1;
    public byte reservedFlags;
    public nint deviceNumberPtr;
    public byte deviceNumberLength;
    public uint isDeviceNumRangesOrList
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            bitvector1 = (byte)((byte)(((value) & 1u) | ((bitvector1) & 0xFEu)));
        }
    }
}
