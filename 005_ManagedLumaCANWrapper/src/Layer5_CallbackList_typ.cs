/*
 * Collects the stack's callbacks as delegate-typed fields in a sequentially laid-out struct, so
 * the whole table can be marshaled to native code as a block of function pointers in declaration
 * order. The first entries cover stack and layer 1 locking, layer 1 transmit and mask setup, error
 * reporting and a layer 4 signal. The rest are handlers for received or acknowledged message
 * kinds. It has the same 49 entry names as Layer5_ExposedCallbackList_typ, but holds delegates
 * instead of raw addresses.
 */
using System.Runtime.InteropServices;


/// <summary>
/// Sequential layout keeps fields in declaration order, so inserting, removing or reordering a
/// field shifts the offset of every later entry the native side reads.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct Layer5_CallbackList_typ
{
    /// <summary>
    /// When the struct is marshaled, each delegate becomes an unmanaged function pointer and a null
    /// field becomes a null pointer. The marshaler does not keep the delegates alive, so managed
    /// code must hold a reference to each one for as long as native code may call it.
    /// </summary>
    public SimpleFctnPtr StackLockPtrinst;
    public SimpleFctnPtr StackUnLockPtrinst;
    public SimpleFctnPtr Layer1LockPtrinst;
    public SimpleFctnPtr Layer1UnLockPtrinst;
    /// <summary>
    /// Transmit and mask-setting use their own delegate types instead of SimpleFctnPtr, so their
    /// signatures can carry arguments; Layer1_SetMasks is declared in Structs4_File.
    /// </summary>
    public Transmit_Layer1Msg Transmit_Layer1MsgPtrinst;
    public Layer1_SetMasks Layer1_SetMasksinst;
    public ErrorReporterPtr LumaCAN_Assert_Call;
    public SimpleFctnPtr Layer4SignalPtrinst;
    /// <summary>
    /// From here to the end every field has its own LumaCAN_API_CB_ delegate type, so assigning a
    /// handler with the wrong signature fails at compile time rather than at the native call.
    /// </summary>
    public LumaCAN_API_CB_StackUnicastStatusPtr LumaCAN_API_CB_StackUnicastStatusPtrinst;
    public LumaCAN_API_CB_StackMulticastStatusPtr LumaCAN_API_CB_StackMulticastStatusPtrinst;
    public LumaCAN_API_CB_ChannelFadePtr LumaCAN_API_CB_ChannelFadePtrinst;
    public LumaCAN_API_CB_ChannelTimedOffPtr LumaCAN_API_CB_ChannelTimedOffPtrinst;
    public LumaCAN_API_CB_ChannelBlinkWarnPtr LumaCAN_API_CB_ChannelBlinkWarnPtrinst;
    public LumaCAN_API_CB_ChannelRelinquishPtr LumaCAN_API_CB_ChannelRelinquishPtrinst;
    public LumaCAN_API_CB_ChannelStatusQueryPtr LumaCAN_API_CB_ChannelStatusQueryPtrinst;
    public LumaCAN_API_CB_ChannelStatusResponsePtr LumaCAN_API_CB_ChannelStatusResponsePtrinst;
    public LumaCAN_API_CB_ChannelBlinkPtr LumaCAN_API_CB_ChannelBlinkPtrinst;
    public LumaCAN_API_CB_GroupFadePtr LumaCAN_API_CB_GroupFadePtrinst;
    public LumaCAN_API_CB_GroupTimedOffPtr LumaCAN_API_CB_GroupTimedOffPtrinst;
    public LumaCAN_API_CB_GroupBlinkWarnPtr LumaCAN_API_CB_GroupBlinkWarnPtrinst;
    public LumaCAN_API_CB_GroupRelinquishPtr LumaCAN_API_CB_GroupRelinquishPtrinst;
    public LumaCAN_API_CB_GroupStatusQueryPtr LumaCAN_API_CB_GroupStatusQueryPtrinst;
    public LumaCAN_API_CB_GroupStatusResponsePtr LumaCAN_API_CB_GroupStatusResponsePtrinst;
    public LumaCAN_API_CB_GroupBlinkPtr LumaCAN_API_CB_GroupBlinkPtrinst;
    public LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtrinst;
    public LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtrinst;
    public LumaCAN_API_CB_ReceiveFileMemTransferRequestPtr LumaCAN_API_CB_ReceiveFileMemTransferRequestPtrinst;
    public LumaCAN_API_CB_ReceiveFileMemTransferAckPtr LumaCAN_API_CB_ReceiveFileMemTransferAckPtrinst;
    public LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtrinst;
    public LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtrinst;
    public LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtr LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtrinst;
    public LumaCAN_API_CB_ReceiveMemBlockTransferAckPtr LumaCAN_API_CB_ReceiveMemBlockTransferAckPtrinst;
    public LumaCAN_API_CB_PropertyWritePtr LumaCAN_API_CB_PropertyWritePtrinst;
    public LumaCAN_API_CB_PropertyWriteAckPtr LumaCAN_API_CB_PropertyWriteAckPtrinst;
    public LumaCAN_API_CB_PropertyQueryPtr LumaCAN_API_CB_PropertyQueryPtrinst;
    public LumaCAN_API_CB_PropertyPublishPtr LumaCAN_API_CB_PropertyPublishPtrinst;
    public LumaCAN_API_CB_ReceiveSubnetQueryPtr LumaCAN_API_CB_ReceiveSubnetQueryPtrinst;
    public LumaCAN_API_CB_ReceiveSubnetPublishPtr LumaCAN_API_CB_ReceiveSubnetPublishPtrinst;
    public LumaCAN_API_CB_ReceiveNodeIdQueryPtr LumaCAN_API_CB_ReceiveNodeIdQueryPtrinst;
    public LumaCAN_API_CB_ReceiveNodeLocatePtr LumaCAN_API_CB_ReceiveNodeLocatePtrinst;
    public LumaCAN_API_CB_ReceiveNodeIdResponsePtr LumaCAN_API_CB_ReceiveNodeIdResponsePtrinst;
    public LumaCAN_API_CB_ReceiveInputDevicePublishPtr LumaCAN_API_CB_ReceiveInputDevicePublishPtrinst;
    public LumaCAN_API_CB_ReceiveInputDeviceQueryPtr LumaCAN_API_CB_ReceiveInputDeviceQueryPtrinst;
    public LumaCAN_API_CB_ReceiveTimeQueryPtr LumaCAN_API_CB_ReceiveTimeQueryPtrinst;
    public LumaCAN_API_CB_ReceiveTimeResponsePtr LumaCAN_API_CB_ReceiveTimeResponsePtrinst;
    public LumaCAN_API_CB_ReceiveDateQueryPtr LumaCAN_API_CB_ReceiveDateQueryPtrinst;
    public LumaCAN_API_CB_ReceiveDateResponsePtr LumaCAN_API_CB_ReceiveDateResponsePtrinst;
    public LumaCAN_API_CB_ReceiveBehaviorQueryPtr LumaCAN_API_CB_ReceiveBehaviorQueryPtrinst;
    public LumaCAN_API_CB_ReceiveBehaviorPublishPtr LumaCAN_API_CB_ReceiveBehaviorPublishPtrinst;


}
