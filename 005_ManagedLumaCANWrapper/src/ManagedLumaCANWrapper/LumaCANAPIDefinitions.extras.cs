/*
 * Declares seven channel callback delegate types that all share one shape: a control record plus a
 * channel-specific parameter struct, both passed by ref. Passing by ref lets a handler change the
 * caller's structs in place rather than working on copies.
 */
using System.Timers;

namespace ManagedLumaCANWrapper
{
    /// <summary>
    /// A handler method is assignable only if it declares both parameters as ref with exactly these
    /// struct types.
    /// </summary>
    public delegate void ExposedLumaCAN_API_CB_ChannelBlinkPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelBlinkType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelBlinkWarnPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelBlinkWarnType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelFadePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelFadeType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelRelinquishPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelRelinquishType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelStatusQueryPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelStatusQueryType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelStatusResponsePtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelStatusResponseType paramPtr);

    public delegate void ExposedLumaCAN_API_CB_ChannelTimedOffPtr(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelTimedOffType paramPtr);
}
