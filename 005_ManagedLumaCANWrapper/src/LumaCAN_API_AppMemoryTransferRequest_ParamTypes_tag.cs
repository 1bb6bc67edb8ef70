/*
 * Request record in sequential layout whose bitvector1 packs a one-bit receiveOrSend at bit 0 and
 * a 7-bit reservedFlags at bits 1–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public byte blockSize;
    public uint receiveOrSend
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            bitvector1 = (byte)((byte)((value) & (1)) | (byte)((bitvector1) & (254)));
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
            // Shifts left one bit and keeps bit 0: value 5 gives 10, and 200 gives 400, truncated
            // to 144.
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (1))));
        }
    }
}
