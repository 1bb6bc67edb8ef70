/*
 * Block-transfer acknowledgement in sequential layout; bitvector1 holds isUnsuccessfulTransfer at
 * bit 0, masked on write, and reservedFlags in bits 1–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public uint addressOrBlockNum;
    public byte error;
    public uint isUnsuccessfulTransfer
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            bitvector1 = (byte)((byte)(((value) & (1u)) | (uint)((bitvector1) & (254))));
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
            // Multiplying by 2 shifts left and the byte cast drops overflow: value 200 gives 400,
            // stored as 144, which reads back as 72.
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (1))));
        }
    }
}
