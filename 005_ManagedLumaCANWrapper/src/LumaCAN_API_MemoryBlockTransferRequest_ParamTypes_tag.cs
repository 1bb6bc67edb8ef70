/*
 * Block-transfer request in field order; reservedFlags here is a plain uint field, while bits 0
 * and 1 of bitvector1 are exposed as two one-bit properties.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag
{
    public byte bitvector1;
    public uint reservedFlags;
    public uint addressOrBlockNum;
    public nint blockDataPtr;
    public byte blockLength;
    public uint lastBlockOrMoreBlocksComing
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // Expects 0 or 1, since the value is OR'd in without a mask and a larger value would
            // reach bit 1 or higher.
            bitvector1 = (byte)((byte)((value) | (bitvector1 & ~1u)));
        }
    }

    public uint blockNumOrAddressUsed
    {
        get
        {
            return (byte)((byte)((bitvector1) & (2)) / (byte)(2));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (253))));
        }
    }
}
