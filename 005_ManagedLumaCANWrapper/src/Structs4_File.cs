/*
 * Declares the delegate types that native code calls back into: layer 1 mask setup, error
 * reporting, and handlers for channel, group and property messages. Each handler takes a control
 * struct and a message-specific parameter struct by ref and returns e_returnType_tag.
 */
using System;



/// <summary>
/// Mask and match arrive as raw pointers, so the handler must read them itself; ucCount is a byte,
/// which limits it to 0 through 255.
/// </summary>
public delegate e_Hal_Return Layer1_SetMasks(System.IntPtr auiMask,System.IntPtr auiMatch,System.Byte ucCount);

/// <summary>
/// String and Filename are raw pointers that the handler has to convert itself. This type is used
/// by LumaCAN_Assert_Call in the callback table.
/// </summary>
public delegate  void ErrorReporterPtr(System.IntPtr String,System.UInt32 LineNumber,System.IntPtr Filename);

/// <summary>
/// With no UnmanagedFunctionPointer attribute, these delegates use the platform default calling
/// convention when marshaled, and native callers must use the same one. Both arguments are ref, so
/// each arrives as a pointer to the native struct, and field changes the handler makes are visible
/// to the caller on return.
/// </summary>
public delegate e_returnType_tag LumaCAN_API_CB_ChannelBlinkPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelBlinkType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelBlinkWarnPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelBlinkWarnType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelFadePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelFadeType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelRelinquishPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelRelinquishType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelStatusQueryPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelStatusQueryType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelStatusResponsePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelStatusResponseType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_ChannelTimedOffPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendChannelTimedOffType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupBlinkPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupBlinkType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupBlinkWarnPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupFadePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupFadeType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupRelinquishPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupRelinquishType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupStatusQueryPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupStatusQueryType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupStatusResponsePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupStatusResponseType_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_GroupTimedOffPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_SendGroupTimedOffType_tag paramPtr);

/// <summary>
/// Property handlers take property-specific parameter structs rather than the channel and group
/// Send types, so the Exposed classes do not apply to them.
/// </summary>
public delegate e_returnType_tag LumaCAN_API_CB_PropertyPublishPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_PropertyQueryPublish_ParamTypes_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_PropertyQueryPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr);

public delegate e_returnType_tag LumaCAN_API_CB_PropertyWriteAckPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr,ref LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag paramPtr);
