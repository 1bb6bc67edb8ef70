/*
 * Lays out the same callback table as raw addresses. Every one of its 49 fields is an IntPtr, so
 * the struct has a fixed size of 49 times IntPtr.Size and can be copied to or from native memory
 * without the marshaler creating or converting delegates. The entry names match those in
 * Layer5_CallbackList_typ.
 */
using System;
using System.Runtime.InteropServices;


/// <summary>
/// Fields sit back to back at multiples of the pointer size: the entry at index k is at offset k ×
/// IntPtr.Size, so Transmit_Layer1MsgPtrinst (index 4) is at byte 16 in a 32-bit process and byte
/// 32 in a 64-bit one.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public struct Layer5_ExposedCallbackList_typ
{
    /// <summary>
    /// A zero entry is a null function pointer; a non-zero entry is an address that must be turned
    /// back into a delegate, for example with Marshal.GetDelegateForFunctionPointer, before managed
    /// code can call it.
    /// </summary>
    public System.IntPtr StackLockPtrinst;
    public System.IntPtr StackUnLockPtrinst;
    public System.IntPtr Layer1LockPtrinst;
    public System.IntPtr Layer1UnLockPtrinst;
    public System.IntPtr Transmit_Layer1MsgPtrinst;
    public System.IntPtr Layer1_SetMasksinst;
    public System.IntPtr LumaCAN_Assert_Call;
    public System.IntPtr Layer4SignalPtrinst;
    /// <summary>
    /// The entries from here on are the per-message callbacks; their order must track the native
    /// table, since sequential layout identifies them only by position.
    /// </summary>
    public System.IntPtr LumaCAN_API_CB_StackUnicastStatusPtrinst;
    public System.IntPtr LumaCAN_API_CB_StackMulticastStatusPtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelFadePtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelTimedOffPtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelBlinkWarnPtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelRelinquishPtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelStatusQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelStatusResponsePtrinst;
    public System.IntPtr LumaCAN_API_CB_ChannelBlinkPtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupFadePtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupTimedOffPtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupBlinkWarnPtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupRelinquishPtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupStatusQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupStatusResponsePtrinst;
    public System.IntPtr LumaCAN_API_CB_GroupBlinkPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveFileMemTransferRequestPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveFileMemTransferAckPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveMemBlockTransferAckPtrinst;
    public System.IntPtr LumaCAN_API_CB_PropertyWritePtrinst;
    public System.IntPtr LumaCAN_API_CB_PropertyWriteAckPtrinst;
    public System.IntPtr LumaCAN_API_CB_PropertyQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_PropertyPublishPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveSubnetQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveSubnetPublishPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveNodeIdQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveNodeLocatePtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveNodeIdResponsePtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveInputDeviceQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveInputDevicePublishPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveTimeQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveTimeResponsePtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveDateQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveDateResponsePtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveBehaviorQueryPtrinst;
    public System.IntPtr LumaCAN_API_CB_ReceiveBehaviorPublishPtrinst;


}
