/*
 * Two delegates with the same (ID, bytes) signature, used by IPhysical's NewMessageArrival and
 * Peek events.
 */
namespace ManagedLumaCANWrapper
{
    public delegate void NewMessageArrivalEventHandler(int ID, byte[] MSGReply);
    public delegate void PeekEventHandler(int ID, byte[] MSGReply);
}
