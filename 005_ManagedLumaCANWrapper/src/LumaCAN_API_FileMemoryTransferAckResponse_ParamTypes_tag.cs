/*
 * Acknowledgement record marshaled in field order with three packed fields in bitvector1:
 * ackReceiveOrAckSend at bit 0, requestNotSupported at bit 1 and reservedFlags across bits 2–7,
 * each read by masking and dividing by the bit weight.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag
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
            // Only bit 0 is cleared before the OR, so the value must be 0 or 1; a larger value
            // also sets the bits above bit 0.
            bitvector1 = (byte)((byte)((value) | (byte)((bitvector1) & (254))));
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
            bitvector1 = (byte)((byte)((byte)((value) * (2)) | (byte)((bitvector1) & (253))));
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
            bitvector1 = (byte)((byte)((byte)((value) * (4)) | (byte)((bitvector1) & (3))));
        }
    }
}
