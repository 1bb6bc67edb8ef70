/*
 * Declares plain parameter structs for the CAN API's requests and publishes. Each struct holds
 * only value fields and raw IntPtr addresses, owns no buffers, and has no methods. C# structs
 * default to sequential layout, so the field order here fixes the in-memory order. Reordering or
 * retyping a field therefore changes the layout that any native code reading these structs sees.
 */
using System;
using System.Timers;

/// <summary>
/// The IntPtr field is only an address, so whatever buffer it points at must stay alive and unmoved
/// for as long as the struct is in use.
/// </summary>
public struct LumaCAN_API_InputDevicePublish_ParamTypes_tag
{
    public byte messageNum;
    public byte inputDeviceType;
    public ushort inputDeviceNumber;
    public IntPtr inputDevicePairType;
    public uint InputDevListCount;
    public byte isMoreInputDevList;
}

public struct LumaCAN_API_InputDeviceRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte inputDeviceType;
    public ushort inputDeviceNumber;
    public IntPtr inputDevicePairType;
    public uint InputDevListCount;
    public byte isMoreInputDevList;
}

public struct LumaCAN_API_NodeIdRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte reservedFlags;
}

public struct LumaCAN_API_PropertyQueryPublish_ParamTypes_tag
{
    public byte bitvector1;
    public IntPtr propertySubPropertiesPtr;
    public byte propertySubPropertyLength;
    public IntPtr valuePtr;
    public byte valueCount;
}

public struct LumaCAN_API_PropertyQueryRequest_ParamTypes_tag
{
    public byte bitvector1;
    public IntPtr propertySubPropertiesPtr;
    public byte propertySubPropertyLength;
}

public struct LumaCAN_API_PropertyWriteRequest_ParamTypes_tag
{
    public byte bitvector1;
    public IntPtr propertySubPropertiesPtr;
    public byte propertySubPropertyLength;
    public IntPtr valuePtr;
    public byte valueCount;
}

/// <summary>
/// channelListPtr and channelListCount are separate fields, so nothing here keeps the count
/// consistent with the buffer the pointer reaches.
/// </summary>
public struct LumaCAN_API_SendChannelBlinkType_tag
{
    public byte blinkTime;
    public byte priority;
    public IntPtr channelListPtr;
    public uint channelListCount;
    public byte isMoreChannel;
}

public struct LumaCAN_API_SubnetQuery_ParamTypes_tag
{
    public byte messageNum;
    public byte reservedFlags;
}

public struct LumaCAN_API_SystemBehaviorRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte reservedFlags;
    public byte scheduleNumber;
}

public struct LumaCAN_API_SystemDateRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte reservedFlags;
}

public struct LumaCAN_API_SystemTimeRequest_ParamTypes_tag
{
    public byte messageNum;
    public byte reservedFlags;
}
