/*
 * File-transfer request marshaled in field order; only bit 0 of bitvector1 has an accessor,
 * receiveOrSend, whose setter masks its input to one bit and keeps bits 1–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag
{
    public byte bitvector1;
    public byte reservedFlags;
    public byte blockSize;
    public nint fileNameDataPtr;
    public byte fileNameLength;
    public uint receiveOrSend
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            bitvector1 = (byte)((byte)(((value) & 1u) | ((bitvector1) & ~1u)));
        }
    }
}
