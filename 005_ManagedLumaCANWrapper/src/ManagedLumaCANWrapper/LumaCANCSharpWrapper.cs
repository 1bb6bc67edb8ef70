using System.Timers;

namespace ManagedLumaCANWrapper
{
    public delegate void CanStackErrorEventHandler(string MsgDesc, int ErrorCode);

    /// <summary>
    /// ReturnedParameter is typed object so one reply element can carry any message's parameter
    /// structure.
    /// </summary>
    public struct Replyelement
    {
        public object ReturnedParameter;
        public ObvavanCAN_ApplicationCallbackTypes_tag ReturnedCommon;
    }

    public interface IPhysical
    {
        event CanStackErrorEventHandler CanStackError;
        long GetBusIdleTime { get; }
        long GetCurrent_Time { get; }
        event PeekEventHandler Peek;
        /// <summary>
        /// BodLength gives the number of bytes of Msgbody to send, which may be fewer than the
        /// array length; the default is a full 8-byte frame.
        /// </summary>
        void ExecuteMsg(int Identifier, byte[] Msgbody, int BodLength = 8);
        event NewMessageArrivalEventHandler NewMessageArrival;
    }
}
