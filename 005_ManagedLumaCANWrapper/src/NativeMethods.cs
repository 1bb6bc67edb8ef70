/*
 * Exposes the native LC3 library to C# as a flat set of static extern functions that managed code
 * calls to run the stack, address nodes, pack payloads and send or handle messages. Every import
 * binds through DllImport to the single library name held in LC3LIB. Most message kinds come as a
 * pair. A Transmit function takes an ObvavanCAN_ApplicationCommonTypes_tag control struct plus a
 * parameter struct, and a CB function takes an ObvavanCAN_ApplicationCallbackTypes_tag plus the
 * same parameter struct type. The class holds no fields beyond that name, so all stack state lives
 * on the native side.
 */
using System;
using System.Runtime.InteropServices;

// This class handles the linkage between the C# code and the native LC3 library.

public class NativeMethods
{
	/// <summary>
	/// This is the one library name used by every import below, so changing it rebinds them all at
	/// once. The name is resolved through the normal DLL search when a member is first called. If
	/// the file cannot be found, that first call throws DllNotFoundException rather than failing at
	/// startup.
	/// </summary>
	public const string LC3LIB = "LC3NativeDesktopWrapper.dll";

	#region Helper functions

	/// <summary>
	/// Both text arguments are raw IntPtr values, not string, so no string marshaling happens. The
	/// caller must allocate the unmanaged memory, keep it valid for the whole call and free it
	/// afterwards. The line number travels as a 32-bit unsigned value.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern void cppAssert(IntPtr pcString, uint ulLineNumber, IntPtr pcFilename);

	/// <summary>
	/// UnlockStack and LockStack take and return nothing, so their whole effect is on native state.
	/// Managed code cannot ask from here whether the stack is currently locked.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern void UnlockStack();

	[DllImport(LC3LIB)]
	public static extern void LockStack();

	/// <summary>
	/// This call has no arguments and no status result, so a caller gets no indication back from
	/// it.
	/// </summary>
	[DllImport (LC3LIB)]
	public static extern void Layer4Signal();

	#endregion

	#region Callbacks

	/// <summary>
	/// Despite the CB prefix, this and every other CB function in this class is an import: managed
	/// code calls the native export, and no delegate appears in any signature. The struct is passed
	/// by ref, so the native side receives its address. Any fields it writes are visible to the
	/// caller after the call returns.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern void LumaCAN_API_CB_StackUnicastStatus(ref ObvavanCAN_ApplicationReceiveUnicastStatusTypes_tag paramPtr);

	/// <summary>
	/// Unlike most imports here, this enum return has no MarshalAs attribute, so it is marshaled by
	/// the enum's underlying integer type. The result is an e_appStatusCmdType_tag rather than an
	/// e_returnType_tag status.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern e_appStatusCmdType_tag LumaCAN_API_CB_StackMulticastStatus(ref ObvavanCAN_ApplicationReceiveMultiStatusTypes_tag paramPtr);

	/// <summary>
	/// The payload goes as a raw pointer plus a byte length, so at most 255 bytes can be described.
	/// The caller owns that buffer and must keep at least length bytes readable for the duration of
	/// the call.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_UnknownMessage(ref ObvavanCAN_ApplicationCallbackTypes_tag tempPtr, IntPtr dataPtr, byte length);

	#endregion

	#region Libraries

	/// <summary>
	/// The Layer 2 and Layer 4 process calls take no arguments, so they act only on buffers and
	/// state held inside the native library. When and how often they run is decided entirely by the
	/// caller. Each returns an e_returnType_tag marshaled as a 4-byte integer.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer4_RXProcess();

	/// <summary>
	/// The elapsed time is a 32-bit unsigned value, so anything from 0 to 4294967295 fits.
	/// ObvavanCAN_GetNextTimeout returns a uint of the same width, so its value can be passed here
	/// without conversion.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer4_Timeouts(uint ucTimeSinceLastCall);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer2_InstanceRxTimeouts(uint	ucTimeSinceLastCall);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer2_TXProcess();

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer2_RXProcess();

	/// <summary>
	/// The return is declared uint but marshaled as I4, so the 32 bits are copied unchanged and
	/// then read as unsigned. A native value of -1 arrives as 4294967295, while 0 arrives as 0.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern uint ObvavanCAN_GetNextTimeout();

	/// <summary>
	/// The port, subnet and nodeId values each travel as one byte. multiAddress is a raw pointer
	/// and ucMultiCtr is a byte, so the count passed alongside it can be at most 255. The caller
	/// owns the memory behind multiAddress and must keep it valid for the call.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer3_SetAddress(byte port, byte subnet, byte nodeId, IntPtr multiAddress, byte	ucMultiCtr);

	/// <summary>
	/// Only the port byte is passed, so nothing else about the address being cleared comes from the
	/// managed side.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer3_ClearAddress(byte port);

	/// <summary>
	/// The read and write routing table calls each take only a pointer, with no length. The caller
	/// must size and lay out the buffer exactly as the native library expects, because a layout
	/// mismatch is not detected at compile time.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer3_ReadRoutingTable(IntPtr tablePtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag ObvavanCAN_Layer3_WriteRoutingTable(IntPtr tablePtr);

	#endregion

	#region Node Addressing

	/// <summary>
	/// Both arguments are passed by ref, so the native function may update either struct. The
	/// caller sees those values once the call returns. The same rule applies to every CB and
	/// Transmit pair below.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveNodeIdQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeIdRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitNodeIdQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeIdRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveNodeLocate(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeLocate_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitNodeLocate(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeLocate_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveNodeIdResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeIdResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitNodeIdResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeIdResponse_ParamTypes_tag paramPtr);

	#endregion

	#region Payload Handling

	/// <summary>
	/// Forty bits of input (a 32-bit fadeRate and an 8-bit Priority) go in and a 16-bit ushort
	/// comes out. Not every pair of inputs can map to a distinct result, and the packing itself is
	/// done natively.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern ushort PackFadeRatePriority(uint fadeRate, byte Priority);

	/// <summary>
	/// The priority and fade extractors read from a raw pointer that has no length, so dataPtr must
	/// point at a payload long enough for the native reader.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern byte ExtractPriority(IntPtr dataPtr);

	[DllImport(LC3LIB)]
	public static extern uint ExtractFade(IntPtr dataPtr);

	/// <summary>
	/// dataPtr is passed by ref, so the native function can write a new pointer value back into the
	/// caller's variable, while lastDataPtr is passed by value and cannot change. previousDimmer
	/// and levelType are inputs only. The result is an e_MsgValidType_tag marshaled as 4 bytes, not
	/// an e_returnType_tag.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_MsgValidType_tag ExtractDimmerAndLevel(ref IntPtr	dataPtr, IntPtr lastDataPtr, ref DimmerLevelPairType_tag dimmerLevelPtr, ushort	previousDimmer, e_LevelType_tag	levelType);

	/// <summary>
	/// dataPtr is passed by value, so the caller's buffer address stays the same, while
	/// dimmerLevelPtrPtr is by ref and the native side can rewrite it. maxPayload is a byte, so no
	/// limit above 255 can be requested. The byte result has no MarshalAs attribute.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern byte PacketizeDimmerAndLevel(IntPtr dataPtr, ref DimmerLevelPairType_tag lastDimmerPtr, ref	IntPtr	dimmerLevelPtrPtr, byte maxPayload, e_LevelType_tag	levelType);

	/// <summary>
	/// This has the same argument shapes as the dimmer extractor, but fills a
	/// GroupLevelResponsePairType_tag. dataPtrPtr can be rewritten by the native side, and
	/// lastDataPtr cannot.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_MsgValidType_tag ExtractResponseGroupAndLevel(ref IntPtr	dataPtrPtr, IntPtr lastDataPtr, ref GroupLevelResponsePairType_tag dimmerLevelPtr, ushort	previousDimmer, e_LevelType_tag	levelType);

	/// <summary>
	/// This mirrors the dimmer packetizer with GroupLevelResponsePairType_tag. dimmerLevelPtrPtr is
	/// by ref, and maxPayload is capped at 255 by its byte type.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern byte PacketizeResponseGroupAndLevel(IntPtr dataPtr, ref GroupLevelResponsePairType_tag lastDimmerPtr, ref	IntPtr	dimmerLevelPtrPtr, byte maxPayload, e_LevelType_tag	levelType);

	#endregion

	#region Channel Controls

	/// <summary>
	/// The channel region holds seven message kinds: Fade, TimedOff, BlinkWarn, Relinquish,
	/// StatusQuery, StatusResponse and Blink. Each is imported twice with the same parameter struct
	/// type. If a parameter struct's layout differs from the native one, that is not caught at
	/// compile time and only shows up as wrong field values at runtime.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelFade(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelFadeType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelFade(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelFadeType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelTimedOff(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelTimedOffType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelTimedOff(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelTimedOffType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelBlinkWarn(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkWarnType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelBlinkWarn(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkWarnType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelRelinquish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelRelinquishType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelRelinquish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelRelinquishType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelStatusQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusQueryType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelStatusQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusQueryType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelStatusResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusResponseType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelStatusResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusResponseType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ChannelBlink(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitChannelBlink(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkType_tag paramPtr);

	#endregion

	#region Remote Device Control

	/// <summary>
	/// Each transfer kind in this region uses separate request and ack parameter structs, so one
	/// kind takes four imports: CB and Transmit for the request, and CB and Transmit for the ack.
	/// AppCode, File, LocalDeviceUpdate and MemBlock all follow this shape.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveAppCodeMemTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitAppCodeMemTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveAppCodeMemTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitAppCodeMemTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveFileMemTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitFileMemTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveFileMemTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitFileMemTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitLocalDeviceUpdateRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveLocalDeviceUpdateAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitLocalDeviceUpdateAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveMemBlockTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitMemBlockTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveMemBlockTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitMemBlockTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag paramPtr);

	/// <summary>
	/// No EntryPoint is set here, so the managed method name is the export name, and the property
	/// CB imports have no Receive prefix. Renaming one of these methods makes its first call throw
	/// EntryPointNotFoundException.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_PropertyWrite(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitPropertyWriteRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_PropertyWriteAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitPropertyWriteAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_PropertyQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitPropertyQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_PropertyPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryPublish_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitPropertyPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryPublish_ParamTypes_tag paramPtr);

	/// <summary>
	/// Time, date and behavior each pair a request struct with a reply struct, either a response or
	/// a publish. Each struct is used by one CB and one Transmit import.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveTimeQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemTimeRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitTimeQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemTimeRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveTimeResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemTimeResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitTimeResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemTimeResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveDateQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemDateRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitDateQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemDateRequest_ParamTypes_tag paramPtr);

	/// <summary>
	/// The first parameter is spelled ControlPtr here. P/Invoke binds by position and type, not
	/// parameter name, so the call behaves the same as its neighbours.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveDateResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag ControlPtr, ref LumaCAN_API_SystemDateResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitDateResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemDateResponse_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveBehaviorQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorRequest_ParamTypes_tag paramPtr);
	
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitBehaviorQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorRequest_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveBehaviorPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorPublish_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitBehaviorPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorPublish_ParamTypes_tag paramPtr);

	#endregion

	#region Group Controls

	/// <summary>
	/// Group controls repeat the seven channel message kinds with Group parameter structs and the
	/// same two control struct types. Their results are also marshaled as 4-byte e_returnType_tag
	/// values.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupFade(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupFadeType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupFade(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupFadeType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupTimedOff(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupTimedOffType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupTimedOff(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupTimedOffType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupBlinkWarn(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupBlinkWarn(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupRelinquish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupRelinquishType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupRelinquish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupRelinquishType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupStatusQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusQueryType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupStatusQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusQueryType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupStatusResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusResponseType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupStatusResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusResponseType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_GroupBlink(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkType_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitGroupBlink(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkType_tag paramPtr);

	#endregion

	#region Input Device Controls

	/// <summary>
	/// EntryPoint decouples the managed name from the export. This method is called
	/// InputDeviceQuery in C#, but it binds to the native ButtonStatusQuery function, so a search
	/// of the native code for the managed name will not find it. Editing EntryPoint, not the method
	/// name, changes which native function runs.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB, EntryPoint = "LumaCAN_API_CB_ReceiveButtonStatusQuery")]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveInputDeviceQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_InputDeviceRequest_ParamTypes_tag paramPtr);
	
	/// <summary>
	/// The same name mapping applies on the transmit side, so both halves of the input device pair
	/// resolve to ButtonStatus exports.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB, EntryPoint = "LumaCAN_API_TransmitButtonStatusQuery")]
	public static extern e_returnType_tag LumaCAN_API_TransmitInputDeviceQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_InputDeviceRequest_ParamTypes_tag paramPtr);

	#endregion

    #region Network Subnet Health Monitor

	/// <summary>
	/// Subnet query and publish follow the CB and Transmit pairing, with one parameter struct type
	/// per message, passed by ref in both directions.
	/// </summary>
	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveSubnetQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SubnetQuery_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitSubnetQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SubnetQuery_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_CB_ReceiveSubnetPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SubnetPublish_ParamTypes_tag paramPtr);

	[return: MarshalAsAttribute(UnmanagedType.I4)]
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag LumaCAN_API_TransmitSubnetPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SubnetPublish_ParamTypes_tag paramPtr);

	#endregion

	#region Program Flow Controls

	/// <summary>
	/// The list is passed by value and nothing is returned, so the caller cannot tell from this
	/// call whether it was accepted. If the list carries delegates, managed code must keep them
	/// reachable for as long as native code may invoke them, because the marshaler does not keep
	/// them alive after this call returns.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern void SetCallbacks(Layer5_ExposedCallbackList_typ list);

	/// <summary>
	/// This enum return has no MarshalAs attribute, so its marshaled width follows the underlying
	/// type of e_returnType_tag.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern e_returnType_tag StackInit();

	/// <summary>
	/// Identifier is a signed 32-bit value, Data is a raw pointer and Length is a byte, so at most
	/// 255 bytes can be handed over per call. The buffer must hold at least Length readable bytes.
	/// The call returns nothing, so acceptance of the message is not reported here.
	/// </summary>
	[DllImport(LC3LIB)]
	public static extern void RXMsg(Int32 Identifier, IntPtr Data, byte Length);

	#endregion
}
