/*
 * Keeps one numbered zone of a photocell in step between the local SQL Server Compact database and
 * the device reached through CommunicationMgr. The zone's settings, its relay, DRC relay and group
 * links, and its description are kept on both sides. Every device write addresses the parent
 * photocell by subnet, node id, a zero byte and port, followed by config type and subtype bytes
 * that differ between trigger-point and open-loop parents. The relay and group properties read the
 * link tables by parent id and zone number. The assign and unassign methods rebuild the zone's
 * complete list from those properties, send it to the device, then insert or delete the single
 * link row. Create inserts the zone row before sending the description, and Save calls Export
 * before updating the row.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Linq;
using System.Text;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// A zone is identified by PhotocellParent.Id together with Number. Both must be set before any
    /// property or method that queries the database or writes to the device, because every query
    /// parameter and every device address is built from them.
    /// </summary>
    public class PhotocellZone : Photocell
    {
        public const int MaxPhotocellZones = 8;

        #region Members

        /// <summary>
        /// Replaced with a new list on every read of Relays. It holds the latest query result,
        /// keyed by description followed by id.
        /// </summary>
        private SortedList<string, Relay> relays;
        /// <summary>
        /// Replaced with a new list on every read of DRCRelays, using the same description-plus-id
        /// keys as the standard relay list.
        /// </summary>
        private SortedList<string, DRCRelay> drcRelays;
        /// <summary>
        /// Filled by the first read of Groups and kept afterwards. AssignGroup and UnassignGroup
        /// add to and remove from this cached list, so it follows the link table without another
        /// query.
        /// </summary>
        private SortedList<string, Group> groups;

        #endregion

        #region Properties

        public override string Description { get; set; }

        /// <summary>
        /// Nullable zone number. The (byte) casts, the (int) cast in Delete and the .Value reads
        /// below throw InvalidOperationException when it is null.
        /// </summary>
        public override byte? Number { get; set; }

        /// <summary>
        /// Sent to open-loop devices as one raw byte. Trigger-point devices receive it multiplied
        /// by 3.1 and rounded into a 16-bit big-endian value; see Export.
        /// </summary>
        public byte ZoneValueOne { get; set; }

        public byte ZoneValueTwo { get; set; }

        /// <summary>
        /// Supplies the Id used in every query here, and the Subnet, NodeId, Port and Type used to
        /// build every device address.
        /// </summary>
        public Photocell PhotocellParent { get; set; }

        /// <summary>
        /// Gets the list of Relays that are assigned to this photocell.
        /// </summary>
        public override SortedList<string, Relay> Relays
        {
            // Runs the query on every access and returns a freshly built list, so each read of
            // Relays is a separate database round trip. The PhotocellZone join and the
            // PhotocellRelays.ZoneNumber condition together restrict rows to this photocell id and
            // this zone number.
            get
            {
                // Get all relays assigned to this photocell from the database.
                string query = @"SELECT Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, 
                                          RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, 
                                          LumacanSubnet, LumacanNodeId,
                                          BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay,
                                          IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime
                                   FROM   Relay INNER JOIN 
                                          RelayPanel ON RelayPanel.RelayPanelId = Relay.RelayPanelId INNER JOIN
                                          PhotocellRelays ON Relay.RelayId = PhotocellRelays.RelayId INNER JOIN
                                          PhotocellZone ON PhotocellZone.PhotocellId = PhotocellRelays.PhotocellId
                                   WHERE  PhotocellZone.PhotocellId = @PhotocellId AND 
                                          PhotocellZone.ZoneNumber = @ZoneNumber AND
		                                  PhotocellRelays.ZoneNumber = @ZoneNumber";

                // Parameters are bound by name, so the @ZoneNumber that appears twice in the query
                // takes this one value in both places.
                List<SqlCeParameter> parameters = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@PhotocellId", PhotocellParent.Id),
                    new SqlCeParameter("@ZoneNumber", this.Number)
                };

                List<Relay> cmdRelays = new List<Relay>();

                // The using block disposes the reader even when a cast in the loop throws on an
                // unexpected column type or a null in a required column.
                using (System.Data.SqlServerCe.SqlCeDataReader reader = DBMgr.GetQueryReader(query, parameters))
                {
                    while (reader.Read())
                    {
                        // Required columns are cast directly and throw InvalidCastException on
                        // DBNull. Text columns map DBNull to an empty string and are trimmed.
                        // Nullable flags use 'as', so DBNull becomes null. Missing pulse times
                        // default to 50 for off and 30 for on, and a missing IsPulse or IsNormal
                        // reads as false.
                        cmdRelays.Add(new Relay()
                        {
                            Id = (int)reader["RelayId"],
                            PortNumber = (Byte)reader["RelayPortNumber"],
                            Channel = (int)reader["RelayChannel"],
                            Description = reader["RelayDescription"] == System.DBNull.Value ? String.Empty : ((string)reader["RelayDescription"]).Trim(),
                            Type = (byte)reader["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)reader["RelayType"]),
                            RelayPanelId = (short)reader["RelayPanelId"],
                            RelayPanelDescription = reader["RelayPanelDescription"] == System.DBNull.Value ? String.Empty : ((string)reader["RelayPanelDescription"]).Trim(),
                            Subnet = (byte)reader["LumacanSubnet"],
                            NodeId = (byte)reader["LumacanNodeId"],
                            BlinkWarnEnabled = reader["BlinkWarnEnabled"] as bool?,
                            BlinkOverride = reader["BlinkOvrd"] as byte?,
                            BlinkTime = reader["BlinkTime"] as byte?,
                            Emergency = reader["Emergency"] as byte?,
                            BlinkDelay = reader["BlinkDelay"] as byte?,
                            OFFPulseTime = reader["OFFPulseTime"] == DBNull.Value ? 50 : (int)reader["OFFPulseTime"],
                            OffRelay = reader["OffRelay"] as bool?,
                            ONPulseTime = reader["ONPulseTime"] == DBNull.Value ? 30 : (int)reader["ONPulseTime"],
                            OnRelay = reader["OnRelay"] as bool?,
                            IsPulse = (reader["IsPulse"] != DBNull.Value && (Boolean)reader["IsPulse"]) ? true : false,
                            IsNormal = (reader["IsNormal"] != DBNull.Value && (Boolean)reader["IsNormal"]) ? true : false
                        });
                    }

                    reader.Close();
                }

                // Stuff each returned relay into a sorted list.
                relays = new SortedList<string, Relay>();
                foreach (Relay r in cmdRelays)
                {
                    // The key is the description followed by the id: 'Lobby' with id 12 gives
                    // 'Lobby12'. The list is therefore ordered by this string, not by channel.
                    // SortedList.Add throws ArgumentException if two rows produce the same key.
                    relays.Add(r.Description + r.Id, r);
                }

                return this.relays;
            }
        }

        /// <summary>
        /// Gets the list of DRC Relays that are assigned to this photocell.
        /// </summary>
        public override SortedList<string, DRCRelay> DRCRelays
        {
            // Like Relays, this getter queries on every access. It also tolerates a null reader
            // from DBMgr.GetQueryReader; the loop is then skipped and an empty list is returned.
            get
            {
                // Get all relays assigned to this photocell from the database.
                string query = @"SELECT   DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, 
                                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,
                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,
                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                       FROM   DRCRelay INNER JOIN 
                                              DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId INNER JOIN
                                              PhotocellDRCRelays ON DRCRelay.DRCRelayId = PhotocellDRCRelays.DRCRelayId INNER JOIN
                                              PhotocellZone ON PhotocellZone.PhotocellId = PhotocellDRCRelays.PhotocellId
                                       WHERE  PhotocellZone.PhotocellId = @PhotocellId AND 
                                              PhotocellZone.ZoneNumber = @ZoneNumber AND
		                                      PhotocellDRCRelays.ZoneNumber = @ZoneNumber";

                List<SqlCeParameter> parameters = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@PhotocellId", PhotocellParent.Id),
                    new SqlCeParameter("@ZoneNumber", this.Number)
                };

                List<DRCRelay> cmdRelays = new List<DRCRelay>();

                using (System.Data.SqlServerCe.SqlCeDataReader reader = DBMgr.GetQueryReader(query, parameters))
                {
                    while (reader != null && reader.Read())
                    {
                        // Ids are read as Int16 and the channel as int. Both descriptions are
                        // composed from subnet and node id, so subnet 2 with node 7 gives
                        // 'DRD07@2:7'. Each nullable setting falls back to a fixed default: blink
                        // warn on, override 4, blink time 5, delay 1, analog operation on, dimming
                        // max 100, cut-off and min 0, partial on and off 50, demand response on
                        // with all three signals 15, and system defaults on.
                        cmdRelays.Add(new DRCRelay()
                        {
                            Id = (Int16)reader["DRCRelayId"],
                            DRCSmartPackId = (Int16)reader["DRCSmartPackId"],
                            Subnet = (byte)reader["DRCSubnet"],
                            NodeId = (byte)reader["DRCNodeId"],
                            Channel = (int)reader["DRCRelayChannel"],
                            RelayPanelDescription = "DRD07" + "@" + (byte)reader["DRCSubnet"] + ":" + (byte)reader["DRCNodeId"],
                            DRCSmartPackDescription = "DRD07" + "@" + (byte)reader["DRCSubnet"] + ":" + (byte)reader["DRCNodeId"],
                            Description = reader["DRCRelayDescription"] == System.DBNull.Value ? String.Empty : ((string)reader["DRCRelayDescription"]).Trim(),
                            BlinkWarnEnabled = reader["BlinkWarnEnabled"] == DBNull.Value ? true : (bool)reader["BlinkWarnEnabled"],
                            BlinkOverrideTime = reader["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)reader["BlinkOvrd"],
                            BlinkTime = reader["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)reader["BlinkTime"],
                            BlinkDelayTime = reader["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)reader["BlinkDelay"],
                            DeviceOperationConfiguration = reader["AnalogOperationEnabled"] == DBNull.Value ? true : (bool)reader["AnalogOperationEnabled"],
                            PortDimmingMaxLevel = reader["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)reader["DimmingMax"],
                            PortDimmingCutOffLevel = reader["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)reader["DimmingCutOff"],
                            PortDimmingMinLevel = reader["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)reader["DimmingMin"],
                            PortPartialOnLevel = reader["PartialOn"] == DBNull.Value ? (byte)50 : (byte)reader["PartialOn"],
                            PortPartialOffLevel = reader["PartialOff"] == DBNull.Value ? (byte)50 : (byte)reader["PartialOff"],
                            PortDemandResponeEnabled = reader["DemandResponseEnabled"] == DBNull.Value ? true : (bool)reader["DemandResponseEnabled"],
                            DemandResponseSignal1 = reader["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal1"],
                            DemandResponseSignal2 = reader["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal2"],
                            DemandResponseSignal3 = reader["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal3"],
                            UseSystemDefaults = reader["UseSystemDefaults"] == DBNull.Value ? true : (bool)reader["UseSystemDefaults"]
                        });
                    }

                    if (reader != null)
                        reader.Close();
                }

                // Stuff each returned relay into a sorted list.
                drcRelays = new SortedList<string, DRCRelay>();
                foreach (DRCRelay r in cmdRelays)
                {
                    // Uses the same description-plus-id key scheme as Relays. A relay with an
                    // empty description is keyed by its id alone.
                    drcRelays.Add(r.Description + r.Id, r);
                }

                return this.drcRelays;
            }
        }

        /// <summary>
        /// Gets the list of Groups that are assigned to this photocell.
        /// </summary>
        public override SortedList<string, Group> Groups
        {
            // Unlike the relay properties, this queries only while the cached list is null. After
            // the first read, this instance sees link changes only through AssignGroup and
            // UnassignGroup.
            get
            {
                if (this.groups == null)
                {
                    // Get all Groups assigned to this photocell from the database.
                    string query = @"SELECT Groups.GroupId, GroupDescription
                                   FROM   Groups INNER JOIN 
                                          PhotocellGroups ON Groups.GroupId = PhotocellGroups.GroupId INNER JOIN
                                          PhotocellZone ON PhotocellZone.PhotocellId = PhotocellGroups.PhotocellId
                                   WHERE  PhotocellZone.PhotocellId = @PhotocellId AND
                                          PhotocellZone.ZoneNumber = @ZoneNumber AND
                                          PhotocellGroups.ZoneNumber = @ZoneNumber";

                    List<SqlCeParameter> parameters = new List<SqlCeParameter>()
                    {
                        new SqlCeParameter("@PhotocellId", PhotocellParent.Id),
                        new SqlCeParameter("@ZoneNumber", this.Number)
                    };

                    List<Group> cmdGroups = new List<Group>();

                    using (System.Data.SqlServerCe.SqlCeDataReader reader = DBMgr.GetQueryReader(query, parameters))
                    {
                        while (reader.Read())
                        {
                            // GroupId is read as a short. A null description becomes empty, which
                            // leaves the key as just the id.
                            cmdGroups.Add(new Group()
                            {
                                Id = (short)reader["GroupId"],
                                Description = reader["GroupDescription"] == System.DBNull.Value ? String.Empty : ((string)reader["GroupDescription"]).Trim()
                            });
                        }

                        reader.Close();
                    }

                    // Stuff each returned Group into a sorted list.
                    groups = new SortedList<string, Group>();
                    foreach (Group g in cmdGroups)
                    {
                        // Keys take the description-plus-id form that AssignGroup and
                        // UnassignGroup later use to add and remove cached entries.
                        groups.Add(g.Description + g.Id, g);
                    }
                }

                return this.groups;
            }
        }
        #endregion

        #region Static Methods

        /// <summary>
        /// Creates a new PhotocellZone and saves it in the database.
        /// </summary>
        /// <param name="photocell">The parent photocell.</param>
        /// <param name="zoneNum">The zone number.</param>
        /// <param name="zoneValOne">The zone value one.</param>
        /// <param name="zoneValTwo">The zone value two.</param>
        /// <param name="zoneDescription">The description.</param>
        /// <returns>The new PhotocellZone instance.</returns>
        public static PhotocellZone Create(Photocell photocell, byte zoneNum, byte zoneValOne, byte zoneValTwo, string zoneDescription)
        {
            // Inserts the row first. If ExecNonQuery throws, no object is built and nothing is
            // sent to the device.
            string query = @"INSERT INTO PhotocellZone (PhotocellId, ZoneNumber, ZoneValueOne, ZoneValueTwo, 
                                                      PhotocellZoneDescription)
                           VALUES (@PhotocellId, @ZoneNumber, @ZoneValueOne, @ZoneValueTwo, 
                                   @PhotocellZoneDescription)";

            // Names and values are paired by position, so this list and the value list below must
            // keep the same order.
            List<string> paramNames = new List<string>() {
                                       "@PhotocellId",
                                       "@ZoneNumber",
                                       "@ZoneValueOne",
                                       "@ZoneValueTwo",
                                       "@PhotocellZoneDescription"
                                  };

            List<object> paramValues = new List<object>() {
                                       photocell.Id,
                                       zoneNum,
                                       zoneValOne,
                                       zoneValTwo,
                                       zoneDescription
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            // Type is copied from the parent. AssignRelay, AssignDRCRelay and
            // ExportRelaysAndGroups later test it to choose between the open-loop and
            // trigger-point paths.
            PhotocellZone photocellZone =
                new PhotocellZone()
                {
                    PhotocellParent = photocell,
                    Number = zoneNum,
                    ZoneValueOne = zoneValOne,
                    ZoneValueTwo = zoneValTwo,
                    Type = photocell.Type,
                    Description = zoneDescription
                };

            // Create sends only the description to the device. Zone values and the configured flag
            // reach the device through Export, which Save calls.
            if (photocellZone.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                // Seven-byte address: subnet, node id, a zero byte, port, config type, zone
                // number, subtype. The value is the description as the null-terminated big-endian
                // Unicode bytes that CommunicationMgr builds.
                CommunicationMgr.WriteSysConfigMetadataProp(
                    new byte[]
                        {
                            photocellZone.PhotocellParent.Subnet,
                            photocellZone.PhotocellParent.NodeId,
                            0,
                            photocellZone.PhotocellParent.Port,
                            (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                            (byte)photocellZone.Number,
                            (byte)ConfigSubType.TriggerPointPhotocellZoneZoneDescription
                        },
                    CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(photocellZone.Description));
            }
            else
            {
                // The open-loop description uses the same seven-byte layout with the open-loop
                // config type. It has no extra zone-config byte, unlike the open-loop value and
                // flag writes in Export.
                CommunicationMgr.WriteSysConfigMetadataProp(
                    new byte[]
                        {
                            photocellZone.PhotocellParent.Subnet,
                            photocellZone.PhotocellParent.NodeId,
                            0,
                            photocellZone.PhotocellParent.Port,
                            (byte)ConfigType.OpenLoopPhotocellConfig,
                            (byte)photocellZone.Number,
                            (byte)ConfigSubType.OpenLoopPhotocellZoneZoneDescription
                        },
                    CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(photocellZone.Description));
            }

            return photocellZone;
        }

        #endregion

        #region Instance Methods

        /// <summary>
        /// Save the given PhotocellZone to the database. Unassigning device and group associations is not done from this method.
        /// </summary>
        public void Save()
        {
            // Export all configurations to the communication module before we save them
            // to the local database.
            this.Export();

            // Export has already run at this point, so a device write that throws leaves this row
            // unchanged. The WHERE clause keys on parent id and zone number, neither of which Save
            // changes.
            string query = @"UPDATE PhotocellZone
                           SET    PhotocellZoneDescription = @PhotocellZoneDescription,
                                  ZoneValueOne = @ZoneValueOne,
                                  ZoneValueTwo = @ZoneValueTwo
                           WHERE  PhotocellId = @PhotocellId AND
                                  ZoneNumber = @ZoneNumber";

            List<string> paramNames = new List<string>() {
                                       "@PhotocellZoneDescription",
                                       "@ZoneValueOne",
                                       "@ZoneValueTwo",
                                       "@PhotocellId",
                                       "@ZoneNumber"
                                  };

            // Values line up with the names above by position, so the two lists must be reordered
            // together.
            List<object> paramValues = new List<object>() {
                                       this.Description,
                                       this.ZoneValueOne,
                                       this.ZoneValueTwo,
                                       this.PhotocellParent.Id,
                                       this.Number
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// Sends zone value one, zone value two, the description, and a configured flag of 1, in
        /// that order. Each address is chosen by the parent's type, and each value goes out through
        /// a separate CommunicationMgr call.
        /// </summary>
        public void Export()
        {
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                // Trigger-point values are scaled by 3.1 and rounded with decimal Math.Round's
                // default round-half-to-even rule. So 100 gives 310, 5 gives 15.5 which rounds to
                // 16, and 15 gives 46.5 which rounds to 46. The byte maximum 255 gives 790.5,
                // which rounds to 790 and fits an Int16.
                Int16 zoneValueOneFcd = (Int16)Math.Round(this.ZoneValueOne * 3.1M, 0);
                Int16 zoneValueTwoFcd = (Int16)Math.Round(this.ZoneValueTwo * 3.1M, 0);

                // Trigger-point zone addresses put the zone number directly after the config type,
                // then the subtype that selects value one or value two.
                byte[] zoneValueOneTypeAddress = new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.TriggerPointPhotocellZoneZoneValOneType
                };

                byte[] zoneValueTwoTypeAddress = new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.TriggerPointPhotocellZoneZoneValTwoType
                };

                // BitConverter returns the host's byte order. Taking index 1 and then 0 sends the
                // high byte first on a little-endian host, so 310 (0x0136) goes out as 0x01, 0x36.
                byte[] zoneValOne = BitConverter.GetBytes(zoneValueOneFcd);
                byte[] zoneValTwo = BitConverter.GetBytes(zoneValueTwoFcd);

                CommunicationMgr.WriteDeviceConfigValue(
                    zoneValueOneTypeAddress,
                    new byte[] { zoneValOne[1], zoneValOne[0] }
                    );
                CommunicationMgr.WriteDeviceConfigValue(
                    zoneValueTwoTypeAddress,
                    new byte[] { zoneValTwo[1], zoneValTwo[0] }
                    );
            }
            else
            {
                // Open-loop zone addresses are eight bytes long. The zone-config subtype sits
                // between the config type and the zone number, followed by the value subtype.
                byte[] zoneValueOneToDevice = new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneZoneValOne
                };

                byte[] zoneValueTwoToDevice = new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneZoneValTwo
                };

                // Open-loop zone values are sent unscaled as a single byte each.
                CommunicationMgr.WriteDeviceConfigValue(
                    zoneValueOneToDevice,
                    new byte[] { this.ZoneValueOne });
                CommunicationMgr.WriteDeviceConfigValue(
                    zoneValueTwoToDevice,
                    new byte[] { this.ZoneValueTwo });
            }

            // The description address depends on the parent type. For open-loop parents it uses
            // seven bytes without the zone-config byte, matching the write in Create.
            CommunicationMgr.WriteSysConfigMetadataProp(
                this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell ? 
                new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.TriggerPointPhotocellZoneZoneDescription
                } : 
                new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneZoneDescription
                },
                    CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(this.Description));

            // Writes 1 to the trigger-point configured flag or the open-loop live-condition flag.
            // Delete writes 0 to these same addresses.
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.TriggerPointPhotocellZoneZoneConfigured
                }, new Byte[] { 1 });
            }
            else
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.OpenLoopPhotocellConfig,
                     (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.PhotocellCaptionLiveCondition
                }, new Byte[] { 1 });
            }
        }

        /// <summary>
        /// Assigns a Relay to the current photocell.
        /// </summary>
        /// <param name="relayToAssign">The Relay to assign.</param>
        public override void AssignRelay(Relay relayToAssign)
        {

            // During an import, only the link row is inserted and the device's relay list is left
            // as it was.
            if (!ConfigurationMgr.isImportProcessing)
            {
                // The payload replaces the zone's whole relay list on the device. It holds the
                // current standard relays, then the current DRC relays, then the new channel, each
                // read fresh from the database through the properties.
                List<Int16> relaysToAssign = new List<Int16>();

                foreach (Relay relay in this.Relays.Values)
                {
                    relaysToAssign.Add((Int16)relay.Channel);
                }

                foreach (DRCRelay drcRelay in this.DRCRelays.Values)
                {
                    relaysToAssign.Add((Int16)drcRelay.Channel);
                }

                // The new relay's link row is not inserted yet, so its channel is appended by
                // hand. A relay that is already linked would appear in the list twice.
                relaysToAssign.Add((Int16)relayToAssign.Channel);

                // Create a list of bytes.
                List<byte> rtaBytes = new List<byte>();

                // Add the count in the first byte.
                rtaBytes.Add((byte)relaysToAssign.Count);

                // Add the rest of the values as Big Endian.
                foreach (Int16 r in relaysToAssign)
                {
                    // Channels 3 and 258 produce: count 2, then 0x00 0x03, then 0x01 0x02. The
                    // count is cast to byte, so only its low eight bits are sent.
                    byte[] bytesForShort = BitConverter.GetBytes(r);
                    rtaBytes.Add(bytesForShort[1]);
                    rtaBytes.Add(bytesForShort[0]);
                }

                // Branches on this zone's own Type, which Create copies from the parent. Any type
                // other than OpenLoopPhotocell takes the trigger-point path.
                if (this.Type == DeviceType.OpenLoopPhotocell)
                {
                    // Writes 0 to the configured flag and then the relay list.
                    // ExportRelaysAndGroups uses the same pairing when the zone has no groups;
                    // group lists are paired with a 1.
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionConfigured
                    },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionRelayConfig
                    },
                        rtaBytes.ToArray());
                }
                else
                {
                    // The trigger-point path clears PTZoneGroupConfigured before sending the list
                    // to the PTZoneRelayConfig address.
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                        {
                            this.PhotocellParent.Subnet,
                            this.PhotocellParent.NodeId,
                            0,
                            this.PhotocellParent.Port,
                            (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                            (byte)this.Number,
                            (byte)ConfigSubType.PTZoneGroupConfigured
                        },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                        { 
                            this.PhotocellParent.Subnet, 
                            this.PhotocellParent.NodeId, 
                            0, 
                            this.PhotocellParent.Port, 
                            (byte)ConfigType.TriggerPointPhotocellZoneConfig, 
                            (byte)this.Number, 
                            (byte)ConfigSubType.PTZoneRelayConfig 
                        },
                        rtaBytes.ToArray());
                }
            }

            // The link row is inserted after the device writes, during imports as well. If a
            // device write throws, no row is inserted.
            string query = @"INSERT INTO PhotocellRelays (PhotocellId, RelayId, ZoneNumber) 
                           VALUES (@PhotocellId, @relayid, @ZoneNumber)";

            List<string> paramNames = new List<string>() { "@PhotocellId", "@relayid", "@ZoneNumber" };

            List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       relayToAssign.Id,
                                       (byte)this.Number
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// Unassigns a Relay from the current photocell.
        /// </summary>
        /// <param name="relayToUnassign">The Relay to unassign.</param>
        public override void UnassignRelay(Relay relayToUnassign)
        {
            // Get the list of relays assigned to this photocell, exclude the one 
            // being requested to unassign, and add the list to an array.
            List<Int16> relaysToAssign = new List<Int16>();

            // Standard and DRC relay channels are both listed here. The payload replaces the zone's whole relay
            // list on the device.
            foreach (Relay r in this.Relays.Values)
            {
                // Reads both properties, so this costs two queries before anything is sent.
                relaysToAssign.Add((Int16)r.Channel);
            }

            foreach (DRCRelay drcRelay in this.DRCRelays.Values)
            {
                relaysToAssign.Add((Int16)drcRelay.Channel);
            }

            // List.Remove drops only the first entry with this channel and does nothing if there
            // is no match. The list is rewritten on the device either way.
            relaysToAssign.Remove((Int16)relayToUnassign.Channel);

            // Create a list of bytes.
            List<byte> rtaBytes = new List<byte>();

            // Add the count in the first byte.
            rtaBytes.Add((byte)relaysToAssign.Count);

            // Add the rest of the values as Big Endian.
            foreach (Int16 r in relaysToAssign)
            {
                byte[] bytesForShort = BitConverter.GetBytes(r);
                rtaBytes.Add(bytesForShort[1]);
                rtaBytes.Add(bytesForShort[0]);
            }
            // There is no import check here, and no configured-flag write. If the removed relay
            // was the last one, the payload is a single count byte of 0.
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PTZoneRelayConfig
                },
                    rtaBytes.ToArray());
            }
            else
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PhotocellCaptionRelayConfig
                },
                    rtaBytes.ToArray());
            }
            // Deletes only the link row matching parent, zone and relay id. Number.Value throws if
            // the zone number is null.
            string query = @"DELETE PhotocellRelays
                           WHERE  PhotocellId = @PhotocellId AND 
                                  ZoneNumber = @ZoneNumber AND
                                  RelayId = @RelayId";

            List<string> paramNames = new List<string>() { "@PhotocellId", "@ZoneNumber", "@RelayId" };

            List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       this.Number.Value,
                                       relayToUnassign.Id
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            this.Relays.Remove(relayToUnassign.Description + relayToUnassign.Id);
        }

        /// <summary>
        /// Assigns a DRCRelay to the current photocell.
        /// </summary>
        /// <param name="drcRelayToAssign">The DRCRelay to assign.</param>
        public override void AssignDRCRelay(DRCRelay drcRelayToAssign)
        {
            // Mirrors AssignRelay. DRC channels join the same combined list as standard relays and
            // go to the same relay-config address.
            if (!ConfigurationMgr.isImportProcessing)
            {
                List<Int16> drcRelaysToAssign = new List<Int16>();

                foreach (Relay relay in this.Relays.Values)
                {
                    drcRelaysToAssign.Add((Int16)relay.Channel);
                }

                foreach (DRCRelay drcRelay in this.DRCRelays.Values)
                {
                    drcRelaysToAssign.Add((Int16)drcRelay.Channel);
                }

                // With no current relays, a DRC relay on channel 1 produces the payload 1, 0x00,
                // 0x01.
                drcRelaysToAssign.Add((Int16)drcRelayToAssign.Channel);

                // Create a list of bytes.
                List<byte> drtaBytes = new List<byte>();

                // Add the count in the first byte.
                drtaBytes.Add((byte)drcRelaysToAssign.Count);

                // Add the rest of the values as Big Endian.
                foreach (Int16 d in drcRelaysToAssign)
                {
                    byte[] bytesForShort = BitConverter.GetBytes(d);
                    drtaBytes.Add(bytesForShort[1]);
                    drtaBytes.Add(bytesForShort[0]);
                }

                // Branches on the zone's own Type, like AssignRelay. The flag written before the
                // list is 0 on both paths.
                if (this.Type == DeviceType.OpenLoopPhotocell)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionConfigured
                    },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionRelayConfig
                    },
                        drtaBytes.ToArray());
                }
                else
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PTZoneGroupConfigured
                    },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PTZoneRelayConfig
                    },
                        drtaBytes.ToArray());
                }
            }

            // The link goes to PhotocellDRCRelays, the table the DRCRelays property reads.
            string query = @"INSERT INTO PhotocellDRCRelays (PhotocellId, DRCRelayId, ZoneNumber) 
                           VALUES (@PhotocellId, @relayid, @ZoneNumber)";

            List<string> paramNames = new List<string>() { "@PhotocellId", "@relayid", "@ZoneNumber" };

            List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       drcRelayToAssign.Id,
                                       (byte)this.Number
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// Unassigns a DRCRelay from the current photocell.
        /// </summary>
        /// <param name="drcRelayToUnassign">The DRCRelay to unassign.</param>
        public override void UnassignDRCRelay(DRCRelay drcRelayToUnassign)
        {
            // Get the list of relays assigned to this photocell, exclude the one 
            // being requested to unassign, and add the list to a list.
            List<Int16> drcRelaysToAssign = new List<Int16>();

            // DRC relay channels are listed first, followed by standard relays.
            foreach (DRCRelay dr in this.DRCRelays.Values)
            {
                // DRC relay channels are collected before standard relay channels, the reverse of
                // the order the assign methods use.
                drcRelaysToAssign.Add((Int16)dr.Channel);
            }

            foreach (Relay relay in this.Relays.Values)
            {
                drcRelaysToAssign.Add((Int16)relay.Channel);
            }

            // Removal is by channel number. Because DRC entries come first, a standard relay that
            // shares the channel and is listed later is kept.
            drcRelaysToAssign.Remove((Int16)drcRelayToUnassign.Channel);

            // Create a list of bytes.
            List<byte> drcRtaBytes = new List<byte>();

            // Add the count in the first byte.
            drcRtaBytes.Add((byte)drcRelaysToAssign.Count);

            // Add the rest of the values as Big Endian.
            foreach (Int16 dr in drcRelaysToAssign)
            {
                byte[] bytesForShort = BitConverter.GetBytes(dr);
                drcRtaBytes.Add(bytesForShort[1]);
                drcRtaBytes.Add(bytesForShort[0]);
            }
            // As in UnassignRelay, the shortened list is sent without an import check or flag
            // write, before the link row is deleted.
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PTZoneRelayConfig
                },
                    drcRtaBytes.ToArray());
            }
            else
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PhotocellCaptionRelayConfig
                },
                    drcRtaBytes.ToArray());
            }
            // Deletes the one matching row from PhotocellDRCRelays. Number.Value throws if the
            // zone number is null.
            string query = @"DELETE PhotocellDRCRelays
                           WHERE  PhotocellId = @PhotocellId AND 
                                  ZoneNumber = @ZoneNumber AND
                                  DRCRelayId = @RelayId";

            List<string> paramNames = new List<string>() { "@PhotocellId", "@ZoneNumber", "@RelayId" };

            List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       this.Number.Value,
                                       drcRelayToUnassign.Id
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            this.Relays.Remove(drcRelayToUnassign.Description + drcRelayToUnassign.Id);
        }

        /// <summary>
        /// Assigns a group to the current photocell.
        /// </summary>
        /// <param name="groupToAssign">The group to assign.</param>
        public override void AssignGroup(Group groupToAssign)
        {
            // During an import, only the link row and the cached entry are added, and the device's
            // group list is left unchanged.
            if (!ConfigurationMgr.isImportProcessing)
            {
                // Group ids, not channels, make up this list: the cached groups plus the new one.
                List<Int16> groupsToAssign = new List<Int16>();

                foreach (Group grp in this.Groups.Values)
                {
                    groupsToAssign.Add((Int16)grp.Id);
                }

                groupsToAssign.Add((Int16)groupToAssign.Id);

                // Create a list of bytes.
                List<byte> gtaBytes = new List<byte>();

                // Add the rest of the values as Big Endian.
                foreach (Int16 g in groupsToAssign)
                {
                    // Unlike relay payloads, group payloads have no count byte. Ids 4 and 9 go out
                    // as 0x00 0x04 0x00 0x09.
                    byte[] bytesForShort = BitConverter.GetBytes(g);
                    gtaBytes.Add(bytesForShort[1]);
                    gtaBytes.Add(bytesForShort[0]);
                }
                // Branches on the parent's type, while AssignRelay and AssignDRCRelay test the
                // zone's own Type.
                if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
                {
                    // Writes 1 to the group-configured flag before the list, the opposite of the 0
                    // written with relay lists.
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.PTZoneGroupConfigured
                },
                        new byte[] { 1 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                {
                     this.PhotocellParent.Subnet,
                     this.PhotocellParent.NodeId,
                     0,
                     this.PhotocellParent.Port,
                     (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                     (byte)this.Number,
                     (byte)ConfigSubType.PTZoneGroupConfig
                },
                        gtaBytes.ToArray());
                }
                else
                {
                    // On open-loop parents, PhotocellCaptionConfigured plays the same role and
                    // also receives 1 with the group list.
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                        {
                            this.PhotocellParent.Subnet,
                            this.PhotocellParent.NodeId,
                            0,
                            this.PhotocellParent.Port,
                            (byte)ConfigType.OpenLoopPhotocellConfig,
                            (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                            (byte)this.Number,
                            (byte)ConfigSubType.PhotocellCaptionConfigured
                        },
                        new byte[] { 1 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                        {
                             this.PhotocellParent.Subnet,
                             this.PhotocellParent.NodeId,
                             0,
                             this.PhotocellParent.Port,
                             (byte)ConfigType.OpenLoopPhotocellConfig,
                             (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                             (byte)this.Number,
                             (byte)ConfigSubType.PhotocellCaptionGroup
                        },
                        gtaBytes.ToArray());
                }
            }
            if (this.Groups != null)
            {
                string query = @"INSERT INTO PhotocellGroups (PhotocellId, GroupId, ZoneNumber) 
                           VALUES (@PhotocellId, @groupid, @ZoneNumber)";

                List<string> paramNames = new List<string>() { "@PhotocellId", "@groupid", "@ZoneNumber" };

                List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       groupToAssign.Id,
                                       this.Number
                                   };

                // The row insert uses the nullable Number directly, while the relay inserts cast
                // it to byte first.
                DBMgr.ExecNonQuery(query, paramNames, paramValues);
                // Adds the same description-plus-id key that the Groups getter builds, so
                // UnassignGroup can later remove this entry by that key.
                this.Groups.Add(groupToAssign.Description + groupToAssign.Id, groupToAssign);
            }
        }

        /// <summary>
        /// Unassigns a group from the current photocell.
        /// </summary>
        /// <param name="groupToUnassign">The group to unassign.</param>
        public override void UnassignGroup(Group groupToUnassign)
        {
            // Get the list of groups assigned to this photocell, exclude the one 
            // being requested to unassign, and add the list to an array.
            List<Int16> groupsToAssign = new List<Int16>();

            // Uses the cached group list, so no query runs here unless Groups has not been read
            // before.
            foreach (Group g in this.Groups.Values)
            {
                groupsToAssign.Add((Int16)g.Id);
            }

            // Removes the first matching id, or nothing if the group was not in the cached list.
            groupsToAssign.Remove((Int16)groupToUnassign.Id);

            // Create a list of bytes.
            List<byte> gtaBytes = new List<byte>();

            // Add the rest of the values as Big Endian.
            foreach (Int16 g in groupsToAssign)
            {
                byte[] bytesForShort = BitConverter.GetBytes(g);
                gtaBytes.Add(bytesForShort[1]);
                gtaBytes.Add(bytesForShort[0]);
            }

            // Need to send at least two bytes. Either the group number, or zero.
            if (gtaBytes.Count == 0)
            {
                gtaBytes.Add((byte)0);
                gtaBytes.Add((byte)0);
            }

            // Only the group list is written here. The group-configured flag is left as it was,
            // even when the list becomes the two-zero-byte placeholder.
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PTZoneGroupConfig
                },
                    gtaBytes.ToArray());
            }
            else
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    new byte[] 
                {
                    this.PhotocellParent.Subnet,
                    this.PhotocellParent.NodeId,
                    0,
                    this.PhotocellParent.Port,
                    (byte)ConfigType.OpenLoopPhotocellConfig,
                    (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                    (byte)this.Number,
                    (byte)ConfigSubType.PhotocellCaptionGroup
                },
                    gtaBytes.ToArray());
            }
            // Deletes the one matching row from PhotocellGroups. Number.Value throws if the zone
            // number is null.
            string query = @"DELETE PhotocellGroups
                           WHERE  PhotocellId = @PhotocellId AND 
                                  ZoneNumber = @ZoneNumber AND
                                  GroupId = @GroupId";

            List<string> paramNames = new List<string>() { "@PhotocellId", "@ZoneNumber", "@GroupId" };

            List<object> paramValues = new List<object>() {
                                       this.PhotocellParent.Id,
                                       this.Number.Value,
                                       groupToUnassign.Id
                                   };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            // Removes the cached entry by the same description-plus-id key used when it was added.
            this.Groups.Remove(groupToUnassign.Description + groupToUnassign.Id);
        }

        /// <summary>
        /// Deletes the current PhotocellZone from the database.
        /// </summary>
        public void Delete()
        {
            // One pair of parameter lists serves all four deletes, since each uses the same parent
            // id and zone number.
            List<string> paramNames = new List<string>() { "@PhotocellId", "@number" };
            List<object> paramValues = new List<object>() { this.PhotocellParent.Id, this.Number };

            // Link rows in the relay, DRC relay and group tables are removed before the zone row
            // itself.
            string query = "DELETE PhotocellRelays WHERE PhotocellId = @PhotocellId AND ZoneNumber = @number";
            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            query = "DELETE PhotocellDRCRelays WHERE PhotocellId = @PhotocellId AND ZoneNumber = @number";
            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            query = "DELETE PhotocellGroups WHERE PhotocellId = @PhotocellId AND ZoneNumber = @number";
            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            query = "DELETE PhotocellZone WHERE PhotocellId = @PhotocellId AND ZoneNumber = @number";
            DBMgr.ExecNonQuery(query, paramNames, paramValues);

            // The parent's Zones is updated only after the database deletes. If a delete throws,
            // Zones is left untouched.
            this.PhotocellParent.Zones.Remove((int)this.Number);

            byte[] deleteZonePath;

            // On the device, writes 0 to the same flag address that Export sets to 1. By this
            // point the database rows are already gone.
            if (this.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
               deleteZonePath = new byte[]
               {
                   this.PhotocellParent.Subnet,
                   this.PhotocellParent.NodeId,
                   0,
                   this.PhotocellParent.Port,
                   (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                   (byte)this.Number,
                   (byte)ConfigSubType.TriggerPointPhotocellZoneZoneConfigured
               };
            }
            else
            {
                deleteZonePath = new byte[]
                {
                    this.PhotocellParent.Subnet,
                   this.PhotocellParent.NodeId,
                   0,
                   this.PhotocellParent.Port,
                   (byte)ConfigType.OpenLoopPhotocellConfig,
                   (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                   (byte)this.Number,
                   (byte)ConfigSubType.PhotocellCaptionLiveCondition
                };
            }

            // Only the flag is cleared on the device; the relay and group lists stored there are
            // not rewritten.
            CommunicationMgr.WriteDeviceConfigValue(deleteZonePath, new byte[] { 0 });
        }

        /// <summary>
        /// Export to device all relays and groups associated with this photocell zone.
        /// </summary>
        public override void ExportRelaysAndGroups()
        {
            // Sends either the group list or the relay list, never both. If the zone has any
            // groups, it exports them with a flag of 1. Otherwise it sends the combined relay list
            // with a flag of 0.
            if (this.Groups.Count > 0)
            {
                List<Int16> groupsToAssign = new List<Int16>();

                foreach (Group grp in this.Groups.Values)
                {
                    groupsToAssign.Add((Int16)grp.Id);
                }

                // Create a list of bytes.
                List<byte> gtaBytes = new List<byte>();

                // Add the rest of the values as Big Endian.
                foreach (Int16 g in groupsToAssign)
                {
                    byte[] bytesForShort = BitConverter.GetBytes(g);
                    gtaBytes.Add(bytesForShort[1]);
                    gtaBytes.Add(bytesForShort[0]);
                }
                
                // Branches on the zone's own Type, like AssignRelay. Any type other than
                // OpenLoopPhotocell uses the trigger-point addresses.
                if (this.Type == DeviceType.OpenLoopPhotocell)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionConfigured
                    },
                        new byte[] { 1 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionGroup
                    },
                        gtaBytes.ToArray());
                }
                else
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PTZoneGroupConfigured
                    },
                        new byte[] { 1 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PTZoneGroupConfig
                    },
                        gtaBytes.ToArray());
                }
            }
            else
            {
                // Standard relays come first, then DRC relays, with no extra channel appended.
                // With no relays at all, the payload is a single count byte of 0.
                List<Int16> relaysToAssign = new List<Int16>();

                foreach (Relay relay in this.Relays.Values)
                {
                    relaysToAssign.Add((Int16)relay.Channel);
                }

                foreach (DRCRelay drcRelay in this.DRCRelays.Values)
                {
                    relaysToAssign.Add((Int16)drcRelay.Channel);
                }

                // Create a list of bytes.
                List<byte> rtaBytes = new List<byte>();

                // Add the count in the first byte.
                rtaBytes.Add((byte)relaysToAssign.Count);

                // Add the rest of the values as Big Endian.
                foreach (Int16 r in relaysToAssign)
                {
                    // Each channel is sent high byte first on a little-endian host. Channel 300
                    // (0x012C) becomes 0x01, 0x2C.
                    byte[] bytesForShort = BitConverter.GetBytes(r);
                    rtaBytes.Add(bytesForShort[1]);
                    rtaBytes.Add(bytesForShort[0]);
                }
                if (this.Type == DeviceType.OpenLoopPhotocell)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionConfigured
                    },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.OpenLoopPhotocellConfig,
                         (byte)ConfigSubType.OpenLoopPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PhotocellCaptionRelayConfig
                    },
                        rtaBytes.ToArray());
                }
                else
                {
                    // The trigger-point relay export clears PTZoneGroupConfigured before the relay
                    // list, as AssignRelay does.
                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                        {
                            this.PhotocellParent.Subnet,
                            this.PhotocellParent.NodeId,
                            0,
                            this.PhotocellParent.Port,
                            (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                            (byte)this.Number,
                            (byte)ConfigSubType.PTZoneGroupConfigured
                        },
                        new byte[] { 0 });

                    CommunicationMgr.WriteDeviceConfigValue(
                        new byte[] 
                    {
                         this.PhotocellParent.Subnet,
                         this.PhotocellParent.NodeId,
                         0,
                         this.PhotocellParent.Port,
                         (byte)ConfigType.TriggerPointPhotocellZoneConfig,
                         (byte)this.Number,
                         (byte)ConfigSubType.PTZoneRelayConfig
                    },
                        rtaBytes.ToArray());
                }
            }
        }
        #endregion
    }
}
