/*
 * Common-parameter record with the same address, ack number and priority fields as the callback
 * context, plus serviceType and priorityOverride bytes.
 */
using System.Runtime.InteropServices;
[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_ApplicationCommonTypes_tag
{
    public ObvavanCAN_Layer5SourceDestTypes_tag Address;
    public uint returnAckNumber;
    public byte priority;
    public byte serviceType;
    public byte priorityOverride;
    public byte bitvector1;
    public uint LC3_DestinationMulticast
    {
        get
        {
            return (byte)((byte)((bitvector1) & (1)));
        }

        set
        {
            // One-bit write: value 3 stores 1, and bits 1–7 stay as they were.
            bitvector1 = (byte)((byte)(((value) & (1)) | ((bitvector1) & (~1u))));
        }
    }
}
