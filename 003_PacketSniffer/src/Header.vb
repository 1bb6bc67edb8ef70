' Byte layouts for packet command payloads. FieldOffset pins each field to a fixed byte position,
' so a field's place is set by its offset and not by declaration order.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Explicit)> Public Structure CMD_EXTENDED_REMOTE_PROPERTY_type
    <FieldOffset(0)> Public [Type] As Byte
    <FieldOffset(1)> Public Target As Byte
    <FieldOffset(2)> Public Source As Byte
End Structure

<StructLayout(LayoutKind.Explicit)> Public Structure CMD_EXTENDED_TUNNELING_type
    <FieldOffset(0)> Public Destination As Byte
    <FieldOffset(1)> Public Source As Byte
    <FieldOffset(2)> Public TunnelCommand As Byte
End Structure

''' <summary>
''' Covers only the first byte, while the other two layouts cover three.
''' </summary>
<StructLayout(LayoutKind.Explicit)> Public Structure CMD_MEMORY_PACKET_type
    <FieldOffset(0)> Public test1 As Byte
End Structure
