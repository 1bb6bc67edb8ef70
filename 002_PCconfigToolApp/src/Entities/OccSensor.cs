/*
 * Maps an occupancy sensor between the local SQL Server Compact database and the lighting
 * controller. The static lookups (GetAvailableOccSensors and both GetOccSensor overloads) build
 * instances from OccupancySensor rows joined to AIBoard, and read the partial on/off columns only
 * when Project.Current.isPartialOnOffAvailable is set. Create, Save, Delete and the area methods
 * pair controller writes through CommunicationMgr with DBMgr statements, and in most of them the
 * device is written before the database. The Relays, DRCRelays and Groups properties load
 * link-table rows into sorted lists keyed by description plus id, and the Assign/Unassign...Local
 * overrides edit those link tables.
 */
using System;
using System.Data.SqlServerCe;
using System.Data;
using System.Collections.Generic;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// An occupancy sensor attached to one port of an AI board, identified on the controller by
    /// Subnet, NodeId and Port; the board id itself is not kept on the object, only its Subnet and
    /// NodeId.
    /// </summary>
    public class OccSensor : Device
    {
        /// <summary>
        /// Holds the list built by the most recent read of Relays; each read replaces it with a
        /// fresh query result, so it is not a cache.
        /// </summary>
        private System.Collections.Generic.SortedList<string, Relay> relays;
        /// <summary>
        /// Holds the list built by the most recent read of DRCRelays; like relays, it is rebuilt on
        /// every read.
        /// </summary>
        private SortedList<string, DRCRelay> drcRelays;
        /// <summary>
        /// The only lazily cached link list: it is loaded on the first read of Groups and then kept
        /// and edited in place by AssignGroupLocal, UnassignGroupLocal and UnAssignFromArea.
        /// </summary>
        private SortedList<string, Group> groups;

        /// <summary>
        /// Database key; the lookups read it from a smallint column and Create takes it from
        /// DBMgr.GetNextKey, and it is sent to the database as the sensor's id in every link-table
        /// statement.
        /// </summary>
        public override int Id { get; set; }

        /// <summary>
        /// Optional id sent to the device as a two-byte metadata value by Export; when null, Export
        /// sends 1 instead.
        /// </summary>
        public override short? UserDefinedId { get; set; }

        public override string Description { get; set; }

        /// <summary>
        /// Stored in the OffDelay column but exported to the OCCSENSOR_ONDELAY subproperty; Create
        /// turns null into 0, while Save passes a null straight to the database.
        /// </summary>
        public byte? Delay { get; set; }

        public override byte Subnet { get; set; }

        public override byte NodeId { get; set; }

        public override byte Port { get; set; }

        public override DeviceType Type { get; set; }

        public override string TypeDescription
        {
            get;
            set;
        }

        /// <summary>
        /// Slot of this sensor in the area's embedded device table; set by AssignToArea and by the
        /// parameterless UnAssignFromArea, and used by UnAssignFromArea(Area) to clear that slot on
        /// the controller.
        /// </summary>
        public byte EntryNumber { get; set; }

        /// <summary>
        /// Treated as a 0–100 level: Export scales it by 2.55 into a byte, so 100 becomes 255 and
        /// values above 100 fall outside a byte's range.
        /// </summary>
        public byte InitialLevel { get; set; }

        /// <summary>
        /// Only loaded by the lookups and written by Save when isPartialOnOffAvailable is set;
        /// otherwise it stays at its default of 0 on objects built here.
        /// </summary>
        public byte PartialOnLevel { get; set; }

        public byte PartialOffLevel { get; set; }

        /// <summary>
        /// Returns the decimal text of the OccupancySensor enum's byte value followed by one space
        /// character.
        /// </summary>
        public static string GetOccupancySensorTypeString()
        {
            return ((byte)DeviceType.OccupancySensor).ToString() + ' ';
        }

        /// <summary>
        /// Runs the query on every read rather than caching, so callers always see the current
        /// OccSensorRelays rows, at the cost of a database round trip per access.
        /// </summary>
        public override SortedList<string, Relay> Relays
        {
            get
            {
                // Joins the link table to Relay and RelayPanel so each relay carries its panel
                // description and bus address; rows come back ordered by subnet, node and
                // description.
                string sql = @"SELECT Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, 
                                          RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, 
                                          LumacanSubnet, LumacanNodeId,
                                          BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay,
                                          IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime
                                   FROM     Relay INNER JOIN
                                            OccSensorRelays ON OccSensorRelays.RelayId = Relay.RelayId INNER JOIN
	                                        RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId
                                   WHERE    OccSensorRelays.OccupancySensorId = @OccSensorId
                                   ORDER BY LumacanSubnet, LumacanNodeId, RelayDescription";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@occSensorId", this.Id) };
                System.Collections.Generic.List<Relay> relaysFound = new System.Collections.Generic.List<Relay>();

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    while (rdr.Read())
                    {
                        // Nullable columns map in two ways: the blink and on/off relay fields use
                        // 'as' so DBNull becomes null, while pulse times fall back to 50 and 30
                        // and IsPulse and IsNormal to false.
                        relaysFound.Add(new Relay()
                        {
                            Id = (int)rdr["RelayId"],
                            PortNumber = (byte)rdr["RelayPortNumber"],
                            Channel = (int)rdr["RelayChannel"],
                            Description = (rdr["RelayDescription"] == DBNull.Value ? String.Empty : ((string)rdr["RelayDescription"]).Trim()),
                            Type = (byte)rdr["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)rdr["RelayType"]),
                            RelayPanelId = (short)rdr["RelayPanelId"],
                            RelayPanelDescription = (rdr["RelayPanelDescription"] == DBNull.Value ? String.Empty : ((string)rdr["RelayPanelDescription"]).Trim()),
                            Subnet = (byte)rdr["LumacanSubnet"],
                            NodeId = (byte)rdr["LumacanNodeId"],
                            BlinkWarnEnabled = rdr["BlinkWarnEnabled"] as Nullable<bool>,
                            BlinkOverride = rdr["BlinkOvrd"] as Nullable<byte>,
                            BlinkTime = rdr["BlinkTime"] as Nullable<byte>,
                            Emergency = rdr["Emergency"] as Nullable<byte>,
                            BlinkDelay = rdr["BlinkDelay"] as Nullable<byte>,
                            OFFPulseTime = (rdr["OFFPulseTime"] == DBNull.Value ? 50 : (int)rdr["OFFPulseTime"]),
                            OffRelay = rdr["OffRelay"] as Nullable<bool>,
                            ONPulseTime = (rdr["ONPulseTime"] == DBNull.Value ? 30 : (int)rdr["ONPulseTime"]),
                            OnRelay = rdr["OnRelay"] as Nullable<bool>,
                            IsPulse = (rdr["IsPulse"] != DBNull.Value ? (bool)rdr["IsPulse"] : false),
                            IsNormal = (rdr["IsNormal"] != DBNull.Value ? (bool)rdr["IsNormal"] : false),                            
                        });
                    }
                    rdr.Close();
                }

                // The key is Description followed by Id, e.g. "Hall" and 12 give "Hall12";
                // SortedList.Add throws on a repeated key, and the list sorts by this text rather
                // than by the query's ORDER BY.
                this.relays = new System.Collections.Generic.SortedList<string, Relay>();
                foreach (Relay relayFound in relaysFound)
                {
                    // UnassignRelayLocal removes entries with this same Description + Id key, so
                    // the two must be built identically.
                    this.relays.Add(relayFound.Description + relayFound.Id, relayFound);
                }
                return this.relays;
            }
        }

        /// <summary>
        /// Re-queries on every read, like Relays, and replaces the drcRelays field with a new list
        /// each time.
        /// </summary>
        public override SortedList<string, DRCRelay> DRCRelays
        {
            get
            {
                string sql = @"SELECT   DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, 
                                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,
                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,
                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN
                                            OccSensorDRCRelays ON OccSensorDRCRelays.DRCRelayId = DRCRelay.DRCRelayId INNER JOIN
	                                        DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   WHERE    OccSensorDRCRelays.OccupancySensorId = @OccSensorId
                                   ORDER BY DRCSubnet, DRCNodeId, DRCRelayDescription";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@OccSensorId", this.Id) };
                System.Collections.Generic.List<DRCRelay> drcRelaysFound = new System.Collections.Generic.List<DRCRelay>();

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    // The reader is checked for null before each Read and before Close, so a null
                    // reader from DBMgr.GetQueryReader yields an empty list here.
                    while (rdr != null && rdr.Read())
                    {
                        // Missing columns take fixed defaults: the boolean flags become true on
                        // NULL, blink values 4, 5 and 1, dimming max 100 with cut-off and min 0,
                        // partial levels 50 and demand-response signals 15.
                        drcRelaysFound.Add(new DRCRelay()
                        {
                            Id = (short)rdr["DRCRelayId"],
                            DRCSmartPackId = (short)rdr["DRCSmartPackId"],
                            Subnet = (byte)rdr["DRCSubnet"],
                            NodeId = (byte)rdr["DRCNodeId"],
                            Channel = (int)rdr["DRCRelayChannel"],
                            RelayPanelDescription = ("DRD07@" + ((byte)rdr["DRCSubnet"]) + ":" + ((byte)rdr["DRCNodeId"])),
                            DRCSmartPackDescription = ("DRD07@" + ((byte)rdr["DRCSubnet"]) + ":" + ((byte)rdr["DRCNodeId"])),
                            Description = (rdr["DRCRelayDescription"] == DBNull.Value ? string.Empty : ((string)rdr["DRCRelayDescription"]).Trim()),
                            BlinkWarnEnabled = rdr["BlinkWarnEnabled"] == DBNull.Value || ((bool)rdr["BlinkWarnEnabled"]),
                            BlinkOverrideTime = (rdr["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)rdr["BlinkOvrd"]),
                            BlinkTime = (rdr["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)rdr["BlinkTime"]),
                            BlinkDelayTime = (rdr["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)rdr["BlinkDelay"]),
                            DeviceOperationConfiguration = rdr["AnalogOperationEnabled"] == DBNull.Value || ((bool)rdr["AnalogOperationEnabled"]),
                            PortDimmingMaxLevel = (rdr["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)rdr["DimmingMax"]),
                            PortDimmingCutOffLevel = (rdr["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)rdr["DimmingCutOff"]),
                            PortDimmingMinLevel = (rdr["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)rdr["DimmingMin"]),
                            PortPartialOnLevel = (rdr["PartialOn"] == DBNull.Value ? (byte)50 : (byte)rdr["PartialOn"]),
                            PortPartialOffLevel = (rdr["PartialOff"] == DBNull.Value ? (byte)50 : (byte)rdr["PartialOff"]),
                            PortDemandResponeEnabled = (rdr["DemandResponseEnabled"] == DBNull.Value || ((bool)rdr["DemandResponseEnabled"])),
                            DemandResponseSignal1 = (rdr["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)rdr["DRSignal1"]),
                            DemandResponseSignal2 = (rdr["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)rdr["DRSignal2"]),
                            DemandResponseSignal3 = (rdr["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)rdr["DRSignal3"]),
                            UseSystemDefaults = rdr["UseSystemDefaults"] == DBNull.Value || ((bool)rdr["UseSystemDefaults"]),
                        });
                    }
                    if (rdr != null)
                        rdr.Close();
                }

                this.drcRelays = new System.Collections.Generic.SortedList<string, DRCRelay>();
                foreach (DRCRelay drcRelayFound in drcRelaysFound)
                {
                    // Unlike Relays, a repeated Description + Id key is skipped here, so the first
                    // row with that key wins instead of Add throwing.
                    if(!this.drcRelays.ContainsKey(drcRelayFound.Description + drcRelayFound.Id))
                        this.drcRelays.Add(drcRelayFound.Description + drcRelayFound.Id, drcRelayFound);
                }
                return this.drcRelays;
            }
        }

        /// <summary>
        /// Loads once and then returns the same list instance, so later changes to
        /// OccupancySensorGroups are only seen through the in-place edits made by the methods of
        /// this class.
        /// </summary>
        public override SortedList<string, Group> Groups
        {
            get
            {
                if (this.groups == null)
                {
                    string sql = @"SELECT Groups.GroupId, GroupDescription, IsDimmingGroup
                                   FROM   Groups INNER JOIN
                                          OccupancySensorGroups ON OccupancySensorGroups.GroupId = Groups.GroupId
                                   WHERE  OccupancySensorGroups.OccupancySensorId = @OccSensorId";
                    List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@OccSensorId", this.Id) };
                    System.Collections.Generic.List<Group> groupsFound = new System.Collections.Generic.List<Group>();

                    using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                    {
                        while (rdr.Read())
                        {
                            groupsFound.Add(new Group()
                            {
                                Id = (short)rdr["GroupId"],
                                Description = (rdr["GroupDescription"] == DBNull.Value ? string.Empty : ((string)rdr["GroupDescription"]).Trim()),
                                IsDimmingGroup = (bool)rdr["IsDimmingGroup"],
                            });
                        }
                        rdr.Close();
                    }
                    
                    this.groups = new System.Collections.Generic.SortedList<string, Group>();
                    foreach (Group groupFound in groupsFound)
                    {
                        // Uses the same Description + Id key as Relays; a repeated key makes Add
                        // throw, since there is no ContainsKey guard here.
                        this.groups.Add(groupFound.Description + groupFound.Id, groupFound);
                    }
                }
                return this.groups;
            }
        }

        /// <summary>
        /// Returns sensors that appear in no area, found by excluding every DeviceId listed in
        /// AreaDevices under the occupancy-sensor device type; an empty list means every sensor is
        /// assigned.
        /// </summary>
        public static List<OccSensor> GetAvailableOccSensors()
        {
            List<OccSensor> assignableOccSensors = new List<OccSensor>();

            // Both branches differ only in whether PartialOnLevel and PartialOffLevel are
            // selected; without the feature those properties stay 0 on the returned objects.
            if (Project.Current.isPartialOnOffAvailable)
            {
                // The device type is concatenated into the SQL as its numeric value; it comes from
                // the enum, not from user input, and the query takes no parameters.
                string sql = @"SELECT OccupancySensorId, UserDefinedId, OccupancySensorDescription,
	                              LumaCANSubnet, LumaCANNodeId, AIPort, OccSensorType, InitialOnLevel,
                                  PartialOnLevel, PartialOffLevel
                           FROM   OccupancySensor INNER JOIN 
	                              AIBoard ON OccupancySensor.AIBoardId = AIBoard.AIBoardId
                           WHERE  OccupancySensorId NOT IN (SELECT DeviceId 
                                                            FROM AreaDevices
                                                            WHERE DeviceType = " + (byte)DeviceType.OccupancySensor + ")";

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
                {
                    while (rdr.Read())
                        assignableOccSensors.Add(new OccSensor()
                        {
                            Id = (short)rdr["OccupancySensorId"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = (rdr["OccupancySensorDescription"] == DBNull.Value ? string.Empty : ((string)rdr["OccupancySensorDescription"]).Trim()),
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                            PartialOnLevel = (byte)rdr["PartialOnLevel"],
                            PartialOffLevel = (byte)rdr["PartialOffLevel"],
                        });
                    rdr.Close();
                }
            }
            else
            {
                string sql = @"SELECT OccupancySensorId, UserDefinedId, OccupancySensorDescription,
	                              LumaCANSubnet, LumaCANNodeId, AIPort, OccSensorType, InitialOnLevel
                           FROM   OccupancySensor INNER JOIN 
	                              AIBoard ON OccupancySensor.AIBoardId = AIBoard.AIBoardId
                           WHERE  OccupancySensorId NOT IN (SELECT DeviceId 
                                                            FROM AreaDevices
                                                            WHERE DeviceType = " + (byte)DeviceType.OccupancySensor + ")";

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
                {
                    while (rdr.Read())
                        assignableOccSensors.Add(new OccSensor()
                        {
                            Id = (short)rdr["OccupancySensorId"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = (rdr["OccupancySensorDescription"] == DBNull.Value ? string.Empty : ((string)rdr["OccupancySensorDescription"]).Trim()),
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                        });
                    rdr.Close();
                }
            }

            return assignableOccSensors;
        }

        /// <summary>
        /// Returns null when no row has this id; if a row exists, only the first is read.
        /// </summary>
        public static OccSensor GetOccSensor(short occSensorId)
        {
            OccSensor occSensor = null;

            if (Project.Current.isPartialOnOffAvailable)
            {
                string sql = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, OccupancySensorDescription, 
                                  OccSensorType, OffDelay, LumaCANSubnet, LumaCANNodeId, InitialOnLevel,
                                  PartialOnLevel, PartialOffLevel
                           FROM   OccupancySensor INNER JOIN	
	                              AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId
                           WHERE  OccupancySensorId = @occSensorId";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@occSensorId", occSensorId) };

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    if (rdr.Read())
                    {
                        occSensor = new OccSensor()
                        {
                            Id = occSensorId,
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = ((string)rdr["OccupancySensorDescription"]).Trim(),
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            Delay = rdr["OffDelay"] as Nullable<byte>,
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                            PartialOnLevel = (byte)rdr["PartialOnLevel"],
                            PartialOffLevel = (byte)rdr["PartialOffLevel"],
                        };
                    }
                    rdr.Close();
                }
            }
            else
            {
                string sql = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, OccupancySensorDescription, 
                                  OccSensorType, OffDelay, LumaCANSubnet, LumaCANNodeId, InitialOnLevel
                           FROM   OccupancySensor INNER JOIN	
	                              AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId
                           WHERE  OccupancySensorId = @occSensorId";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@occSensorId", occSensorId) };

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    if (rdr.Read())
                    {
                        occSensor = new OccSensor()
                        {
                            Id = occSensorId,
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = ((string)rdr["OccupancySensorDescription"]).Trim(),
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            Delay = rdr["OffDelay"] as Nullable<byte>,
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                        };
                    }
                    rdr.Close();
                }
            }

            return occSensor;
        }

        /// <summary>
        /// Finds the sensor wired to a given board address and port; returns null when nothing
        /// matches, and reads only the first row if several do, with no ORDER BY to fix which one.
        /// </summary>
        public static OccSensor GetOccSensor(byte AISubnet, byte AINodeId, byte AIPort)
        {
            OccSensor occSensor = null;

            if (Project.Current.isPartialOnOffAvailable)
            {
                string sql = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, OccupancySensorDescription, 
                                  OccSensorType, OffDelay, LumaCANSubnet, LumaCANNodeId, InitialOnLevel,
                                  PartialOnLevel, PartialOffLevel
                           FROM   OccupancySensor INNER JOIN	
                                  AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId
                           WHERE  LumaCANSubnet = @subnet AND
	                              LumaCANNodeId = @nodeId AND
	                              AIPort = @port";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { 
                    new SqlCeParameter("@subnet", AISubnet),
                    new SqlCeParameter("@nodeId", AINodeId),
                    new SqlCeParameter("@port", AIPort)
                };

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    if (rdr.Read())
                    {
                        occSensor = new OccSensor()
                        {
                            Id = (short)rdr["Id"],
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = ((string)rdr["OccupancySensorDescription"]).Trim(),
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            Delay = rdr["OffDelay"] as Nullable<byte>,
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                            PartialOnLevel = (byte)rdr["PartialOnLevel"],
                            PartialOffLevel = (byte)rdr["PartialOffLevel"],
                        };
                    }
                    rdr.Close();
                }
            }
            else
            {
                string sql = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, OccupancySensorDescription, 
                                  OccSensorType, OffDelay, LumaCANSubnet, LumaCANNodeId, InitialOnLevel
                           FROM   OccupancySensor INNER JOIN	
                                  AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId
                           WHERE  LumaCANSubnet = @subnet AND
	                              LumaCANNodeId = @nodeId AND
	                              AIPort = @port";
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { 
                    new SqlCeParameter("@subnet", AISubnet),
                    new SqlCeParameter("@nodeId", AINodeId),
                    new SqlCeParameter("@port", AIPort)
                };

                using (SqlCeDataReader rdr = PCconfigToolApp.DataAccess.DBMgr.GetQueryReader(sql, parms))
                {
                    if (rdr.Read())
                    {
                        occSensor = new OccSensor()
                        {
                            Id = (short)rdr["Id"],
                            Subnet = (byte)rdr["LumaCANSubnet"],
                            NodeId = (byte)rdr["LumaCANNodeId"],
                            Port = (byte)rdr["AIPort"],
                            UserDefinedId = rdr["UserDefinedId"] as Nullable<short>,
                            Description = ((string)rdr["OccupancySensorDescription"]).Trim(),
                            Type = (DeviceType)(byte)rdr["OccSensorType"],
                            Delay = rdr["OffDelay"] as Nullable<byte>,
                            InitialLevel = (byte)rdr["InitialOnLevel"],
                        };
                    }
                    rdr.Close();
                }
            }
            return occSensor;
        }

        /// <summary>
        /// Creates a sensor without partial levels: the object keeps its partial levels at 0, while
        /// the inserted row stores the literal 50 for both PartialOnLevel and PartialOffLevel.
        /// </summary>
        public static OccSensor Create(AIBoard aiBoard, byte port, string description, byte? offDelay, short? userDefinedId, DeviceType occSensorType, byte initialLevel)
        {
            // The next key comes from DBMgr.GetNextKey over the existing ids in ascending order,
            // with 1 passed as its first argument; the result is used both on the device path and
            // in the insert.
            int occSensorId = DBMgr.GetNextKey(1, "SELECT OccupancySensorId FROM OccupancySensor ORDER BY OccupancySensorId", new System.Collections.Generic.List<SqlCeParameter>());

            OccSensor occSensor = new OccSensor()
            {
                Id = occSensorId,
                Subnet = aiBoard.Subnet,
                NodeId = aiBoard.NodeId,
                Port = port,
                Description = description,
                Delay = (offDelay == null ? (byte)0 : offDelay),
                UserDefinedId = userDefinedId,
                Type = occSensorType,
                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(occSensorType),
                InitialLevel = initialLevel,
            };
            // Export runs before the INSERT, so the controller is configured first; while
            // ConfigurationMgr.isImportProcessing is set, only the database row is written.
            if (!ConfigurationMgr.isImportProcessing)
                Export(occSensor);

            string sql = @"INSERT INTO OccupancySensor (OccupancySensorId, AIBoardId, AIPort, 
                                                        OccupancySensorDescription, OffDelay, UserDefinedId, 
                                                        OccSensorType, InitialOnLevel, PartialOnLevel,
                                                        PartialOffLevel)
                           VALUES (@OccupancySensorId, @AIBoardId, @AIPort, @OccupancySensorDescription, 
                                   @OffDelay, @UserDefinedId, @OccSensorType, @InitialOnLevel, 50,
                                   50)";
            // ExecNonQuery receives parallel lists, so the names here and the values in vals must
            // stay in the same order and have the same count.
            System.Collections.Generic.List<string> parms = new System.Collections.Generic.List<string>
            {
                "@OccupancySensorId",
                "@AIBoardId",
                "@AIPort",
                "@OccupancySensorDescription",
                "@OffDelay",
                "@UserDefinedId",
                "@OccSensorType",
                "@InitialOnLevel",
            };

            System.Collections.Generic.List<Object> vals = new System.Collections.Generic.List<object>();
            vals.Add(occSensorId);
            vals.Add(aiBoard.Id);
            vals.Add(port);
            vals.Add(description);
            // Repeats the same null-to-0 rule used for Delay so the stored OffDelay matches what
            // Export sent.
            vals.Add(offDelay == null ? (byte)0 : offDelay);
            vals.Add(userDefinedId);
            vals.Add(occSensorType);
            vals.Add(initialLevel);

            DBMgr.ExecNonQuery(sql, parms, vals);
            return occSensor;
        }

        /// <summary>
        /// Same sequence as the other Create overload, but the caller supplies both partial levels
        /// and they are stored on the object and in the row.
        /// </summary>
        public static OccSensor Create(AIBoard aiBoard, byte port, string description, byte? offDelay, short? userDefinedId, DeviceType occSensorType, 
            byte initialLevel, byte partialOnLevel, byte partialOffLevel)
        {
            // Key selection is identical to the other overload; two creates running at the same
            // time would both read the same current maximum.
            int occSensorId = DBMgr.GetNextKey(1, "SELECT OccupancySensorId FROM OccupancySensor ORDER BY OccupancySensorId", new System.Collections.Generic.List<SqlCeParameter>());

            OccSensor occSensor = new OccSensor()
            {
                Id = occSensorId,
                Subnet = aiBoard.Subnet,
                NodeId = aiBoard.NodeId,
                Port = port,
                Description = description,
                Delay = (offDelay == null ? (byte)0 : offDelay),
                UserDefinedId = userDefinedId,
                Type = occSensorType,
                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(occSensorType),
                InitialLevel = initialLevel,
                PartialOnLevel = partialOnLevel,
                PartialOffLevel = partialOffLevel,
            };
            // The object's partial levels are set before Export, so when isPartialOnOffAvailable
            // is on the device receives the caller's values.
            if (!ConfigurationMgr.isImportProcessing)
                Export(occSensor);

            string sql = @"INSERT INTO OccupancySensor (OccupancySensorId, AIBoardId, AIPort, 
                                                        OccupancySensorDescription, OffDelay, UserDefinedId, 
                                                        OccSensorType, InitialOnLevel, PartialOnLevel,
                                                        PartialOffLevel)
                           VALUES (@OccupancySensorId, @AIBoardId, @AIPort, @OccupancySensorDescription, 
                                   @OffDelay, @UserDefinedId, @OccSensorType, @InitialOnLevel, @PartialOnLevel,
                                   @PartialOffLevel)";
            System.Collections.Generic.List<string> parms = new System.Collections.Generic.List<string>
            {
                "@OccupancySensorId",
                "@AIBoardId",
                "@AIPort",
                "@OccupancySensorDescription",
                "@OffDelay",
                "@UserDefinedId",
                "@OccSensorType",
                "@InitialOnLevel",
                "@PartialOnLevel",
                "@PartialOffLevel",
            };

            // The order must match the ten names above, ending with the two partial levels.
            System.Collections.Generic.List<Object> vals = new System.Collections.Generic.List<object>();
            vals.Add(occSensorId);
            vals.Add(aiBoard.Id);
            vals.Add(port);
            vals.Add(description);
            vals.Add(offDelay == null ? (byte)0 : offDelay);
            vals.Add(userDefinedId);
            vals.Add(occSensorType);
            vals.Add(initialLevel);
            vals.Add(partialOnLevel);
            vals.Add(partialOffLevel);
            DBMgr.ExecNonQuery(sql, parms, vals);
            return occSensor;
        }

        /// <summary>
        /// Pushes the whole sensor configuration to the controller at Subnet, NodeId and Port:
        /// device type, delay, enable flag, levels, time and metadata (id, description, curve
        /// family), each as a separate write.
        /// </summary>
        public static void Export(OccSensor occ)
        {
            // Sends a fixed device-type byte and, two writes later, a fixed enable byte of 1;
            // neither depends on the sensor's fields.
            CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_DEVICETYPE, new byte[] { 2 });
            CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSENSOR_ONDELAY, new byte[] { occ.Delay != null ? occ.Delay.GetValueOrDefault() : (byte)0 });
            CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSENSOR_ENABLED, new byte[] { 1 });
            // Converts the 0–100 level to 0–255 with banker's rounding: 50 gives 127.5, which
            // rounds to 128, and 100 gives exactly 255.
            CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSENSOR_INITIAL_LEVEL, 
                new byte[] { (byte)Math.Round(occ.InitialLevel * 2.55) });
            if (Project.Current.isPartialOnOffAvailable)
            {
                // The same subproperty is written twice; the leading byte 1 carries the partial-on
                // level and 2 the partial-off level, each scaled like the initial level.
                CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSENSOR_PARTIAL_LEVEL,
                    new byte[] { 1, (byte)Math.Round(occ.PartialOnLevel * 2.55) });
                CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSENSOR_PARTIAL_LEVEL,
                    new byte[] { 2, (byte)Math.Round(occ.PartialOffLevel * 2.55) });
            }
            // Sends the current time, as produced by CommunicationMgr.GetTimeBytes, after the
            // configuration values; every other method that changes device settings here ends with
            // the same write.
            CommunicationMgr.WriteDeviceConfigValue(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_TIME, CommunicationMgr.GetTimeBytes());
            // BitConverter gives the short's bytes in machine order, little-endian on common
            // hardware, and sending [1] then [0] puts them in big-endian order: 258 gives 02 01
            // and is sent as 01 02.
            byte[] deviceIdBytes = BitConverter.GetBytes(occ.UserDefinedId != null ? occ.UserDefinedId.GetValueOrDefault() : (short)1);
            CommunicationMgr.WriteSysConfigMetadataProp(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGMETADB_SUBPROP_DEVICEID, new byte[] { deviceIdBytes[1], deviceIdBytes[0] });
            // The description goes as null-terminated big-endian Unicode, matching the byte order
            // used for the device id.
            CommunicationMgr.WriteSysConfigMetadataProp(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGMETADB_SUBPROP_DEVICEDESCRIP, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(occ.Description));
            CommunicationMgr.WriteSysConfigMetadataProp(occ.Subnet, occ.NodeId, (byte)0x00, occ.Port, GSBackend.Constants.SYSCONFIGMETADB_SUBPROP_OCCSENSOR_CURVE_FAMILY, new byte[] { 0x01 });
        }

        /// <summary>
        /// Assigns the sensor to an area on the controller first and in the database last: it picks
        /// an entry slot, registers the device, pushes the area's schedules and the time, then
        /// calls ImportIntoArea.
        /// </summary>
        public void AssignToArea(Area areaToAssignTo)
        {
            string sql = @"SELECT EmbeddedDBEntryNumber 
                           FROM   AreaDevices 
                           WHERE  AreaId = @AreaId
                           ORDER BY EmbeddedDBEntryNumber";
            List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@AreaId", areaToAssignTo.Id) };
            // The slot comes from DBMgr.GetNextKey over the area's existing entry numbers, with 1
            // passed as its first argument, and is narrowed to a byte, so it must fit in 0–255.
            byte embeddedEntryNumber = (byte)DBMgr.GetNextKey(1, sql, parms);
            this.EntryNumber = embeddedEntryNumber;
            // The device is being assigned to the area, this will get imported into the db
            CommunicationMgr.UpdateAreaDevice((short)areaToAssignTo.Id, embeddedEntryNumber, this.Subnet, this.NodeId, this.Port, this.Type);

            // Sync up schedules with controller.  No sync up for vacations because ridiculous how lumacan does vacations
            // Also, blackout does not need sync'd up with controller
            List<byte> scheduleIds = new List<byte>();
            // Schedule ids are narrowed to bytes; an area with no schedules sends the single byte
            // 0x00 instead of an empty array.
            foreach (Schedule schedule in areaToAssignTo.Schedules.Values)
            {
                scheduleIds.Add((byte)schedule.Id);
            }
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port,
                GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSCHEDULES, scheduleIds.Count > 0 ? scheduleIds.ToArray() : new byte[] { 0x00 });

            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_TIME, CommunicationMgr.GetTimeBytes());

            // At this point write to database,
            ImportIntoArea(areaToAssignTo, embeddedEntryNumber);
        }

        /// <summary>
        /// Records the assignment only in the database and in the area's OccSensors collection,
        /// without any controller write; AssignToArea calls it after the device is already
        /// configured.
        /// </summary>
        public void ImportIntoArea(Area areaToAssignTo, byte embeddedEntryNumber)
        {
            string sql = @"INSERT INTO AreaDevices (AreaId, DeviceId, DeviceType, EmbeddedDBEntryNumber)
                           VALUES (@AreaId, @DeviceId, @DeviceType, @EmbeddedDBEntryNumber)";
            List<string> parms = new List<string>() { "@AreaId", "@DeviceId", "@DeviceType", "@EmbeddedDBEntryNumber" };
            // DeviceType is stored as the occupancy-sensor code, which is what
            // GetAvailableOccSensors filters on to hide assigned sensors.
            List<object> vals = new List<object>() { (short)areaToAssignTo.Id, (short)this.Id, (byte)DeviceType.OccupancySensor, embeddedEntryNumber };
            DBMgr.ExecNonQuery(sql, parms, vals);
            areaToAssignTo.OccSensors.Add(this);
        }

        /// <summary>
        /// Looks up the area that currently holds this sensor and does nothing when there is none;
        /// otherwise it copies that area's EntryNumber onto the sensor, because the overload below
        /// clears the controller slot using this.EntryNumber.
        /// </summary>
        public void UnAssignFromArea()
        {
            Area areaAssignedTo = Area.GetAreaDeviceAssignedTo(this);
            if (areaAssignedTo == null)
                return;
            EntryNumber = areaAssignedTo.EntryNumber;
            UnAssignFromArea(areaAssignedTo);
        }

        /// <summary>
        /// Reverses an assignment: clears the area slot on the controller with zero address and an
        /// Undefined type, empties the sensor's schedules, calls ClearChannelsAndGroups, writes the
        /// time, then deletes the AreaDevices row and every relay, DRC relay and group link of this
        /// sensor.
        /// </summary>
        public void UnAssignFromArea(Area areaToUnassignFrom)
        {
            // Delete device from area in atrium
            CommunicationMgr.UpdateAreaDevice((short)areaToUnassignFrom.Id, this.EntryNumber, (byte)0x00, (byte)0x00, (byte)0x00, DeviceType.Undefined);
            // Disable device sensor, remove from schedules
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSCHEDULES, new byte[] { 0x00 });
            // Runs while the link rows still exist in the database, before the DELETE statements
            // below remove them.
            ClearChannelsAndGroups();
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_TIME, CommunicationMgr.GetTimeBytes());

            // At this point delete from database
            string sql = @"DELETE AreaDevices 
                           WHERE  DeviceId = @OccupancySensorId AND
                                  AreaId = @areaId AND
                                  DeviceType = @deviceType";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@areaId", "@deviceType" };
            List<object> vals = new List<object>() { this.Id, areaToUnassignFrom.Id, (byte)DeviceType.OccupancySensor };
            DBMgr.ExecNonQuery(sql, parms, vals);
            
            sql = @"DELETE OccSensorRelays WHERE OccupancySensorId = @id";
            parms = new List<string>() { "@id" };
            vals = new List<object>() { this.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            // Relays re-queries on read, so this clears the list just loaded after the delete
            // rather than any stored state.
            this.Relays.Clear();

            sql = @"DELETE OccSensorDRCRelays WHERE OccupancySensorId = @id";
            parms = new List<string>() { "@id" };
            vals = new List<object>() { this.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            this.DRCRelays.Clear();

            sql = @"DELETE OccupancySensorGroups WHERE OccupancySensorId = @id";
            // Reuses the "@id" name and this.Id value from the DRC relay delete, which match this
            // statement too.
            DBMgr.ExecNonQuery(sql, parms, vals);
            // Groups is the cached list, so clearing it is what keeps later reads of Groups
            // consistent with the deleted rows.
            this.Groups.Clear();

            areaToUnassignFrom.OccSensors.Remove(this);
        }

        /// <summary>
        /// Pushes the current settings to the controller with Export and then updates the row; if
        /// Export throws, the database is left unchanged.
        /// </summary>
        public void Save()
        {
            Export(this);

            if (Project.Current.isPartialOnOffAvailable)
            {
                string sql = @"UPDATE OccupancySensor 
                           SET    UserDefinedId = @userDefinedId, 
                                  OccupancySensorDescription = @occSensorDescription, 
                                  InitialOnLevel = @InitialOnLevel,
                                  OffDelay = @delay,
                                  PartialOnLevel = @PartialOnLevel,
                                  PartialOffLevel = @PartialOffLevel 
                           WHERE  OccupancySensorId = @occSensorId";
                // Names and values are matched by position, so both lists must keep the same
                // seven-entry order ending with the id.
                List<string> parms = new List<string>() { "@userDefinedId", "@occSensorDescription", "@InitialOnLevel", "@delay", "@PartialOnLevel", "@PartialOffLevel", "@occSensorId" };
                List<object> vals = new List<object>() { this.UserDefinedId, this.Description, this.InitialLevel, this.Delay, this.PartialOnLevel, this.PartialOffLevel, this.Id };
                DBMgr.ExecNonQuery(sql, parms, vals);
            }
            else
            {
                // Without the partial feature only id, description, initial level and delay are
                // saved, leaving the stored partial levels as they were.
                string sql = @"UPDATE OccupancySensor 
                           SET    UserDefinedId = @userDefinedId, 
                                  OccupancySensorDescription = @occSensorDescription, 
                                  InitialOnLevel = @InitialOnLevel,
                                  OffDelay = @delay
                           WHERE  OccupancySensorId = @occSensorId";
                List<string> parms = new List<string>() { "@userDefinedId", "@occSensorDescription", "@InitialOnLevel", "@delay", "@occSensorId" };
                List<object> vals = new List<object>() { this.UserDefinedId, this.Description, this.InitialLevel, this.Delay, this.Id };
                DBMgr.ExecNonQuery(sql, parms, vals);
            }
        }

        /// <summary>
        /// Removes the device from the controller, then deletes only the OccupancySensor row; area
        /// and link rows are not touched by this method.
        /// </summary>
        public void Delete()
        {
            // delete from controller
            CommunicationMgr.DeleteDevice(this.Subnet, this.NodeId, this.Port);

            // At this point delete from database
            string sql = @"DELETE OccupancySensor
                           WHERE  OccupancySensorId = @OccupancySensorId";
            List<string> parms = new List<string>() { "@OccupancySensorId" };
            List<object> vals = new List<object>() { this.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
        }

        /// <summary>
        /// Inserts the link row only; no in-memory list needs updating because Relays reloads from
        /// the database on each read.
        /// </summary>
        public override void AssignRelayLocal(Relay relayToAssign)
        {
            string sql = @"INSERT INTO OccSensorRelays (OccupancySensorId, RelayId) 
                           VALUES (@OccupancySensorId, @relayid)";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@relayid" };
            List<object> vals = new List<object>() { this.Id, relayToAssign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
        }

        public override void UnassignRelayLocal(Relay relayToUnassign)
        {
            string sql = @"DELETE OccSensorRelays
                           WHERE  OccupancySensorId = @OccupancySensorId AND 
                                  RelayId = @relayId";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@relayId" };
            List<object> vals = new List<object>() { this.Id, relayToUnassign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            // Uses the same Description + Id key that the Relays getter builds, taken from the
            // relay passed in.
            this.Relays.Remove(relayToUnassign.Description + relayToUnassign.Id);
        }

        /// <summary>
        /// Like AssignRelayLocal, only the link table changes, since DRCRelays reloads on every
        /// read.
        /// </summary>
        public override void AssignDRCRelayLocal(DRCRelay drcRelayToAssign)
        {
            string sql = @"INSERT INTO OccSensorDRCRelays (OccupancySensorId, DRCRelayId) 
                           VALUES (@OccupancySensorId, @relayid)";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@relayid" };
            List<object> vals = new List<object>() { this.Id, drcRelayToAssign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
        }

        public override void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign)
        {
            string sql = @"DELETE OccSensorDRCRelays
                           WHERE  OccupancySensorId = @OccupancySensorId AND 
                                  DRCRelayId = @relayId";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@relayId" };
            List<object> vals = new List<object>() { this.Id, drcRelayToUnassign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            // The key must be the DRC relay's Description + Id, as built by the DRCRelays getter.
            this.DRCRelays.Remove(drcRelayToUnassign.Description + drcRelayToUnassign.Id);
        }

        public override void AssignGroupLocal(Group groupToAssign)
        {
            // Reads Groups before the INSERT so the cache is loaded without the new row; loading
            // it afterwards would already include this group, and the Add below would then throw
            // on the duplicate key.
            var grps = this.Groups;
            string sql = @"INSERT INTO OccupancySensorGroups (OccupancySensorId, GroupId) 
                           VALUES (@OccupancySensorId, @groupid)";
            List<string> parms = new List<string>() { "@OccupancySensorId", "@groupid" };
            List<object> vals = new List<object>() { this.Id, groupToAssign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            // Keeps the cached list in step with the inserted row; a group already linked would
            // make both the insert and this Add fail or repeat.
            this.Groups.Add(groupToAssign.Description + groupToAssign.Id, groupToAssign);
        }

        public override void UnassignGroupLocal(Group groupToUnassign)
        {
            string sql = @"DELETE OccupancySensorGroups
                           WHERE  OccupancySensorId = @occupancySensorid AND 
                                  GroupId = @groupid";
            List<string> parms = new List<string>() { "@occupancySensorid", "@groupid" };
            List<object> vals = new List<object>() { this.Id, groupToUnassign.Id };
            DBMgr.ExecNonQuery(sql, parms, vals);
            // Removes the group from the cached list with the same Description + Id key that the
            // Groups getter builds.
            this.Groups.Remove(groupToUnassign.Description + groupToUnassign.Id);
        }

        /// <summary>
        /// Replaces the sensor's schedule list on the controller only; nothing is written to the
        /// database, and ids are narrowed to bytes.
        /// </summary>
        public void AssignSchedules(IList<Schedule> schedules)
        {
            System.Collections.Generic.List<byte> scheduleIds = new System.Collections.Generic.List<byte>();
            foreach (Schedule schedule in schedules)
            {
                scheduleIds.Add((byte)schedule.Id);
            }

            // An empty list is sent as the single byte 0, the same value UnAssignFromArea writes
            // to detach the sensor from all schedules.
            if (scheduleIds.Count == 0)
                scheduleIds.Add(0);

            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port,
                GSBackend.Constants.SYSCONFIGDB_SUBPROP_OCCSCHEDULES, scheduleIds.ToArray());
            // The time is written after the schedules, the same order AssignToArea uses.
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0x00, this.Port, GSBackend.Constants.SYSCONFIGDB_SUBPROP_TIME, CommunicationMgr.GetTimeBytes());
        }
    }
}
