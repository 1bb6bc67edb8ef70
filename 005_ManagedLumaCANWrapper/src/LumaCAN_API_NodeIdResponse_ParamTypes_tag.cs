/*
 * Node-identity response with type, subtype and three firmware release bytes; bitvector1 packs
 * runningAppCode at bit 0 and a 7-bit reservedFlags in bits 1–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_NodeIdResponse_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public byte type;
    public byte subtype;
    public byte firmwareReleaseMajor;
    public byte firmwareReleaseMinor;
    public byte firmwareReleaseMaintenance;
    public uint runningAppCode
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // The value is not masked: passing 3 also sets bit 1, so reservedFlags then reads an
            // odd number.
            bitvector1 = (byte)((byte)((value) | (byte)((bitvector1) & (254))));
        }
    }

    public uint reservedFlags
    {
        get
        {
            return (byte)((byte)((bitvector1) & (byte)(254)) / (byte)(2));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (1))));
        }
    }
}
