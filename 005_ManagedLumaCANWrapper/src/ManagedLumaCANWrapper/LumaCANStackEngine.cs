/*
 * Bridges a native CAN protocol stack to managed code through a singleton that hands the stack
 * function pointers for locking, frame transmit, mask setup, asserts and application callbacks,
 * then runs background threads that pump the stack's Layer 2 queues, its Layer 4 queue and its
 * timers. Frames from an IPhysical interface are filtered, copied to unmanaged memory and pushed
 * into the stack, and outgoing frames come back through Transmit_Layer1Msg. Synchronous requests
 * park a WaitElement in replylist under its ack number until status and reply callbacks release
 * it. Most other callbacks are queued to the thread pool, where Threaddispatcher raises the
 * matching public event.
 */
using System;
using System.Collections.Generic;
using ManagedLumaCANWrapper;
using System.Threading;
using System.Runtime.InteropServices;

namespace ManagedLumaCANWrapper
{
    /// <summary>
    /// All state lives in the one instance GetObj returns, because the constructor is private. That
    /// instance owns the native callback table, the worker threads, the two mutexes lent to native
    /// code and the table of pending synchronous requests.
    /// </summary>
    public class LumaCANStackEngine
    {
        /// <summary>
        /// Pending synchronous requests, keyed by the ack number the stack left in the request
        /// header. Requesters and native callbacks read and write it only inside lock(replylist).
        /// An ack number can have one entry at a time, because Dictionary.Add throws
        /// ArgumentException on a duplicate key.
        /// </summary>
        Dictionary<uint, WaitElement> replylist;
        /// <summary>
        /// Worker threads, each looping forever on its own wake-up event or on a fixed sleep. The
        /// constructor makes them background threads, so they do not keep the process alive once
        /// foreground threads end.
        /// </summary>
        private Thread Layer2RXThread;
        private Thread Layer2TXThread;
        /// <summary>
        /// AutoReset events: a Set wakes one WaitOne and then resets. Several Sets before the wait
        /// count as one wake, so each worker drains the stack until it reports no more work rather
        /// than handling one item per signal.
        /// </summary>
        private EventWaitHandle L2RXMessage;
        private EventWaitHandle L2TXMessage;
        private EventWaitHandle L4RXMessage;
        private Thread Layer4RXThread;
        private Thread TimeoutThread;
        /// <summary>
        /// Both mutexes are lent to native code as lock and unlock callbacks. A Mutex belongs to
        /// the thread that acquired it, so each unlock must come from the same thread as its lock;
        /// ReleaseMutex on any other thread throws ApplicationException.
        /// </summary>
        private Mutex StackLock;
        private Mutex Layer1lock;
        private static LumaCANStackEngine inst;
        /// <summary>
        /// Function-pointer table passed once to NativeMethods.SetCallbacks. The constructor fills
        /// it slot by slot.
        /// </summary>
        Layer5_ExposedCallbackList_typ unmanagedCallbackList;
        /// <summary>
        /// These delegate fields, and the private ones in the Events region, keep each marshalled
        /// delegate reachable for the engine's lifetime. Native code holds only the raw pointer
        /// from GetFunctionPointerForDelegate, which does not keep its delegate alive. If these
        /// were locals, the garbage collector could reclaim them and later native calls would land
        /// in released thunks.
        /// </summary>
        SimpleFctnPtr LockStackDelegate;
        SimpleFctnPtr UnLockStackDelegate;
        SimpleFctnPtr LockLayer1Delegate;
        SimpleFctnPtr UnLockLayer1Delegate;
        Transmit_Layer1Msg Transmit_Layer1MsgDelegate;
        Layer1_SetMasks Layer1_SetMasksDelegate;
        ErrorReporterPtr AssertDelegate;
        SimpleFctnPtr Layer4SignalDelegate;
        /// <summary>
        /// Parallel receive filters set by the stack through Layer1_SetMasks. Pair i accepts an ID
        /// when ID &amp; CANmask[i] equals CANmatch[i]. Both start empty, and while they are empty
        /// every received frame is rejected.
        /// </summary>
        private uint[] CANmask, CANmatch;

        /// <summary>
        /// Lazily creates the single engine. Construction starts the native stack and its threads,
        /// so the first call does real work and can throw. inst is assigned only after the
        /// constructor returns, so after a throw inst is still null and the next call runs the
        /// whole construction again, including SetCallbacks and StackInit.
        /// </summary>
        public static LumaCANStackEngine GetObj()
        {
            if (inst == null)
            {
                inst = new LumaCANStackEngine();
            }
            return inst;
        }

        /// <summary>
        /// Serializes Threaddispatcher, so queued event handlers run one at a time even when the
        /// thread pool runs several work items at once.
        /// </summary>
        object syncLock = new object();
        /// <summary>
        /// Order matters here. The callback table is complete and registered before StackInit, and
        /// the worker threads start only after StackInit has reported success. CanIF starts null,
        /// and no physical interface is attached until SetInterface.
        /// </summary>
        private LumaCANStackEngine()
        {
            CanIF = null;
            StackLock = new Mutex();
            Layer1lock = new Mutex();
            // All three events start unsignalled, so each worker's first WaitOne blocks until a
            // frame or a Layer 4 signal arrives.
            L2RXMessage = new EventWaitHandle(false, EventResetMode.AutoReset);
            L2TXMessage = new EventWaitHandle(false, EventResetMode.AutoReset);
            L4RXMessage = new EventWaitHandle(false, EventResetMode.AutoReset);
            // Empty filters until the stack supplies real ones through Layer1_SetMasks, so frames
            // received before then are dropped.
            CANmatch = new uint[0];
            CANmask = new uint[0];
            replylist = new Dictionary<uint, WaitElement>();
            unmanagedCallbackList = new Layer5_ExposedCallbackList_typ();
            // Each pair of lines below wraps a private method in a delegate, keeps it in a field
            // and stores its function pointer in the matching slot of the table.
            LockStackDelegate = new SimpleFctnPtr(LockStack);
            UnLockStackDelegate = new SimpleFctnPtr(UnLockStack);
            LockLayer1Delegate = new SimpleFctnPtr(LockLayer1);
            UnLockLayer1Delegate = new SimpleFctnPtr(UnLockLayer1);
            // Lock callbacks: native code brackets its shared state with these, so they run on
            // whichever thread is inside the stack at that moment.
            unmanagedCallbackList.StackLockPtrinst = Marshal.GetFunctionPointerForDelegate(LockStackDelegate);
            unmanagedCallbackList.StackUnLockPtrinst = Marshal.GetFunctionPointerForDelegate(UnLockStackDelegate);
            unmanagedCallbackList.Layer1LockPtrinst = Marshal.GetFunctionPointerForDelegate(LockLayer1Delegate);
            unmanagedCallbackList.Layer1UnLockPtrinst = Marshal.GetFunctionPointerForDelegate(UnLockLayer1Delegate);
            // Layer 1 hooks: the stack sends frames through Transmit_Layer1Msg and installs its
            // receive filters through Layer1_SetMasks.
            Transmit_Layer1MsgDelegate = new Transmit_Layer1Msg(Transmit_Layer1Msg);
            Layer1_SetMasksDelegate = new Layer1_SetMasks(Layer1_SetMasks);
            // Native assertions are formatted by HandleStackAssert. Layer4Signal lets the stack
            // wake the Layer4RX thread.
            AssertDelegate = new ErrorReporterPtr(HandleStackAssert);
            Layer4SignalDelegate = new SimpleFctnPtr(Layer4Signal);
            unmanagedCallbackList.Transmit_Layer1MsgPtrinst = Marshal.GetFunctionPointerForDelegate(Transmit_Layer1MsgDelegate);
            unmanagedCallbackList.Layer1_SetMasksinst = Marshal.GetFunctionPointerForDelegate(Layer1_SetMasksDelegate);
            unmanagedCallbackList.LumaCAN_Assert_Call = Marshal.GetFunctionPointerForDelegate(AssertDelegate);
            unmanagedCallbackList.Layer4SignalPtrinst = Marshal.GetFunctionPointerForDelegate(Layer4SignalDelegate);
            // Status callbacks update the pending entries in replylist. The multicast one also
            // returns a value to the stack that HandleStackMulticast chooses per recipient status.
            LumaCAN_API_CB_StackUnicastStatusDelegate = new LumaCAN_API_CB_StackUnicastStatusPtr(LumaCAN_API_CB_StackUnicastStatus);
            unmanagedCallbackList.LumaCAN_API_CB_StackUnicastStatusPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_StackUnicastStatusDelegate);
            LumaCAN_API_CB_StackMulticastStatusDelegate = new LumaCAN_API_CB_StackMulticastStatusPtr(LumaCAN_API_CB_StackMulticastStatus);
            unmanagedCallbackList.LumaCAN_API_CB_StackMulticastStatusPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_StackMulticastStatusDelegate);
            // Application callbacks, one per message type. Their handlers below either queue to
            // the thread pool or raise the event directly on the calling thread.
            LumaCAN_API_CB_ChannelFadeDelegate = new LumaCAN_API_CB_ChannelFadePtr(LumaCAN_API_CB_ChannelFade);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelFadePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelFadeDelegate);
            LumaCAN_API_CB_ChannelTimedOffDelegate = new LumaCAN_API_CB_ChannelTimedOffPtr(LumaCAN_API_CB_ChannelTimedOff);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelTimedOffPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelTimedOffDelegate);
            LumaCAN_API_CB_ChannelBlinkWarnDelegate = new LumaCAN_API_CB_ChannelBlinkWarnPtr(LumaCAN_API_CB_ChannelBlinkWarn);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelBlinkWarnPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelBlinkWarnDelegate);
            LumaCAN_API_CB_ChannelRelinquishDelegate = new LumaCAN_API_CB_ChannelRelinquishPtr(LumaCAN_API_CB_ChannelRelinquish);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelRelinquishPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelRelinquishDelegate);
            LumaCAN_API_CB_ChannelStatusQueryDelegate = new LumaCAN_API_CB_ChannelStatusQueryPtr(LumaCAN_API_CB_ChannelStatusQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelStatusQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelStatusQueryDelegate);
            LumaCAN_API_CB_ChannelStatusResponseDelegate = new LumaCAN_API_CB_ChannelStatusResponsePtr(LumaCAN_API_CB_ChannelStatusResponse);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelStatusResponsePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelStatusResponseDelegate);
            LumaCAN_API_CB_ChannelBlinkDelegate = new LumaCAN_API_CB_ChannelBlinkPtr(LumaCAN_API_CB_ChannelBlink);
            unmanagedCallbackList.LumaCAN_API_CB_ChannelBlinkPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ChannelBlinkDelegate);
            LumaCAN_API_CB_GroupFadeDelegate = new LumaCAN_API_CB_GroupFadePtr(LumaCAN_API_CB_GroupFade);
            unmanagedCallbackList.LumaCAN_API_CB_GroupFadePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupFadeDelegate);
            LumaCAN_API_CB_GroupTimedOffDelegate = new LumaCAN_API_CB_GroupTimedOffPtr(LumaCAN_API_CB_GroupTimedOff);
            unmanagedCallbackList.LumaCAN_API_CB_GroupTimedOffPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupTimedOffDelegate);
            LumaCAN_API_CB_GroupBlinkWarnDelegate = new LumaCAN_API_CB_GroupBlinkWarnPtr(LumaCAN_API_CB_GroupBlinkWarn);
            unmanagedCallbackList.LumaCAN_API_CB_GroupBlinkWarnPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupBlinkWarnDelegate);
            LumaCAN_API_CB_GroupRelinquishDelegate = new LumaCAN_API_CB_GroupRelinquishPtr(LumaCAN_API_CB_GroupRelinquish);
            unmanagedCallbackList.LumaCAN_API_CB_GroupRelinquishPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupRelinquishDelegate);
            LumaCAN_API_CB_GroupStatusQueryDelegate = new LumaCAN_API_CB_GroupStatusQueryPtr(LumaCAN_API_CB_GroupStatusQuery);
            unmanagedCallbackList.LumaCAN_API_CB_GroupStatusQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupStatusQueryDelegate);
            LumaCAN_API_CB_GroupStatusResponseDelegate = new LumaCAN_API_CB_GroupStatusResponsePtr(LumaCAN_API_CB_GroupStatusResponse);
            unmanagedCallbackList.LumaCAN_API_CB_GroupStatusResponsePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupStatusResponseDelegate);
            LumaCAN_API_CB_GroupBlinkDelegate = new LumaCAN_API_CB_GroupBlinkPtr(LumaCAN_API_CB_GroupBlink);
            unmanagedCallbackList.LumaCAN_API_CB_GroupBlinkPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_GroupBlinkDelegate);
            LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestDelegate = new LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtr(LumaCAN_API_CB_ReceiveAppCodeMemTransferRequest);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestDelegate);
            LumaCAN_API_CB_ReceiveAppCodeMemTransferAckDelegate = new LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtr(LumaCAN_API_CB_ReceiveAppCodeMemTransferAck);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveAppCodeMemTransferAckDelegate);
            LumaCAN_API_CB_ReceiveFileMemTransferRequestDelegate = new LumaCAN_API_CB_ReceiveFileMemTransferRequestPtr(LumaCAN_API_CB_ReceiveFileMemTransferRequest);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveFileMemTransferRequestPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveFileMemTransferRequestDelegate);
            LumaCAN_API_CB_ReceiveFileMemTransferAckDelegate = new LumaCAN_API_CB_ReceiveFileMemTransferAckPtr(LumaCAN_API_CB_ReceiveFileMemTransferAck);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveFileMemTransferAckPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveFileMemTransferAckDelegate);
            LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestDelegate = new LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtr(LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequest);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestDelegate);
            LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckDelegate = new LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtr(LumaCAN_API_CB_ReceiveLocalDeviceUpdateAck);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckDelegate);
            LumaCAN_API_CB_ReceiveMemBlockTransferRequestDelegate = new LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtr(LumaCAN_API_CB_ReceiveMemBlockTransferRequest);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveMemBlockTransferRequestDelegate);
            LumaCAN_API_CB_ReceiveMemBlockTransferAckDelegate = new LumaCAN_API_CB_ReceiveMemBlockTransferAckPtr(LumaCAN_API_CB_ReceiveMemBlockTransferAck);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveMemBlockTransferAckPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveMemBlockTransferAckDelegate);
            LumaCAN_API_CB_PropertyWriteDelegate = new LumaCAN_API_CB_PropertyWritePtr(LumaCAN_API_CB_PropertyWrite);
            unmanagedCallbackList.LumaCAN_API_CB_PropertyWritePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_PropertyWriteDelegate);
            LumaCAN_API_CB_PropertyWriteAckDelegate = new LumaCAN_API_CB_PropertyWriteAckPtr(LumaCAN_API_CB_PropertyWriteAck);
            unmanagedCallbackList.LumaCAN_API_CB_PropertyWriteAckPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_PropertyWriteAckDelegate);
            LumaCAN_API_CB_PropertyQueryDelegate = new LumaCAN_API_CB_PropertyQueryPtr(LumaCAN_API_CB_PropertyQuery);
            unmanagedCallbackList.LumaCAN_API_CB_PropertyQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_PropertyQueryDelegate);
            LumaCAN_API_CB_PropertyPublishDelegate = new LumaCAN_API_CB_PropertyPublishPtr(LumaCAN_API_CB_PropertyPublish);
            unmanagedCallbackList.LumaCAN_API_CB_PropertyPublishPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_PropertyPublishDelegate);
            LumaCAN_API_CB_ReceiveSubnetQueryDelegate = new LumaCAN_API_CB_ReceiveSubnetQueryPtr(LumaCAN_API_CB_ReceiveSubnetQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveSubnetQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveSubnetQueryDelegate);
            LumaCAN_API_CB_ReceiveSubnetPublishDelegate = new LumaCAN_API_CB_ReceiveSubnetPublishPtr(LumaCAN_API_CB_ReceiveSubnetPublish);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveSubnetPublishPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveSubnetPublishDelegate);
            LumaCAN_API_CB_ReceiveNodeIdQueryDelegate = new LumaCAN_API_CB_ReceiveNodeIdQueryPtr(LumaCAN_API_CB_ReceiveNodeIdQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveNodeIdQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveNodeIdQueryDelegate);
            LumaCAN_API_CB_ReceiveNodeLocateDelegate = new LumaCAN_API_CB_ReceiveNodeLocatePtr(LumaCAN_API_CB_ReceiveNodeLocate);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveNodeLocatePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveNodeLocateDelegate);
            LumaCAN_API_CB_ReceiveNodeIdResponseDelegate = new LumaCAN_API_CB_ReceiveNodeIdResponsePtr(LumaCAN_API_CB_ReceiveNodeIdResponse);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveNodeIdResponsePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveNodeIdResponseDelegate);
            LumaCAN_API_CB_ReceiveInputDeviceQueryDelegate = new LumaCAN_API_CB_ReceiveInputDeviceQueryPtr(LumaCAN_API_CB_ReceiveInputDeviceQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveInputDeviceQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveInputDeviceQueryDelegate);
            LumaCAN_API_CB_ReceiveTimeQueryDelegate = new LumaCAN_API_CB_ReceiveTimeQueryPtr(LumaCAN_API_CB_ReceiveTimeQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveTimeQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveTimeQueryDelegate);
            LumaCAN_API_CB_ReceiveTimeResponseDelegate = new LumaCAN_API_CB_ReceiveTimeResponsePtr(LumaCAN_API_CB_ReceiveTimeResponse);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveTimeResponsePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveTimeResponseDelegate);
            LumaCAN_API_CB_ReceiveDateQueryDelegate = new LumaCAN_API_CB_ReceiveDateQueryPtr(LumaCAN_API_CB_ReceiveDateQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveDateQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveDateQueryDelegate);
            LumaCAN_API_CB_ReceiveDateResponseDelegate = new LumaCAN_API_CB_ReceiveDateResponsePtr(LumaCAN_API_CB_ReceiveDateResponse);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveDateResponsePtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveDateResponseDelegate);
            LumaCAN_API_CB_ReceiveBehaviorQueryDelegate = new LumaCAN_API_CB_ReceiveBehaviorQueryPtr(LumaCAN_API_CB_ReceiveBehaviorQuery);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveBehaviorQueryPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveBehaviorQueryDelegate);
            LumaCAN_API_CB_ReceiveBehaviorPublishDelegate = new LumaCAN_API_CB_ReceiveBehaviorPublishPtr(LumaCAN_API_CB_ReceiveBehaviorPublish);
            unmanagedCallbackList.LumaCAN_API_CB_ReceiveBehaviorPublishPtrinst = Marshal.GetFunctionPointerForDelegate(LumaCAN_API_CB_ReceiveBehaviorPublishDelegate);

            // Registered before StackInit and before any worker runs, so every pointer the stack
            // may call is already set when its processing functions first execute.
            NativeMethods.SetCallbacks(unmanagedCallbackList);
            // Threads are only created here. They are started after StackInit succeeds, and if
            // initialization fails they are never started.
            Layer2RXThread = new Thread(Layer2RX);
            Layer2RXThread.Name = "LumaCAN Layer2RX";
            Layer2RXThread.IsBackground = true;
            Layer2TXThread = new Thread(Layer2TX);
            Layer2TXThread.Name = "LumaCAN Layer2TX";
            Layer2TXThread.IsBackground = true;
            Layer4RXThread = new Thread(Layer4RX);
            Layer4RXThread.IsBackground = true;
            Layer4RXThread.Name = "LumaCAN Layer4";
            TimeoutThread = new Thread(TimerTimeout);
            TimeoutThread.IsBackground = true;
            TimeoutThread.Name = "LumaCAN Timer";
            // Only a negative result counts as failure. Any non-negative code lets construction go
            // on.
            e_returnType_tag tempreturncheck = NativeMethods.StackInit();
            if (tempreturncheck < 0)
                throw new Exception("Error in stack initialization");
            // Starting the workers last means no receive, transmit or timeout processing reaches
            // the native stack before it has been initialized.
            Layer2RXThread.Start();
            Layer2TXThread.Start();
            Layer4RXThread.Start();
            TimeoutThread.Start();
        }


        /// <summary>
        /// Routes errors to subscribers of StackError. With no subscriber attached, the message is
        /// thrown as an exception on the calling thread instead, which may be a native callback
        /// thread. The worker loops catch it and report what they catch only to subscribers, so
        /// the throw never leaves a worker thread.
        /// </summary>
        public void ErrorEventReporter(string MsgDesc, int ErrorCode)
        {
            // ErrorCode reaches subscribers only. The exception path keeps just the message text.
            if (stackErrorHandler != null)
            {
                stackErrorHandler(MsgDesc, ErrorCode);
            }
            else
                throw new Exception(MsgDesc);
        }
        /// <summary>
        /// True once SetInterface has attached an interface.
        /// </summary>
        public bool HasInterface()
        {
            return CanIF != null;
        }

        /// <summary>
        /// Replaces the physical CAN interface. Passing the instance already attached does nothing,
        /// so handlers are never subscribed twice. The swap happens while holding Layer1lock, the
        /// same mutex native code takes through its Layer 1 lock callback, so it does not
        /// interleave with native code holding that lock.
        /// </summary>
        public void SetInterface(IPhysical ifinst)
        {
            if (ifinst != CanIF)
            {
                LockLayer1();
                // The old interface is unhooked first, so its frames and errors stop reaching this
                // engine before the new one is wired in.
                if (CanIF != null)
                {
                    CanIF.NewMessageArrival -= Receive_Layer1MsgManaged;
                    CanIF.CanStackError -= ErrorEventReporter;
                }
                CanIF = ifinst;
                // Frames from the interface enter through Receive_Layer1MsgManaged, and its errors
                // go to ErrorEventReporter.
                CanIF.NewMessageArrival += Receive_Layer1MsgManaged;
                CanIF.CanStackError += ErrorEventReporter;
                UnLockLayer1();
            }
        }

        /// <summary>
        /// Hands the node, subnet and multicast list to the stack's Layer 3. The managed array is
        /// copied into an unmanaged block because the native call takes a raw pointer and a byte
        /// count, and the block is freed once the call returns. Exceptions, including one from a
        /// null Multicast, go to ErrorEventReporter, which throws again only when StackError has no
        /// subscriber.
        /// </summary>
        public void SetAddress(byte NodeID, byte SubnetID, byte[] Multicast)
        {
            try
            {
                IntPtr multicastInstPtr = Marshal.AllocHGlobal(Multicast.Length);
                Marshal.Copy(Multicast, 0, multicastInstPtr, Multicast.Length);
                // The length is cast to byte, so the count is exact only up to 255 entries. A
                // 256-entry array would be passed as 0.
                NativeMethods.ObvavanCAN_Layer3_SetAddress(1, SubnetID, NodeID, multicastInstPtr, (byte)Multicast.Length);
                Marshal.FreeHGlobal(multicastInstPtr);
            }
            catch (Exception e) 
            {
                ErrorEventReporter("LumaCANStackEngine: " + e.ToString(), 0);
            }
        }

        /// <summary>
        /// Drains the stack's Layer 2 receive queue each time a frame hand-off sets L2RXMessage.
        /// The inner loop calls RXProcess until it returns LC3_SUCCESS_NO_DATA_PROCESSED, so frames
        /// whose signals merged into one AutoReset wake are still processed. A negative result is
        /// reported and the loop goes on, since only that one code ends it.
        /// </summary>
        private void Layer2RX()
        {
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            // The outer try catches only ThreadAbortException, so an abort ends the thread
            // quietly. Every other exception is handled inside the loop.
            try
            {
                while (true)
                {
                    try
                    {
                        // Blocks until Receive_Layer1MsgManaged has handed at least one frame to
                        // the stack.
                        L2RXMessage.WaitOne();
                        do
                        {
                            tempReturn = NativeMethods.ObvavanCAN_Layer2_RXProcess();
                            if (tempReturn < 0)
                            {
                                // With no StackError subscriber this throws. The catch below takes
                                // it silently and the thread goes back to WaitOne, so frames still
                                // queued wait for the next arrival signal.
                                ErrorEventReporter("LumaCANStackEngine Layer2_RXProcess returned error: " + tempReturn.ToString(), 0);
                            }
                        }
                        while (tempReturn != e_returnType_tag.LC3_SUCCESS_NO_DATA_PROCESSED);
                    }
                    catch (Exception ex)
                    {
                        if (stackErrorHandler != null) ErrorEventReporter("LumaCANStackEngine Layer2RX: " + ex.ToString(), 0);
                    }
                }
            }
            catch (ThreadAbortException)
            {

            }
        }

        /// <summary>
        /// Same drain pattern for transmit. L2TXMessage is set only in Transmit_Layer1Msg, so this
        /// loop runs only after the stack has sent a frame through that callback. It then calls
        /// TXProcess until the stack reports no data, which lets the stack push its next queued
        /// frames.
        /// </summary>
        private void Layer2TX()
        {
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            try
            {
                while (true)
                {
                    try
                    {
                        L2TXMessage.WaitOne();
                        do
                        {
                            tempReturn = NativeMethods.ObvavanCAN_Layer2_TXProcess();
                            if (tempReturn < 0)
                            {
                                ErrorEventReporter("LumaCANStackEngine Layer2_TXProcess returned error: " + tempReturn.ToString(), 0);
                            }
                        }
                        while (tempReturn != e_returnType_tag.LC3_SUCCESS_NO_DATA_PROCESSED);
                    }
                    catch (Exception ex)
                    {
                        if (stackErrorHandler != null) ErrorEventReporter("LumaCANStackEngine Layer2TX: " + ex.ToString(), 0);
                    }
                }
            }
            catch (ThreadAbortException)
            {

            }
        }

        /// <summary>
        /// Woken by Layer4Signal from native code. Unlike the Layer 2 loops, this one repeats only
        /// while RXProcess returns LC3_SUCCESS_DATA_PROCESSED. Any other code, an error included,
        /// ends the pass until the next signal.
        /// </summary>
        private void Layer4RX()
        {
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            try
            {
                while (true)
                {
                    try
                    {
                        L4RXMessage.WaitOne();
                        do
                        {
                            tempReturn = NativeMethods.ObvavanCAN_Layer4_RXProcess();
                            if (tempReturn < 0)
                            {
                                ErrorEventReporter("LumaCANStackEngine Layer4_RXProcess retrurned error: " + tempReturn.ToString(), 0);
                            }
                        }
                        while (tempReturn == e_returnType_tag.LC3_SUCCESS_DATA_PROCESSED);
                    }
                    catch (Exception ex)
                    {
                        if (stackErrorHandler != null) ErrorEventReporter("LumaCANStackEngine Layer4: " + ex.ToString(), 0);
                    }
                }
            }
            catch (ThreadAbortException)
            {

            }
        }

        /// <summary>
        /// SetInterface takes this lock as well, so managed and native holders of the Layer 1 lock
        /// exclude each other. A Mutex is recursive for its owning thread, so every WaitOne needs
        /// its own ReleaseMutex.
        /// </summary>
        private void LockLayer1()
        {
            Layer1lock.WaitOne();
        }

        private void UnLockLayer1()
        {
            Layer1lock.ReleaseMutex();
        }

        /// <summary>
        /// Reached only from native code through the callback table. Blocks until no other thread
        /// holds the stack mutex.
        /// </summary>
        private void LockStack()
        {
            StackLock.WaitOne();
        }

        private void UnLockStack()
        {
            StackLock.ReleaseMutex();
        }

        /// <summary>
        /// Builds one message from three native arguments: the assertion text and the file name,
        /// read as ANSI C strings, and the line number.
        /// </summary>
        private void HandleStackAssert(IntPtr ErrString, uint LineNumber, IntPtr Filename)
        {
            ErrorEventReporter("CANStack ASSERT: " + Marshal.PtrToStringAnsi(ErrString)+" At "+LineNumber.ToString()+" In "+Marshal.PtrToStringAnsi(Filename), 0);
        }

        /// <summary>
        /// Native hook that wakes Layer4RX. Because the event is AutoReset, several signals before
        /// the thread waits count as one, and the drain loop in Layer4RX covers the rest.
        /// </summary>
        private void Layer4Signal()
        {
            L4RXMessage.Set();
        }

        /// <summary>
        /// Drives the stack's timers by calling the Layer 2 receive-instance timeout function and
        /// the Layer 4 timeout function on every pass, then sleeping 10 ms. The stack is credited a
        /// fixed Deltatime per pass, not measured time. For example, a pass that takes 4 ms plus a
        /// sleep that overshoots to 15 ms still advances the stack's clocks by 10 ms.
        /// </summary>
        private void TimerTimeout()
        {
            try
            {
                e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
                uint Deltatime = 10;  // in ms
                while (true)
                {
                    // Each step has its own try, so a failure in the Layer 2 timeout step does not
                    // skip the Layer 4 step in the same pass.
                    try
                    {
                        tempReturn = NativeMethods.ObvavanCAN_Layer2_InstanceRxTimeouts(Deltatime);
                        if (tempReturn < 0)
                        {
                            ErrorEventReporter("LumaCANStackEngine Layer2_RXProcess timeout error: " + tempReturn.ToString(), 0);
                        }
                    }
                    catch (Exception err)
                    {
                        if (stackErrorHandler != null) ErrorEventReporter("LumaCANStackEngine Layer2_InstanceRxTimeouts: " + err.ToString(), 0);
                    }
                    try
                    {
                        tempReturn = NativeMethods.ObvavanCAN_Layer4_Timeouts(Deltatime);
                        if (tempReturn < 0)
                        {
                            ErrorEventReporter("LumaCANStackEngine Layer4_RXProcess timeout error: " + tempReturn.ToString(), 0);
                        }
                    }
                    catch (Exception err)
                    {
                        if (stackErrorHandler != null) ErrorEventReporter("LumaCANStackEngine Layer4_Timeouts: " + err.ToString(), 0);
                    }
                    Thread.Sleep((int)Deltatime);
                }
            }
            catch (ThreadAbortException)
            {

            }
        }

        /// <summary>
        /// Native transmit hook. It copies Length bytes from the stack's buffer into a managed
        /// array, because ExecuteMsg takes a byte array, and the copy is made before the call
        /// returns. It then sends the frame on CanIF and sets L2TXMessage so Layer2TX runs
        /// TXProcess for whatever the stack has queued next.
        /// </summary>
        private void Transmit_Layer1Msg(int Identifier, IntPtr Data, byte Length)
        {
            byte[] dataBytes = new byte[Length];
            Marshal.Copy(Data, dataBytes, 0, Length);
            CanIF.ExecuteMsg((int)Identifier, dataBytes, (byte)Length);
            L2TXMessage.Set();
        }


        /// <summary>
        /// Replaces the receive filters with ucCount mask and match pairs read from two native
        /// arrays of 32-bit values. For ucCount 2 it reads byte offsets 0 and 4 of each array. New
        /// arrays are allocated on every call, and ucCount 0 leaves both empty, which rejects every
        /// frame. It always returns HAL_OK.
        /// </summary>
        public e_Hal_Return Layer1_SetMasks(IntPtr auiMask, IntPtr auiMatch, byte ucCount)
        {
            CANmask = new uint[ucCount];
            CANmatch = new uint[ucCount];
            for (int i = 0; i < ucCount; i++)
            {
                CANmask[i] = (uint)Marshal.ReadInt32(auiMask, i * 4);  // need to multiply about because these are unsigned ints
                CANmatch[i] = (uint)Marshal.ReadInt32(auiMatch, i * 4);
            }
            return e_Hal_Return.HAL_OK;
        }


        /// <summary>
        /// Entry point for each frame the interface raises. A frame passes if any filter pair
        /// matches: mask 0x7F0 with match 0x120 accepts ID 0x125, since 0x125 &amp; 0x7F0 is 0x120,
        /// but rejects 0x135. Accepted data is copied into a temporary unmanaged block and handed
        /// to NativeMethods.RXMsg with its length. Only after that hand-off succeeds is Layer2RX
        /// woken.
        /// </summary>
        private void Receive_Layer1MsgManaged(int ID, byte[] MSGReply)
        {
            bool found = false;
            int i;
            // Every pair is checked even after a match. The outcome depends only on whether at
            // least one pair matched.
            for(i=0;i<CANmatch.Length;i++)
            {
                if ((ID & CANmask[i]) == CANmatch[i])
                    found = true;
            }
            if (!found)
            {
                // The frame is dropped. With no StackError subscriber this call throws back into
                // the interface's event raiser instead of returning.
                ErrorEventReporter("2109 not filtering correctly, resending filterlist", 0);
                return;
            }
            IntPtr MSGReplyPtr = Marshal.AllocHGlobal(MSGReply.Length);
            try
            {
                Marshal.Copy(MSGReply, 0, MSGReplyPtr, MSGReply.Length);
                // CAN payloads fit in a byte count, but a longer array would wrap. For example, a
                // 256-byte array would be passed with length 0.
                byte RLength = (byte)MSGReply.Length;
                NativeMethods.RXMsg(ID, MSGReplyPtr, RLength);
            }
            catch (Exception err)
            {
                // Rethrown to the interface's event raiser. The finally block still frees the
                // block, and L2RXMessage is not set for this frame.
                throw err;
            }
            finally
            {
                Marshal.FreeHGlobal(MSGReplyPtr);
            }
            L2RXMessage.Set();
        }

        /// <summary>
        /// Builds the header for a reply to a received message. The reply is addressed to the
        /// sender's source address, carries the incoming returnAckNumber back, and uses source
        /// 0xFFFF and serviceType 0. Every other field keeps its default value.
        /// </summary>
        public static ObvavanCAN_ApplicationCommonTypes_tag GetResponseAddress(ObvavanCAN_ApplicationCallbackTypes_tag controlPtr)
        {
            ObvavanCAN_ApplicationCommonTypes_tag RPCommon = new ObvavanCAN_ApplicationCommonTypes_tag();
            RPCommon.returnAckNumber = controlPtr.returnAckNumber;
            RPCommon.Address.D16.Destination = controlPtr.Address.D16.Source;
            RPCommon.Address.D16.Source.Full = 0xFFFF;
            RPCommon.serviceType = 0;
            return RPCommon;
        }

        //*************************************************************
        // Callbacks Records into the Stack

        private void LumaCAN_API_CB_StackUnicastStatus(ref ObvavanCAN_ApplicationReceiveUnicastStatusTypes_tag paramPtr)
        {
            // Unicast status for a pending request. The stack's status is stored as the Layer 4
            // result and the expected network replies are cleared, since a unicast has one
            // recipient. The waiter is released only if no application replies are still
            // outstanding; otherwise a reply callback releases it later. Status for an ack number
            // with no entry is ignored.
            lock (replylist) 
            {
                if (replylist.ContainsKey(paramPtr.acknumber))
                {
                    replylist[paramPtr.acknumber].Layer4acknowledgment = paramPtr.status;
                    replylist[paramPtr.acknumber].ExpectedReplys.Clear();
                    if (replylist[paramPtr.acknumber].ExpectedAppReplys.Count == 0)
                        replylist[paramPtr.acknumber].Waiter.Set(); 
                }
            }
        }

        /// <summary>
        /// Handles one recipient's status for a multicast and returns a retry code to the stack. An
        /// ack number with no pending entry always yields RETRY_COMPLETE, including for requests
        /// whose synchronous caller already returned.
        /// </summary>
        private e_appStatusCmdType_tag LumaCAN_API_CB_StackMulticastStatus(ref ObvavanCAN_ApplicationReceiveMultiStatusTypes_tag paramPtr)
        {
            lock (replylist)
            {
                if (replylist.ContainsKey(paramPtr.acknumber))
                {
                    // Nothing is left to expect at network level. A timeout releases the waiter if
                    // application replies are also done and returns RETRY_COMPLETE. Any other
                    // status marks the entry ACK and returns RETRY_RESET_TIME without releasing
                    // anything.
                    if (replylist[paramPtr.acknumber].ExpectedReplys.Count == 0)
                    {
                        if (paramPtr.status == e_NetAckType_tag.STAT_TIMEOUT)
                        {
                            if (replylist[paramPtr.acknumber].ExpectedAppReplys.Count == 0 && replylist[paramPtr.acknumber].ExpectedReplys.Count == 0)
                                replylist[paramPtr.acknumber].Waiter.Set();
                            return e_appStatusCmdType_tag.RETRY_COMPLETE;
                        }
                        else
                        {
                            replylist[paramPtr.acknumber].Layer4acknowledgment = e_NetAckType_tag.ACK;
                            return e_appStatusCmdType_tag.RETRY_RESET_TIME;
                        }
                       
                    }
                    // The latest status is stored and the sender is struck off ExpectedReplys.
                    // With A and B expected, an ACK from A leaves one entry and returns
                    // RETRY_RESET_TIME. An ACK from B then empties the list, sets ACK, releases
                    // the waiter if no application replies remain and returns RETRY_COMPLETE. A
                    // status from an address not in the list changes only the stored status.
                    replylist[paramPtr.acknumber].Layer4acknowledgment = paramPtr.status;
                    if (replylist[paramPtr.acknumber].ExpectedReplys.Contains(paramPtr.address))
                    {
                        replylist[paramPtr.acknumber].ExpectedReplys.Remove(paramPtr.address);
                        if (replylist[paramPtr.acknumber].ExpectedReplys.Count == 0)
                        {
                            replylist[paramPtr.acknumber].Layer4acknowledgment = e_NetAckType_tag.ACK;
                            if (replylist[paramPtr.acknumber].ExpectedAppReplys.Count == 0)
                                replylist[paramPtr.acknumber].Waiter.Set();
                            return e_appStatusCmdType_tag.RETRY_COMPLETE;
                        }
                    }
                    // The list is not yet empty here. STAT_MSGFAIL or STAT_TIMEOUT returns
                    // RETRY_CONTINUE, and any other status returns RETRY_RESET_TIME.
                    if (paramPtr.status == e_NetAckType_tag.STAT_MSGFAIL || paramPtr.status == e_NetAckType_tag.STAT_TIMEOUT)
                        return e_appStatusCmdType_tag.RETRY_CONTINUE;
                    else
                        return e_appStatusCmdType_tag.RETRY_RESET_TIME;
                }
                else
                    return e_appStatusCmdType_tag.RETRY_COMPLETE;
            }
        }

        /// <summary>
        /// Sends a property query and blocks until every address in Replylist has published a reply
        /// or Timeout milliseconds pass. Replylist fills both the network and the application
        /// expectations. Every release path requires the application expectations to be empty. The
        /// result is the list of replies gathered so far, so a timeout gives a partial or empty
        /// list rather than an error.
        /// </summary>
        public List<Replyelement> TransmitPropertyQuerySync(ObvavanCAN_ApplicationCommonTypes_tag Common, LumaCAN_API_PropertyQueryRequest_ParamTypes_tag Param, int Timeout, List<LumaCAN_AdrType_tag> Replylist)
        {
            e_returnType_tag tempReturn;
            WaitElement temp = new WaitElement();
            temp.ExpectedAppReplys.AddRange(Replylist);
            temp.ExpectedReplys.AddRange(Replylist);
            // -1 becomes 3500 ms. Any other negative value makes WaitOne throw
            // ArgumentOutOfRangeException, but only after the query has already been sent.
            if (Timeout == -1)
                Timeout = 3500;
            // The transmit and the registration share one lock block. A reply or status callback
            // for this ack number must take the same lock, so it cannot run before the entry
            // exists. While resource errors repeat, this thread sleeps holding the lock, and every
            // other user of replylist waits with it.
            lock (replylist)
            {
                do
                {
                    tempReturn = NativeMethods.LumaCAN_API_TransmitPropertyQuery(ref Common, ref Param);
                    if (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE) Thread.Sleep(10);
                } while (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE);

                if (tempReturn < 0)
                {
                    // Without a StackError subscriber this throws and the method exits before the
                    // entry is added. With a subscriber, execution continues and the entry is
                    // still added, but the wait below is skipped.
                    ErrorEventReporter("property read failed, errcode " + tempReturn.ToString(), (int)tempReturn);
                }
                // Common was passed by ref, so the ack number read here is whatever the native
                // transmit left in it. The entry is keyed by that value.
                temp.AckNumber = Common.returnAckNumber;
                replylist.Add(Common.returnAckNumber, temp);
            }
            // WaitOne's result is not checked. A timeout and a release look the same to the
            // caller, apart from how many replies were gathered.
            if (tempReturn >= 0)
                temp.Waiter.WaitOne(Timeout, false);
            // Removal under the lock means late callbacks find no entry and drop their data. The
            // list returned is the entry's own Replys object, not a copy.
            lock (replylist)
            {
                List<Replyelement> retList = temp.Replys;
                replylist.Remove(Common.returnAckNumber);
                return retList;
            }

        }
        /// <summary>
        /// Retries every 10 ms for as long as the stack returns LC3_ERR_RESOURCE, with no retry
        /// limit, and returns the first other code unchanged. Nothing is registered in replylist
        /// and no reply is awaited.
        /// </summary>
        public e_returnType_tag TransmitPropertyPublish(ObvavanCAN_ApplicationCommonTypes_tag Common, LumaCAN_API_PropertyQueryPublish_ParamTypes_tag Param)
        {
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            do
            {
                tempReturn = NativeMethods.LumaCAN_API_TransmitPropertyPublish(ref Common, ref Param);
                if (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE) Thread.Sleep(10);
            } while (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE);
            return tempReturn;

        }

        /// <summary>
        /// Same resource-retry loop as TransmitPropertyPublish. The ref-parameter overload further
        /// down makes a single attempt instead.
        /// </summary>
        public e_returnType_tag TransmitPropertyWriteRequest(ObvavanCAN_ApplicationCommonTypes_tag Common, LumaCAN_API_PropertyWriteRequest_ParamTypes_tag Param)
        {
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            do
            {
                tempReturn = NativeMethods.LumaCAN_API_TransmitPropertyWriteRequest(ref Common, ref Param);
                if (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE) Thread.Sleep(10);
            } while (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE);
            return tempReturn;

        }

        /// <summary>
        /// Works like TransmitPropertyQuerySync but keeps two expectations apart:
        /// ExpectedNetworAcks is consumed by the status callbacks, and expectedWriteAcks by
        /// PropertyWriteAck replies. It returns the WaitElement itself, so the caller can read
        /// Layer4acknowledgment, the collected Replys and whatever addresses are still left in
        /// either expected list.
        /// </summary>
        public WaitElement TransmitPropertyWriteSync(ObvavanCAN_ApplicationCommonTypes_tag Common, LumaCAN_API_PropertyWriteRequest_ParamTypes_tag Param, int Timeout, List<LumaCAN_AdrType_tag> ExpectedNetworAcks, List<LumaCAN_AdrType_tag> expectedWriteAcks)
        {
            WaitElement temp = new WaitElement();
            temp.ExpectedAppReplys.AddRange(expectedWriteAcks);
            temp.ExpectedReplys.AddRange(ExpectedNetworAcks);
            e_returnType_tag tempReturn = e_returnType_tag.LC3_SUCCESS;
            if (Timeout == -1)
                Timeout = 3500;
            // The send and the registration share one lock for the same reason as in the query
            // path. Resource retries sleep while holding it.
            lock (replylist)
            {
                do
                {
                    tempReturn = NativeMethods.LumaCAN_API_TransmitPropertyWriteRequest(ref Common, ref Param);
                    if (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE) Thread.Sleep(10);
                } while (tempReturn == e_returnType_tag.LC3_ERR_RESOURCE);
                if (tempReturn < 0)
                {
                    ErrorEventReporter("property write failed, errcode " + tempReturn.ToString(), (int)tempReturn);
                }
                temp.AckNumber = Common.returnAckNumber;
                replylist.Add(Common.returnAckNumber, temp);
            }
            // No wait after a failed send. The element is returned with its expected lists
            // untouched.
            if (tempReturn >= 0)
                temp.Waiter.WaitOne(Timeout, false);
            // Removing the entry under the lock stops late acknowledgments from changing the
            // element after it has been handed back.
            lock (replylist)
            {
                replylist.Remove(Common.returnAckNumber);
                return temp;
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread for each queued callback and raises the public event that
        /// matches the exact runtime type of ReturnedParameter. The lock serializes handlers but
        /// does not fix their order, so two messages queued back to back may be delivered in either
        /// order. Each event is checked again here because subscribers may have left after the
        /// callback queued the item.
        /// </summary>
        private void Threaddispatcher(object parameters)
        {
            lock (syncLock)
            {
                // Only Replyelement payloads are handled. Each type check below raises its event
                // only for a payload of that exact type.
                if (parameters.GetType() != typeof(Replyelement))
                    return;
                Replyelement param = (Replyelement)parameters;
                // parameters is unboxed into a local Replyelement copy. Handlers receive
                // ReturnedCommon by ref from that copy, and since the native callback has long
                // since returned, changes they make go nowhere else.
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_NodeIdResponse_ParamTypes_tag))
                {
                    LumaCAN_API_NodeIdResponse_ParamTypes_tag paramPtr = (LumaCAN_API_NodeIdResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveNodeIdResponseEvent != null)
                        LumaCAN_API_CB_ReceiveNodeIdResponseEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                // Channel messages arrive already wrapped in their Exposed types by the channel
                // callbacks further down.
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelFadeType))
                {
                    ExposedLumaCAN_API_SendChannelFadeType paramPtr = (ExposedLumaCAN_API_SendChannelFadeType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelFadeEvent != null)
                        ExposedLumaCAN_API_CB_ChannelFadeEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelStatusResponseType))
                {
                    ExposedLumaCAN_API_SendChannelStatusResponseType paramPtr = (ExposedLumaCAN_API_SendChannelStatusResponseType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelStatusResponseEvent != null)
                        ExposedLumaCAN_API_CB_ChannelStatusResponseEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SystemDateResponse_ParamTypes_tag))
                {
                    LumaCAN_API_SystemDateResponse_ParamTypes_tag paramPtr = (LumaCAN_API_SystemDateResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveDateResponseEvent != null)
                        LumaCAN_API_CB_ReceiveDateResponseEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SystemTimeResponse_ParamTypes_tag))
                {
                    LumaCAN_API_SystemTimeResponse_ParamTypes_tag paramPtr = (LumaCAN_API_SystemTimeResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveTimeResponseEvent != null)
                        LumaCAN_API_CB_ReceiveTimeResponseEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelTimedOffType))
                {
                    ExposedLumaCAN_API_SendChannelTimedOffType paramPtr = (ExposedLumaCAN_API_SendChannelTimedOffType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelTimedOffEvent != null)
                        ExposedLumaCAN_API_CB_ChannelTimedOffEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                // Group, transfer, property, subnet and system messages arrive as the stack's own
                // parameter types.
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupFadeType_tag))
                {
                    LumaCAN_API_SendGroupFadeType_tag paramPtr = (LumaCAN_API_SendGroupFadeType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupFadeEvent != null)
                        LumaCAN_API_CB_GroupFadeEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupTimedOffType_tag))
                {
                    LumaCAN_API_SendGroupTimedOffType_tag paramPtr = (LumaCAN_API_SendGroupTimedOffType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupTimedOffEvent != null)
                        LumaCAN_API_CB_GroupTimedOffEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupBlinkWarnType_tag))
                {
                    LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr = (LumaCAN_API_SendGroupBlinkWarnType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupBlinkWarnEvent != null)
                        LumaCAN_API_CB_GroupBlinkWarnEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupRelinquishType_tag))
                {
                    LumaCAN_API_SendGroupRelinquishType_tag paramPtr = (LumaCAN_API_SendGroupRelinquishType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupRelinquishEvent != null)
                        LumaCAN_API_CB_GroupRelinquishEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupStatusQueryType_tag))
                {
                    LumaCAN_API_SendGroupStatusQueryType_tag paramPtr = (LumaCAN_API_SendGroupStatusQueryType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupStatusQueryEvent != null)
                        LumaCAN_API_CB_GroupStatusQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupStatusResponseType_tag))
                {
                    LumaCAN_API_SendGroupStatusResponseType_tag paramPtr = (LumaCAN_API_SendGroupStatusResponseType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupStatusResponseEvent != null)
                        LumaCAN_API_CB_GroupStatusResponseEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SendGroupBlinkType_tag))
                {
                    LumaCAN_API_SendGroupBlinkType_tag paramPtr = (LumaCAN_API_SendGroupBlinkType_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_GroupBlinkEvent != null)
                        LumaCAN_API_CB_GroupBlinkEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag))
                {
                    LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag paramPtr = (LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestEvent != null)
                        LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag))
                {
                    LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag paramPtr = (LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveAppCodeMemTransferAckEvent != null)
                        LumaCAN_API_CB_ReceiveAppCodeMemTransferAckEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag))
                {
                    LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag paramPtr = (LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveFileMemTransferRequestEvent != null)
                        LumaCAN_API_CB_ReceiveFileMemTransferRequestEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag))
                {
                    LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag paramPtr = (LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveFileMemTransferAckEvent != null)
                        LumaCAN_API_CB_ReceiveFileMemTransferAckEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag))
                {
                    LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag paramPtr = (LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestEvent != null)
                        LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag))
                {
                    LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag paramPtr = (LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckEvent != null)
                        LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag))
                {
                    LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag paramPtr = (LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveMemBlockTransferRequestEvent != null)
                        LumaCAN_API_CB_ReceiveMemBlockTransferRequestEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag))
                {
                    LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag paramPtr = (LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveMemBlockTransferAckEvent != null)
                        LumaCAN_API_CB_ReceiveMemBlockTransferAckEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                // Property write requests come through here, and property publishes do not:
                // PropertyPublish raises its event directly.
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_PropertyWriteRequest_ParamTypes_tag))
                {
                    LumaCAN_API_PropertyWriteRequest_ParamTypes_tag paramPtr = (LumaCAN_API_PropertyWriteRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_PropertyWriteEvent != null)
                        LumaCAN_API_CB_PropertyWriteEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SubnetQuery_ParamTypes_tag))
                {
                    LumaCAN_API_SubnetQuery_ParamTypes_tag paramPtr = (LumaCAN_API_SubnetQuery_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveSubnetQueryEvent != null)
                        LumaCAN_API_CB_ReceiveSubnetQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SubnetPublish_ParamTypes_tag))
                {
                    LumaCAN_API_SubnetPublish_ParamTypes_tag paramPtr = (LumaCAN_API_SubnetPublish_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveSubnetPublishEvent != null)
                        LumaCAN_API_CB_ReceiveSubnetPublishEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelBlinkWarnType))
                {
                    ExposedLumaCAN_API_SendChannelBlinkWarnType paramPtr = (ExposedLumaCAN_API_SendChannelBlinkWarnType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelBlinkWarnEvent != null)
                        ExposedLumaCAN_API_CB_ChannelBlinkWarnEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelRelinquishType))
                {
                    ExposedLumaCAN_API_SendChannelRelinquishType paramPtr = (ExposedLumaCAN_API_SendChannelRelinquishType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelRelinquishEvent != null)
                        ExposedLumaCAN_API_CB_ChannelRelinquishEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelStatusQueryType))
                {
                    ExposedLumaCAN_API_SendChannelStatusQueryType paramPtr = (ExposedLumaCAN_API_SendChannelStatusQueryType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelStatusQueryEvent != null)
                        ExposedLumaCAN_API_CB_ChannelStatusQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(ExposedLumaCAN_API_SendChannelBlinkType))
                {
                    ExposedLumaCAN_API_SendChannelBlinkType paramPtr = (ExposedLumaCAN_API_SendChannelBlinkType)param.ReturnedParameter;
                    if (ExposedLumaCAN_API_CB_ChannelBlinkEvent != null)
                        ExposedLumaCAN_API_CB_ChannelBlinkEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_PropertyQueryRequest_ParamTypes_tag))
                {
                    LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr = (LumaCAN_API_PropertyQueryRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_PropertyQueryEvent != null)
                        LumaCAN_API_CB_PropertyQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_InputDeviceRequest_ParamTypes_tag))
                {
                    LumaCAN_API_InputDeviceRequest_ParamTypes_tag paramPtr = (LumaCAN_API_InputDeviceRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveInputDeviceQueryEvent != null)
                        LumaCAN_API_CB_ReceiveInputDeviceQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SystemTimeRequest_ParamTypes_tag))
                {
                    LumaCAN_API_SystemTimeRequest_ParamTypes_tag paramPtr = (LumaCAN_API_SystemTimeRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveTimeQueryEvent != null)
                        LumaCAN_API_CB_ReceiveTimeQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
                if (param.ReturnedParameter.GetType() == typeof(LumaCAN_API_SystemDateRequest_ParamTypes_tag))
                {
                    LumaCAN_API_SystemDateRequest_ParamTypes_tag paramPtr = (LumaCAN_API_SystemDateRequest_ParamTypes_tag)param.ReturnedParameter;
                    if (LumaCAN_API_CB_ReceiveDateQueryEvent != null)
                        LumaCAN_API_CB_ReceiveDateQueryEvent(ref param.ReturnedCommon, ref paramPtr);
                }
            }
        }
        /// <summary>
        /// Handles a property reply or publish. If its ack number belongs to a pending request, the
        /// value bytes are copied out of native memory during the callback and stored with the
        /// header in Replys, and the sender leaves ExpectedAppReplys. A reply from an address not
        /// listed is still stored but removes nothing. Release needs only the application list to
        /// be empty; pending network acknowledgments are not checked.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_PropertyPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryPublish_ParamTypes_tag paramPtr)
        {
            bool releaseWait = false;
            WaitElement waitEntry = null;
            lock (replylist)
            {
                if (replylist.ContainsKey(controlPtr.returnAckNumber))
                {
                    ObvavanCAN_ApplicationCallbackTypes_tag tempControlPtr = new ObvavanCAN_ApplicationCallbackTypes_tag();
                    byte[] dataval = new byte[paramPtr.valueCount];
                    tempControlPtr = controlPtr;
                    // valueCount bytes are read from valuePtr. With valueCount 0 the array is
                    // empty and nothing is read.
                    Marshal.Copy(paramPtr.valuePtr, dataval, 0, paramPtr.valueCount);
                    Replyelement tempReply;
                    tempReply.ReturnedCommon = tempControlPtr;
                    tempReply.ReturnedParameter = dataval;
                    replylist[controlPtr.returnAckNumber].Replys.Add(tempReply);
                    if (replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Contains(controlPtr.Address.D16.Source))
                        replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Remove(controlPtr.Address.D16.Source);
                    if (replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Count == 0)
                    {
                        releaseWait = true;
                        waitEntry = replylist[controlPtr.returnAckNumber];
                    }
                }
            }
            // Raised on the native callback thread for every publish, matched or not. It runs
            // after the lock is released, so a slow handler does not hold replylist.
            if (LumaCAN_API_CB_PropertyPublishEvent != null)
                LumaCAN_API_CB_PropertyPublishEvent(ref controlPtr, ref paramPtr);
            // The waiter is released only after subscribers have run. It uses the entry taken
            // under the lock, so it does not rely on the entry still being present.
            if (releaseWait)
                waitEntry.Waiter.Set();
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Records a write acknowledgment for a pending request: the header and errorStatus go into
        /// Replys, and the sender leaves ExpectedAppReplys. The waiter is released here only when
        /// both the application and network lists are empty. If network acknowledgments are still
        /// pending, a later status callback or the timeout ends the wait.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_PropertyWriteAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag paramPtr)
        {
            bool releaseWait = false;
            WaitElement waitEntry = null;
            lock (replylist)
            {
                if (replylist.ContainsKey(controlPtr.returnAckNumber))
                {
                    ObvavanCAN_ApplicationCallbackTypes_tag tempControlPtr = new ObvavanCAN_ApplicationCallbackTypes_tag();
                    byte dataval = new byte();
                    tempControlPtr = controlPtr;
                    // errorStatus is stored as a boxed byte, so code reading Replys must unbox
                    // ReturnedParameter as byte, not as the status enum.
                    dataval = (byte)paramPtr.errorStatus;
                    Replyelement tempReply;
                    tempReply.ReturnedCommon = tempControlPtr;
                    tempReply.ReturnedParameter = dataval;
                    replylist[controlPtr.returnAckNumber].Replys.Add(tempReply);
                    if (replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Contains(controlPtr.Address.D16.Source))
                        replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Remove(controlPtr.Address.D16.Source);
                    if (replylist[controlPtr.returnAckNumber].ExpectedAppReplys.Count == 0 && replylist[controlPtr.returnAckNumber].ExpectedReplys.Count == 0)
                    {
                        releaseWait = true;
                        waitEntry = replylist[controlPtr.returnAckNumber];
                    }
                }
            }
            // As in PropertyPublish, the event runs outside the lock and before the waiter is set,
            // so a synchronous caller resumes only after the handlers return.
            if (LumaCAN_API_CB_PropertyWriteAckEvent != null)
                LumaCAN_API_CB_PropertyWriteAckEvent(ref controlPtr, ref paramPtr);
            if (releaseWait)
                waitEntry.Waiter.Set();
            return e_returnType_tag.LC3_SUCCESS;
        }
  
        /// <summary>
        /// Wraps the stack's struct in its Exposed type, queues it for Threaddispatcher and returns
        /// LC3_SUCCESS at once. If nobody is subscribed at that moment, the message is dropped
        /// without conversion. The other channel callbacks follow the same pattern.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelFade(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelFadeType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelFadeEvent != null)
            {
                Replyelement tempElement;
                // The wrapper is built while paramPtr, passed by ref, is still valid. The queued
                // item holds only this managed wrapper.
                ExposedLumaCAN_API_SendChannelFadeType tempParm = new ExposedLumaCAN_API_SendChannelFadeType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                // QueueUserWorkItem takes the Replyelement as object, so a boxed copy is queued,
                // and the stack's return value does not wait for any handler.
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Timed-off channel commands reach handlers on a pool thread, after the stack has already
        /// been told LC3_SUCCESS.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelTimedOff(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelTimedOffType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelTimedOffEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelTimedOffType tempParm = new ExposedLumaCAN_API_SendChannelTimedOffType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Blink-warn channel commands use the same queue-and-return path through an Exposed
        /// wrapper.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelBlinkWarn(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkWarnType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelBlinkWarnEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelBlinkWarnType tempParm = new ExposedLumaCAN_API_SendChannelBlinkWarnType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Relinquish channel commands are converted and queued. A handler that is unsubscribed
        /// before dispatch is simply not called.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelRelinquish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelRelinquishType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelRelinquishEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelRelinquishType tempParm = new ExposedLumaCAN_API_SendChannelRelinquishType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Channel status queries are queued, not answered. A handler can reply later with
        /// TransmitChannelStatusResponse.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelStatusQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusQueryType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelStatusQueryEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelStatusQueryType tempParm = new ExposedLumaCAN_API_SendChannelStatusQueryType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Status responses travel the same way, so a response handler runs some time after the
        /// stack has moved on to other work.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelStatusResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelStatusResponseType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelStatusResponseEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelStatusResponseType tempParm = new ExposedLumaCAN_API_SendChannelStatusResponseType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Channel blink commands, converted and queued like the other channel messages.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ChannelBlink(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendChannelBlinkType_tag paramPtr)
        {
            if (ExposedLumaCAN_API_CB_ChannelBlinkEvent != null)
            {
                Replyelement tempElement;
                ExposedLumaCAN_API_SendChannelBlinkType tempParm = new ExposedLumaCAN_API_SendChannelBlinkType(paramPtr);
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = tempParm;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Group messages are queued as the stack's own parameter type, without an Exposed wrapper.
        /// The remaining group, transfer, property, subnet and system callbacks follow this same
        /// pattern.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_GroupFade(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupFadeType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupFadeEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Group timed-off commands, queued unchanged for Threaddispatcher.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_GroupTimedOff(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupTimedOffType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupTimedOffEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_GroupBlinkWarn(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupBlinkWarnEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_GroupRelinquish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupRelinquishType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupRelinquishEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Group status queries are only queued. A handler can answer with
        /// TransmitGroupStatusResponse, addressed through GetResponseAddress.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_GroupStatusQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusQueryType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupStatusQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_GroupStatusResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusResponseType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupStatusResponseEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_GroupBlink(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkType_tag paramPtr)
        {
            if (LumaCAN_API_CB_GroupBlinkEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Transfer requests and acknowledgments return LC3_SUCCESS whether or not a handler
        /// exists. This callback's return value carries no answer, so any reply has to be sent by a
        /// handler afterwards through a Transmit method.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveAppCodeMemTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveAppCodeMemTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveAppCodeMemTransferAckEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveFileMemTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveFileMemTransferRequestEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveFileMemTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveFileMemTransferAckEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Local device update requests and acks are queued in the same way as the memory
        /// transfers.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveLocalDeviceUpdateAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveMemBlockTransferRequest(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveMemBlockTransferRequestEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveMemBlockTransferAck(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveMemBlockTransferAckEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Incoming write requests are queued, not answered. A handler can reply with
        /// TransmitPropertyWriteAck, using GetResponseAddress to address the sender.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_PropertyWrite(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_PropertyWriteEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Property queries are queued. A handler can answer with TransmitPropertyPublish, which
        /// the querying side receives through its own PropertyPublish callback.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_PropertyQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_PropertyQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Subnet queries and publishes are queued for Threaddispatcher like the other application
        /// messages.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveSubnetQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SubnetQuery_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveSubnetQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveSubnetPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SubnetPublish_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveSubnetPublishEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Unlike the queued callbacks, node ID queries, node locate and node ID responses raise
        /// their events directly on the thread that called into managed code. The stack gets
        /// LC3_SUCCESS only after the handlers return, so a slow handler holds up that thread.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveNodeIdQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeIdRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveNodeIdQueryEvent != null)
                LumaCAN_API_CB_ReceiveNodeIdQueryEvent(ref controlPtr, ref paramPtr);
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveNodeLocate(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeLocate_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveNodeLocateEvent != null)
                LumaCAN_API_CB_ReceiveNodeLocateEvent(ref controlPtr, ref paramPtr);
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveNodeIdResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_NodeIdResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveNodeIdResponseEvent != null)
                LumaCAN_API_CB_ReceiveNodeIdResponseEvent(ref controlPtr, ref paramPtr);
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Input device queries are queued, so the handler runs on a pool thread.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveInputDeviceQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_InputDeviceRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveInputDeviceQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Time and date queries and responses are queued, and their handlers run on pool threads
        /// after the stack already has its result.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveTimeQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemTimeRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveTimeQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveTimeResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemTimeResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveTimeResponseEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveDateQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemDateRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveDateQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveDateResponse(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemDateResponse_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveDateResponseEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// Behavior queries and publishes are queued to the thread pool like the other callbacks.
        /// </summary>
        private e_returnType_tag LumaCAN_API_CB_ReceiveBehaviorQuery(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorRequest_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveBehaviorQueryEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        private e_returnType_tag LumaCAN_API_CB_ReceiveBehaviorPublish(ref ObvavanCAN_ApplicationCallbackTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorPublish_ParamTypes_tag paramPtr)
        {
            if (LumaCAN_API_CB_ReceiveBehaviorPublishEvent != null)
            {
                Replyelement tempElement;
                tempElement.ReturnedCommon = controlPtr;
                tempElement.ReturnedParameter = paramPtr;
                ThreadPool.QueueUserWorkItem(Threaddispatcher, tempElement);
            }
            return e_returnType_tag.LC3_SUCCESS;
        }

        /// <summary>
        /// The Transmit methods from here on are thin pass-throughs. They call the native function
        /// once and return its code unchanged, without retrying on LC3_ERR_RESOURCE and without
        /// registering anything in replylist. controlPtr is passed by ref, so whatever the native
        /// side writes into it, such as the ack number the synchronous methods read, is visible to
        /// the caller.
        /// </summary>
        public e_returnType_tag TransmitNodeIdQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeIdRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitNodeIdQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitNodeLocate(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeLocate_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitNodeLocate(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitNodeIdResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_NodeIdResponse_ParamTypes_tag paramPtr)
        {
            e_returnType_tag tempReturn = NativeMethods.LumaCAN_API_TransmitNodeIdResponse(ref controlPtr, ref paramPtr);
            return tempReturn;
        }

        /// <summary>
        /// Channel messages are converted from their Exposed wrapper with CreateUnmanaged before
        /// the native call. The caller's wrapper is not updated from the native struct afterwards.
        /// </summary>
        public e_returnType_tag TransmitChannelFade(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelFadeType paramPtr)
        {
            LumaCAN_API_SendChannelFadeType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelFade(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelTimedOff(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelTimedOffType paramPtr)
        {
            LumaCAN_API_SendChannelTimedOffType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelTimedOff(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelBlinkWarn(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelBlinkWarnType paramPtr)
        {
            LumaCAN_API_SendChannelBlinkWarnType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelBlinkWarn(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelRelinquish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelRelinquishType paramPtr)
        {
            LumaCAN_API_SendChannelRelinquishType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelRelinquish(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelStatusQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelStatusQueryType paramPtr)
        {
            LumaCAN_API_SendChannelStatusQueryType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelStatusQuery(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelStatusResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelStatusResponseType paramPtr)
        {
            LumaCAN_API_SendChannelStatusResponseType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelStatusResponse(ref controlPtr, ref unmgdparamPtr);
        }
        public e_returnType_tag TransmitChannelBlink(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref ExposedLumaCAN_API_SendChannelBlinkType paramPtr)
        {
            LumaCAN_API_SendChannelBlinkType_tag unmgdparamPtr = paramPtr.CreateUnmanaged();
            return NativeMethods.LumaCAN_API_TransmitChannelBlink(ref controlPtr, ref unmgdparamPtr);
        }

        /// <summary>
        /// Memory, file and local-device transfer requests and acks go straight to the stack. A
        /// replying node's answer returns through the matching callback above.
        /// </summary>
        public e_returnType_tag TransmitAppCodeMemTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitAppCodeMemTransferRequest(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitAppCodeMemTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_AppMemoryTransferAckResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitAppCodeMemTransferAck(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitFileMemTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitFileMemTransferRequest(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitFileMemTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_FileMemoryTransferAckResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitFileMemTransferAck(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitLocalDeviceUpdateRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitLocalDeviceUpdateRequest(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitLocalDeviceUpdateAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_LocalDeviceUpdateAck_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitLocalDeviceUpdateAck(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitMemBlockTransferRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitMemBlockTransferRequest(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitMemBlockTransferAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_MemoryBlockTransferAckResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitMemBlockTransferAck(ref controlPtr, ref paramPtr);
        }

        /// <summary>
        /// Single attempt: an LC3_ERR_RESOURCE result is returned to the caller as is.
        /// </summary>
        public e_returnType_tag TransmitPropertyWriteRequest(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitPropertyWriteRequest(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitPropertyWriteAck(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyWriteAckResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitPropertyWriteAck(ref controlPtr, ref paramPtr);
        }

        /// <summary>
        /// Sends without waiting. Replies still arrive through PropertyPublish and raise its event,
        /// but they are stored only when a synchronous request has registered their ack number.
        /// </summary>
        public e_returnType_tag TransmitPropertyQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitPropertyQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitPropertyPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_PropertyQueryPublish_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitPropertyPublish(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitTimeQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemTimeRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitTimeQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitTimeResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemTimeResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitTimeResponse(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitDateQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemDateRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitDateQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitDateResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemDateResponse_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitDateResponse(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitBehaviorQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorRequest_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitBehaviorQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitBehaviorPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SystemBehaviorPublish_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitBehaviorPublish(ref controlPtr, ref paramPtr);
        }

        /// <summary>
        /// Group commands are sent in the stack's own parameter types, with no conversion step.
        /// </summary>
        public e_returnType_tag TransmitGroupFade(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupFadeType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupFade(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupTimedOff(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupTimedOffType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupTimedOff(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupBlinkWarn(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkWarnType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupBlinkWarn(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupRelinquish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupRelinquishType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupRelinquish(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupStatusQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusQueryType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupStatusQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupStatusResponse(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupStatusResponseType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupStatusResponse(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitGroupBlink(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SendGroupBlinkType_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitGroupBlink(ref controlPtr, ref paramPtr);
        }

        /// <summary>
        /// Subnet query and publish go out unchanged. Replies come back through the subnet
        /// callbacks and their queued events.
        /// </summary>
        public e_returnType_tag TransmitSubnetQuery(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SubnetQuery_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitSubnetQuery(ref controlPtr, ref paramPtr);
        }

        public e_returnType_tag TransmitSubnetPublish(ref ObvavanCAN_ApplicationCommonTypes_tag controlPtr, ref LumaCAN_API_SubnetPublish_ParamTypes_tag paramPtr)
        {
            return NativeMethods.LumaCAN_API_TransmitSubnetPublish(ref controlPtr, ref paramPtr);
        }

        #region "Events"
        /// <summary>
        /// Applications subscribe to the public events. The queued callbacks check them once before
        /// queueing and Threaddispatcher checks them again before raising, so a handler added
        /// between those two checks can still miss a message.
        /// </summary>
        public event LumaCAN_API_CB_StackUnicastStatusPtr LumaCAN_API_CB_StackUnicastStatusEvent;
        private LumaCAN_API_CB_StackUnicastStatusPtr LumaCAN_API_CB_StackUnicastStatusDelegate;
        public event LumaCAN_API_CB_StackMulticastStatusPtr LumaCAN_API_CB_StackMulticastStatusEvent;
        private LumaCAN_API_CB_StackMulticastStatusPtr LumaCAN_API_CB_StackMulticastStatusDelegate;
        public event ExposedLumaCAN_API_CB_ChannelFadePtr ExposedLumaCAN_API_CB_ChannelFadeEvent;
        private LumaCAN_API_CB_ChannelFadePtr LumaCAN_API_CB_ChannelFadeDelegate;
        public event ExposedLumaCAN_API_CB_ChannelTimedOffPtr ExposedLumaCAN_API_CB_ChannelTimedOffEvent;
        private LumaCAN_API_CB_ChannelTimedOffPtr LumaCAN_API_CB_ChannelTimedOffDelegate;
        public event ExposedLumaCAN_API_CB_ChannelBlinkWarnPtr ExposedLumaCAN_API_CB_ChannelBlinkWarnEvent;
        private LumaCAN_API_CB_ChannelBlinkWarnPtr LumaCAN_API_CB_ChannelBlinkWarnDelegate;
        public event ExposedLumaCAN_API_CB_ChannelRelinquishPtr ExposedLumaCAN_API_CB_ChannelRelinquishEvent;
        private LumaCAN_API_CB_ChannelRelinquishPtr LumaCAN_API_CB_ChannelRelinquishDelegate;
        public event ExposedLumaCAN_API_CB_ChannelStatusQueryPtr ExposedLumaCAN_API_CB_ChannelStatusQueryEvent;
        private LumaCAN_API_CB_ChannelStatusQueryPtr LumaCAN_API_CB_ChannelStatusQueryDelegate;
        public event ExposedLumaCAN_API_CB_ChannelStatusResponsePtr ExposedLumaCAN_API_CB_ChannelStatusResponseEvent;
        private LumaCAN_API_CB_ChannelStatusResponsePtr LumaCAN_API_CB_ChannelStatusResponseDelegate;
        public event ExposedLumaCAN_API_CB_ChannelBlinkPtr ExposedLumaCAN_API_CB_ChannelBlinkEvent;
        private LumaCAN_API_CB_ChannelBlinkPtr LumaCAN_API_CB_ChannelBlinkDelegate;
        public event LumaCAN_API_CB_GroupFadePtr LumaCAN_API_CB_GroupFadeEvent;
        private LumaCAN_API_CB_GroupFadePtr LumaCAN_API_CB_GroupFadeDelegate;
        public event LumaCAN_API_CB_GroupTimedOffPtr LumaCAN_API_CB_GroupTimedOffEvent;
        private LumaCAN_API_CB_GroupTimedOffPtr LumaCAN_API_CB_GroupTimedOffDelegate;
        public event LumaCAN_API_CB_GroupBlinkWarnPtr LumaCAN_API_CB_GroupBlinkWarnEvent;
        private LumaCAN_API_CB_GroupBlinkWarnPtr LumaCAN_API_CB_GroupBlinkWarnDelegate;
        public event LumaCAN_API_CB_GroupRelinquishPtr LumaCAN_API_CB_GroupRelinquishEvent;
        private LumaCAN_API_CB_GroupRelinquishPtr LumaCAN_API_CB_GroupRelinquishDelegate;
        public event LumaCAN_API_CB_GroupStatusQueryPtr LumaCAN_API_CB_GroupStatusQueryEvent;
        private LumaCAN_API_CB_GroupStatusQueryPtr LumaCAN_API_CB_GroupStatusQueryDelegate;
        public event LumaCAN_API_CB_GroupStatusResponsePtr LumaCAN_API_CB_GroupStatusResponseEvent;
        private LumaCAN_API_CB_GroupStatusResponsePtr LumaCAN_API_CB_GroupStatusResponseDelegate;
        public event LumaCAN_API_CB_GroupBlinkPtr LumaCAN_API_CB_GroupBlinkEvent;
        private LumaCAN_API_CB_GroupBlinkPtr LumaCAN_API_CB_GroupBlinkDelegate;
        public event LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestEvent;
        private LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferRequestDelegate;
        public event LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferAckEvent;
        private LumaCAN_API_CB_ReceiveAppCodeMemTransferAckPtr LumaCAN_API_CB_ReceiveAppCodeMemTransferAckDelegate;
        public event LumaCAN_API_CB_ReceiveFileMemTransferRequestPtr LumaCAN_API_CB_ReceiveFileMemTransferRequestEvent;
        private LumaCAN_API_CB_ReceiveFileMemTransferRequestPtr LumaCAN_API_CB_ReceiveFileMemTransferRequestDelegate;
        public event LumaCAN_API_CB_ReceiveFileMemTransferAckPtr LumaCAN_API_CB_ReceiveFileMemTransferAckEvent;
        private LumaCAN_API_CB_ReceiveFileMemTransferAckPtr LumaCAN_API_CB_ReceiveFileMemTransferAckDelegate;
        public event LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestEvent;
        private LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateRequestDelegate;
        public event LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckEvent;
        private LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckPtr LumaCAN_API_CB_ReceiveLocalDeviceUpdateAckDelegate;
        public event LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtr LumaCAN_API_CB_ReceiveMemBlockTransferRequestEvent;
        private LumaCAN_API_CB_ReceiveMemBlockTransferRequestPtr LumaCAN_API_CB_ReceiveMemBlockTransferRequestDelegate;
        public event LumaCAN_API_CB_ReceiveMemBlockTransferAckPtr LumaCAN_API_CB_ReceiveMemBlockTransferAckEvent;
        private LumaCAN_API_CB_ReceiveMemBlockTransferAckPtr LumaCAN_API_CB_ReceiveMemBlockTransferAckDelegate;
        public event LumaCAN_API_CB_PropertyWritePtr LumaCAN_API_CB_PropertyWriteEvent;
        private LumaCAN_API_CB_PropertyWritePtr LumaCAN_API_CB_PropertyWriteDelegate;
        public event LumaCAN_API_CB_PropertyWriteAckPtr LumaCAN_API_CB_PropertyWriteAckEvent;
        private LumaCAN_API_CB_PropertyWriteAckPtr LumaCAN_API_CB_PropertyWriteAckDelegate;
        public event LumaCAN_API_CB_PropertyQueryPtr LumaCAN_API_CB_PropertyQueryEvent;
        private LumaCAN_API_CB_PropertyQueryPtr LumaCAN_API_CB_PropertyQueryDelegate;
        public event LumaCAN_API_CB_PropertyPublishPtr LumaCAN_API_CB_PropertyPublishEvent;
        private LumaCAN_API_CB_PropertyPublishPtr LumaCAN_API_CB_PropertyPublishDelegate;
        public event LumaCAN_API_CB_ReceiveSubnetQueryPtr LumaCAN_API_CB_ReceiveSubnetQueryEvent;
        private LumaCAN_API_CB_ReceiveSubnetQueryPtr LumaCAN_API_CB_ReceiveSubnetQueryDelegate;
        public event LumaCAN_API_CB_ReceiveSubnetPublishPtr LumaCAN_API_CB_ReceiveSubnetPublishEvent;
        private LumaCAN_API_CB_ReceiveSubnetPublishPtr LumaCAN_API_CB_ReceiveSubnetPublishDelegate;
        public event LumaCAN_API_CB_ReceiveNodeIdQueryPtr LumaCAN_API_CB_ReceiveNodeIdQueryEvent;
        private LumaCAN_API_CB_ReceiveNodeIdQueryPtr LumaCAN_API_CB_ReceiveNodeIdQueryDelegate;
        public event LumaCAN_API_CB_ReceiveNodeLocatePtr LumaCAN_API_CB_ReceiveNodeLocateEvent;
        private LumaCAN_API_CB_ReceiveNodeLocatePtr LumaCAN_API_CB_ReceiveNodeLocateDelegate;
        public event LumaCAN_API_CB_ReceiveNodeIdResponsePtr LumaCAN_API_CB_ReceiveNodeIdResponseEvent;
        private LumaCAN_API_CB_ReceiveNodeIdResponsePtr LumaCAN_API_CB_ReceiveNodeIdResponseDelegate;
        public event LumaCAN_API_CB_ReceiveInputDeviceQueryPtr LumaCAN_API_CB_ReceiveInputDeviceQueryEvent;
        private LumaCAN_API_CB_ReceiveInputDeviceQueryPtr LumaCAN_API_CB_ReceiveInputDeviceQueryDelegate;
        public event LumaCAN_API_CB_ReceiveInputDevicePublishPtr LumaCAN_API_CB_ReceiveInputDevicePublishEvent;
        private LumaCAN_API_CB_ReceiveInputDevicePublishPtr LumaCAN_API_CB_ReceiveInputDevicePublishDelegate;
        public event LumaCAN_API_CB_ReceiveTimeQueryPtr LumaCAN_API_CB_ReceiveTimeQueryEvent;
        private LumaCAN_API_CB_ReceiveTimeQueryPtr LumaCAN_API_CB_ReceiveTimeQueryDelegate;
        public event LumaCAN_API_CB_ReceiveTimeResponsePtr LumaCAN_API_CB_ReceiveTimeResponseEvent;
        private LumaCAN_API_CB_ReceiveTimeResponsePtr LumaCAN_API_CB_ReceiveTimeResponseDelegate;
        public event LumaCAN_API_CB_ReceiveDateQueryPtr LumaCAN_API_CB_ReceiveDateQueryEvent;
        private LumaCAN_API_CB_ReceiveDateQueryPtr LumaCAN_API_CB_ReceiveDateQueryDelegate;
        public event LumaCAN_API_CB_ReceiveDateResponsePtr LumaCAN_API_CB_ReceiveDateResponseEvent;
        private LumaCAN_API_CB_ReceiveDateResponsePtr LumaCAN_API_CB_ReceiveDateResponseDelegate;
        public event LumaCAN_API_CB_ReceiveBehaviorQueryPtr LumaCAN_API_CB_ReceiveBehaviorQueryEvent;
        private LumaCAN_API_CB_ReceiveBehaviorQueryPtr LumaCAN_API_CB_ReceiveBehaviorQueryDelegate;
        public event LumaCAN_API_CB_ReceiveBehaviorPublishPtr LumaCAN_API_CB_ReceiveBehaviorPublishEvent;
        private LumaCAN_API_CB_ReceiveBehaviorPublishPtr LumaCAN_API_CB_ReceiveBehaviorPublishDelegate;


        /// <summary>
        /// The custom accessors guard add and remove with lock(this). Readers use stackErrorHandler
        /// directly and take whatever value the field holds at that moment, which decides whether
        /// ErrorEventReporter delivers or throws.
        /// </summary>
        public event CanStackErrorEventHandler StackError
        {
            add { lock (this) { stackErrorHandler += value; } }
            remove { lock (this) { stackErrorHandler -= value; } }
        }
        private CanStackErrorEventHandler stackErrorHandler;
        /// <summary>
        /// The physical interface. It is null until SetInterface attaches one, which is what
        /// HasInterface reports.
        /// </summary>
        private IPhysical CanIF;

        #endregion
    }
}
