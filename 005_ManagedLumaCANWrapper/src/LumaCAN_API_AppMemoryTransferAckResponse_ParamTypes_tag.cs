/*
 * Native acknowledgement record laid out in declaration order for marshaling. Its bitvector1 byte
 * packs a one-bit ackReceiveOrAckSend at bit 0, requestNotSupported at bit 1 and a 6-bit
 * reservedFlags in bits 2–7, each reached through masking properties.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public byte blockSize;
    public byte initializationTime;
    public uint ackReceiveOrAckSend
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // Expects 0 or 1: the value is OR'd in unmasked, so 2 would also set bit 1 and change
            // requestNotSupported.
            bitvector1 = (byte)((byte)((value) | (uint)((bitvector1) & (254))));
        }
    }

    public uint requestNotSupported
    {
        get
        {
            return (byte)((byte)((bitvector1) & (2)) / (byte)(2));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (uint)((bitvector1) & (253))));
        }
    }

    public uint reservedFlags
    {
        get
        {
            return (byte)((byte)((bitvector1) & (byte)(252)) / (byte)(4));
        }

        set
        {
            // Multiplying by 4 shifts left two bits and the byte cast drops overflow, so value 63
            // gives 252 while 64 gives 0.
            bitvector1 = (byte)((byte)((byte)((value) * (4)) | (byte)((bitvector1) & (3))));
        }
    }
}
