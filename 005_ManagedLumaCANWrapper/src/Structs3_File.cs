/*
 * Declares fixed-layout records for layer 5 addressing, acknowledgment status and message
 * dispatch. All are sequential except one overlay union.
 */
using System;
using System.Runtime.InteropServices;


[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_Layer5SourceDest8Types_tag
{
    public System.Byte SourceSubnet;
    public System.Byte SourceNode;
    public System.Byte DestinationSubnet;
    public System.Byte DestinationNode;


}

[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_Layer5SourceDest16Types_tag
{
    public LumaCAN_AdrType_tag Source;
    public LumaCAN_AdrType_tag Destination;


}

/// <summary>
/// Explicit layout puts D8, D16 and D32 all at offset 0, so they are views of the same bytes:
/// writing D32 changes the four bytes of D8, and the reverse.
/// </summary>
[StructLayout(LayoutKind.Explicit)]
public struct ObvavanCAN_Layer5SourceDestTypes_tag
{
    [FieldOffset(0)]public ObvavanCAN_Layer5SourceDest8Types_tag D8;
    [FieldOffset(0)]public ObvavanCAN_Layer5SourceDest16Types_tag D16;
    [FieldOffset(0)]public System.UInt32 D32;


}



[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_ApplicationReceiveUnicastStatusTypes_tag
{
    public System.UInt32 acknumber;
    public e_NetAckType_tag status;


}



[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_ApplicationReceiveMultiStatusTypes_tag
{
    public System.UInt32 acknumber;
    public LumaCAN_AdrType_tag address;
    public e_NetAckType_tag status;
    public System.UInt32 responses;
    public System.Byte attempts;


}



[StructLayout(LayoutKind.Sequential)]
public struct ObvavanCAN_MessageDispatchType_tag
{
    public System.Byte messageNumber;
    /// <summary>
    /// A delegate field, marshaled as a function pointer and paired with the message number it
    /// handles.
    /// </summary>
    public ParseFunctionType messageHandler;


}



[StructLayout(LayoutKind.Sequential)]
public struct LumaCAN_AdrSplitType_tag
{
    public System.Byte Subnet;
    public System.Byte Node;


}
