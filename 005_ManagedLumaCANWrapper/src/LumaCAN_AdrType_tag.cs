/*
 * Full and Split both start at offset 0, so they share the same bytes.
 */
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Explicit)]
public struct LumaCAN_AdrType_tag
{
    [FieldOffset(0)] public ushort Full;
    [FieldOffset(0)] public LumaCAN_AdrSplitType_tag Split;
}
