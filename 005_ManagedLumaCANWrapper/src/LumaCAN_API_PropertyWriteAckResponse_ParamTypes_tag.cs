/*
 * Property-write acknowledgement with two native pointer and count pairs; errorStatus uses the low
 * three bits of bitvector1, and its unmasked setter expects 0 to 7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag
{
    public byte bitvector1;
    public nint propertySubPropertiesPtr;
    public byte propertySubPropertyLength;
    public nint valuePtr;
    public byte valueCount;
    public uint errorStatus
    {
        get
        {
            return (byte)((byte)((bitvector1) & (7)));
        }

        set
        {
            bitvector1 = (byte)((byte)((value) | (bitvector1 & ~7u)));
        }
    }
}
