/*
 * Node-locate record with a 16-bit deviceNumber; bitvector1 holds locateEnableOrDisable at bit 0
 * and reservedFlags in bits 1–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_NodeLocate_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public ushort deviceNumber;
    public uint locateEnableOrDisable
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // Masks the value to bit 0 and keeps bits 1–7, so reservedFlags survives each write of
            // this flag.
            bitvector1 = (byte)((byte)(((value) & (1)) | ((bitvector1) & (254u))));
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
