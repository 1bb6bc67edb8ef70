/*
 * Wraps a canlib CAN channel as one shared instance built by GetObject. The constructor
 * initialises the library, opens the first channel that yields a handle at 125 kbit/s, starts a
 * stopwatch and launches a background receive thread. That thread loops on CANReadMsgSync, which
 * waits up to 100 ms for a frame and then drains the queue, raising NewMessageArrival with a copy
 * of each extended-ID payload. ExecuteMsg writes an extended frame, raises Peek and stores the
 * message. Sends and receives both stamp LastTime, which getBusIdleTime measures from, and a
 * failed send or read makes the next read close and reopen the channel.
 */
using System;
using System.Diagnostics;
using System.Linq;
using canlibCLSNET;
using PrinoNo;
using System.Threading;

namespace PCconfigToolApp
{    
    public class Kvaser
    {
        #region PRIVATE VARIABLES

        canlibCLSNET.Canlib.canStatus CAN_status;
        private string strErrMsg;
        private object ObjBuffer;
        private bool ErrorOccured;
        private static bool isworking =false;
        private static object[] objPeekMsg;
        /// <summary>
        /// Current_Time returns 0 while this is null. That covers the whole constructor run and the
        /// receive thread's first reads, because GetObject assigns it only after construction
        /// returns.
        /// </summary>
        private static Kvaser objSingle;
        /// <summary>
        /// Set before construction starts, so any later GetObject call returns objSingle instead of
        /// building a second instance.
        /// </summary>
        private static bool ISCreated = false;
        /// <summary>
        /// Handle of the open channel, or -1 when Open found none. Reopening replaces it, either on
        /// the receive thread or in getBusIdleTime's error path.
        /// </summary>
        public int CHolder;

        private int LumaCANSubNet;
        private int LumaNodeID;

        private static int CAN_Handle = 0;
        private static int idP = 0;
        private long My_lasttime;
        private bool failed;

        public Thread rxthread;

        /// <summary>
        /// Static receive buffers that canReadWait and canRead overwrite on every read, so they
        /// hold only the latest frame. msg has 8 bytes, the largest classic CAN payload.
        /// </summary>
        private static int id = 0;
        private static byte[] msg = new byte[8];
        private static int dlc = 0;
        private static int Flags = 0;
        private static int time = 0;
        private static int IdleTime = 0;
        private static int count = 0;
        private static int errorcount = 0;
        private static object LibLock = new object();

        #endregion

        #region PUBLIC EVENTS

        /// <summary>
        /// Backing delegate for NewMessageArrival; CANReadMsgSync invokes it on the receive thread,
        /// so handlers run off the UI thread.
        /// </summary>
        private ManagedLumaCANWrapper.NewMessageArrivalEventHandler ce;
        public event ManagedLumaCANWrapper.NewMessageArrivalEventHandler NewMessageArrival
        {
            // Synchronized accessors lock the instance while adding or removing, so subscriptions
            // made from several threads do not overwrite each other.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                ce += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                ce -= value;
            }
        }

        /// <summary>
        /// Backing delegate for Peek, called by ExecuteMsg with each outgoing identifier and
        /// payload.
        /// </summary>
        private ManagedLumaCANWrapper.PeekEventHandler cf;
        public event ManagedLumaCANWrapper.PeekEventHandler Peek
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                cf += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                cf -= value;
            }
        }
        #endregion

        #region DLIMPORT

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        private static extern void Sleep(int dwMilliseconds);

        #endregion

        #region CONSTRUCTOR

        /// <summary>
        /// The library is initialised before Open queries channels, and the stopwatch starts before
        /// the receive thread so all timestamps count from here. A missing channel only shows a
        /// message box; the receive thread is still started.
        /// </summary>
        public Kvaser()
        {
            CANInitialize();
            CHolder = Open();
            stopwatch.Start();
            if (CHolder < 0)
            {
                System.Windows.Forms.MessageBox.Show("A Kvaser was not found. Insure your device driver is up-to-date and all connections secure.", "COMMUNICATIONS DISABLED");
            }
            
            if (rxthread != null)
            {
                rxthread.Abort();
                rxthread.Join();
            }
            rxthread = new Thread(new ThreadStart(rxprocess));
            // As a background thread it does not keep the process alive once the foreground
            // threads end.
            rxthread.IsBackground = true;
            rxthread.Start();

        }
        #endregion

        private object lkBusIdleCall = new object();

        #region GET LAST BUS IDLE TIME


        /// <summary>
        /// Calculates the time the bus was last idle
        /// </summary>
        /// <returns></returns>
        public long getBusIdleTime
        {

            // Returns milliseconds since LastTime was last stamped by a send or a received
            // extended frame; for example, a stamp at 5000 ms read at 5300 ms gives 300. The first
            // call with LastTime still 0 stamps it and returns 0. Any exception closes and reopens
            // the channel and returns 0.
            get
            {
                
                try
                {
                    lock (lkBusIdleCall)
                    {

                        long idleTime;
                        long curr_time;
                        curr_time = Current_Time;
                        if (LastTime == 0)
                        {
                            LastTime = curr_time;
                            idleTime = 0;
                            return idleTime;
                        }
                        idleTime = curr_time - LastTime;
                        return idleTime;
                    }
                }
                catch (Exception e)
                {
                    
                    CanStackError("Error In GetBusIdleTime - " + e.Message, 2);
                    canlibCLSNET.Canlib.canClose(CHolder);
                    CHolder = Open();
                    return 0;

                }

            }
        }
        #endregion


        private object time_lock = new object();

        /// <summary>
        /// Stopwatch milliseconds of the last bus activity, guarded by time_lock because the
        /// receive thread and sending threads both read and write it.
        /// </summary>
        private long LastTime
        {               

            get
            {
                long last_time;
                lock (time_lock)
                {
                    last_time = My_lasttime;
                }
                return last_time;
            }
            set
            {
                lock (time_lock)
                {
                    My_lasttime = value;
                }
            }
        
        }
       
        
        private Stopwatch stopwatch = new Stopwatch();

        /// <summary>
        /// Milliseconds on the stopwatch started in the constructor, read under time_lock.
        /// </summary>
        public long Current_Time
        {
            get
            {
                long time;
                if (objSingle != null)
                {
                    lock (time_lock)
                        time = stopwatch.ElapsedMilliseconds;
                }
                else
                {
                    CanStackError("Error In GetBusIdleTime", 2);
                    return 0;
                }
                return time;
            }
        }

        /// <summary>
        /// Static holder for the last message passed to ExecuteMsg, as identifier, payload and
        /// length; it is cleared before each send.
        /// </summary>
        private static object[] setincomingmsg
        {
            set
            {
                objPeekMsg = value;
            }
            get
            {
                return objPeekMsg;
            }

        }

        #region Create Singleton
        /// <summary>
        /// Gets this object - Ensures only one object is created
        /// </summary>
        /// <returns></returns>
        public static Kvaser GetObject()
        {
            // Builds the instance on the first call and returns that same instance on every later
            // call.
            if (!ISCreated)
            {            
                ISCreated =  true;
                objSingle = new Kvaser();
                return objSingle;               
            }
            return objSingle;

        }
        #endregion

        #region CANInitialize


        /// <summary>
        /// CAn Lib Initialization 
        /// </summary>
        private void CANInitialize()
        {
            // canlib needs this before any other call; a failure is only recorded in strErrMsg, so
            // Open still runs afterwards.
            try
            {               
                canlibCLSNET.Canlib.canInitializeLibrary();

            }
            catch (Exception e)
            {
                strErrMsg = "An error Occured wiithin the CAN Initialization - --" + e.Message;
                CanStackError("Error in CANInitialize(): "+ e.ToString(), 0);
            }
        }

        #endregion

        #region Open
        /// <summary>
        /// Opens the Can connection
        /// </summary>
        /// <returns></returns>
        private int Open()
        {
            // Tries channels from 0 upward and returns the first non-negative handle, leaving
            // later channels unopened. It returns -1 when no channel opens or an exception is
            // caught.
            try
            {
                ErrorOccured = false;

                int nrChannels;
                canlibCLSNET.Canlib.canGetNumberOfChannels(out nrChannels);

                int[] hndl = new int[nrChannels];

                for (int ch = 0; ch <= nrChannels - 1; ch++)
                {
                    // canOPEN_OVERRIDE_EXCLUSIVE opens the channel even if another program already
                    // holds it exclusively.
                    hndl[ch] = canlibCLSNET.Canlib.canOpenChannel(ch, canlibCLSNET.Canlib.canOPEN_OVERRIDE_EXCLUSIVE);
                    if (hndl[ch] >= 0)
                    {
                        int stat = 0;
                        if (stat < 0)
                        {
                            System.Windows.Forms.MessageBox.Show("An Error Has happend after turning the Kavasar on" + stat);

                        }

                        // With a predefined bitrate constant canlib ignores the remaining timing
                        // arguments, so they are passed as 0.
                        stat = (int)canlibCLSNET.Canlib.canSetBusParams(hndl[ch], canlibCLSNET.Canlib.canBITRATE_125K, 0, 0, 0, 0, 0);
                        stat = (int)canlibCLSNET.Canlib.canBusOn(hndl[ch]);
                        if (stat < 0)
                        {
                            System.Windows.Forms.MessageBox.Show("An Error Has happend after turning the Kavasar on" + stat);
                        }
                        canlibCLSNET.Canlib.canSetNotify(hndl[ch], (IntPtr)CHolder, canlibCLSNET.Canlib.canNOTIFY_RX | canlibCLSNET.Canlib.canNOTIFY_ERROR);
                        
                    }                   
                    else if (hndl[ch] == (int)canlibCLSNET.Canlib.canStatus.canERR_NOMEM)
                    {
                        hndl[ch] = (int)canlibCLSNET.Canlib.canResetBus(hndl[ch]);
                        
                    }
                    if (hndl[ch] >= 0)
                    {
                        return hndl[ch];
                    }
                }
                return -1;

            }
            catch (Exception e)
            {
                strErrMsg = "An error Occured wiithin the CAN Initialization - --" + e.Message;
                CanStackError("Error in Open(): " + e.ToString(), 0);
                return -1;
            }
        }
        #endregion


        #region ExecuteMsg
        /// <summary>
        /// Sends a message - And receives the reply
        /// </summary>
        /// <param name="Identifier"></param>
        /// <param name="msg"></param>
        /// <param name="BodLength"></param>
        public void ExecuteMsg(Int32 Identifier, byte[] msg, int BodLength)
        {
            //read out old
            setincomingmsg = null;
            // No reply is awaited here; replies reach subscribers through NewMessageArrival on the
            // receive thread.
            Realtransmit(Identifier, msg, BodLength);
            
            cf(Identifier, msg);            
            // The message is stored only after the write and the Peek handlers return, so the
            // holder reads null while a send is in progress.
            setincomingmsg = new object[] { Identifier, msg, BodLength };
        }

        #endregion

        #region Realtransmit
        /// <summary>
        /// LastTime is stamped before and after the write, so time spent writing never counts as
        /// idle. LibTranLock keeps concurrent writers from overlapping in the library. A negative
        /// status sets ErrorOccured, so the receive thread reopens the channel on its next pass.
        /// </summary>
        private void Realtransmit(Int32 Identifier, byte[] msg, int BodLength)
        {
            LastTime = Current_Time;
            int status;
            lock (LibTranLock)
            {
                // Every frame goes out with a 29-bit extended identifier.
                status = (int)canlibCLSNET.Canlib.canWrite(CHolder, Identifier, msg, BodLength, canlibCLSNET.Canlib.canMSG_EXT);
                if (status < 0)
                {
                    CanStackError("TX Error: " + status.ToString(), 32);
                    ErrorOccured = true;
                }
            }
            LastTime = Current_Time;
        }
        #endregion


        #region rxprocess
        /// <summary>
        /// Loops for the life of the process, each pass blocking up to 100 ms. An exception
        /// escaping CANReadMsgSync ends the loop and the thread, and nothing here restarts it.
        /// </summary>
        private void rxprocess()
        {
            try
            {
                while (true)
                {
                    Int32 retcode = CANReadMsgSync(100);
                }
            }
            catch (Exception e)
            {
                CanStackError("Error in rxprocess(): " + e.ToString(), 0);
            }
        }

        #endregion

        #region CANReadMsgSync
        /// <summary>
        /// Reopens the channel first if an earlier send or read failed, then waits up to timeout ms
        /// for one frame, returning 2 when none arrives. Otherwise it handles that frame and keeps
        /// calling the non-blocking canRead until the queue is empty, returning the last status.
        /// </summary>
        private Int32 CANReadMsgSync(Int32 timeout)
        {
            Int64 timestamp = Current_Time;
            bool flushData = true;

            Int32 stat = 0;

            if (ErrorOccured)
            {
                if (CHolder >= 0) canlibCLSNET.Canlib.canClose(CHolder);
                CHolder = Open();
            }

            try
            {
                stat = (int)canlibCLSNET.Canlib.canReadWait(CHolder, out id, msg, out dlc, out Flags, out timestamp, timeout);

                if (stat == (int)canlibCLSNET.Canlib.canStatus.canERR_NOMSG)
                {
                    return 2;
                }
                else if (stat < 0)
                {
                    CanStackError("RX Error: ERR" + stat.ToString(), 32);
                    ErrorOccured = true;
                }
            }
            catch (Exception e)
            {
                CanStackError("Error in CANReadMsgSync(): " + e.ToString(), 0);
            }

            while (true)
            {

                if (stat == (int)canlibCLSNET.Canlib.canStatus.canOK)
                {
                    // Only extended-ID frames are passed on; standard-ID frames are drained
                    // without being delivered.
                    if ((Flags & canlibCLSNET.Canlib.canMSG_EXT) != 0)
                    {
                        LastTime = Current_Time;
                        // The payload is copied into a dlc-sized array because msg is the shared
                        // buffer that the next read overwrites; for example, dlc 3 delivers only
                        // msg[0] to msg[2].
                        byte[] temp = new byte[dlc];
                        Array.Copy(msg, temp, dlc);
                        // No handler may be attached yet: the receive thread starts in the
                        // constructor.
                        ce?.Invoke(id, temp);
                    }
                    //handling errors
                    if ((Flags & canlibCLSNET.Canlib.canMSG_ERROR_FRAME) != 0)
                    {
                        // Error frames and overruns only close the handle here, which leaves the
                        // reopen to the error handling of the next read.
                        CanStackError("CanMsg_Error_Frame", 32);
                        canlibCLSNET.Canlib.canClose(CHolder);
                    }
                    if ((Flags & canlibCLSNET.Canlib.canMSG_HW_OVERRUN) != 0)
                    {
                        CanStackError("HardWareOverrun", 32);
                        canlibCLSNET.Canlib.canClose(CHolder);
                    }
                    if ((Flags & canlibCLSNET.Canlib.canMSG_SW_OVERRUN) != 0)
                    {
                        CanStackError("SoftwareOverrun", 32);
                        canlibCLSNET.Canlib.canClose(CHolder);
                    }
                }


                try
                {

                    // Non-blocking read of the next queued frame into the same shared buffers.
                    stat = (int)canlibCLSNET.Canlib.canRead(CHolder, out id, msg, out dlc, out Flags, out timestamp);
                }
                catch (Exception e)
                {
                    CanStackError("Error in CANReadMsgSync(): " + e.ToString(), 0);
                }

                if (stat == (int)canlibCLSNET.Canlib.canStatus.canERR_NOMSG)
                {
                    flushData = false;

                }
                else if (stat < 0)
                {
                    CanStackError("RX Error: ERR" + stat.ToString(), 32);
                    // An invalid handle means the channel is gone, so it is reopened before the
                    // next read. Any other error ends the loop, and the next call reopens.
                    if (stat == (int)canlibCLSNET.Canlib.canStatus.canERR_INVHANDLE) CHolder = Open();
                    else
                    {
                        ErrorOccured = true;
                        flushData = false;
                    }
                }

                // The drain loop exits when a read reports canERR_NOMSG or an error other than
                // an invalid handle.
                if (!flushData) break;
            }

            return stat;
        }
        #endregion

        /// <summary>
        /// Raises NewMessageArrival and reports a handler exception through CanStackError instead
        /// of letting it propagate.
        /// </summary>
        private void push(Int32 Id, byte[] msg)
        {
            try
            {
                ce(Id, msg);
            }
            catch (Exception e)
            {
                CanStackError("Error in push(): " + e.ToString(), 0);
            }
        }
        #region CanStackError

        public void CanStackError(string MsgDesc, int ErrorCode)
        {
        }
        #endregion

        //CAN EVENTS FOR RECEPTION HANDLING

        private static bool LogActive = true;
        //check when a message is transmitted
        private static object LibTranLock = new object();
        private int ErrorCode;
        private string MsgDesc;
        
        //Message Array Reply
        private byte[] MSGReply;
        //ID
        private Int32 ID;


    }
}
