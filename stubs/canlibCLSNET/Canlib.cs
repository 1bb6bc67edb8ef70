// Stand-in for the CAN adapter's .NET library (canlibCLSNET, a device): a virtual CAN bus shared by every
// process on this machine. Each open handle binds UDP port CANLIB_PORT (default 47800) on the loopback
// broadcast address 127.255.255.255 and writes frames there, so every other handle reads them. CANLIB_CHANNELS (default 1)
// is the number of channels reported, all on the one bus; 0 means no adapter.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;

namespace canlibCLSNET
{
    public static class Canlib
    {
        public enum canStatus
        {
            canOK = 0,
            canERR_PARAM = -1,
            canERR_NOMSG = -2,
            canERR_NOTFOUND = -3,
            canERR_NOMEM = -4,
            canERR_INVHANDLE = -10,
        }

        public const canStatus canOK = canStatus.canOK;
        public const canStatus canERR_NOMSG = canStatus.canERR_NOMSG;
        public const canStatus canERR_NOMEM = canStatus.canERR_NOMEM;
        public const canStatus canERR_INVHANDLE = canStatus.canERR_INVHANDLE;

        public const int canOPEN_OVERRIDE_EXCLUSIVE = 0x40;
        public const int canBITRATE_125K = -4;
        public const int canNOTIFY_RX = 1;
        public const int canNOTIFY_ERROR = 4;
        public const int canIOCTL_SET_TIMER_SCALE = 6;
        public const int canIOCTL_GET_TIMER_SCALE = 12;
        public const int canMSG_EXT = 4;
        public const int canMSG_ERROR_FRAME = 0x20;
        public const int canMSG_HW_OVERRUN = 0x200;
        public const int canMSG_SW_OVERRUN = 0x400;

        class Handle
        {
            public int Tag = Guid.NewGuid().GetHashCode();
            public Socket Socket;
            public uint TimerScale = 1000; // microseconds per timer tick
        }

        static readonly Dictionary<int, Handle> handles = new Dictionary<int, Handle>();
        static readonly Stopwatch clock = Stopwatch.StartNew();
        static int nextHandle;

        static IPEndPoint Bus
        {
            get
            {
                int p;
                if (!int.TryParse(Environment.GetEnvironmentVariable("CANLIB_PORT"), out p)) p = 47800;
                return new IPEndPoint(IPAddress.Parse("127.255.255.255"), p);
            }
        }

        static Handle Get(int hnd)
        {
            lock (handles)
            {
                Handle h;
                return handles.TryGetValue(hnd, out h) ? h : null;
            }
        }

        static long Ticks(Handle h)
        {
            return (long)(clock.Elapsed.TotalMilliseconds * 1000 / h.TimerScale);
        }

        /// <summary>
        /// This body is empty in the stub. The real library sets itself up here, and it must be
        /// called before any other function.
        /// </summary>
        public static void canInitializeLibrary()
        {
        }

        public static canStatus canGetNumberOfChannels(out int channelCount)
        {
            if (!int.TryParse(Environment.GetEnvironmentVariable("CANLIB_CHANNELS"), out channelCount))
                channelCount = 1;
            return canStatus.canOK;
        }

        public static int canOpenChannel(int channel, int flags)
        {
            int count;
            canGetNumberOfChannels(out count);
            if (channel < 0 || channel >= count)
                return (int)canStatus.canERR_NOTFOUND;
            Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, true);
            s.Bind(Bus);
            lock (handles)
            {
                handles[nextHandle] = new Handle { Socket = s };
                return nextHandle++;
            }
        }

        public static canStatus canIoCtl(int hnd, int func, ref uint buffer)
        {
            Handle h = Get(hnd);
            if (h == null) return canStatus.canERR_INVHANDLE;
            // Only the two timer-scale codes are handled. Any other function code gives
            // canERR_PARAM here, while the real library supports many more.
            if (func == canIOCTL_GET_TIMER_SCALE) buffer = h.TimerScale;
            else if (func == canIOCTL_SET_TIMER_SCALE && buffer > 0) h.TimerScale = buffer;
            else return canStatus.canERR_PARAM;
            return canStatus.canOK;
        }

        /// <summary>
        /// The stub ignores every bus parameter and checks only the handle. The real library sets
        /// the bit timing and can reject the values given.
        /// </summary>
        public static canStatus canSetBusParams(int hnd, int freq, int tseg1, int tseg2, int sjw, int noSamp, int syncmode)
        {
            return Get(hnd) == null ? canStatus.canERR_INVHANDLE : canStatus.canOK;
        }

        // Window notifications do not exist here; callers poll with canReadWait.
        public static canStatus canSetNotify(int hnd, IntPtr win_handle, int aNotifyFlags)
        {
            return Get(hnd) == null ? canStatus.canERR_INVHANDLE : canStatus.canOK;
        }

        /// <summary>
        /// The stub checks only the handle. Frames reach a handle from the moment it is opened,
        /// while the real library passes frames only after the channel goes bus on.
        /// </summary>
        public static canStatus canBusOn(int hnd)
        {
            return Get(hnd) == null ? canStatus.canERR_INVHANDLE : canStatus.canOK;
        }

        // Drops whatever is queued for the handle.
        public static canStatus canResetBus(int hnd)
        {
            Handle h = Get(hnd);
            if (h == null) return canStatus.canERR_INVHANDLE;
            int id, dlc, flag; long time;
            while (canRead(hnd, out id, new byte[8], out dlc, out flag, out time) == canStatus.canOK) { }
            return canStatus.canOK;
        }

        // Datagram: sender handle's tag (4), id (4), flags (4), dlc (1), data (dlc).
        public static canStatus canWrite(int hnd, int id, byte[] msg, int dlc, int flag)
        {
            Handle h = Get(hnd);
            if (h == null) return canStatus.canERR_INVHANDLE;
            if (dlc < 0 || dlc > 8 || (dlc > 0 && (msg == null || msg.Length < dlc))) return canStatus.canERR_PARAM;
            byte[] d = new byte[13 + dlc];
            BitConverter.GetBytes(h.Tag).CopyTo(d, 0);
            BitConverter.GetBytes(id).CopyTo(d, 4);
            BitConverter.GetBytes(flag).CopyTo(d, 8);
            d[12] = (byte)dlc;
            if (dlc > 0) Array.Copy(msg, 0, d, 13, dlc);
            h.Socket.SendTo(d, Bus);
            return canStatus.canOK;
        }

        public static canStatus canRead(int hnd, out int id, byte[] msg, out int dlc, out int flag, out long time)
        {
            return canReadWait(hnd, out id, msg, out dlc, out flag, out time, 0);
        }

        public static canStatus canReadWait(int hnd, out int id, byte[] msg, out int dlc, out int flag, out long time, long timeout)
        {
            id = dlc = flag = 0;
            time = 0;
            Handle h = Get(hnd);
            if (h == null) return canStatus.canERR_INVHANDLE;
            byte[] d = new byte[64];
            long end = clock.ElapsedMilliseconds + timeout;
            while (true)
            {
                long left = Math.Max(0, end - clock.ElapsedMilliseconds);
                try
                {
                    if (!h.Socket.Poll((int)Math.Min(left * 1000, int.MaxValue), SelectMode.SelectRead))
                        return canStatus.canERR_NOMSG;
                    EndPoint from = new IPEndPoint(IPAddress.Any, 0);
                    int n = h.Socket.ReceiveFrom(d, ref from);
                    if (n < 13 || BitConverter.ToInt32(d, 0) == h.Tag)
                        continue;
                }
                catch (ObjectDisposedException)
                {
                    return canStatus.canERR_INVHANDLE;
                }
                id = BitConverter.ToInt32(d, 4);
                flag = BitConverter.ToInt32(d, 8);
                dlc = d[12];
                Array.Copy(d, 13, msg, 0, Math.Min(dlc, msg.Length));
                // The stub stamps a frame when it is read, not when it arrived as the real library
                // does. A frame left waiting in the queue gets a later time.
                time = Ticks(h);
                return canStatus.canOK;
            }
        }

        public static long canReadTimer(int hnd)
        {
            Handle h = Get(hnd);
            return h == null ? (long)canStatus.canERR_INVHANDLE : Ticks(h);
        }

        public static canStatus canClose(int hnd)
        {
            Handle h;
            lock (handles)
            {
                if (!handles.TryGetValue(hnd, out h)) return canStatus.canERR_INVHANDLE;
                handles.Remove(hnd);
            }
            h.Socket.Close();
            return canStatus.canOK;
        }
    }
}
