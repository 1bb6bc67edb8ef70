' Overlays several views on the same bytes, as a union does. Every field starts at offset 0 except
' masterID and LCDline, which share offset 1.
Imports System.Runtime.InteropServices


<StructLayout(LayoutKind.Explicit)> Public Structure dataunion_type
    <FieldOffset(0)> Public CMD_MEMORY_PACKET As CMD_MEMORY_PACKET_type
    <FieldOffset(0)> Public CMD_EXTENDED_REMOTE_PROPERTY As CMD_EXTENDED_REMOTE_PROPERTY_type
    <FieldOffset(0)> Public CMD_EXTENDED_TUNNEL As CMD_EXTENDED_TUNNELING_type
    <FieldOffset(0)> Public faderate As Byte
    <FieldOffset(0)> Public pannel_id As Byte
    <FieldOffset(0)> Public dimmervalue As Byte
    ''' <summary>
    ''' masterID and LCDline alias the second byte, the same byte as
    ''' CMD_EXTENDED_REMOTE_PROPERTY.Target and CMD_EXTENDED_TUNNEL.Source.
    ''' </summary>
    <FieldOffset(1)> Public masterID As Byte
    <FieldOffset(1)> Public LCDline As Byte
    <FieldOffset(0)> Public devtype As Byte
End Structure
