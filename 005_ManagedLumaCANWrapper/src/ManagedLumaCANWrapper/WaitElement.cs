using System.Collections.Generic;

namespace ManagedLumaCANWrapper
{
    /// <summary>
    /// One instance per pending request; the constructor leaves every list empty, never null.
    /// </summary>
    public class WaitElement
    {
        /// <summary>
        /// If Acknumber == 0 then no ack will be sent
        /// </summary>
        public uint AckNumber;
        /// <summary>
        /// All nodes that are important if they respond
        /// </summary>
        public List<LumaCAN_AdrType_tag> ExpectedReplys;
        /// <summary>
        /// All programms that are important if they respond
        /// </summary>
        public List<LumaCAN_AdrType_tag> ExpectedAppReplys;
        /// <summary>
        /// Layer4 acknowleged only receieved if this is not STAT_MSGFAIL
        /// </summary>
        public e_NetAckType_tag Layer4acknowledgment;
        /// <summary>
        /// Replys that arrived
        /// </summary>
        public List<Replyelement> Replys;
        public System.Threading.EventWaitHandle Waiter;
        public WaitElement()
        {
            Replys = new List<Replyelement>();
            ExpectedReplys = new List<LumaCAN_AdrType_tag>();
            ExpectedAppReplys = new List<LumaCAN_AdrType_tag>();
            // AutoReset: each Set releases one waiting thread and then closes again, so a caller
            // woken once must wait again for further answers.
            Waiter= new System.Threading.EventWaitHandle(false,System.Threading.EventResetMode.AutoReset);
            // Starts as STAT_MSGFAIL so the element reads as not acknowledged until a transport
            // acknowledgement overwrites it.
            Layer4acknowledgment = e_NetAckType_tag.STAT_MSGFAIL;
        }
    }
}
