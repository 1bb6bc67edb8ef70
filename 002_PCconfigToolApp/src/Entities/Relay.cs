/*
 * Relay records for a lighting-control configuration tool are read from a local SQL Server Compact
 * database through DBMgr, edited, and pushed to the physical device through CommunicationMgr. Each
 * device write is addressed by subnet, node id and port number. Static methods build Relay objects
 * from query rows: all relays, one relay by channel, or the relays not assigned to any area, a
 * list that also includes DRCRelay entries. Instance members step to neighbouring ports, report
 * links to switches, sensors, photocells and groups, and persist edits. Create and Save call
 * Export before their SQL unless ConfigurationMgr.isImportProcessing is set, while Update calls it
 * every time. Load-shed strategies come either from per-relay rows or from project defaults,
 * chosen by whether the relay type is a dimming type.
 */
using System;
using System.Data.SqlServerCe;
using System.Data.Common;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// One relay port on a panel, holding the values of its database row plus the device address
    /// (Subnet, NodeId, PortNumber) that every CommunicationMgr call uses. Instances come from the
    /// static queries or from Create. The nullable blink and emergency fields stay null when their
    /// column is NULL, and in that case Export and the SaveBW methods skip the matching device
    /// write.
    /// </summary>
    public class Relay : IEntityListItem
    {
        /// <summary>
        /// Unique Identifier
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Lumacan Address Info
        /// </summary>
        public int Channel { get; set; }

        /// <summary>
        /// Description
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Physical Panel Identifier
        /// </summary>
        public Int16 RelayPanelId { get; set; }

        /// <summary>
        /// Relay Panel Description
        /// </summary>
        public string RelayPanelDescription { get; set; }

        /// <summary>
        /// Embedded Number
        /// </summary>
        public Byte EmbeddedNumber { get; set; }

        /// <summary>
        /// Port Number
        /// </summary>
        public Byte PortNumber { get; set; }

        /// <summary>
        /// Relay Type
        /// </summary>
        public Byte Type { get; set; }

        /// <summary>
        /// Relay Type Description
        /// </summary>
        public string TypeDescription { get; set; }

        /// <summary>
        /// BlinkWarnEnabled Description
        /// </summary>
        public bool? BlinkWarnEnabled { get; set; }

        /// <summary>
        /// Blink Override Description
        /// </summary>
        public Byte? BlinkOverride{ get; set; }

        /// <summary>
        /// BlinkTime Description
        /// </summary>
        public Byte? BlinkTime { get; set; }

        /// <summary>
        /// Emergency Description
        /// </summary>
        public Byte? Emergency { get; set; }

        /// <summary>
        /// BlinkDelay Description
        /// </summary>
        public Byte? BlinkDelay { get; set; }

        /// <summary>
        /// OFFPulseTime Description
        /// </summary>
        public int OFFPulseTime { get; set; }

        /// <summary>
        /// OffRelay Description
        /// </summary>
        public bool? OffRelay { get; set; }

        /// <summary>
        /// ONPulseTime Description
        /// </summary>
        public int ONPulseTime { get; set; }

        /// <summary>
        /// OnRelay Description
        /// </summary>
        public bool? OnRelay { get; set; }

        /// <summary>
        /// IsPulse Description
        /// </summary>
        public bool? IsPulse { get; set; }

        /// <summary>
        /// IsNormal Description
        /// </summary>
        public bool? IsNormal { get; set; }

        /// <summary>
        /// Use Local Settings
        /// </summary>
        public bool? useLocalSettings { get; set; }

        /// <summary>
        /// System Configuration Subnet
        /// </summary>
        public Byte Subnet { get; set; }

        /// <summary>
        /// System Configuration Node Id
        /// </summary>
        public Byte NodeId { get; set; }

        /// <summary>
        /// System Configuration Major Version
        /// </summary>
        public Byte FirmwareVersionMajor { get; set; }

        /// <summary>
        /// System Configuration Minor Version
        /// </summary>
        public Byte FirmwareVersionMinor { get; set; }

        /// <summary>
        /// Computed on every read from the two firmware bytes; nothing is stored.
        /// </summary>
        public string VersionDescription
        {
            get
            {
                // The minor part is padded to two digits. Major 2 with minor 5 gives "2.05", and
                // minor 12 gives "2.12". Minor values of 100 or more print in full, so minor 100
                // gives "2.100". Records loaded with NULL firmware columns show "0.00".
                return FirmwareVersionMajor + "." + (FirmwareVersionMinor < 10 ? "0" + FirmwareVersionMinor : FirmwareVersionMinor.ToString());
            }
        }

        /// <summary>
        /// One load-shed strategy entry for this relay, copied either from a RelayLoadShedStrategy
        /// row or from a project default. ExportLoadShedSettings consumes these entries when it
        /// builds the device array.
        /// </summary>
        public struct LoadShedStrategy
        {
            /// <summary>
            /// Strategy number. LoadShedSettings returns rows sorted by this value, and that order
            /// becomes the byte order in the exported array.
            /// </summary>
            public byte strategyNumber;
            /// <summary>
            /// Strategy type id. ExportLoadShedSettings compares it against
            /// LoadShed.strategyType.Dimming or NonDimming to decide which entries enter the array.
            /// </summary>
            public byte type;
            /// <summary>
            /// Shed setting byte, copied as is into the exported strategies array.
            /// </summary>
            public byte shedSetting;
            /// <summary>
            /// Enabled flag. Only the flag of the first entry in the list reaches the device, as
            /// the single "use load shedding" byte.
            /// </summary>
            public bool enabled;
        }

        /// <summary>
        /// Per-relay strategies are read fresh from the database on every get. Repeated reads
        /// therefore run repeated queries, and the result always reflects the current table. The
        /// list is empty when this relay has no rows.
        /// </summary>
        public List<LoadShedStrategy> LoadShedSettings
        {
            get
            {
                List<LoadShedStrategy> strategy = new List<LoadShedStrategy>();
                string sql =
                    @"SELECT RelayId, StrategyNumber, StrategyTypeId, ShedSetting, Enabled
         	                 FROM RelayLoadShedStrategy
                            WHERE RelayId = @RelayId
                            ORDER BY StrategyNumber";

                // RelayId is bound from this instance, so Id must already hold the database key. A
                // relay returned by Create still has Id 0 and would match no rows.
                List<SqlCeParameter> whereClauseValues = new List<SqlCeParameter>{
                    new SqlCeParameter("@RelayId", this.Id)
                };

                // The using block disposes the reader after every row has been copied into the
                // list.
                using (SqlCeDataReader rdr = DBMgr.GetQueryReader(sql, whereClauseValues))
                {
                    while (rdr.Read())
                    {
                        LoadShedStrategy loadShedStrategy = new LoadShedStrategy();
                        // These direct casts require non-NULL tinyint and bit columns. A NULL
                        // value would throw InvalidCastException in the middle of the loop.
                        loadShedStrategy.strategyNumber = (byte)rdr["StrategyNumber"];
                        loadShedStrategy.type = (byte)rdr["StrategyTypeId"];
                        loadShedStrategy.shedSetting = (byte)rdr["ShedSetting"];
                        loadShedStrategy.enabled = (bool)rdr["Enabled"];
                        strategy.Add(loadShedStrategy);
                    }
                } // using SqlCeDataReader
                return strategy;
            }
        }

        /// <summary>
        /// Counts this relay's RelayLoadShedStrategy rows with a scalar query instead of loading
        /// them. globalRelaySettingsAreBeingUsed compares this count against zero.
        /// </summary>
        public short LoadShedSettingsCount
        {
            get
            {
                String loadSheddingStrategyCount = @"SELECT COUNT(*) FROM RelayLoadShedStrategy WHERE RelayId = @RelayId";

                // The "as int?" conversion yields null when the scalar is not a boxed int. In that
                // case the count falls back to 0 instead of throwing.
                int? count = DBMgr.ExecScalar(loadSheddingStrategyCount,
                    new List<string> { "@RelayId" },
                    new List<object> { this.Id }) as int?;
                return (short)(count == null ? 0 : (int)count);
            }
        }

        /// <summary>
        /// Next Relay   
        /// </summary>
        public Relay NextRelay
        {
            // Finds the relay on the same panel with the smallest port number greater than this
            // one. For example, if the panel has ports 2, 5 and 7 and this relay is port 4, the
            // result is port 5. The result is null when this relay has the highest port on the
            // panel. RelayPanelDescription is not selected, so it stays null on the returned
            // relay.
            get
            {
                Relay thisRelay = null;
                string sql =
                    @"SELECT   TOP(1) RelayId, Relay.RelayPanelId, RelayPortNumber, RelayDescription, RelayType, 
                                            RelayChannel, BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay, 
                                            OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime, IsPulse, LumacanSubnet, LumacanNodeId, Relay.FirmwareVersionMajor, 
                                            Relay.FirmwareVersionMinor
                                   FROM     Relay INNER JOIN 
                                            RelayPanel ON RelayPanel.RelayPanelId = Relay.RelayPanelId
                                   WHERE    Relay.RelayPanelId=@panelId AND
		                                    RelayPortNumber > @portNumber
                                   ORDER BY RelayPortNumber";

                // Both values come from this instance, so RelayPanelId and PortNumber must be set
                // before the property is read.
                List<SqlCeParameter> whereClauseValues = new List<SqlCeParameter>{
                    new SqlCeParameter("@panelId", this.RelayPanelId),
                    new SqlCeParameter("@portNumber", this.PortNumber)};

                using (SqlCeDataReader rdr = DBMgr.GetQueryReader(sql, whereClauseValues))
                {
                    // Only one row is consumed. TOP(1) with ascending port order makes it the
                    // nearest higher port.
                    if (rdr.Read())
                    {
                        // NULL columns take these defaults: an OFF pulse time of 50, an ON pulse
                        // time of 30, false for IsPulse and IsNormal, and 0 for each firmware
                        // part. The blink, emergency and on/off relay fields stay null.
                        // Description is trimmed, and a NULL description becomes an empty string.
                        thisRelay = new Relay
                        {
                            Id = (int)rdr["RelayId"],
                            RelayPanelId = (Int16)rdr["RelayPanelId"],
                            PortNumber = (byte)rdr["RelayPortNumber"],
                            Channel = (int)rdr["RelayChannel"],
                            Description = rdr["RelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayDescription"]).Trim(),
                            Type = (byte)rdr["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                            BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as bool?,
                            BlinkOverride = rdr["BlinkOvrd"] as byte?,
                            BlinkTime = rdr["BlinkTime"] as byte?,
                            Emergency = rdr["Emergency"] as byte?,
                            BlinkDelay = rdr["BlinkDelay"] as byte?,
                            OFFPulseTime = rdr["OFFPulseTime"] == DBNull.Value ? 50 : (int)rdr["OFFPulseTime"],
                            OffRelay = rdr["OffRelay"] as bool?,
                            ONPulseTime = rdr["ONPulseTime"] == DBNull.Value ? 30 : (int)rdr["ONPulseTime"],
                            OnRelay = rdr["OnRelay"] as bool?,
                            IsPulse = rdr["IsPulse"] == DBNull.Value ? false : (bool)rdr["IsPulse"],
                            IsNormal = rdr["IsNormal"] == DBNull.Value ? false : (bool)rdr["IsNormal"],
                            Subnet = (Byte)rdr["LumacanSubnet"],
                            NodeId = (Byte)rdr["LumacanNodeId"],
                            FirmwareVersionMajor = rdr["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMajor"],
                            FirmwareVersionMinor = rdr["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMinor"]
                        };
                    }
                    // The reader is closed explicitly before the using block disposes it. This is
                    // the same order that GetAllRelays and GetRelay use.
                    rdr.Close();
                } // using SqlCeDataReader
                // Null when no higher port exists on this panel.
                return thisRelay;
            }
        }

        /// <summary>
        /// Previous Relay  
        /// </summary>
        public Relay PreviousRelay
        {
            // Works like NextRelay in the other direction: it returns the highest port below this
            // one. With ports 2, 5 and 7 and this relay at port 4, the result is port 2. The
            // result is null for the lowest port on the panel. RelayPanelDescription again stays
            // null.
            get
            {
                Relay thisRelay = null;
                string sql =
                    @"SELECT   TOP(1) RelayId, Relay.RelayPanelId, RelayPortNumber, RelayDescription, RelayType, 
                                            RelayChannel, BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay, 
                                            OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime, IsPulse, LumacanSubnet, LumacanNodeId, Relay.FirmwareVersionMajor, 
                                            Relay.FirmwareVersionMinor
                                   FROM     Relay INNER JOIN 
                                            RelayPanel ON RelayPanel.RelayPanelId = Relay.RelayPanelId
                                   WHERE    Relay.RelayPanelId=@panelId AND
		                                    RelayPortNumber < @portNumber
                                   ORDER BY RelayPortNumber DESC";

                // Binds the panel and port from this instance, the same way NextRelay does.
                List<SqlCeParameter> whereClauseValues = new List<SqlCeParameter>{
                    new SqlCeParameter("@panelId", this.RelayPanelId),
                    new SqlCeParameter("@portNumber", this.PortNumber)};

                using (SqlCeDataReader rdr = DBMgr.GetQueryReader(sql, whereClauseValues))
                {
                    // The descending ORDER BY makes the single row read here the nearest lower
                    // port.
                    if (rdr.Read())
                    {
                        // Uses the same NULL defaults as NextRelay: pulse times of 50 and 30,
                        // false flags, and firmware parts of 0.
                        thisRelay = new Relay
                        {
                            Id = (int)rdr["RelayId"],
                            RelayPanelId = (Int16)rdr["RelayPanelId"],
                            PortNumber = (byte)rdr["RelayPortNumber"],
                            Channel = (int)rdr["RelayChannel"],
                            Description = rdr["RelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayDescription"]).Trim(),
                            Type = (byte)rdr["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                            BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as bool?,
                            BlinkOverride = rdr["BlinkOvrd"] as byte?,
                            BlinkTime = rdr["BlinkTime"] as byte?,
                            Emergency = rdr["Emergency"] as byte?,
                            BlinkDelay = rdr["BlinkDelay"] as byte?,
                            OFFPulseTime = rdr["OFFPulseTime"] == DBNull.Value ? 50 : (int)rdr["OFFPulseTime"],
                            OffRelay = rdr["OffRelay"] as bool?,
                            ONPulseTime = rdr["ONPulseTime"] == DBNull.Value ? 30 : (int)rdr["ONPulseTime"],
                            OnRelay = rdr["OnRelay"] as bool?,
                            IsPulse = rdr["IsPulse"] == DBNull.Value ? false : (bool)rdr["IsPulse"],
                            IsNormal = rdr["IsNormal"] == DBNull.Value ? false : (bool)rdr["IsNormal"],
                            Subnet = (Byte)rdr["LumacanSubnet"],
                            NodeId = (Byte)rdr["LumacanNodeId"],
                            FirmwareVersionMajor = rdr["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMajor"],
                            FirmwareVersionMinor = rdr["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMinor"]
                        };
                    }
                    rdr.Close();
                } // using SqlCeDataReader
                // Null when this relay is the first port on its panel.
                return thisRelay;
            }
        }

        /// <summary>
        /// Returns true only for the four relay types listed. Every other type code counts as
        /// non-dimming. ExportLoadShedSettings uses this result to choose both the strategy set and
        /// the device keys, so adding a dimming type here changes which keys get written. The relay
        /// argument must not be null.
        /// </summary>
        public static bool IsDimmingRelayType(Relay relay)
        {
            // Each comparison converts the enum member to byte, because Type holds the raw byte
            // from the RelayType column.
            return  (relay.Type == (byte)ConfigurationMgr.relayType.DimmmingDigital) ||
                    (relay.Type == (byte)ConfigurationMgr.relayType.DimmingRelayDigital_1_to_10Volt) ||
                    (relay.Type == (byte)ConfigurationMgr.relayType.DefaultToDimmingGreenPower) ||
                    (relay.Type == (byte)ConfigurationMgr.relayType.DefaultToDimmingGreenGlobes );
            
        }

        /// <summary>
        /// get a list of All Relays, where Id starts at 0
        /// </summary>
        public static List<Relay> GetAllRelays()
        {
            // Returns every relay joined with its panel. Relays whose panel row is missing drop
            // out because of the inner join.
            List<Relay> relays = new List<Relay>();

            // The pulse, OnRelay, OffRelay and IsNormal columns are not selected. Relays from this
            // list keep their defaults: pulse times of 0 and null for those flags. Calling Save or
            // Export on such a relay therefore writes those defaults.
            String DRisplaySQL = @"SELECT   Relay.RelayId, RelayChannel, RelayDescription, RelayPanel.RelayPanelId, 
                                    RelayPanelDescription, RelayPortNumber, LumacanSubnet, LumacanNodeId,
                                    RelayType, Relay.FirmwareVersionMajor, Relay.FirmwareVersionMinor,
                                    Relay.BlinkWarnEnabled, Relay.BlinkOvrd, Relay.BlinkTime, Relay.BlinkDelay,
                                    Relay.Emergency
                           FROM     Relay INNER JOIN
                                    RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId
                           ORDER BY LumacanSubnet, LumacanNodeId, RelayDescription";

            // Passes an empty parameter list because the query has no placeholders.
            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(DRisplaySQL, new List<SqlCeParameter>()))
            {
                // Rows arrive ordered by subnet, then node, then description, and the list keeps
                // that order.
                while (rdr.Read())
                {
                    // Panel and relay descriptions are trimmed, and NULL becomes an empty string.
                    // Firmware parts default to 0. The blink and emergency values stay null when
                    // NULL.
                    relays.Add(new Relay
                    {
                        Id = (int)rdr["RelayId"],
                        Channel = (int)rdr["RelayChannel"],
                        Type = (byte)rdr["RelayType"],
                        TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                        Description = rdr["RelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayDescription"]).Trim(),
                        RelayPanelId = (Int16)rdr["RelayPanelId"],
                        RelayPanelDescription = rdr["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayPanelDescription"]).Trim(),
                        PortNumber = (byte)rdr["RelayPortNumber"],
                        Subnet = (Byte)rdr["LumacanSubnet"],
                        NodeId = (Byte)rdr["LumacanNodeId"],
                        FirmwareVersionMajor = rdr["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMajor"],
                        FirmwareVersionMinor = rdr["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMinor"],
                        BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as bool?,
                        BlinkOverride = rdr["BlinkOvrd"] as byte?,
                        BlinkTime = rdr["BlinkTime"] as byte?,
                        Emergency = rdr["Emergency"] as byte?,
                        BlinkDelay = rdr["BlinkDelay"] as byte?
                    });
                }

                // Closed explicitly before disposal; the list is complete at this point.
                rdr.Close();
            } // using SqlCeDataReader

            // Empty when there are no relays; never null.
            return relays;
        }

        /// <summary>
        /// get the Relay on the given channel
        /// </summary>
        public static Relay GetRelay(int channel)
        {
            // Stays null unless a row matches the channel.
            Relay relay = null;

            // Selects by channel. If several relays share a channel, only the first row read is
            // returned, and the query has no ORDER BY that fixes which one that is.
            String DRisplaySQL = @"SELECT Relay.RelayId, RelayChannel, RelayDescription, RelayPanel.RelayPanelId, 
                                  RelayPanelDescription, RelayPortNumber, LumacanSubnet, LumacanNodeId,
                                  RelayType, Relay.FirmwareVersionMajor, Relay.FirmwareVersionMinor,
                                  Relay.IsPulse, Relay.OffPulseTime, Relay.OnPulseTime, Relay.IsNormal, 
                                  Relay.BlinkWarnEnabled, Relay.OnRelay, Relay.OffRelay,
                                  Relay.BlinkOvrd, Relay.BlinkTime, Relay.BlinkDelay, Relay.Emergency                                   
                           FROM   Relay INNER JOIN
                                  RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId
                           WHERE  RelayChannel = @channel";

            // The channel is the only filter; panel and port play no part in this lookup.
            List<SqlCeParameter> whereClauseValues = new List<SqlCeParameter>{
                    new SqlCeParameter("@channel", channel)};

            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(DRisplaySQL, whereClauseValues))
            {
                if (rdr.Read())
                {
                    // Unlike GetAllRelays, this lookup loads the pulse and on/off settings, so the
                    // result can be passed to Save or Export. NULL defaults are 50 for OFF pulse
                    // time, 30 for ON pulse time, false for IsPulse and IsNormal, and 0 for each
                    // firmware part.
                    relay = new Relay
                    {
                        Id = (int)rdr["RelayId"],
                        Channel = (int)rdr["RelayChannel"],
                        Type = (byte)rdr["RelayType"],
                        TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                        Description = rdr["RelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayDescription"]).Trim(),
                        RelayPanelId = (Int16)rdr["RelayPanelId"],
                        RelayPanelDescription = rdr["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayPanelDescription"]).Trim(),
                        PortNumber = (byte)rdr["RelayPortNumber"],
                        Subnet = (Byte)rdr["LumacanSubnet"],
                        NodeId = (Byte)rdr["LumacanNodeId"],
                        FirmwareVersionMajor = rdr["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMajor"],
                        FirmwareVersionMinor = rdr["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMinor"],
                        BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as bool?,
                        BlinkOverride = rdr["BlinkOvrd"] as byte?,
                        BlinkTime = rdr["BlinkTime"] as byte?,
                        BlinkDelay = rdr["BlinkDelay"] as byte?,
                        OFFPulseTime = rdr["OFFPulseTime"] == DBNull.Value ? 50 : (int)rdr["OFFPulseTime"],
                        OffRelay = rdr["OffRelay"] as bool?,
                        ONPulseTime = rdr["ONPulseTime"] == DBNull.Value ? 30 : (int)rdr["ONPulseTime"],
                        OnRelay = rdr["OnRelay"] as bool?,
                        IsPulse = rdr["IsPulse"] == DBNull.Value ? false : (bool)rdr["IsPulse"],
                        IsNormal = rdr["IsNormal"] == DBNull.Value ? false : (bool)rdr["IsNormal"],
                        Emergency = rdr["Emergency"] as byte?
                    };
                }

                rdr.Close();
            } // using SqlCeDataReader

            // Null when no relay has this channel.
            return relay;
        }

        /// <summary>
        /// get a list of Network Inventory Relays that have not been assigned to and area, 
        /// where Id starts at 0
        /// </summary>
        public static List<Relay> GetAllRelaysNotAssignedToAreas()
        {
            // Two queries fill one list. The first adds relays missing from AreaRelays. The second
            // appends DRC relays missing from AreaDRCRelays after them.
            List<Relay> relays = new List<Relay>();

            // Relay ids found in AreaRelays are excluded. Results are sorted by subnet, node and
            // description, like GetAllRelays. This query also selects the pulse fields.
            String DRisplaySQL = @"SELECT   Relay.RelayId, RelayChannel, RelayDescription, RelayPanel.RelayPanelId, 
                                    RelayPanelDescription, RelayPortNumber, LumacanSubnet, LumacanNodeId,
                                    RelayType, Relay.FirmwareVersionMajor, Relay.FirmwareVersionMinor, IsPulse,
                                    OffPulseTime, OnPulseTime, IsNormal, BlinkWarnEnabled, OnRelay, OffRelay,
                                    BlinkOvrd, BlinkTime, Emergency, BlinkDelay 
                           FROM     Relay INNER JOIN
                                    RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId
                           WHERE    Relay.RelayId NOT IN (SELECT RelayId FROM AreaRelays)
                           ORDER BY LumacanSubnet, LumacanNodeId, RelayDescription";

            // Passes an empty parameter list because this query has no placeholders.
            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(DRisplaySQL, new List<SqlCeParameter>()))
            {
                while (rdr.Read())
                {
                    // Uses the same NULL handling as GetRelay: pulse times of 50 and 30, false
                    // flags, firmware parts of 0, and null blink and emergency values.
                    relays.Add(new Relay
                    {
                        Id = (int)rdr["RelayId"],
                        Channel = (int)rdr["RelayChannel"],
                        Type = (byte)rdr["RelayType"],
                        TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                        Description = rdr["RelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayDescription"]).Trim(),
                        RelayPanelId = (Int16)rdr["RelayPanelId"],
                        RelayPanelDescription = rdr["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)rdr["RelayPanelDescription"]).Trim(),
                        PortNumber = (byte)rdr["RelayPortNumber"],
                        Subnet = (Byte)rdr["LumacanSubnet"],
                        NodeId = (Byte)rdr["LumacanNodeId"],                        
                        BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as bool?,
                        BlinkOverride = rdr["BlinkOvrd"] as byte?,
                        BlinkTime = rdr["BlinkTime"] as byte?,
                        Emergency = rdr["Emergency"] as byte?,
                        BlinkDelay = rdr["BlinkDelay"] as byte?,
                        OFFPulseTime = rdr["OFFPulseTime"] == DBNull.Value ? 50 : (int)rdr["OFFPulseTime"],
                        OffRelay = rdr["OffRelay"] as bool?,
                        ONPulseTime = rdr["ONPulseTime"] == DBNull.Value ? 30 : (int)rdr["ONPulseTime"],
                        OnRelay = rdr["OnRelay"] as bool?,
                        IsPulse = rdr["IsPulse"] == DBNull.Value ? false : (bool)rdr["IsPulse"],
                        IsNormal = rdr["IsNormal"] == DBNull.Value ? false : (bool)rdr["IsNormal"],
                        FirmwareVersionMajor = rdr["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMajor"],
                        FirmwareVersionMinor = rdr["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rdr["FirmwareVersionMinor"]
                    });
                }

                // This reader is closed before the second query reuses the DRisplaySQL variable.
                rdr.Close();
            } // using SqlCeDataReader

            /*
             * This is for the Digital Relay Controlers. 
             *  
             */
            DRisplaySQL = @"SELECT      DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, 
                                             DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,
                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,
                                             DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN
	                                        DRCSmartPack ON DRCRelay.DRCSmartPackId = DRCSmartPack.DRCSmartPackId
                                   WHERE    DRCRelay.DRCRelayId NOT IN (SELECT DRCRelayId FROM AreaDRCRelays)";

            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(DRisplaySQL, new List<SqlCeParameter> { new SqlCeParameter() }))
            {
                while (rdr.Read())
                {
                    // Logs once for each DRC row read, not once per call.
                    Logger.LogMessage("Getting Available DRCRelays");
                    // DRC rows are added as DRCRelay objects to the same List<Relay>, so callers
                    // must cast to reach the DRC-only members. RelayPanelId is filled from
                    // DRCSmartPackId. The panel description is built from the device address:
                    // subnet 2 and node 5 give "DRD07@2:5".
                    relays.Add(new DRCRelay
                    {
                        Id = (Int16)rdr["DRCRelayId"],
                        DRCSmartPackId = (Int16)rdr["DRCSmartPackId"],
                        RelayPanelId = (Int16)rdr["DRCSmartPackId"],
                        Subnet = (Byte)rdr["DRCSubnet"],
                        NodeId = (Byte)rdr["DRCNodeId"],
                        Channel = (int)rdr["DRCRelayChannel"],
                        Description = rdr["DRCRelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["DRCRelayDescription"]).Trim(),
                        RelayPanelDescription = "DRD07@" + (Byte)rdr["DRCSubnet"] + ":" + (Byte)rdr["DRCNodeId"],
                        BlinkWarnEnabled = rdr["BlinkWarnEnabled"] == DBNull.Value ? true : (bool)rdr["BlinkWarnEnabled"],
                        BlinkOverrideTime = rdr["BlinkOvrd"] == DBNull.Value ? (Byte)0x04 : (Byte)rdr["BlinkOvrd"],
                        BlinkTime = rdr["BlinkTime"] == DBNull.Value ? (Byte)0x05 : (Byte)rdr["BlinkTime"],
                        BlinkDelayTime = rdr["BlinkDelay"] == DBNull.Value ? (Byte)0x01 : (Byte)rdr["BlinkDelay"],
                        DeviceOperationConfiguration = rdr["AnalogOperationEnabled"] == DBNull.Value ? true : (bool)rdr["AnalogOperationEnabled"],
                        PortDimmingMaxLevel = rdr["DimmingMax"] == DBNull.Value ? (Byte)100 : (Byte)rdr["DimmingMax"],
                        PortDimmingCutOffLevel = rdr["DimmingCutOff"] == DBNull.Value ? (Byte)0 : (Byte)rdr["DimmingCutOff"],
                        PortDimmingMinLevel = rdr["DimmingMin"] == DBNull.Value ? (Byte)0 : (Byte)rdr["DimmingMin"],
                        PortPartialOnLevel = rdr["PartialOn"] == DBNull.Value ? (Byte)50 : (Byte)rdr["PartialOn"],
                        PortPartialOffLevel = rdr["PartialOff"] == DBNull.Value ? (Byte)50 : (Byte)rdr["PartialOff"],
                        PortDemandResponeEnabled = rdr["DemandResponseEnabled"] == DBNull.Value ? true : (bool)rdr["DemandResponseEnabled"],
                        DemandResponseSignal1 = rdr["DRSignal1"] == DBNull.Value ? (Byte)0x0F : (Byte)rdr["DRSignal1"],
                        DemandResponseSignal2 = rdr["DRSignal2"] == DBNull.Value ? (Byte)0x0F : (Byte)rdr["DRSignal2"],
                        DemandResponseSignal3 = rdr["DRSignal3"] == DBNull.Value ? (Byte)0x0F : (Byte)rdr["DRSignal3"],
                        UseSystemDefaults = rdr["UseSystemDefaults"] == DBNull.Value ? true : (bool)rdr["UseSystemDefaults"]
                    });
                }

                rdr.Close();
            } // using SqlCeDataReader
            // Lumacan relays come first, then DRC relays. The list is empty when everything is
            // assigned to areas.
            return relays;
        }

        /// <summary>
        /// create a new relay, save it to database and return it
        /// </summary>
        public static Relay Create(int relayPanelId, byte relayPanelSubnet, byte relayPanelNodeId
            , int portNumber, int startingChannelNumber, byte relayType
            , byte majorVersion, byte minorVersion)
        {
            // Channels count up from startingChannelNumber, which belongs to port 1. Start 17 with
            // port 3 gives channel 19, and port 1 always gets the start channel itself.
            int channel = startingChannelNumber + portNumber - 1;

            // The description is the localized relay text followed by a two-digit port number.
            // Port 3 gives " 03" after the text, and port 12 gives " 12".
            string description = PCconfigToolApp.UI.StringResources.ConfigResources.Relay + " " +
                (portNumber < 10 ? "0" + portNumber : portNumber.ToString());

            // Id is not set here, and the inserted RelayId is never read back. The returned relay
            // therefore has Id 0. Save, Delete, LoadShedSettings and the IsAssigned checks all
            // filter by Id, so the relay must be reloaded (for example through GetRelay on its
            // channel) before any of them can find its row.
            Relay newRelay = new Relay
            {
                RelayPanelId = (Int16)relayPanelId,
                Subnet = relayPanelSubnet,
                NodeId = relayPanelNodeId,
                PortNumber = (Byte)portNumber,
                Channel = channel,
                Description = description,
                Type = relayType,
                FirmwareVersionMajor = majorVersion,
                FirmwareVersionMinor = minorVersion
            };

            // During import no device traffic happens. Otherwise the device is configured before
            // the database insert, with the nullable blink fields null, so Export skips those
            // writes.
            if (ConfigurationMgr.isImportProcessing == false)
            {
                newRelay.Export();
            }
            
            // Only panel, port, channel, description, type and firmware are inserted. The blink,
            // pulse and emergency columns are left out of the statement.
            String createSql =
                @"INSERT INTO Relay (RelayPanelId, RelayPortNumber, RelayChannel, RelayDescription, 
                                              RelayType, FirmwareVersionMajor, FirmwareVersionMinor)
                           VALUES (@RelayPanelId, @RelayPortNumber, @RelayChannel, @RelayDescription, 
                                   @RelayType, @FirmwareVersionMajor, @FirmwareVersionMinor)";

            // The name list and the value list are matched by position, so both lists must change
            // together. Panel id and port are passed as the method's int arguments, not as the
            // narrowed fields.
            DBMgr.ExecNonQuery(createSql,
                new List<string> { "@RelayPanelId", "@RelayPortNumber", "@RelayChannel", "@RelayDescription", "@RelayType", "@FirmwareVersionMajor", "@FirmwareVersionMinor" },
                new List<object> { relayPanelId, portNumber, channel, description, relayType, majorVersion, minorVersion });

            // Returns the in-memory relay, whose Id is still 0.
            return newRelay;
        }

        /// <summary>
        /// Lumacan...save the Blink Warning Delay to the device
        /// </summary>
        public void SaveBWDelay()
        {
            // A null BlinkDelay sends nothing. This method writes only to the device and does not
            // touch the database.
            if (BlinkDelay != null)
            {
                // Embedded number 0 and this relay's port select the device slot. The value goes
                // out as a single byte.
                CommunicationMgr.WriteDeviceConfigValue(
                    Subnet,
                    NodeId,
                    (byte)0, //EmbeddedNumber
                    PortNumber,
                    PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnDelay, //obtain from LumaCan enums
                    new byte[] { (Byte)BlinkDelay }); // value bytes in big endian
            }
        }

        /// <summary>
        /// Sends only the blink-warn-enabled flag to the device. Nothing is sent when the flag is
        /// null, and the database is not touched.
        /// </summary>
        public void SaveBWEnabled()
        {
            if (BlinkWarnEnabled != null)
            {
                // true is sent as 1 and false as 0, in one byte.
                CommunicationMgr.WriteDeviceConfigValue(
                    Subnet,
                    NodeId,
                    (byte)0, //EmbeddedNumber
                    PortNumber,
                    PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnEnabled, //obtain from LumaCan enums
                    new byte[] { (Byte)(((bool)BlinkWarnEnabled) ? 1 : 0) }); // value bytes in big endian
            }
        }

        /// <summary>
        /// Sends only the blink override byte to the device, skipping it when null. The database is
        /// not touched.
        /// </summary>
        public void SaveBWOverride()
        {
            if (BlinkOverride != null)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    Subnet,
                    NodeId,
                    (byte)0, //EmbeddedNumber
                    PortNumber,
                    PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnOverride, //obtain from LumaCan enums
                    new byte[] { (Byte)BlinkOverride }); // value bytes in big endian
            }
        }

        /// <summary>
        /// Sends only the blink time byte to the device, skipping it when null. The database is not
        /// touched.
        /// </summary>
        public void SaveBWTime()
        {
            if (BlinkTime != null)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    Subnet,
                    NodeId,
                    (byte)0, //EmbeddedNumber
                    PortNumber,
                    PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnTime, //obtain from LumaCan enums
                    new byte[] { (Byte)BlinkTime }); // value bytes in big endian
            }
        }

        /// <summary>
        /// Sends only the emergency byte to the device, skipping it when null. The database is not
        /// touched.
        /// </summary>
        public void SaveEmergency()
        {
            if (Emergency != null)
            {
                CommunicationMgr.WriteDeviceConfigValue(
                    Subnet,
                    NodeId,
                    (byte)0, //EmbeddedNumber
                    PortNumber,
                    PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseEmergencyValue, //obtain from LumaCan enums
                    new byte[] { (Byte)Emergency }); // value bytes in big endian
            }
        }

        /// <summary>
        /// update the description, blink warning and pulse settings of this relay
        /// </summary>
        public void Save()
        {
            // During import, Save only updates the database. Otherwise Export writes every device
            // value first, and then the row is updated.
            if (ConfigurationMgr.isImportProcessing == false)
            {
                Export();
            }
            // Updates the description together with all blink, emergency and pulse settings. Type
            // and channel are left unchanged; Update and UpdateChannel handle those.
            string updateStatement =
                @"UPDATE Relay
                           SET    RelayDescription = @relayDescription,
                                  BlinkWarnEnabled = @blinkWarnEnabled,
                                  BlinkOvrd = @blinkOvrd,
                                  BlinkTime = @blinkTime,
                                  Emergency = @emergency,
                                  BlinkDelay = @blinkDelay,
                                  OffRelay = @OffRelay,
                                  OnRelay = @OnRelay,
                                  OffPulseTime = @OFFPulseTime,
                                  OnPulseTime = @ONPulseTime, 
                                  IsPulse = @IsPulse,
                                  IsNormal = @IsNormal
                           WHERE  RelayId = @relayId";

            // Nullable properties are passed as is. The thirteen names must stay aligned with the
            // thirteen values, with Id last for the WHERE clause.
            DBMgr.ExecNonQuery(updateStatement,
                                    new List<string> { "@relayDescription", "@blinkWarnEnabled", "@blinkOvrd", "@blinkTime", "@emergency", "@blinkDelay", "@OffRelay", "@OnRelay", "@OFFPulseTime", "@ONPulseTime", "@IsPulse", "@IsNormal", "@relayId" },
                                    new List<object> { Description, BlinkWarnEnabled, BlinkOverride, BlinkTime, Emergency, BlinkDelay, OffRelay, OnRelay, OFFPulseTime, ONPulseTime, IsPulse, IsNormal, Id });
        }

        /// <summary>
        /// Pushes this relay's configuration to its device port and never touches the database.
        /// Four header writes always run: app type, subtype, description and the metadata value.
        /// The blink, emergency, app mode and pulse writes follow only outside network-inventory
        /// processing.
        /// </summary>
        public void Export()
        {
            //set the system config app type
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SystemConfigAppType, new byte[] { 10 });
            // The subtype sent is Type, the same value stored in the RelayType column.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SystemConfigAppSubType, new byte[] { Type });
            // CommunicationMgr converts the description into null-terminated big-endian Unicode
            // bytes before writing it as metadata.
            CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.UnicodeString, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Description));

            // Writes the Override3ByteValue metadata property with the value 1 on every export.
            CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.Override3ByteValue, new byte[] { 1 });

            // While ConfigurationMgr.isNetworkInventoryProcessing is set, Export stops after the
            // header writes above.
            if (!ConfigurationMgr.isNetworkInventoryProcessing)
            {
                // Each optional setting is sent only when it is non-null, so a relay loaded from
                // GetAllRelays still gets its blink values written.
                if (BlinkWarnEnabled != null)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnEnabled, //obtain from LumaCan enums
                        new byte[] { (Byte)(((bool)BlinkWarnEnabled) ? 1 : 0) }); // value bytes in big endian                    
                }
                if (BlinkOverride != null)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnOverride,
                        new byte[] { (Byte)BlinkOverride }); // value bytes in big endian
                }
                if (BlinkTime != null)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnTime,
                        new byte[] { (Byte)BlinkTime }); // value bytes in big endian
                }
                if (BlinkDelay != null)
                {
                    CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnDelay,
                        new byte[] { (Byte)BlinkDelay }); // value bytes in big endian
                }
                // Emergency follows the same null check as the blink values.
                if (Emergency != null) {
                    CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseEmergencyValue, //obtain from LumaCan enums
                        new byte[] { (Byte)Emergency }); // value bytes in big endian
                }
                // App mode is 3 only when IsPulse is true. A null or false IsPulse gives 0.
                byte relayAppMode = 0;
                if (IsPulse != null && IsPulse == true)
                {
                    relayAppMode = 3; // relays are read only and relayAppMode and is used only for pulse relays 
                }
                else
                {
                    relayAppMode = 0;
                }
                // The RelayPulseAppMode enum key is stored as a byte and cast back to the enum for
                // the call, so the key must fit in a byte.
                Byte[] relayAppModeConfig = new byte[] { (Byte)PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseAppMode };
                Byte[] relayAppModeValue = new byte[] { (Byte)relayAppMode };
                // Sends the app mode before the pulse metadata writes that follow.
                CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        (PrinoNo.LumaCANTranslate.SystemConfigDBSubProps)(relayAppModeConfig[0]), //obtain from LumaCan enums
                        relayAppModeValue); // value bytes in big endian

                // Each three-byte key is passed unchanged to WriteSysConfigMetadataWithThreeBytes
                // along with a one-byte value.
                Byte[] RelayPulseOnRelay = new byte[] { 43, 1, 1 };
                // Comparing against true turns a null OnRelay into 0.
                Byte[] RelayPulseOnRelayValue = new byte[] { (Byte)((OnRelay == true) ? 1 : 0) };
                CommunicationMgr.WriteSysConfigMetadataWithThreeBytes(Subnet,
                    NodeId,
                    0,
                    PortNumber,
                    RelayPulseOnRelay, // LumaCan object config value to write
                    RelayPulseOnRelayValue); // Byte value be be written

                Byte[] RelayPulseOffRelay = new byte[] { 43, 2, 1 };
                // A null OffRelay is sent as 0, just like OnRelay.
                Byte[] RelayPulseOffRelayValue = new byte[] { (Byte)((OffRelay == true) ? 1 : 0) };
                CommunicationMgr.WriteSysConfigMetadataWithThreeBytes(Subnet,
                    NodeId,
                    0,
                    PortNumber,
                    RelayPulseOffRelay, // LumaCan object config value to write
                    RelayPulseOffRelayValue); // Byte value be be written

                Byte[] RelayPulseOnTime = new byte[] { 43, 1, 2 };
                // Casting the int pulse time to Byte keeps only the low 8 bits in an unchecked
                // context, so 300 would become 44. The defaults of 30 and 50 fit.
                Byte[] RelayPulseOnTimeValue = new byte[] { (Byte)ONPulseTime };
                CommunicationMgr.WriteSysConfigMetadataWithThreeBytes(Subnet,
                    NodeId,
                    0,
                    PortNumber,
                    RelayPulseOnTime, // LumaCan object config value to write
                    RelayPulseOnTimeValue); // Byte value be be written

                Byte[] RelayPulseOffTime = new byte[] { 43, 2, 2 };
                // The OFF pulse time is narrowed to one byte in the same way.
                Byte[] RelayPulseOffTimeValue = new byte[] { (Byte)OFFPulseTime };
                CommunicationMgr.WriteSysConfigMetadataWithThreeBytes(Subnet,
                    NodeId,
                    0,
                    PortNumber,
                    RelayPulseOffTime, // LumaCan object config value to write
                    RelayPulseOffTimeValue); // Byte value be be written

                Byte[] RelayPulseNormal = new byte[] { 43, 3, 1 };
                // A null IsNormal is sent as 0.
                Byte[] RelayPulseNormalValue = new byte[] { (Byte)((IsNormal == true) ? 1 : 0) };
                CommunicationMgr.WriteSysConfigMetadataWithThreeBytes(Subnet,
                    NodeId,
                    0,
                    PortNumber,
                    RelayPulseNormal, // LumaCan object config value to write
                    RelayPulseNormalValue); // Byte value be be written

                // Writes the same app mode byte again, after all the pulse metadata writes.
                CommunicationMgr.WriteDeviceConfigValue(
                        Subnet,
                        NodeId,
                        (byte)0, //EmbeddedNumber
                        PortNumber,
                        PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseAppMode, //obtain from LumaCan enums
                        new byte[] { relayAppMode }); // value bytes in big endian
            }
        }

        /// <summary>
        /// Sends load-shed settings to the device. With useSystemDefaults the source is the project
        /// defaults for this relay's dimming class; otherwise it is this relay's own rows. Nothing
        /// is sent when the chosen list is empty. Dimming and non-dimming relays use separate
        /// device keys.
        /// </summary>
        public void ExportLoadShedSettings(bool useSystemDefaults) {
            // The full strategy list is used only for its count, which sizes the array and fills
            // its first byte.
            List<LoadShed.LoadShedStrategy> loadShedSettings = LoadShed.GetAllLoadShedStrategies();
            List<Relay.LoadShedStrategy> loadShedSettingsForThisRelay =  new List<Relay.LoadShedStrategy>();
            if (useSystemDefaults) {
                List<LoadShed.ProjectLoadShedStrategy> projectSettings = new List<LoadShed.ProjectLoadShedStrategy>();
                LoadShed.LoadShedStrategyType lsType = new LoadShed.LoadShedStrategyType();

                // IsDimmingRelayType picks the project strategy set and the type record, which
                // supplies the enabled flag.
                if (IsDimmingRelayType(this) == false)
                {
                    projectSettings = LoadShed.GetProjectLoadShedStrategy(LoadShed.strategyType.NonDimming);
                    lsType = LoadShed.GetLoadShedStrategyType(LoadShed.strategyType.NonDimming);
                } else {
                    projectSettings = LoadShed.GetProjectLoadShedStrategy(LoadShed.strategyType.Dimming);
                    lsType = LoadShed.GetLoadShedStrategyType(LoadShed.strategyType.Dimming);
                }

                // Copies each project strategy into the relay-level struct. Number, type and shed
                // setting come from the project entry.
                foreach (LoadShed.ProjectLoadShedStrategy ls in projectSettings)
                {
                    Relay.LoadShedStrategy newls = new LoadShedStrategy();
                    newls.strategyNumber = ls.strategyNumber;
                    newls.type = ls.type;
                    newls.shedSetting = ls.shedSetting;
                    // Enabled comes from the strategy-type record, so every default entry carries
                    // the same flag.
                    newls.enabled = lsType.enabled;
                    loadShedSettingsForThisRelay.Add( newls);
                }                
            } else {
                // Uses this relay's own rows from RelayLoadShedStrategy, sorted by strategy
                // number.
                loadShedSettingsForThisRelay = this.LoadShedSettings;
            }
            // An empty list sends nothing. That happens when there are no project entries or no
            // rows for this relay.
            if (loadShedSettingsForThisRelay.Count > 0)
            {
                if (IsDimmingRelayType(this) == false)
                {
                    // Array layout: byte 0 holds the total strategy count, followed by the shed
                    // settings of the matching type in list order. With 3 strategies and
                    // non-dimming settings 20, 40 and 60, the array is {3, 20, 40, 60}. If only
                    // two entries match, the last byte stays 0.
                    Byte[] LoadShedStrategies = new byte[loadShedSettings.Count + 1];
                    LoadShedStrategies[0] = (Byte)loadShedSettings.Count;
                    int index = 0;
                    foreach (LoadShedStrategy lss in loadShedSettingsForThisRelay)
                    {
                        // Entries of the other type are skipped without advancing the index.
                        if(lss.type == (Byte)LoadShed.strategyType.NonDimming){
                            index++;
                            LoadShedStrategies[index] = lss.shedSetting;
                        }
                    }
                    // The enable byte comes from the first entry's flag alone. Convert.ToByte
                    // turns true into 1 and false into 0.
                    CommunicationMgr.WriteDeviceConfigValue(
                            Subnet,
                            NodeId,
                            (byte)0, //EmbeddedNumber
                            PortNumber,
                            PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseUseLoadSheddingNonDimming, //obtain from LumaCan enums
                            new byte[] { (Byte)Convert.ToByte(loadShedSettingsForThisRelay[0].enabled) }); // value bytes in big endian
                    // Sends the strategies array after the enable flag.
                    CommunicationMgr.WriteDeviceConfigValue(
                            Subnet,
                            NodeId,
                            (byte)0, //EmbeddedNumber
                            PortNumber,
                            PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseUseLoadSheddingStrategiesNonDimming, //obtain from LumaCan enums
                            LoadShedStrategies); // value bytes in big endian
                }
                else
                {
                    // Dimming relays use the same layout: total count first, then the dimming-type
                    // shed settings.
                    Byte[] LoadShedStrategies = new byte[loadShedSettings.Count + 1];
                    LoadShedStrategies[0] = (Byte)loadShedSettings.Count;                    
                    int index = 0;
                    foreach (LoadShedStrategy lss in loadShedSettingsForThisRelay)
                    {
                        if(lss.type == (Byte)LoadShed.strategyType.Dimming){
                            index++;
                            LoadShedStrategies[index] = lss.shedSetting;
                        }
                    }

                    // Sends the dimming enable byte, taken from the first entry, before the
                    // dimming strategies array.
                    CommunicationMgr.WriteDeviceConfigValue(
                            Subnet,
                            NodeId,
                            (byte)0, //EmbeddedNumber
                            PortNumber,
                            PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseUseLoadSheddingDimming, //obtain from LumaCan enums
                            new byte[] { (Byte)Convert.ToByte(loadShedSettingsForThisRelay[0].enabled) }); // value bytes in big endian
                    CommunicationMgr.WriteDeviceConfigValue(
                            Subnet,
                            NodeId,
                            (byte)0, //EmbeddedNumber
                            PortNumber,
                            PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.RelayPulseUseLoadSheddingStrategiesDimming, //obtain from LumaCan enums
                            LoadShedStrategies); // value bytes in big endian
                }
            }           
        }

        /// <summary>
        /// Update a Network Inventory relay to a 
        /// new Channel, Type and Firmware Version
        /// </summary>
        /// <param name="channel"></param>
        /// <param name="type"></param>
        /// <param name="majorVersion"></param>
        /// <param name="minorVersion"></param>
        public void NetworkInventoryUpdate(int channel, byte type, byte majorVersion, byte minorVersion)
        {
            // Sends the new app type and subtype to the device before the database row changes.
            // The firmware version is recorded only in the database.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SystemConfigAppType, new byte[] { 10 }); 
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SystemConfigAppSubType, new byte[] { type });

            string updateStatement =
               @"UPDATE Relay
                           SET    RelayChannel = @channel,
                                  RelayType = @type,
                                  FirmwareVersionMajor = @firmwareVersionMajor,
                                  FirmwareVersionMinor = @firmwareVersionMinor
                           WHERE  RelayId = @relayId";

            // Channel, type and both firmware bytes are updated together for the row with this Id.
            DBMgr.ExecNonQuery(updateStatement,
                                    new List<string> { "@channel", "@type", "@firmwareVersionMajor", "@firmwareVersionMinor", "@relayId" },
                                    new List<object> {channel, type, majorVersion, minorVersion, Id});

            // In-memory Channel and Type are brought in line with the row. FirmwareVersionMajor
            // and FirmwareVersionMinor on this instance keep their old values.
            this.Channel = channel;
            this.Type = type;
        }

        /// <summary>
        /// update the type and description for this relay instance
        /// </summary>
        public void Update()
        {
            // Export runs here regardless of ConfigurationMgr.isImportProcessing, unlike Save and
            // Create.
            Export();
            
            // Only description and type are persisted. Blink and pulse values are exported to the
            // device above but not stored; Save stores them.
            string updateStatement =
               @"UPDATE Relay
                           SET    RelayDescription = @description,
                                  RelayType = @type            
                           WHERE  RelayId = @relayId";

            DBMgr.ExecNonQuery(updateStatement,
                                    new List<string> { "@description", "@type", "@relayId" },
                                    new List<object> { Description, Type, Id });
        }

        /// <summary>
        /// Writes only the in-memory Channel to the database. No CommunicationMgr call is made.
        /// </summary>
        public void UpdateChannel()
        {
            string updateStatement =
               @"UPDATE Relay
                           SET    RelayChannel = @channel    
                           WHERE  RelayId = @relayId";

            // The relay is matched by Id, so Id must hold the database key.
            DBMgr.ExecNonQuery(updateStatement,
                                    new List<string> { "@channel", "@relayId" },
                                    new List<object> { Channel, Id });
        }            


        /// <summary>
        ///  this deletes the instance, by Id
        /// </summary>
        public void Delete()
        {
            // Removes only the Relay row with this Id. Rows that reference it in AreaRelays or in
            // the switch, sensor and photocell link tables are not touched here.
            String sql = @"DELETE Relay WHERE RelayId = @Id";

            String deleteStatement = sql;

            // A relay whose Id is 0, such as one returned by Create, matches no row.
            DBMgr.ExecNonQuery(deleteStatement, new List<string> { "@Id" }, new List<object> { Id });
        }

        /// <summary>
        /// Is a digital switch button assigned to this relay
        /// </summary>
        public bool IsAssignedToDigitalSwitchButtonRelay()
        {
            // True when any DigitalSwitchButtonRelays row references this relay's Id.
            int ct = 0;
            String sql = @"SELECT COUNT(*) FROM DigitalSwitchButtonRelays WHERE RelayId = @Id";

            String getCount = sql;

            // COUNT(*) comes back boxed. The direct cast to int depends on that type, and a null
            // result would throw.
            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id" }, new List<object> { Id });
            return ct > 0;
        }

        /// <summary>
        /// Is a low voltage switch button assigned to this relay
        /// </summary>
        public bool IsAssignedToLVSwitchButtonRelay()
        {
            // True when any LVSwitchButtonRelays row references this relay.
            int ct = 0;
            String sql = @"SELECT COUNT(*) FROM LVSwitchButtonRelays WHERE RelayId = @Id";

            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id" }, new List<object> { Id });
            return ct > 0;
        }

        /// <summary>
        /// True when any occupancy-sensor link row references this relay's Id.
        /// </summary>
        public bool IsAssignedToOccSensor()
        {
            int ct = 0;
            String sql = @"SELECT COUNT(*) FROM OccSensorRelays WHERE RelayId = @Id";

            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id" }, new List<object> { Id });
            return ct > 0;
        }

        /// <summary>
        /// True when this relay is directly linked to at least one photocell.
        /// </summary>
        public bool IsAssignedToPhotocell()
        {
            int ct = 0;
            String sql = @"SELECT COUNT(*) FROM PhotocellRelays WHERE RelayId = @Id";

            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id" }, new List<object> { Id });
            return ct > 0;
        }

        /// <summary>
        /// Narrower than IsAssignedToPhotocell: it counts only links whose photocell has the given
        /// PCType.
        /// </summary>
        public bool IsAssignedToPhotocellType(int PCType)
        {
            int ct = 0;
            // Joins Photocell to PhotocellRelays on PhotocellId and filters by relay id and type.
            String sql = @"SELECT COUNT(*) FROM Photocell p, PhotocellRelays pr WHERE RelayId = @Id " +
                            " and p.PhotocellId = pr.PhotocellId " +
                            " and p.PCType = @PCType";

            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id", "@PCType" }, new List<object> { Id, PCType });
            return ct > 0;
        }


        /// <summary>
        /// Checks indirect assignment. The relay counts when its channel lies inside a channel
        /// range of a group that is linked to a photocell.
        /// </summary>
        public bool IsAssignedToGroupAssignedToPhotocell()
        {
            int ct = 0;
            // Range bounds are inclusive. With range 10 to 20, channels 10, 12 and 20 match, while
            // 21 does not.
            String sql = @"SELECT COUNT(*) FROM PhotocellGroups pg, Groups g, Groupchannelrange gcr, Relay r WHERE pg.GroupId = g.GroupId" +
                            " and g.GroupId = gcr.GroupId" +
                            " and r.RelayChannel >= gcr.RangeStart" +
                            " and r.RelayChannel <= gcr.RangeStop" +
                            " and r.RelayId = @Id";

            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id" }, new List<object> { Id });
            return ct > 0;
        }

        /// <summary>
        /// The parameter Channel shadows the property, so the caller's channel is tested instead of
        /// this relay's. Returns true when the channel falls inside an inclusive range of a group
        /// with isDimmingGroup = 1.
        /// </summary>
        public bool IsAssignedToDimmingGroup(int Channel)
        {
            int ct = 0;
            String sql = @"SELECT COUNT(*) from groupChannelRange gcr, groups g WHERE @Channel >= gcr.RangeStart   " +
			  "and @Channel <= gcr.RangeStop   " +
			  "and gcr.groupId = g.groupId   " +
			  "and g.isDimmingGroup = 1 ";
			  
            String getCount = sql;

            // The statement uses only @Channel.
            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id", "@Channel" }, new List<object> { Id, Channel });
            return ct > 0;
        }
		
		/// <summary>
		/// Same check as IsAssignedToDimmingGroup, but for groups with isDimmingGroup = 0. The
		/// caller's channel is tested, and the bounds are inclusive.
		/// </summary>
		public bool IsAssignedToNonDimmingGroup(int Channel)
        {
            int ct = 0;
            String sql = @"SELECT COUNT(*) from groupChannelRange gcr, groups g WHERE @Channel >= gcr.RangeStart   " +
			  "and @Channel <= gcr.RangeStop   " +
			  "and gcr.groupId = g.groupId   " +
			  "and g.isDimmingGroup = 0 ";
			  
            String getCount = sql;

            ct = (int)DBMgr.ExecScalar(getCount, new List<string> { "@Id", "@Channel" }, new List<object> { Id, Channel });
            return ct > 0;
        }
		
        /// <summary>
        /// True when this relay has no rows in RelayLoadShedStrategy, and false once it has at
        /// least one.
        /// </summary>
        public Boolean globalRelaySettingsAreBeingUsed()
        {
            // Runs the count query from LoadShedSettingsCount on every call.
            if (this.LoadShedSettingsCount > 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        /// <summary>
        /// Tells the device whether this relay uses local settings, based on whether it has its own
        /// load-shed rows.
        /// </summary>
        public void ExportUseLocalSettingsProperty()
        {
            // The flag is negated before conversion: a relay with its own rows sends 1, and one
            // using global settings sends 0.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, PortNumber, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.UseLocalBlinkWarnBlockTech, new byte[] { Convert.ToByte(!globalRelaySettingsAreBeingUsed()) }); // value bytes in big endian
        }

    }  // class
}
