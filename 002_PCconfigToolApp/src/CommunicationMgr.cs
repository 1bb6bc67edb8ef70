/*
 * Turns each configuration change into a property message and carries it through a send-and-wait
 * exchange with the panels. The public methods build a sub-property path with Join and BigEndian.
 * Message prefixes that path with its length byte and the two-byte database number, and
 * WriteConfig sends the result to node 0. Send cuts the message into 8-byte frames, each with a
 * 29-bit identifier. Exchange then polls the shared packet queue until the expected nodes have
 * echoed the address, retrying up to Attempts times. When replies fall short, Lost records the
 * silent nodes in panelsNotReplying and throws LumaCANMessageLostException, which stops any
 * remaining writes in a sequence. The writes already acknowledged stay on the panels.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using PrinoNo;
using PacketSniffer;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp
{
    /// <summary>
    /// Sends the program's messages to the LumaCAN devices. Frames go out through Kvaser; replies
    /// are read from the frames the LumaCanNetwork collects in GenericNetwork.testque. The frame
    /// layout is LumaCanPacket's. A property message is [n, address (n bytes), value]; the address
    /// is the database number (2 bytes) followed by its sub-properties. Configuration is written to
    /// every panel (node 0 stands for all of them) and each of ConfigurationMgr.activeMPUs must
    /// acknowledge; without a network to read replies from, or with communications disabled, writes
    /// are skipped (offline project).
    /// </summary>
    public static class CommunicationMgr
    {
        #region Variables

        /// <summary>
        /// The project id that the panels report; Guid.Empty when none does.
        /// </summary>
        public static Guid DetectedGuid = Guid.Empty;

        /// <summary>
        /// Node 0 of subnet 0 addresses every panel.
        /// </summary>
        public static LumaCanAddress multicastAddress = new LumaCanAddress() { Subnet = 0, NodeId = 0 };

        /// <summary>
        /// The panels that did not answer the last message that was lost.
        /// </summary>
        public static List<LumaCanAddress> panelsNotReplying = new List<LumaCanAddress>();

        /// <summary>
        /// The network used by the calls that name none.
        /// </summary>
        public static LumaCanNetwork lumacan_local = null;

        // Commands (message type * 16 + sub-command) and identifier fields, as LumaCanPacket has them.
        private const int CmdPropertyWrite = 0x75;
        /// <summary>
        /// The reply commands are what Exchange matches incoming packets against: writes expect
        /// CmdPropertyWriteReply and queries expect CmdPropertyReply.
        /// </summary>
        private const int CmdPropertyWriteReply = 0x76;
        private const int CmdPropertyQuery = 0x77;
        private const int CmdPropertyReply = 0x78;
        private const int CmdNodeLocate = 0x7B;
        /// <summary>
        /// The priority fills the top bits of the identifier. Channel levels go as real-time;
        /// property traffic and locate go as necessary.
        /// </summary>
        private const int PriorityRealTime = 1;
        private const int PriorityNecessary = 2;
        /// <summary>
        /// This routing value is used only when the target node is 0; unicast frames carry routing
        /// 0.
        /// </summary>
        private const int RoutingExplicitBroadcast = 6;

        /// <summary>
        /// This is milliseconds per attempt. With 3 attempts, a write that never collects every
        /// acknowledgement holds transactionLock for about 1.5 s before Lost throws.
        /// </summary>
        private const int ReplyTimeout = 500;
        private const int Attempts = 3;

        /// <summary>
        /// These database numbers become the first two address bytes of each message, high byte
        /// first.
        /// </summary>
        private const int SystemConfigurationDB = (int)LumaCANTranslate.ConfigurationProperties.SystemConfigurationDB;
        private const int SystemConfigMetaDB = (int)LumaCANTranslate.ConfigurationProperties.SystemConfigMetaDB;
        private const int SystemDBManagement = (int)LumaCANTranslate.ConfigurationProperties.SystemDBManagement;

        /// <summary>
        /// This node id goes into the node field of broadcast frames. It starts at 254 until
        /// AutoAssignLumaCANAddress picks a free one.
        /// </summary>
        private static byte localNode = 254;
        /// <summary>
        /// The kvaser field is created on the first Send and then reused for every frame.
        /// </summary>
        private static Kvaser kvaser;
        /// <summary>
        /// Exchange holds this lock from its first send to its last wait, and the fire-and-forget
        /// sends take it too. This keeps the frames of two messages from interleaving and keeps
        /// each wait's replies to one exchange.
        /// </summary>
        private static object transactionLock = new object();

        #endregion

        #region Frames

        // With communications disabled the program works offline, as it does without an adapter.
        private static LumaCanNetwork Network(LumaCanNetwork lumacan)
        {
            // Every caller treats null as offline: writes are skipped, and queries throw through
            // Lost.
            if (!PCconfigToolBaseForm.CommReady)
            {
                return null;
            }
            // The network is chosen from the argument, then lumacan_local, then the form's
            // network. Callers only test the result for null; frames always leave through the
            // kvaser field.
            return lumacan ?? lumacan_local ?? PCconfigToolBaseForm.lumacan;
        }

        /// <summary>
        /// Sends one message in frames of 8 bytes: the first carries the start bit, the link counts
        /// up to 15 on the last. Node 0 goes out as a broadcast with this tool's node.
        /// </summary>
        private static void Send(int priority, int command, int node, byte[] message)
        {
            // The field is created here, lazily.
            if (kvaser == null)
            {
                kvaser = Kvaser.GetObject();
                // ExecuteMsg raises Peek without a null check.
                kvaser.Peek += delegate { };
            }

            // A broadcast is marked in the routing field only; the node field then carries
            // localNode instead of 0.
            int routing = node == 0 ? RoutingExplicitBroadcast : 0;
            // This is the number of frames, the length rounded up to a multiple of 8 and never
            // less than 1, so an empty message still sends one empty frame. For example, 13 bytes
            // gives (13 + 7) / 8 = 2 frames.
            int frames = Math.Max(1, (message.Length + 7) / 8);
            for (int i = 0; i < frames; i++)
            {
                // Every frame holds 8 bytes except the last, which takes the remainder: 5 bytes in
                // the 13-byte case.
                int length = Math.Min(8, message.Length - i * 8);
                byte[] data = new byte[length];
                Array.Copy(message, i * 8, data, 0, length);
                // The link counts so that the last frame is always 15, and bit 16 flags the first
                // frame. Two frames give 14|16 = 30, then 15. A single frame gives 15|16 = 31.
                int link = (16 - frames + i) | (i == 0 ? 16 : 0);
                // The identifier packs priority from bit 27, command from bit 19, routing from bit
                // 13, node from bit 5 and the link in the low five bits. A broadcast write with
                // priority 2, command 0x75 and node 254 on one frame gives 0x13A8DFDF.
                int id = (priority << 27) | (command << 19) | (routing << 13) | ((node == 0 ? localNode : node) << 5) | link;
                kvaser.ExecuteMsg(id, data, length);
            }
        }

        /// <summary>
        /// This returns the LumaCAN packets queued after mark and moves mark to the newest entry,
        /// so repeated polls see each packet once.
        /// </summary>
        private static List<LumaCanPacket> PacketsSince(ref GenericPacket mark)
        {
            GenericPacket[] all;
            lock (GenericNetwork.testque)
            {
                // Taking a snapshot under the queue's lock lets the scan below run without holding
                // the lock while receivers add packets.
                all = GenericNetwork.testque.ToArray();
            }
            // A mark that was cleared from the queue leaves every packet to be looked at.
            int start = mark == null ? 0 : Array.LastIndexOf(all, mark) + 1;
            // When the queue is empty, mark stays as it was.
            if (all.Length > 0)
            {
                mark = all[all.Length - 1];
            }
            // The queue can hold other packet kinds; only LumaCanPacket entries are returned.
            return all.Skip(start).OfType<LumaCanPacket>().ToList();
        }

        /// <summary>
        /// Sends the message until done is satisfied or the attempts run out, collecting the value
        /// part of each reply that echoes the message's address, by replying node.
        /// </summary>
        private static Dictionary<int, byte[]> Exchange(int node, int command, byte[] message, int replyCommand,
            Func<Dictionary<int, byte[]>, bool> done)
        {
            // Replies are keyed by source node id alone, so two panels with the same node id on
            // different subnets fill one entry.
            Dictionary<int, byte[]> replies = new Dictionary<int, byte[]>();
            // The reply must echo this prefix: the length byte plus the address. For database 1
            // with sub-properties {0, 0, 5}, the message starts [5, 0, 1, 0, 0, 5] and those 6
            // bytes are matched.
            byte[] address = message.Take(message[0] + 1).ToArray();
            lock (transactionLock)
            {
                // Replies collect across attempts, so a node that answered the first send still
                // counts if it stays silent on a retry. The loop ends once done holds or after
                // Attempts sends.
                for (int attempt = 0; attempt < Attempts && !done(replies); attempt++)
                {
                    GenericPacket mark;
                    lock (GenericNetwork.testque)
                    {
                        // The mark is taken before sending so that a reply arriving straight after
                        // the frames is not skipped. An empty queue gives null, and the whole
                        // queue is scanned.
                        mark = GenericNetwork.testque.LastOrDefault();
                    }
                    Send(PriorityNecessary, command, node, message);

                    Stopwatch watch = Stopwatch.StartNew();
                    while (!done(replies) && watch.ElapsedMilliseconds < ReplyTimeout)
                    {
                        // The queue is polled every 10 ms until done holds or the attempt's
                        // timeout passes.
                        Thread.Sleep(10);
                        foreach (LumaCanPacket packet in PacketsSince(ref mark))
                        {
                            int from = packet.SourceID;
                            byte[] data = packet.message_data;
                            // A packet is kept when it has the reply command, comes from the
                            // addressed node (from any node for a broadcast), and its data starts
                            // with the address.
                            if (data != null && packet.cmd == replyCommand && (node == 0 || from == node)
                                && data.Length >= address.Length && data.Take(address.Length).SequenceEqual(address))
                            {
                                // Only the bytes after the echoed address are stored, so a bare
                                // write acknowledgement stores an empty array. A later reply from
                                // the same node overwrites an earlier one.
                                replies[from] = data.Skip(address.Length).ToArray();
                            }
                        }
                    }
                }
            }
            // The result may be empty or partial; Write and Query decide whether that counts as
            // lost.
            return replies;
        }

        /// <summary>
        /// Node 0 expects the shared activeMPUs list, which may be null or empty. Any other node
        /// expects just itself, on subnet 0.
        /// </summary>
        private static List<LumaCanAddress> Expected(int node)
        {
            return node == 0 ? ConfigurationMgr.activeMPUs : new List<LumaCanAddress>() { new LumaCanAddress() { Subnet = 0, NodeId = node } };
        }

        /// <summary>
        /// Only node ids are compared. For example, expected nodes 3 and 5 with replies from 3 only
        /// give false.
        /// </summary>
        private static bool AllReplied(Dictionary<int, byte[]> replies, List<LumaCanAddress> expected)
        {
            if (expected == null || expected.Count == 0)
            {
                // With nothing expected, any single reply is enough.
                return replies.Count > 0;
            }
            return expected.All(address => replies.ContainsKey(address.NodeId));
        }

        private static void Lost(Dictionary<int, byte[]> replies, List<LumaCanAddress> expected)
        {
            // Each expected node missing from replies is recorded. A null expected list records
            // none.
            panelsNotReplying = (expected ?? new List<LumaCanAddress>()).Where(address => !replies.ContainsKey(address.NodeId)).ToList();
            throw new LumaCANMessageLostException();
        }

        private static void Write(int node, byte[] message, List<LumaCanAddress> expected)
        {
            // The predicate ends the wait as soon as every expected node has acknowledged.
            Dictionary<int, byte[]> replies = Exchange(node, CmdPropertyWrite, message, CmdPropertyWriteReply, r => AllReplied(r, expected));
            // Exchange also returns when the attempts run out, so the replies are checked again
            // here.
            if (!AllReplied(replies, expected))
            {
                Lost(replies, expected);
            }
        }

        /// <summary>
        /// Returns the value of the first reply that holds one, else the (empty) value replied.
        /// </summary>
        private static byte[] Query(LumaCanNetwork lumacan, int node, int command, byte[] message)
        {
            // Node 0 expects every active panel; a single node expects only itself.
            List<LumaCanAddress> expected = Expected(node);
            // Offline, the query fails at once, and every expected node is listed as not replying.
            if (Network(lumacan) == null)
            {
                Lost(new Dictionary<int, byte[]>(), expected);
            }
            // Waiting stops early once any non-empty value arrives or every expected node has
            // answered, possibly with nothing.
            Dictionary<int, byte[]> replies = Exchange(node, command, message, CmdPropertyReply,
                r => r.Values.Any(value => value.Length > 0) || AllReplied(r, expected));
            // Only silence from every node counts as lost; a partial set of replies is accepted.
            if (replies.Count == 0)
            {
                Lost(replies, expected);
            }
            // For example, if node 3 replies with nothing and node 5 replies {1, 2}, the result is
            // {1, 2}. If every reply is empty, an empty array comes back.
            return replies.Values.FirstOrDefault(value => value.Length > 0) ?? replies.Values.First();
        }

        private static byte[] Message(int database, IEnumerable<byte> subProps, byte[] value)
        {
            // The database number is split into its low two bytes, high byte first.
            List<byte> address = new List<byte>() { (byte)(database >> 8), (byte)database };
            address.AddRange(subProps);
            // The length byte counts the address bytes only. For database 1 with sub-properties
            // {0, 0, 5} and value {1}, the message is [5, 0, 1, 0, 0, 5, 1].
            List<byte> message = new List<byte>() { (byte)address.Count };
            message.AddRange(address);
            message.AddRange(value);
            return message.ToArray();
        }

        private static void WriteConfig(int database, IEnumerable<byte> subProps, byte[] value)
        {
            // Offline, the write is skipped with no error. Online, it goes to node 0 and every
            // active panel must acknowledge.
            if (Network(null) != null)
            {
                Write(0, Message(database, subProps, value), ConfigurationMgr.activeMPUs);
            }
        }

        private static byte[] BigEndian(int value)
        {
            // This takes the low 16 bits, high byte first: 300 gives {0x01, 0x2C}, and -1 gives
            // {0xFF, 0xFF}.
            return new byte[] { (byte)(value >> 8), (byte)value };
        }

        /// <summary>
        /// Joins byte arrays and single values into one byte sequence, in the order given.
        /// </summary>
        private static byte[] Join(params object[] parts)
        {
            List<byte> bytes = new List<byte>();
            foreach (object part in parts)
            {
                // A byte[] is spliced in as it is. Anything else goes through Convert.ToByte:
                // bools become 0 or 1, and enums and ints become their value, which must fit in a
                // byte or Convert throws OverflowException.
                if (part is byte[])
                    bytes.AddRange((byte[])part);
                else
                    bytes.Add(Convert.ToByte(part));
            }
            return bytes.ToArray();
        }

        #endregion

        #region Device configuration

        public static void WriteDeviceConfigValue(byte subnet, byte nodeId, byte embeddedNumber, byte port,
            LumaCANTranslate.SystemConfigDBSubProps subProp, params byte[] value)
        {
            // The five-byte device address is subnet, node, embedded number, port, sub-property.
            WriteDeviceConfigValue(new byte[] { subnet, nodeId, embeddedNumber, port, (byte)subProp }, value);
        }

        /// <summary>
        /// The address starts with the device's subnet and node: {subnet, node, embedded, port, sub-properties}.
        /// </summary>
        public static void WriteDeviceConfigValue(byte[] deviceAddress, byte[] value)
        {
            // Each call is one acknowledged broadcast write into the system configuration
            // database.
            WriteConfig(SystemConfigurationDB, deviceAddress, value);
        }

        public static void WriteSysConfigMetadataProp(byte subnet, byte nodeId, byte embeddedNumber, byte port,
            LumaCANTranslate.SystemConfigMetaDBSubProps subProp, byte[] value)
        {
            WriteSysConfigMetadataProp(new byte[] { subnet, nodeId, embeddedNumber, port, (byte)subProp }, value);
        }

        public static void WriteSysConfigMetadataProp(byte[] deviceAddress, byte[] value)
        {
            WriteConfig(SystemConfigMetaDB, deviceAddress, value);
        }

        public static void WriteSysConfigMetadataWithThreeBytes(byte subnet, byte nodeId, byte embeddedNumber, byte port,
            byte[] subProps, byte[] value)
        {
            // The extra sub-properties follow the port, so the address here can run past five
            // bytes.
            WriteSysConfigMetadataProp(Join(subnet, nodeId, embeddedNumber, port, subProps), value);
        }

        public static void WriteSysDBMgmtProperty(LumaCANTranslate.SystemDBManagementSubProps[] subProps, byte[] value)
        {
            // Database-management addresses have no device part, only the chain of sub-properties.
            WriteConfig(SystemDBManagement, subProps.Select(subProp => (byte)subProp), value);
        }

        /// <summary>
        /// Writes property (a database number) to destination, acknowledged by replyFrom.
        /// </summary>
        public static void ConfigurationPropertyWrite(LumaCanAddress destination, LumaCanAddress replyFrom, int property,
            byte[] subProps, byte[] value, LumaCanNetwork lumacan)
        {
            // The network argument only decides whether to send. A destination with node id 0 goes
            // out as a broadcast, while only replyFrom's acknowledgement is awaited.
            if (Network(lumacan) != null)
            {
                Write(destination.NodeId, Message(property, subProps, value), new List<LumaCanAddress>() { replyFrom });
            }
        }

        public static void DeleteDevice(byte subnet, byte nodeId, byte port)
        {
            // Writing Configured = 0 at embedded number 0 is the removal.
            WriteDeviceConfigValue(subnet, nodeId, 0, port, LumaCANTranslate.SystemConfigDBSubProps.Configured, 0);
        }

        public static void SetProjectClockInfo(short cityId, short latitude, byte sunriseHour, byte sunriseMinute,
            byte sunsetHour, byte sunsetMinute, DateTime transitionDate, bool adjustTransitionsBasedOnHour,
            byte[] transitionOffsets, Entities.TimeZone timeZone, byte is24HourClockUsed, byte isDSTUsed)
        {
            // Each of the writes below is acknowledged on its own, so a lost reply throws partway
            // and leaves the earlier settings on the panels. The astronomical values sit under the
            // device address subnet 0, node 0, embedded AstronomicalTime.
            byte astronomicalTime = (byte)LumaCANTranslate.SystemConfigDBSubProps.AstronomicalTime;
            WriteSysDBMgmtProperty(new[] { LumaCANTranslate.SystemDBManagementSubProps.SelectedCity }, BigEndian(cityId));
            WriteDeviceConfigValue(Join(0, 0, astronomicalTime, LumaCANTranslate.SystemConfigDBSubProps.Latitude), BigEndian(latitude));
            WriteDeviceConfigValue(Join(0, 0, astronomicalTime, LumaCANTranslate.SystemConfigDBSubProps.SunRise), new[] { sunriseHour, sunriseMinute });
            WriteDeviceConfigValue(Join(0, 0, astronomicalTime, LumaCANTranslate.SystemConfigDBSubProps.SunSet), new[] { sunsetHour, sunsetMinute });
            // The value is 5 bytes: the year in 2 bytes, then month, day, and the flag as 0 or 1.
            WriteDeviceConfigValue(Join(0, 0, astronomicalTime, LumaCANTranslate.SystemConfigDBSubProps.SRSSDate),
                Join(BigEndian(transitionDate.Year), transitionDate.Month, transitionDate.Day, adjustTransitionsBasedOnHour));
            WriteSysDBMgmtProperty(new[] { LumaCANTranslate.SystemDBManagementSubProps.StandardTimezoneOffset }, transitionOffsets);

            // DSTEnabled, then the start and end rules, numbered 1 to 9 under OperationalDaylightSavingsTime.
            byte[] dst = { isDSTUsed, timeZone.DstMonth, timeZone.DstWeek, timeZone.DstDayofWeek, timeZone.DstHour,
                timeZone.StandardMonth, timeZone.StandardWeek, timeZone.StandardDayofWeek, timeZone.StandardHour };
            // Each of the nine values is written separately, with its own acknowledgement.
            for (int i = 0; i < dst.Length; i++)
            {
                // Adding i to DSTEnabled steps through the sub-property numbers. For example, i =
                // 4 writes timeZone.DstHour, and Join turns the resulting enum into its byte.
                WriteConfig(SystemDBManagement, Join(LumaCANTranslate.SystemDBManagementSubProps.OperationalDaylightSavingsTime,
                    LumaCANTranslate.SystemDBManagementSubProps.DSTEnabled + i), new[] { dst[i] });
            }
            WriteSysDBMgmtProperty(new[] { LumaCANTranslate.SystemDBManagementSubProps.HandleTimeZone }, new[] { timeZone.TimeZoneId });
            WriteSysDBMgmtProperty(new[] { LumaCANTranslate.SystemDBManagementSubProps.Is24HourCLockUsed }, new[] { is24HourClockUsed });
            // The description goes as UTF-16 big-endian with a terminating zero character.
            WriteSysDBMgmtProperty(new[] { LumaCANTranslate.SystemDBManagementSubProps.TimezoneDescription },
                GetNullTerminatedBigEndianUnicodeBytes(timeZone.StandardName));
        }

        #endregion

        #region Scheduling, areas and groups

        private const int AgendaConfigDB = (int)LumaCANTranslate.ScheduleProperties.AgendaConfigDB;
        private const int TransitionConfigDB = (int)LumaCANTranslate.ScheduleProperties.TransitionConfigDB;
        /// <summary>
        /// Area writes use the AreaConfigMetaDB database number.
        /// </summary>
        private const int AreaConfigDB = (int)LumaCANTranslate.ScheduleProperties.AreaConfigMetaDB;
        private const int CalendarConfigDB = (int)LumaCANTranslate.ScheduleProperties.CalendarConfigDB;
        private const int CalendarMetadataDB = (int)LumaCANTranslate.ScheduleProperties.CalendarConfigMetadataDB;
        private const int ScheduleConfigDB = (int)LumaCANTranslate.ScheduleProperties.SchedulingConfigDB;
        private const int ScheduleMetadataDB = (int)LumaCANTranslate.ScheduleProperties.SchedulingMetadataDB;
        private const int GroupDB = (int)LumaCANTranslate.ConfigurationProperties.GroupToChannelDB;
        private const int GroupMetaDB = (int)LumaCANTranslate.ConfigurationProperties.GroupToChannelMetaDB;

        public static void CreateAgenda(short agendaId)
        {
            // An agenda is addressed by its id in 2 bytes, then the sub-property. Writing
            // Configured = 1 creates it.
            WriteConfig(AgendaConfigDB, Join(BigEndian(agendaId), LumaCANTranslate.AgendaConfigSubProps.Configured), new byte[] { 1 });
        }

        public static void DeleteAgenda(short agendaId)
        {
            WriteConfig(AgendaConfigDB, Join(BigEndian(agendaId), LumaCANTranslate.AgendaConfigSubProps.Configured), new byte[] { 0 });
        }

        /// <summary>
        /// The agenda's entry points at the transition; overrides go one byte each, in their order.
        /// </summary>
        public static void UpdateAgendaTransition(short agendaId, short transitionId, byte startHour, byte startMin,
            byte behaviorId, int[] overrides, byte transitionType, byte entryNumber)
        {
            // The two-byte transition id is both the value stored in the agenda's entry and the
            // address prefix of the transition's own fields.
            byte[] transition = BigEndian(transitionId);
            // Entry entryNumber of the agenda is pointed at this transition before the
            // transition's fields are written.
            WriteConfig(AgendaConfigDB, Join(BigEndian(agendaId), LumaCANTranslate.AgendaConfigSubProps.TransitionEntryInfo, entryNumber), transition);
            WriteConfig(TransitionConfigDB, Join(transition, LumaCANTranslate.TransitionConfigSubProps.TimeOfTransition), new[] { startHour, startMin });
            WriteConfig(TransitionConfigDB, Join(transition, LumaCANTranslate.TransitionConfigSubProps.NewBehavior), new[] { behaviorId });
            // Each override is cast to a byte, so only its low 8 bits are sent.
            WriteConfig(TransitionConfigDB, Join(transition, LumaCANTranslate.TransitionConfigSubProps.TimeOverrideInformation),
                overrides.Select(value => (byte)value).ToArray());
            WriteConfig(TransitionConfigDB, Join(transition, LumaCANTranslate.TransitionConfigSubProps.TransitionType), new[] { transitionType });
            // Configured = 1 is written after all the transition's fields.
            WriteConfig(TransitionConfigDB, Join(transition, LumaCANTranslate.TransitionConfigSubProps.Configured), new byte[] { 1 });
        }

        public static void DeleteAgendaTransition(short transitionId)
        {
            // Only the transition is marked unconfigured; the agenda entry that points at it is
            // left as it is.
            WriteConfig(TransitionConfigDB, Join(BigEndian(transitionId), LumaCANTranslate.TransitionConfigSubProps.Configured), new byte[] { 0 });
        }

        public static void UpdateArea(short areaId, string description, bool isLoadShedArea)
        {
            byte[] area = BigEndian(areaId);
            WriteConfig(AreaConfigDB, Join(area, LumaCANTranslate.AreaConfigSubProps.AreaDescription), GetNullTerminatedBigEndianUnicodeBytes(description));
            // Join turns the bool into one byte, 0 or 1.
            WriteConfig(AreaConfigDB, Join(area, LumaCANTranslate.AreaConfigSubProps.IsLoadShedArea), Join(isLoadShedArea));
            WriteConfig(AreaConfigDB, Join(area, LumaCANTranslate.AreaConfigSubProps.Configured), new byte[] { 1 });
        }

        /// <summary>
        /// The number of areas is kept under area 0.
        /// </summary>
        public static void UpdateAreaCount(short count)
        {
            // The address is only area 0's two zero bytes, with no sub-property after them.
            WriteConfig(AreaConfigDB, BigEndian(0), BigEndian(count));
        }

        public static void DeleteArea(short areaId)
        {
            WriteConfig(AreaConfigDB, Join(BigEndian(areaId), LumaCANTranslate.AreaConfigSubProps.Configured), new byte[] { 0 });
        }

        /// <summary>
        /// Channel UInt16.MaxValue empties the entry.
        /// </summary>
        public static void UpdateAreaChannel(short areaId, byte entryNumber, int channel)
        {
            // The channel goes as its low 16 bits, high byte first, so UInt16.MaxValue is sent as
            // {0xFF, 0xFF}.
            WriteConfig(AreaConfigDB, Join(BigEndian(areaId), LumaCANTranslate.AreaConfigSubProps.Channels, entryNumber), BigEndian(channel));
        }

        public static void UpdateAreaScheduleEntry(short areaId, byte scheduleId, byte entryNumber)
        {
            WriteConfig(AreaConfigDB, Join(BigEndian(areaId), LumaCANTranslate.AreaConfigSubProps.ScheduleInformation, entryNumber), new[] { scheduleId });
        }

        public static void UpdateAreaDevice(short areaId, byte entryNumber, byte subnet, byte nodeId, byte port, DeviceType type)
        {
            // This entry prefix (area id, Devices, entry number) is shared by the four field
            // writes below.
            byte[] entry = Join(BigEndian(areaId), LumaCANTranslate.AreaConfigSubProps.Devices, entryNumber);
            WriteConfig(AreaConfigDB, Join(entry, LumaCANTranslate.AreaConfigSubProps.DeviceSubnet), new[] { subnet });
            WriteConfig(AreaConfigDB, Join(entry, LumaCANTranslate.AreaConfigSubProps.DeviceNodeId), new[] { nodeId });
            WriteConfig(AreaConfigDB, Join(entry, LumaCANTranslate.AreaConfigSubProps.DevicePort), new[] { port });
            WriteConfig(AreaConfigDB, Join(entry, LumaCANTranslate.AreaConfigSubProps.DeviceType), new[] { (byte)type });
        }

        public static void CreateCalendar(byte calendarId)
        {
            // Calendar ids are one byte, unlike the two-byte agenda and area ids.
            WriteConfig(CalendarConfigDB, Join(calendarId, LumaCANTranslate.CalendarConfigSubProps.Configured), new byte[] { 1 });
        }

        public static void UpdateCalendarName(byte calendarId, string description)
        {
            WriteConfig(CalendarMetadataDB, Join(calendarId, LumaCANTranslate.CalendarConfigMetadataSubProps.CalendarDescription),
                GetNullTerminatedBigEndianUnicodeBytes(description));
            WriteConfig(CalendarMetadataDB, Join(calendarId, LumaCANTranslate.CalendarConfigMetadataSubProps.Configured), new byte[] { 1 });
        }

        public static void DeleteCalendar(byte calendarId)
        {
            // Deleting clears Configured in both the configuration and the metadata databases.
            WriteConfig(CalendarConfigDB, Join(calendarId, LumaCANTranslate.CalendarConfigSubProps.Configured), new byte[] { 0 });
            WriteConfig(CalendarMetadataDB, Join(calendarId, LumaCANTranslate.CalendarConfigMetadataSubProps.Configured), new byte[] { 0 });
        }

        /// <summary>
        /// Dates go as month, day, year (2 bytes); Calendar's wildcards pass through.
        /// </summary>
        public static void UpdateCalendarEntry(byte calendarId, byte entryNumber, byte startMonth, byte startDay, ushort startYear,
            byte stopMonth, byte stopDay, ushort stopYear, LumaCANTranslate.DateRepresentationTypes representationType, byte[] typeInformation)
        {
            // The start, stop, type and type-specific information of one date entry share this
            // prefix.
            byte[] entry = Join(calendarId, LumaCANTranslate.CalendarConfigSubProps.DateEntries, entryNumber);
            // Each date is 4 bytes: month, day, then the year high byte first. Month 3, day 5,
            // year 300 gives {3, 5, 0x01, 0x2C}.
            WriteConfig(CalendarConfigDB, Join(entry, LumaCANTranslate.CalendarConfigSubProps.DateRangeStart), Join(startMonth, startDay, BigEndian(startYear)));
            WriteConfig(CalendarConfigDB, Join(entry, LumaCANTranslate.CalendarConfigSubProps.DateRangeStop), Join(stopMonth, stopDay, BigEndian(stopYear)));
            WriteConfig(CalendarConfigDB, Join(entry, LumaCANTranslate.CalendarConfigSubProps.DateRepresentationType), new[] { (byte)representationType });
            WriteConfig(CalendarConfigDB, Join(entry, LumaCANTranslate.CalendarConfigSubProps.DateTypeSpecificInformation), typeInformation);
        }

        public static void SaveGroup(short groupId, string description)
        {
            // For groups, GroupEntries comes before the id, whereas area addresses start with the
            // id.
            byte[] group = Join(LumaCANTranslate.GroupToChannelMetaSubProps.GroupEntries, BigEndian(groupId));
            WriteConfig(GroupMetaDB, Join(group, LumaCANTranslate.GroupToChannelMetaSubProps.GroupDescription), GetNullTerminatedBigEndianUnicodeBytes(description));
            WriteConfig(GroupMetaDB, Join(group, LumaCANTranslate.GroupToChannelMetaSubProps.Configured), new byte[] { 1 });
        }

        public static void UpdateGroupCount(short count)
        {
            // The group count sits directly under NumberOfGroups, with no group id.
            WriteConfig(GroupMetaDB, Join(LumaCANTranslate.GroupToChannelMetaSubProps.NumberOfGroups), BigEndian(count));
        }

        public static void DeleteGroup(short groupId)
        {
            WriteConfig(GroupMetaDB, Join(LumaCANTranslate.GroupToChannelMetaSubProps.GroupEntries, BigEndian(groupId),
                LumaCANTranslate.GroupToChannelMetaSubProps.Configured), new byte[] { 0 });
        }

        public static void UpdateGroupChannelRange(short groupId, byte rangeIndex, short rangeStart, short rangeStop)
        {
            // The range value is 4 bytes: the start, then the stop, each high byte first.
            WriteConfig(GroupDB, Join(LumaCANTranslate.GroupToChannelSubProps.GroupEntries, BigEndian(groupId), rangeIndex),
                Join(BigEndian(rangeStart), BigEndian(rangeStop)));
        }

        /// <summary>
        /// An emptied range holds UInt16.MaxValue at both ends.
        /// </summary>
        public static void DeleteGroupChannelRange(short groupId, byte rangeIndex)
        {
            WriteConfig(GroupDB, Join(LumaCANTranslate.GroupToChannelSubProps.GroupEntries, BigEndian(groupId), rangeIndex),
                new byte[] { 0xFF, 0xFF, 0xFF, 0xFF });
        }

        public static void CreateSchedule(byte scheduleId)
        {
            // Schedule ids are a single byte in the address.
            WriteConfig(ScheduleConfigDB, Join(scheduleId, LumaCANTranslate.ScheduleSubProps.Configured), new byte[] { 1 });
        }

        public static void DeleteSchedule(byte scheduleId)
        {
            // Deleting clears Configured in both the schedule and its metadata.
            WriteConfig(ScheduleConfigDB, Join(scheduleId, LumaCANTranslate.ScheduleSubProps.Configured), new byte[] { 0 });
            WriteConfig(ScheduleMetadataDB, Join(scheduleId, LumaCANTranslate.ScheduleMetadataSubProps.Configured), new byte[] { 0 });
        }

        public static void UpdateScheduleAgenda(byte scheduleId, DayOfWeek day, short agendaId)
        {
            // MonAgendaId to SunAgendaId run Monday to Sunday, while DayOfWeek starts at Sunday.
            int dayAgenda = (int)LumaCANTranslate.ScheduleSubProps.MonAgendaId + ((int)day + 6) % 7;
            // Sunday (0) gives (0 + 6) % 7 = 6, which is SunAgendaId. Monday (1) gives 0, which is
            // MonAgendaId. Join converts the resulting int to one byte.
            WriteConfig(ScheduleConfigDB, Join(scheduleId, dayAgenda), BigEndian(agendaId));
        }

        public static void UpdateSchedule(byte scheduleId, string description, HDUDateStruct effectiveStart, HDUDateStruct effectiveEnd)
        {
            WriteConfig(ScheduleMetadataDB, Join(scheduleId, LumaCANTranslate.ScheduleMetadataSubProps.ScheduleDescription),
                GetNullTerminatedBigEndianUnicodeBytes(description));
            WriteConfig(ScheduleMetadataDB, Join(scheduleId, LumaCANTranslate.ScheduleMetadataSubProps.Configured), new byte[] { 1 });
            // The start and stop writes both sit under this EffectiveDates prefix.
            byte[] dates = Join(scheduleId, LumaCANTranslate.ScheduleSubProps.EffectiveDates);
            WriteConfig(ScheduleConfigDB, Join(dates, LumaCANTranslate.ScheduleSubProps.EffectiveDateStart), DateBytes(effectiveStart));
            WriteConfig(ScheduleConfigDB, Join(dates, LumaCANTranslate.ScheduleSubProps.EffectiveDateStop), DateBytes(effectiveEnd));
        }

        /// <summary>
        /// Month, day, year (2 bytes); a missing part is sent as Calendar's wildcard.
        /// </summary>
        private static byte[] DateBytes(HDUDateStruct date)
        {
            // The wildcard year is cast unchecked, so its bit pattern survives, and BigEndian then
            // sends its low 16 bits.
            return Join(date.Month ?? Calendar.MonthDayWildcard, date.Day ?? Calendar.MonthDayWildcard,
                BigEndian(date.Year ?? unchecked((short)Calendar.YearWildcard)));
        }

        public static void SetScheduleExceptionCalendar(byte scheduleId, byte priority, byte calendarId, short agendaId)
        {
            // An exception entry is addressed by the outer and inner sub-properties, then the
            // priority as its index.
            byte[] entry = Join(scheduleId, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesOuter,
                LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesInner, priority);
            WriteConfig(ScheduleConfigDB, Join(entry, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarId), new[] { calendarId });
            WriteConfig(ScheduleConfigDB, Join(entry, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarAgendaId), BigEndian(agendaId));
        }

        #endregion

        #region Queries

        /// <summary>
        /// Sends payload ({n, address}) to the node with the given command and returns the value replied.
        /// </summary>
        public static byte[] QueryProp(byte subnet, byte nodeId, LumaCanPacket.t_cmd command, byte[] payload, LumaCanNetwork lumacan)
        {
            // Only nodeId chooses the target; node 0 asks every panel. The payload must already
            // start with {n, address}, since replies are matched on its first n + 1 bytes.
            return Query(lumacan, nodeId, (int)command, payload);
        }

        /// <summary>
        /// Asks every panel for the device property at {subnet, node, subAddress, subProps}.
        /// </summary>
        public static byte[] QueryConfigDatabaseProperty(byte subnet, byte nodeId, byte[] subAddress,
            LumaCANTranslate.SystemConfigDBSubProps[] subProps, LumaCanNetwork lumacan)
        {
            // The query goes to node 0, so the first panel to return a non-empty value supplies
            // the result.
            return Query(lumacan, 0, CmdPropertyQuery, Message(SystemConfigurationDB,
                Join(subnet, nodeId, subAddress, subProps.Select(subProp => (byte)subProp).ToArray()), new byte[0]));
        }

        public static byte[] QueryConfigDatabaseProperty(byte subnet, byte nodeId, byte[] subAddress,
            LumaCANTranslate.SystemConfigDBSubProps subProp, LumaCanNetwork lumacan)
        {
            return QueryConfigDatabaseProperty(subnet, nodeId, subAddress, new[] { subProp }, lumacan);
        }

        public static byte[] QueryConfigDatabaseProperty(LumaCanAddress destination, byte subnet, byte nodeId, byte embeddedNumber,
            byte port, LumaCANTranslate.SystemConfigDBSubProps subProp, LumaCanNetwork lumacan)
        {
            // destination.NodeId picks the target, and 0 broadcasts to every active panel.
            return Query(lumacan, destination.NodeId, CmdPropertyQuery,
                Message(SystemConfigurationDB, new byte[] { subnet, nodeId, embeddedNumber, port, (byte)subProp }, new byte[0]));
        }

        /// <summary>
        /// Asks only the device itself.
        /// </summary>
        public static byte[] QueryConfigDatabasePropertyButUnicastIt(byte subnet, byte nodeId, byte[] subAddress,
            LumaCANTranslate.SystemConfigDBSubProps[] subProps)
        {
            // No network is passed, so the default choice in Network applies. The query goes to
            // the device's own node id, and only that node's reply is accepted.
            return Query(null, nodeId, CmdPropertyQuery, Message(SystemConfigurationDB,
                Join(subnet, nodeId, subAddress, subProps.Select(subProp => (byte)subProp).ToArray()), new byte[0]));
        }

        public static byte[] QueryConfigMetaDatabaseProperty(byte destinationNode, byte subnet, byte nodeId, byte embeddedNumber,
            byte port, LumaCANTranslate.SystemConfigMetaDBSubProps subProp, LumaCanNetwork lumacan)
        {
            return Query(lumacan, destinationNode, CmdPropertyQuery,
                Message(SystemConfigMetaDB, new byte[] { subnet, nodeId, embeddedNumber, port, (byte)subProp }, new byte[0]));
        }

        public static byte[] SystemDatabaseManagementPropertyQuery(byte subnet, byte nodeId,
            LumaCANTranslate.SystemDBManagementSubProps subProp, LumaCanNetwork lumacan)
        {
            // The address is only the database number and one sub-property. A nodeId of 0 asks
            // every panel.
            return Query(lumacan, nodeId, CmdPropertyQuery, Message(SystemDBManagement, new[] { (byte)subProp }, new byte[0]));
        }

        /// <summary>
        /// Sets DetectedGuid to the project id the panels hold, Guid.Empty when none answers with one.
        /// </summary>
        public static void DiscoverNetwork(LumaCanNetwork lumacan)
        {
            // The reset comes first, so an offline or failed discovery leaves Guid.Empty.
            DetectedGuid = Guid.Empty;
            if (Network(lumacan) == null)
            {
                return;
            }
            try
            {
                // Node 0 asks all panels, and the first non-empty value is used.
                byte[] value = SystemDatabaseManagementPropertyQuery(0, 0, LumaCANTranslate.SystemDBManagementSubProps.DBGuid, lumacan);
                // The Guid byte-array constructor needs exactly 16 bytes; a value of any other
                // length leaves DetectedGuid empty.
                if (value.Length == 16)
                {
                    DetectedGuid = new Guid(value);
                }
            }
            catch (LumaCANMessageLostException)
            {
                // A lost query is logged and swallowed, so discovery never throws this exception.
                Logger.LogMessage("No panel answered the project id query.");
            }
        }

        #endregion

        #region Channels and system

        /// <summary>
        /// Sends level to the channel on the node; no reply is expected.
        /// </summary>
        public static void ChannelMsg(byte nodeId, int channel, byte level, LumaCanPacket.t_cmd command, LumaCanNetwork lumacan)
        {
            if (Network(lumacan) != null)
            {
                // The lock waits for any exchange in progress, up to about 1.5 s, so the level's
                // frame does not interleave with another message.
                lock (transactionLock)
                {
                    // The payload is 3 bytes (the channel's low 16 bits high byte first, then the
                    // level) in one frame at real-time priority.
                    Send(PriorityRealTime, (int)command, nodeId, Join(BigEndian(channel), level));
                }
            }
        }

        /// <summary>
        /// Turns the locate mode of the device (a port of the node) on or off; no reply is expected.
        /// </summary>
        public static void NodeLocate(LumaCanAddress destinationAddress, int deviceNumber, bool enable, LumaCanNetwork lumacan)
        {
            if (Network(lumacan) != null)
            {
                lock (transactionLock)
                {
                    // The payload is {0, enable as 0 or 1, deviceNumber high byte, low byte}.
                    Send(PriorityNecessary, CmdNodeLocate, destinationAddress.NodeId, Join(0, enable, BigEndian(deviceNumber)));
                }
            }
        }

        /// <summary>
        /// Stamps every database on the panels with the time, clearing its dirty flag, so that they
        /// keep the configuration.
        /// </summary>
        public static void saveConfiguration(PCconfigToolBaseForm form, LumaCanNetwork lumacan)
        {
            // The flag is set inside the delegate and read once ProcessWithIndeterminateProgress
            // returns, so the error box is shown outside the progress work.
            bool lost = false;
            form.ProcessWithIndeterminateProgress(delegate()
            {
                try
                {
                    if (Network(lumacan) == null)
                    {
                        return;
                    }
                    // Every value of both enums is taken as a database number and stamped.
                    IEnumerable<int> databases = Enum.GetValues(typeof(LumaCANTranslate.ConfigurationProperties)).Cast<int>()
                        .Concat(Enum.GetValues(typeof(LumaCANTranslate.ScheduleProperties)).Cast<int>());
                    // Each database takes two acknowledged broadcast writes. A lost reply ends the
                    // loop at that database, and the ones already done keep their stamps.
                    foreach (int database in databases)
                    {
                        // The timestamp value is the 7 bytes from GetTimeBytes.
                        Write(0, Message(database, Join(LumaCANTranslate.GlobalConfigSubProps.Timestamp), GetTimeBytes()), ConfigurationMgr.activeMPUs);
                        Write(0, Message(database, Join(LumaCANTranslate.GlobalConfigSubProps.DirtyFlag), new byte[] { 0 }), ConfigurationMgr.activeMPUs);
                    }
                }
                catch (LumaCANMessageLostException)
                {
                    lost = true;
                }
            });
            if (lost)
            {
                // One error box covers the whole save, whichever write was lost.
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Takes the highest node id below 255 that no detected panel uses as this tool's own.
        /// </summary>
        public static void AutoAssignLumaCANAddress()
        {
            // The search runs down from 254 and stops at 1 even if 1 is in use. For example, if
            // panels 254 and 253 are detected, the tool takes 252.
            byte node = 254;
            while (node > 1 && ConfigurationMgr.allDetectedMpus.Any(address => address.NodeId == node))
            {
                node--;
            }
            // Later broadcast frames carry this node id in the identifier's node field.
            localNode = node;
            if (PCconfigToolBaseForm.lumacan != null)
            {
                // The form's network gets the same id as its source address, when that network
                // exists.
                PCconfigToolBaseForm.lumacan.SourceAddress = node;
            }
        }

        #endregion

        #region Byte helpers

        /// <summary>
        /// The current local time: year (2 bytes), month, day, hour, minute, second.
        /// </summary>
        public static byte[] GetTimeBytes()
        {
            DateTime now = DateTime.Now;
            // The result is 7 bytes: the year in 2 bytes, high byte first, then month, day, hour,
            // minute and second.
            return Join(BigEndian(now.Year), now.Month, now.Day, now.Hour, now.Minute, now.Second);
        }

        public static byte[] GetNullTerminatedBigEndianUnicodeBytes(string text)
        {
            // The terminator adds two zero bytes, so "Hall" becomes 10 bytes. A null text still
            // yields those two zero bytes, because concatenating null with a string gives just the
            // string.
            return Encoding.BigEndianUnicode.GetBytes(text + "\0");
        }

        public static string GetStringFromMPUBytes(byte[] bytes)
        {
            // The bytes are decoded as UTF-16 big-endian, and everything from the first zero
            // character on is dropped.
            return Encoding.BigEndianUnicode.GetString(bytes).Split('\0')[0];
        }

        public static string GetASCIIStringFromMPUBytes(byte[] bytes)
        {
            // This works the same way for single-byte ASCII text.
            return Encoding.ASCII.GetString(bytes).Split('\0')[0];
        }

        public static byte[] ReverseEndianBytes(byte[] bytes)
        {
            // Returns a new array in reverse order; the input is not changed.
            return bytes.Reverse().ToArray();
        }

        #endregion
    }
}
