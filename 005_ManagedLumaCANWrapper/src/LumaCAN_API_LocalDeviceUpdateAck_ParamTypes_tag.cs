/*
 * Update-acknowledgement record packing a 3-bit error code into bits 0–2 of bitvector1 and a 5-bit
 * reservedFlags value into bits 3–7.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag
{
    public byte messageNum;
    public byte bitvector1;
    public byte estimatedCompletionTime;
    public uint error
    {
        get
        {
            return (byte)((byte)((bitvector1) & (7)));
        }

        set
        {
            // The value is masked to three bits, so error 9 is stored as 1, and bits 3–7 are kept.
            bitvector1 = (byte)((byte)((value) & (7)) | (byte)((bitvector1) & (248)));
        }
    }

    public uint reservedFlags
    {
        get
        {
            return (byte)((byte)((bitvector1) & (byte)(248)) / (byte)(8));
        }

        set
        {
            bitvector1 = (byte)((byte)((byte)((value) * (8)) | (byte)((bitvector1) & (7))));
        }
    }
}
