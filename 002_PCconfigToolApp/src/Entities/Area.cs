/*
 * Loads, creates, edits and deletes lighting-control areas stored in a SQL Server Compact
 * database, and mirrors each change to the field devices through CommunicationMgr. The Relays and
 * DRCRelays getters run their query again on every read and rebuild their fields. SwitchButtons,
 * OccSensors, LoadShedTriggers, Photocells and Schedules are read once into fields and then served
 * from memory. Static members build light Area objects whose device lists load only when first
 * touched. Outside import, the assign and unassign methods send their first device update before
 * the database row changes, and Project.currentProject flags decide which columns are read and
 * which load-shed flag is sent.
 */
#region USINGS

using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;
using PrinoNo;
using System.Text.RegularExpressions;
using static PrinoNo.LumaCANTranslate;
using System.Collections;

#endregion USINGS

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Represents an Area entity.
    /// </summary>
    public class Area : IEntityListItem
    {
        /// <summary>
        /// The Relays assigned to this Area.
        /// </summary>
        private SortedList<string, Relay> relays;
        /// <summary>
        /// The DRCRelay assigned to this Area.
        /// </summary>
        private SortedList<string, DRCRelay> drcRelays;
        /// <summary>
        /// The SwitchButtons assigned to this Area.
        /// </summary>
        private List<SwitchButton> switchButtons;
        /// <summary>
        /// The Occupancy sensors assigned to this Area.
        /// </summary>
        private List<OccSensor> occSensors;
        /// <summary>
        /// The Photocells assigned to this Area.
        /// </summary>
        private SortedList<string, Photocell> photocells;
        /// <summary>
        /// The Schedules assigned to this Area.
        /// </summary>
        private SortedList<int, Schedule> schedules;
        /// <summary>
        /// The LoadShedTriggers assigned to this Area
        /// </summary>
        private List<LoadShedTrigger> loadShedTriggers;

        #region PROPERTIES

        /// <summary>
        /// The ID of this Area.
        /// </summary>
        public int Id { get; set; }
        /// <summary>
        /// The Description of this Area.
        /// </summary>
        public string Description { get; set; }
        /// <summary>
        /// The Embedded database entry number of this Area.
        /// </summary>
        public byte EntryNumber { get; set; }
        /// <summary>
        /// Whether the Area is a Load Shed Area or not.
        /// </summary>
        public bool IsLoadShedArea { get; set; }
        /// <summary>
        /// Retrieve the Relays assigned to this Area.
        /// </summary>
        public SortedList<string, Relay> Relays
        {
            // Nothing is cached here. Every read runs the query again and replaces the relays
            // field with a new SortedList, so two reads return different list objects and each one
            // reflects the AreaRelays rows at that moment. Delete's countdown loop relies on this
            // fresh view. The schedule methods and the dimming checks pay one query for each read.
            get
            {
                // Because of the inner joins, a relay appears only if it has an AreaRelays row for
                // this area and also a matching RelayPanel row.
                string sql = @"SELECT   Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, 
                                            RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, 
                                            EmbeddedDBEntryNumber, LumacanSubnet, LumacanNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay,
                                            IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime
                                   FROM     Relay INNER JOIN
                                            AreaRelays ON AreaRelays.RelayId = Relay.RelayId INNER JOIN
	                                        RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId
                                   WHERE    AreaRelays.AreaId = @areaId";


                // The area's Id is bound as @areaId rather than pasted into the SQL text.
                List<SqlCeParameter> sqlParameters = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@areaId", this.Id)
                };
                
                // Rows are gathered into a plain list first, and keyed into the sorted list only
                // after the reader is finished.
                List<Relay> relaysinDB = new List<Relay>();
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParameters))
                {
                    // Plain casts such as (byte), (int) and (short) need the column to hold
                    // exactly that type with no NULL. Otherwise the unboxing throws
                    // InvalidCastException and the whole getter fails.
                    while (reader.Read())
                    {
                        // NULL handling by column: descriptions become empty strings, and the
                        // others are trimmed. The blink settings, Emergency, OnRelay and OffRelay
                        // stay null through as. OFFPulseTime falls back to 50 and ONPulseTime to
                        // 30. IsPulse and IsNormal read false unless the bit is set.
                        // TypeDescription is looked up from the same RelayType byte through
                        // ConfigurationMgr.
                        relaysinDB.Add(new Relay
                        {
                            Id = (int)reader["RelayId"],
                            PortNumber = (byte)reader["RelayPortNumber"],
                            Channel = (int)reader["RelayChannel"],
                            Description = reader["RelayDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayDescription"]).Trim(),
                            Type = (byte)reader["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)reader["RelayType"]),
                            RelayPanelId = (short)reader["RelayPanelId"],
                            RelayPanelDescription = reader["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayPanelDescription"]).Trim(),
                            EmbeddedNumber = (byte)reader["EmbeddedDBEntryNumber"],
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
                            IsPulse = (reader["IsPulse"] != DBNull.Value && (bool)reader["IsPulse"] == true),
                            IsNormal = (reader["IsNormal"] != DBNull.Value && (bool)reader["IsNormal"] == true)
                        });
                    }
                    reader.Close();
                }
                // The field is replaced rather than cleared. A later Remove in UnassignRelay
                // therefore touches only the list from the most recent read.
                relays = new SortedList<string, Relay>();
                foreach(Relay r in relaysinDB)
                {
                    try
                    {
                        // The key is the panel description, a space, then the relay description
                        // and Id run together. Panel "Panel A", relay "Hall" and Id 12 give "Panel
                        // A Hall12". The Id suffix keeps relays with the same name apart, and the
                        // list is ordered by this whole string, which starts with the panel
                        // description. The empty catch drops a row whose key is already present,
                        // and it swallows any other exception from Add too.
                        relays.Add(r.RelayPanelDescription + " " + r.Description + r.Id, r);
                    }
                    catch { }
                }
                return relays;
            }
        }
        /// <summary>
        /// Retrieve the DRCRelays assigned to this Area.
        /// </summary>
        public SortedList<string, DRCRelay> DRCRelays
        {
            // Same pattern as Relays: no caching, and a new drcRelays list on every read. If
            // DBMgr.GetQueryReader hands back a null reader, the while test and the guarded Close
            // let the getter return an empty list instead of throwing.
            get
            {
                // Rows come only for DRC relays that have an AreaDRCRelays row for this area and a
                // matching DRCSmartPack row. The selected DRCSmartPackDescription column is not
                // used by the mapping below.
                string sql = @"SELECT    DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, 
                                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,
                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,
                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                    FROM     DRCRelay INNER JOIN
                                            AreaDRCRelays ON AreaDRCRelays.DRCRelayId = DRCRelay.DRCRelayId INNER JOIN
                                            DRCSmartPack ON DRCRelay.DRCSmartPackId = DRCSmartPack.DRCSmartPackId
                                   WHERE    AreaDRCRelays.AreaId = @areaId";

                    List<SqlCeParameter> sqlParameters = new List<SqlCeParameter>()
                    {
                        new SqlCeParameter("@areaId", this.Id)
                    };


                    // Collected first, then keyed after the reader closes, as in Relays.
                    List<DRCRelay> drcRelaysinDB = new List<DRCRelay>();
                    // When a column is NULL the DRCRelay gets a fixed default. BlinkWarnEnabled,
                    // DeviceOperationConfiguration, PortDemandResponeEnabled and UseSystemDefaults
                    // become true. Blink override is 4, blink time 5 and blink delay 1. Dimming
                    // max is 100, cut-off and min are 0, partial on and off are 50, and each
                    // demand-response signal is 15. A NULL AnalogOperationEnabled therefore counts
                    // as dimming in areDimmingRelaysAssigned.
                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParameters))
                    {
                        // Logger writes one line for each row read, not once per call.
                        while (reader != null && reader.Read())
                        {
                            Logger.LogMessage("Getting Available DRCRelays");
                            // RelayPanelDescription and DRCSmartPackDescription are both built
                            // from subnet and node. Subnet 2 and node 15 give "DRD07@2:15".
                            // Keeping the two equal is what lets UnassignDRCRelay remove an entry
                            // by RelayPanelDescription while the key here is built from
                            // DRCSmartPackDescription.
                            drcRelaysinDB.Add(new DRCRelay
                            {
                                Id = (short)reader["DRCRelayId"],
                                DRCSmartPackId = (short)reader["DRCSmartPackId"],
                                Subnet = (byte)reader["DRCSubnet"],
                                NodeId = (byte)reader["DRCNodeId"],
                                Channel = (int)reader["DRCRelayChannel"],
                                RelayPanelDescription = "DRD07@" + (byte)reader["DRCSubnet"] + ":" + (byte)reader["DRCNodeId"],
			                    DRCSmartPackDescription = "DRD07@" + (byte)reader["DRCSubnet"] + ":" + (byte)reader["DRCNodeId"],
                                Description = reader["DRCRelayDescription"] == DBNull.Value ? string.Empty : ((string)reader["DRCRelayDescription"]).Trim(),
                                BlinkWarnEnabled = reader["BlinkWarnEnabled"] == DBNull.Value || (bool)reader["BlinkWarnEnabled"],
                                BlinkOverrideTime = reader["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)reader["BlinkOvrd"],
                                BlinkTime = reader["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)reader["BlinkTime"],
                                BlinkDelayTime = reader["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)reader["BlinkDelay"],
                                DeviceOperationConfiguration = reader["AnalogOperationEnabled"] == DBNull.Value || (bool)reader["AnalogOperationEnabled"],
                                PortDimmingMaxLevel = reader["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)reader["DimmingMax"],
                                PortDimmingCutOffLevel = reader["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)reader["DimmingCutOff"],
                                PortDimmingMinLevel = reader["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)reader["DimmingMin"],
                                PortPartialOnLevel = reader["PartialOn"] == DBNull.Value ? (byte)50 : (byte)reader["PartialOn"],
                                PortPartialOffLevel = reader["PartialOff"] == DBNull.Value ? (byte)50 : (byte)reader["PartialOff"],
                                PortDemandResponeEnabled = reader["DemandResponseEnabled"] == DBNull.Value || (bool)reader["DemandResponseEnabled"],
                                DemandResponseSignal1 = reader["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal1"],
                                DemandResponseSignal2 = reader["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal2"],
                                DemandResponseSignal3 = reader["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)reader["DRSignal3"],
                                UseSystemDefaults = reader["UseSystemDefaults"] == DBNull.Value || (bool)reader["UseSystemDefaults"]

                            });
                        }
                        if (reader != null)
                            reader.Close();
                    }
                    // As in Relays, the field is rebuilt on each read, and the empty catch skips
                    // any DRC relay whose key is already in the list.
                    drcRelays = new SortedList<string, DRCRelay>();
                    foreach (DRCRelay r in drcRelaysinDB)
                    {
                        try
                        {
                            // Key example: a smart pack at subnet 2, node 15, with relay "Lobby"
                            // and Id 7, gives "DRD07@2:15 Lobby7".
                            drcRelays.Add(r.DRCSmartPackDescription + " " + r.Description + r.Id, r);
                        }
                        catch { }
                    }
                return drcRelays;
            }
        }
        /// <summary>
        /// Retrieve the SwitchButtons assigned to this Area.
        /// </summary>
        public List<SwitchButton> SwitchButtons
        {
            // Cached: the query runs only while switchButtons is null. Buttons assigned or removed
            // through other objects after the first read do not show up on this Area instance. The
            // empty list is stored before the query, so an area with no buttons is not queried
            // again.
            get
            {
                if (switchButtons == null)
                {
                    switchButtons = new List<SwitchButton>();

                    // One result set covers two kinds of button. Low-voltage switch buttons are
                    // reached through their AIBoard. Digital switch buttons are aliased to the
                    // same column names, so one mapping reads both. The DeviceType filters paste
                    // type-code lists from SwitchButton into the SQL text, and for digital buttons
                    // the Port column is the button number. UNION drops identical rows, and ORDER
                    // BY sorts both halves together by subnet, node and button number.
                    string sql = @"SELECT LVSwitch.LVSwitchId AS SwitchId, LVSwitchButtonId AS Id, UserDefinedId, 
                                          AIBoardDescription AS InputDescription, ButtonNumber,
                                          LVSwitchButtonDescription AS ButtonDescription, LVSwitchType AS Type,
                                          LumaCANSubnet, LumaCANNodeId, AIPort AS Port, EmbeddedDBEntryNumber, 
                                          OffDelay, SwitchOverrideTime, InitialOnLevel
                                   FROM   LVSwitch INNER JOIN 
                                          AIBoard ON LVSwitch.AIBoardId = AIBoard.AIBoardId INNER JOIN
	                                      LVSwitchButton ON LVSwitch.LVSwitchId = LVSwitchButton.LVSwitchId INNER JOIN
                                          AreaDevices ON LVSwitchButtonId = DeviceId
                                   WHERE  AreaId = @AreaId AND
	                                      AreaDevices.DeviceType IN (" + SwitchButton.GetLVSwitchTypesString() + @")
                                   UNION
                                   SELECT DigitalSwitch.DigitalSwitchId AS SwitchId, DigitalSwitchButtonId AS Id, UserDefinedId, 
                                          DigitalSwitchDescription AS InputDescription, DigitalSwitchButtonNumber AS ButtonNumber,
                                          DigitalSwitchButtonDescription AS ButtonDescription, DSSwitchButtonType AS Type,
                                          LumaCANSubnet, LumaCANNodeId, DigitalSwitchButtonNumber AS Port, EmbeddedDBEntryNumber, 
                                          OffDelay, SwitchOverrideTime, InitialOnLevel
                                   FROM   DigitalSwitch INNER JOIN
                                          DigitalSwitchButton ON DigitalSwitch.DigitalSwitchId = DigitalSwitchButton.DigitalSwitchId INNER JOIN
                                          AreaDevices ON DigitalSwitchButtonId = DeviceId
                                   WHERE  AreaId = @AreaId AND
	                                      AreaDevices.DeviceType IN (" + SwitchButton.GetDSTypesString() + @")
                                   ORDER BY LumaCANSubnet, LumaCANNodeId, ButtonNumber";

                    // @AreaId is bound once and used by both halves of the UNION.
                    List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                                {
                                    new SqlCeParameter("@AreaId", this.Id)
                                };

                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                    {
                        while (reader.Read())
                        {
                            // Type is the stored byte cast to DeviceType. OffDelay,
                            // SwitchOverrideTime and UserDefinedId stay null when NULL.
                            // InitialOnLevel and the id and address columns must not be NULL for
                            // their casts to work.
                            switchButtons.Add(new SwitchButton
                            {
                                SwitchId = (short)reader["SwitchId"],
                                Id = (int)reader["Id"],
                                UserDefinedId = reader["UserDefinedId"] as short?,
                                Subnet = (byte)reader["LumaCANSubnet"],
                                NodeId = (byte)reader["LumaCANNodeId"],
                                Description = reader["ButtonDescription"] == DBNull.Value ? string.Empty : ((string)reader["ButtonDescription"]).Trim(),
                                InputDescription = reader["InputDescription"] == DBNull.Value ? string.Empty : ((string)reader["InputDescription"]).Trim(),
                                Number = (byte)reader["ButtonNumber"],
                                Type = (DeviceType)(byte)reader["Type"],
                                Delay = reader["OffDelay"] as int?,
                                Port = (byte)reader["Port"],
                                EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                SwitchOverrideTime = reader["SwitchOverrideTime"] as byte?,
                                InitialLevel = (byte)reader["InitialOnLevel"]
                            });
                        }
                        reader.Close();
                    }
                    
                }
                return switchButtons;
            }
        }
        /// <summary>
        /// Retrieve the Occupancy Sensors assigned to this Area.
        /// </summary>
        public List<OccSensor> OccSensors
        {
            // Cached like SwitchButtons. Project.Current.isPartialOnOffAvailable picks the query
            // only on the first read, so a later change to that flag does not reload the list.
            get
            {
                if (occSensors == null)
                {
                    occSensors = new List<OccSensor>();

                    if (Project.Current.isPartialOnOffAvailable)
                    {
                        // The partial on/off variant adds PartialOnLevel and PartialOffLevel. The
                        // device type number is pasted in as a literal taken from
                        // DeviceType.OccupancySensor.
                        string sql = @"SELECT OccupancySensorId, UserDefinedId, AIPort, OccupancySensorDescription, 
                                          OffDelay, LumaCANSubnet, LumaCANNodeId, EmbeddedDBEntryNumber, 
                                          InitialOnLevel, PartialOnLevel, PartialOffLevel
                                   FROM   OccupancySensor INNER JOIN
                                          AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId INNER JOIN 
                                          AreaDevices ON OccupancySensorId = DeviceId
                                   WHERE  AreaId = @AreaId AND
                                          DeviceType = " + (byte)DeviceType.OccupancySensor;

                        // The area's Id is the only bound parameter, and the type filter is
                        // already in the text.
                        List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                            {
                                new SqlCeParameter("@areaId", this.Id)
                            };

                        using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                        {
                            while (reader.Read())
                            {
                                // A NULL OffDelay becomes 0, and NULL partial levels become 50.
                                // Type is set from the constant rather than read, because the
                                // query already filters on it.
                                occSensors.Add(new OccSensor
                                {
                                    Id = (short)reader["OccupancySensorId"],
                                    UserDefinedId = reader["UserDefinedId"] as short?,
                                    Port = (byte)reader["AIPort"],
                                    Description = reader["OccupancySensorDescription"] == DBNull.Value ? string.Empty : ((string)reader["OccupancySensorDescription"]).Trim(),
                                    Delay = reader["OffDelay"] != DBNull.Value ? (byte)reader["OffDelay"] as byte? : 0,
                                    Subnet = (byte)reader["LumaCANSubnet"],
                                    NodeId = (byte)reader["LumaCANNodeId"],
                                    EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                    InitialLevel = (byte)reader["InitialOnLevel"],
                                    Type = DeviceType.OccupancySensor,
                                    PartialOnLevel = reader["PartialOnLevel"] != DBNull.Value ? (byte)reader["PartialOnLevel"] : (byte)50,
                                    PartialOffLevel = reader["PartialOffLevel"] != DBNull.Value ? (byte)reader["PartialOffLevel"] : (byte)50
                                });
                            }
                            reader.Close();
                        }
                    }
                    else
                    {
                        // Same query without the partial-level columns. PartialOnLevel and
                        // PartialOffLevel are then left at whatever a new OccSensor starts with.
                        string sql = @"SELECT OccupancySensorId, UserDefinedId, AIPort, OccupancySensorDescription, 
                                          OffDelay, LumaCANSubnet, LumaCANNodeId, EmbeddedDBEntryNumber, 
                                          InitialOnLevel
                                   FROM   OccupancySensor INNER JOIN
                                          AIBoard ON AIBoard.AIBoardId = OccupancySensor.AIBoardId INNER JOIN 
                                          AreaDevices ON OccupancySensorId = DeviceId
                                   WHERE  AreaId = @AreaId AND
                                          DeviceType = " + (byte)DeviceType.OccupancySensor;

                        List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                        {
                            new SqlCeParameter("@areaId", this.Id)
                        };

                        using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                        {
                            while (reader.Read())
                            {
                                // The mapping matches the other branch except for the two partial
                                // levels.
                                occSensors.Add(new OccSensor
                                {
                                    Id = (short)reader["OccupancySensorId"],
                                    UserDefinedId = reader["UserDefinedId"] as short?,
                                    Port = (byte)reader["AIPort"],
                                    Description = reader["OccupancySensorDescription"] == DBNull.Value ? string.Empty : ((string)reader["OccupancySensorDescription"]).Trim(),
                                    Delay = reader["OffDelay"] != DBNull.Value ? (byte)reader["OffDelay"] as byte? : 0,
                                    Subnet = (byte)reader["LumaCANSubnet"],
                                    NodeId = (byte)reader["LumaCANNodeId"],
                                    EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                    InitialLevel = (byte)reader["InitialOnLevel"],
                                    Type = DeviceType.OccupancySensor
                                });
                            }
                            reader.Close();
                        }
                    }
                }

                return occSensors;
            }
        }
        /// <summary>
        /// Retrieve the Load-Shed Triggers assigned to this Area.
        /// </summary>
        public List<LoadShedTrigger> LoadShedTriggers
        { 
            get
            {
                // Cached after the first read. DeviceCount reads this list only for load-shed
                // areas, and Delete unassigns its entries.
                if(loadShedTriggers == null)
                {
                    // The empty list is stored before the query, so an area with no triggers
                    // caches an empty list and is not queried again.
                    loadShedTriggers = new List<LoadShedTrigger>();

                    // Load-shed triggers sit on an AIBoard, like occupancy sensors. The type
                    // filter is the single DeviceType.LoadShedTrigger code, pasted in as a number.
                    string sql = @"SELECT LoadShedTriggerId, UserDefinedId, AIPort, LoadShedDescription, 
                                          LumaCANSubnet, LumaCANNodeId, EmbeddedDBEntryNumber, 
                                          StrategyNumber
                                   FROM   LoadShedTrigger INNER JOIN
                                          AIBoard ON AIBoard.AIBoardId = LoadShedTrigger.AIBoardId INNER JOIN 
                                          AreaDevices ON LoadShedTriggerId = DeviceId
                                   WHERE  AreaId = @AreaId AND
                                          DeviceType = " + (byte)DeviceType.LoadShedTrigger;

                    List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                    {
                        new SqlCeParameter("@areaId", this.Id)
                    };

                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                    {
                        while (reader.Read())
                        {
                            // StrategyNumber and UserDefinedId stay null when NULL, and the
                            // description becomes an empty string. Type is fixed to
                            // LoadShedTrigger.
                            loadShedTriggers.Add(new LoadShedTrigger
                            {
                                Id = (short)reader["LoadShedTriggerId"],
                                UserDefinedId = reader["UserDefinedId"] as short?,
                                Port = (byte)reader["AIPort"],
                                Description = reader["LoadShedDescription"] == DBNull.Value ? string.Empty : ((string)reader["LoadShedDescription"]).Trim(),
                                Subnet = (byte)reader["LumaCANSubnet"],
                                NodeId = (byte)reader["LumaCANNodeId"],
                                EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                StrategyNumber = reader["StrategyNumber"] as byte?,
                                Type = DeviceType.LoadShedTrigger
                            });
                        }
                        reader.Close();
                    }
                }
                return loadShedTriggers;
            }
        }

        /// <summary>
        /// Retrieve the Photocells assigned to this Area.
        /// </summary>
        public SortedList<string, Photocell> Photocells
        {
            // Cached after the first read, like the other device lists.
            // Photocell.GetPhotocellTypesString supplies the type filter, so the results can mix
            // several photocell types.
            get
            {
                if (photocells == null)
                {
                    photocells = new SortedList<string, Photocell>();

                    string sql = @"SELECT PhotocellId, UserDefinedId, PhotocellDescription, PCType,
                                          OffDelay, AIPort, LumaCANSubnet, LumaCANNodeId, 
                                          EmbeddedDBEntryNumber, DaylightHarvestingSpeed, GuardBandSize, 
                                          ClosedLoopTargetLevel, AvoidFlashMode
                                   FROM   Photocell INNER JOIN
                                          AIBoard ON AIBoard.AIBoardId = Photocell.AIBoardId INNER JOIN
                                          AreaDevices ON PhotocellId = DeviceId
                                   WHERE  AreaId = @AreaId AND
                                          DeviceType IN (" + Photocell.GetPhotocellTypesString() + @")";

                    // Only @areaId is bound. The type list is part of the SQL text.
                    List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                            {
                                new SqlCeParameter("@areaId", this.Id)
                            };

                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                    {
                        while (reader.Read())
                        {
                            // OffDelay is a plain byte cast, so it must not be NULL. The four
                            // daylight settings stay null when NULL. The PCType byte sets both
                            // Type and the looked-up TypeDescription.
                            Photocell pc = new Photocell
                            {
                                Id = (short)reader["PhotocellId"],
                                Port = (byte)reader["AIPort"],
                                Subnet = (byte)reader["LumaCANSubnet"],
                                NodeId = (byte)reader["LumaCANNodeId"],
                                UserDefinedId = reader["UserDefinedId"] as short?,
                                Description = reader["PhotocellDescription"] == DBNull.Value ? string.Empty : ((string)reader["PhotocellDescription"]).Trim(),
                                Type = (DeviceType)(byte)reader["PCType"],
                                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription((DeviceType)(byte)reader["PCType"]),
                                OffDelay = (byte)reader["OffDelay"],
                                EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                DaylightHarvestingSpeed = reader["DaylightHarvestingSpeed"] as byte?,
                                GuardBandSize = reader["GuardBandSize"] as byte?,
                                ClosedLoopTargetLevel = reader["ClosedLoopTargetLevel"] as byte?,
                                AvoidFlashMode = reader["AvoidFlashMode"] as bool?
                            };
                            // The key joins UserDefinedId, Description and Id with no separators.
                            // User id 3, "East" and Id 10 give "3East10", and a null UserDefinedId
                            // adds nothing, giving "East10". Sorting is by this text, so user id
                            // 10 comes before 3. There is no try/catch here, so a repeated key
                            // makes Add throw ArgumentException out of the getter.
                            photocells.Add(pc.UserDefinedId + pc.Description + pc.Id, pc);
                        }
                        reader.Close();
                    }
                        
                }
                return photocells;
            }
        }
        /// <summary>
        /// Retrieve the Schedules assigned to this Area.
        /// </summary>
        public SortedList<int, Schedule> Schedules
        {
            // Cached and keyed by ScheduleId, so AssignSchedule and UnassignSchedule can add and
            // remove by id.
            get
            {
                if (schedules == null)
                {
                    schedules = new SortedList<int, Schedule>();

                    string sql = @"SELECT Schedule.ScheduleId, ScheduleName, EmbeddedDBEntryNumber
                                   FROM   ScheduleAreas INNER JOIN
                                          Schedule ON ScheduleAreas.ScheduleId = Schedule.ScheduleId
                                   WHERE  ScheduleAreas.AreaId = @AreaId";

                    // The area's Id is bound as @AreaId for the ScheduleAreas filter.
                    List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                            {
                                new SqlCeParameter("@AreaId", this.Id)
                            };

                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                    {
                        while (reader.Read())
                        {
                            // ScheduleId is read as a byte and widened to the int key. If the same
                            // schedule is linked to this area twice, Add throws on the repeated
                            // key.
                            schedules.Add((byte)reader["ScheduleId"], new Schedule
                            {
                                Id = (byte)reader["ScheduleId"],
                                Description = reader["ScheduleName"] == DBNull.Value ? string.Empty : ((string)reader["ScheduleName"]).Trim(),
                                EntryNumber = (byte)reader["EmbeddedDBEntryNumber"]
                            });
                        }
                        reader.Close();
                    }
                        
                }
                return schedules;
            }
        }

        /// <summary>
        /// Calculate the count of the number of devices assigned to an Area.
        /// </summary>
        public int DeviceCount
        {
            // Counts the devices that drive the area, not its relays. It adds switch buttons,
            // occupancy sensors and photocells, plus load-shed triggers when IsLoadShedArea is
            // true. With 2 buttons, 1 sensor, 0 photocells and 3 triggers, the result is 6 in a
            // load-shed area and 3 otherwise. Each list that is not yet cached runs its query on
            // first use.
            get
            {
                int count;
                if(IsLoadShedArea)
                {
                    count = this.SwitchButtons.Count + this.OccSensors.Count + this.Photocells.Count + this.LoadShedTriggers.Count;
                }
                else
                {
                    count = this.SwitchButtons.Count + this.OccSensors.Count + this.Photocells.Count;
                }
                return count;
            }
        }
        #endregion PROPERTIES

        #region CLASS FUNCTIONS

        /// <summary>
        /// Retrieve all Areas known to the Project.
        /// </summary>
        /// <returns>All Areas known to the project.</returns>
        public static List<Area> GetAllAreas()
        {
            // Each Area returned holds only Id and Description, plus IsLoadShedArea when demand
            // response is available, and its device lists load on first access. The list is
            // ordered by description. Import and Delete use its Count as the area total sent to
            // the devices.
            List<Area> areas = new List<Area>();

            if (Project.currentProject.isDemandResponseAvailable)
            {
                // Only projects with demand response read IsLoadShedArea, and a NULL flag counts
                // as false. In the other branch the column is not selected and every area keeps
                // false.
                string sql = @"SELECT   AreaId, AreaDescription, IsLoadShedArea
                           FROM     Area
                           ORDER BY AreaDescription";
                // An empty parameter list is passed because the query takes none.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
                {
                    while (reader.Read())
                    {
                        areas.Add(new Area
                        {
                            Id = (short)reader["AreaId"],
                            Description = reader["AreaDescription"] == DBNull.Value ? string.Empty : ((string)reader["AreaDescription"]).Trim(),
                            IsLoadShedArea = (reader["IsLoadShedArea"] != DBNull.Value && (bool)reader["IsLoadShedArea"])
                        });
                    }
                    reader.Close();
                }
            }
            else
            {
                // A NULL description becomes an empty string in both branches.
                string sql = @"SELECT   AreaId, AreaDescription 
                           FROM     Area
                           ORDER BY AreaDescription";
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
                {
                    while (reader.Read())
                    {
                        areas.Add(new Area
                        {
                            Id = (short)reader["AreaId"],
                            Description = reader["AreaDescription"] == DBNull.Value ? string.Empty : ((string)reader["AreaDescription"]).Trim()
                        });
                    }
                    reader.Close();
                }
            }
            return areas;
        }

        /// <summary>
        /// Retrieve a specific Area by AreaID.
        /// </summary>
        /// <param name="areaId">AreaId of the Area to retrieve.</param>
        /// <returns>An Area with the specified AreaId.</returns>
        public static Area GetAreaByAreaId(int areaId)
        {
            // Returns null when no row has this id.
            Area area = null;

            if (Project.currentProject.isDemandResponseAvailable)
            {
                string sql = @"SELECT AreaId, AreaDescription, IsLoadShedArea
                           FROM   Area
                           WHERE  AreaId = @areaId";
                List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@areaId", areaId)
                };

                // Unlike GetAllAreas, Description and IsLoadShedArea are cast with no DBNull
                // check. A NULL in either column makes the cast throw.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                {
                    if (reader.Read())
                    {
                        area = new Area
                        {
                            Id = (short)reader["AreaId"],
                            Description = ((string)reader["AreaDescription"]).Trim(),
                            IsLoadShedArea = (bool)reader["IsLoadShedArea"]
                        };
                    }
                    reader.Close();
                }
            }
            else
            {
                // Without demand response the flag is not selected and stays false on the result.
                string sql = @"SELECT AreaId, AreaDescription 
                           FROM   Area
                           WHERE  AreaId = @areaId";
                List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@areaId", areaId)
                };

                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
                {
                    if (reader.Read())
                    {
                        area = new Area
                        {
                            Id = (short)reader["AreaId"],
                            Description = ((string)reader["AreaDescription"]).Trim()
                        };
                    }
                    reader.Close();
                }
            }
            return area;
        }
        /// <summary>
        /// Retrieve the Area assigned to a given RelayId.
        /// </summary>
        /// <param name="relayId">The RelayID for the Relay entity.</param>
        /// <returns>An Area containing a Relay with the specified Id.</returns>
        public static Area GetAreaByRelayId(int relayId)
        {
            // Returns null when the relay belongs to no area.
            Area area = null;

            // Uses an implicit join on AreaId. If the relay is linked to several areas, only the
            // first row read is used. IsLoadShedArea is not read, so it stays false.
            string sql = @"SELECT  a.AreaId, a.AreaDescription 
                            from  area a, arearelays ar
                            where a.AreaId = ar.AreaId
                              and ar.relayid = @relayId";

            List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@relayId", relayId)
            };

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
            {
                if (reader.Read())
                {
                    area = new Area
                    {
                        Id = (short)reader["AreaId"],
                        Description = ((string)reader["AreaDescription"]).Trim()
                    };
                }
                reader.Close();
            }
            return area;
        }

        /// <summary>
        /// Create a new Area.
        /// </summary>
        /// <param name="description">The Description of the Area to create.</param>
        /// <returns>An Area with the specified Description.</returns>
        public static Area Create(string description)
        {
            // The new AreaId comes from DBMgr.GetNextKey over the ordered list of existing ids.
            // The devices are told about the area before Import inserts the row, so if the insert
            // throws, that device update has already been sent.
            int areaId = DBMgr.GetNextKey(1, "SELECT AreaId FROM AREA ORDER BY AreaId", new List<SqlCeParameter>());
            // The load-shed flag is sent as false, and the two-argument Import below does not
            // write it either.
            CommunicationMgr.UpdateArea((short)areaId, description, false);
            return Import(description, (short)areaId);
        }

        /// <summary>
        /// Create a new Area.
        /// </summary>
        /// <param name="description">The Description of the Area to create.</param>
        /// <param name="isLoadShedArea">True if area qualifies as a Load Shed Area, otherwise false</param>
        /// <returns>An Area with the specified Description.</returns>
        public static Area Create(string description, bool isLoadShedArea)
        {
            // Same steps as the one-argument Create.
            int areaId = DBMgr.GetNextKey(1, "SELECT AreaId FROM AREA ORDER BY AreaId", new List<SqlCeParameter>());
            // The flag goes both to the devices here and to the three-column Import.
            CommunicationMgr.UpdateArea((short)areaId, description, isLoadShedArea);
            return Import(description, (short)areaId, isLoadShedArea);
        }
        /// <summary>
        /// Retrieve the Area a device is assigned to.
        /// </summary>
        /// <param name="device">The Device to check for Area assignment.</param>
        /// <returns>The Area the specified Device is assigned to.</returns>
        public static Area GetAreaDeviceAssignedTo(Device device)
        {
            // Returns null when no AreaDevices row matches both the device's Id and its Type.
            // Otherwise only the first matching row is used.
            Area area = null;
            string sql = @"SELECT AreaId
                             FROM AreaDevices
                            WHERE DeviceId = @deviceId 
                              AND DeviceType = @deviceType";
            List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@deviceId", device.Id),
                new SqlCeParameter("@deviceType", device.Type)
            };

            // The result carries only its Id, and Description is left unset. Its device lists can
            // still load lazily, because they need only the Id.
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
            {
                if (reader.Read())
                {
                    area = new Area
                    {
                        Id = (short)reader["AreaId"]
                    };
                }
                reader.Close();
            }
            return area;
        }
        /// <summary>
        /// Retrieve the Area id a Relay is assigned to.
        /// </summary>
        /// <param name="relay">The Relay to check for Area assignment.</param>
        /// <returns>The Area the specified Relay is assigned to.</returns>
        public static Area GetAreaRelayAssignedTo(Relay relay)
        {
            // Same shape for relays, reading AreaRelays. Returns null when the relay is in no
            // area, and only the first row is used otherwise.
            Area area = null;
            string sql = @"SELECT AreaId
                             FROM AreaRelays
                            WHERE RelayId = @relayId";
            List<SqlCeParameter> sqlParams = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@relayId", relay.Id)
            };

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, sqlParams))
            {
                if (reader.Read())
                {
                    area = new Area
                    {
                        Id = (short)reader["AreaId"]
                    };
                }
                reader.Close();
            }
            return area;
        }
        /// <summary>
        /// Import a new Area given an Area Description and Area ID.
        /// </summary>
        /// <param name="description">The Description of the Area to create.</param>
        /// <param name="areaId">The AreaId of the Area to create.</param>
        /// <returns>An Area with the specified Description.</returns>
        public static Area Import(string description, short areaId)
        {
            // Writes only AreaId and AreaDescription, so IsLoadShedArea is not set by this insert.
            // Apart from the area count, no device message is sent here. Create sends UpdateArea
            // before calling this method.
            string sql = @"INSERT INTO Area (AreaId, AreaDescription)
                           VALUES (@areaId, @areaDescription)";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId", 
                    "@areaDescription"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    areaId,
                    description
                };

            // ExecNonQuery pairs names and values by position in the two lists.
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);

            // During an import the count update is skipped. Otherwise GetAllAreas reads the table
            // again, so the count already includes the row just inserted: 5 existing areas give 6.
            if (!ConfigurationMgr.isImportProcessing)
            {
                CommunicationMgr.UpdateAreaCount((short)GetAllAreas().Count);
            }
            
            // The returned object is built from the arguments, not read back, so IsLoadShedArea is
            // false on it.
            Area area = new Area
            {
                Id = (int)areaId,
                Description = description
            };

            return area;
        }

        /// <summary>
        /// Import a new area given an Area Description and Area ID. Area may be designated a Load Shed Area.
        /// </summary>
        /// <param name="description">The Description of the Area to create.</param>
        /// <param name="areaId">The AreaId of the Area to create.</param>
        /// <param name="isLoadShedArea">True if area qualifies as a Load Shed Area, otherwise false</param>
        /// <returns>An Area with the specified Description.</returns>
        public static Area Import(string description, short areaId, bool isLoadShedArea)
        {
            // Same flow as the two-argument Import, with IsLoadShedArea also written to the new
            // row.
            string sql = @"INSERT INTO Area (AreaId, AreaDescription, IsLoadShedArea)
                           VALUES (@areaId, @areaDescription, @isLoadShedArea)";

            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId", 
                    "@areaDescription",
                    "@isLoadShedArea"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    areaId,
                    description,
                    isLoadShedArea
                };

            // The load-shed flag is stored in the row and carried by the returned object.
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);

            // The count is updated under the same import rule as the two-argument Import.
            if (!ConfigurationMgr.isImportProcessing)
            {
                CommunicationMgr.UpdateAreaCount((short)GetAllAreas().Count);
            }

            Area area = new Area
            {
                Id = (int)areaId,
                Description = description,
                IsLoadShedArea = isLoadShedArea
            };

            return area;
        }

        /// <summary>
        /// Remove the association of a designated Device from all Areas.
        /// </summary>
        /// <param name="device">The Device for which to dissociate from all Areas.</param>
        public static void RemoveDeviceFromAllAreas(Device device)
        {
            // Removes every AreaDevices link for this device id and type, whatever area it was in,
            // and sends no device message.
            string sql = @"DELETE AreaDevices WHERE DeviceId = @id AND DeviceType = @type";
            List<string> sqlParamNames = new List<string>()
                {
                    "@id",
                    "@type"
                };
            // The type is passed as its byte value to match the stored DeviceType column.
            List<object> sqlParamValues = new List<object>()
                {
                    device.Id,
                    (byte)device.Type
                };

            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
            // ConfigurationMgr.CurrentArea is set to null on every call, whichever area held the
            // device.
            ConfigurationMgr.CurrentArea = null;
        }
        #endregion CLASS FUNCTIONS

        #region ASSOCIATION FUNCTIONS

        /// <summary>
        /// Save an Area entity.
        /// </summary>
        public void Save()
        {
            // The devices receive the description and the load-shed flag. Without demand response
            // the flag is always sent as false.
            if (Project.currentProject.isDemandResponseAvailable)
            {
                CommunicationMgr.UpdateArea((short)this.Id, this.Description, IsLoadShedArea);
            }
            else
            {
                CommunicationMgr.UpdateArea((short)this.Id, this.Description, false);
            }

            // Only AreaDescription is updated in the database. A changed IsLoadShedArea reaches
            // the devices through UpdateArea above but is not written to the Area row here.
            string sql = @"UPDATE Area 
                           SET    AreaDescription = @areaDescription
                           WHERE  AreaId = @areaId";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId",
                    "@areaDescription"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id,
                    this.Description
                };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
            
        }
        /// <summary>
        /// Delete an Area entity.
        /// </summary>
        public void Delete()
        {
            // unassign any relays
            for (int i = this.Relays.Count - 1; i >= 0; i--)
            {
                // Relays runs its query again on each read, so Values[i] comes from a fresh list
                // on every pass. Each UnassignRelay deletes one AreaRelays row, so the list
                // shrinks by one per pass, and counting down keeps i inside it. With 3 relays, i=2
                // takes the last of 3, then i=1 takes the last of 2, then i=0.
                UnassignRelay(this.Relays.Values[i]);
            }

            // unassign any DRCRelays
            for (int i = this.DRCRelays.Count - 1; i >= 0; i--)
            {
                // The same countdown is used for DRC relays, which are also queried again on each
                // read.
                UnassignDRCRelay(this.DRCRelays.Values[i]);
            }

            // unassign associated switchbuttons
            for (int i = this.SwitchButtons.Count - 1; i >= 0; i--)
            {
                // SwitchButtons is cached, so this walks one list. Counting down keeps the index
                // valid whether or not UnassignFromArea removes the button from that list.
                this.SwitchButtons[i].UnassignFromArea(this);
            }

            // unassign associated occsensors
            for (int i = this.OccSensors.Count - 1; i >= 0; i--)
            {
                // Same countdown over the cached occupancy sensor list.
                this.OccSensors[i].UnAssignFromArea(this);
            }

            // unassign associated photocells
            for (int i = this.Photocells.Count - 1; i >= 0; i--)
            {
                // Values[i] picks by position in the sorted list, not by key.
                this.Photocells.Values[i].UnassignFromArea(this);
            }

            // unassign associated load-shed triggers
            for (int i = this.LoadShedTriggers.Count - 1; i >= 0; i--)
            {
                // Triggers are unassigned whatever IsLoadShedArea is, unlike in DeviceCount.
                this.LoadShedTriggers[i].UnAssignFromArea(this);
            }

            // The device side is told to drop the area only after every assignment above has been
            // undone, and before the Area row is deleted.
            CommunicationMgr.DeleteArea((short)this.Id);

            string sql = @"DELETE Area WHERE AreaId = @areaId";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id
                };
            // The same name and value lists serve both deletes, because each uses only @areaId.
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
            // The area leaves its schedules; the controllers forgot it with DeleteArea.
            DBMgr.ExecNonQuery(@"DELETE ScheduleAreas WHERE AreaId = @areaId", sqlParamNames, sqlParamValues);

            // The count sent reflects the table after this area's row is gone.
            if (!ConfigurationMgr.isImportProcessing)
            {
                CommunicationMgr.UpdateAreaCount((short)GetAllAreas().Count);
            }
        }
        /// <summary>
        /// Assign a Relay to the Area.
        /// </summary>
        /// <param name="relayToAssign">The Relay to assign to the Area</param>
        public void AssignRelay(Relay relayToAssign)
        {
            
            // Relays and DRC relays share one numbering per area. The UNION lists every entry
            // number already used for this area in AreaRelays and AreaDRCRelays, without
            // duplicates and in order, and DBMgr.GetNextKey derives the new number from that list.
            string findNextEmbedNumberSQL = "SELECT EmbeddedDBEntryNumber FROM AreaRelays WHERE AreaId = @id UNION SELECT EmbeddedDBEntryNumber FROM AreaDRCRelays WHERE AreaId = @id ORDER BY EmbeddedDBEntryNumber";
            int nextEmbedNumber = DBMgr.GetNextKey(1, findNextEmbedNumberSQL, new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@id", this.Id)
                });

            // The number is stored on the passed relay object, and ImportAssignRelay then writes
            // it into the AreaRelays row.
            relayToAssign.EmbeddedNumber = (byte)nextEmbedNumber;

            // UpdateAreaChannel puts the relay's channel into that numbered slot of the area, and
            // UnassignRelay later writes UInt16.MaxValue into the same slot. Convert.ToInt16
            // throws OverflowException for a channel above 32767.
            CommunicationMgr.UpdateAreaChannel((short)this.Id, relayToAssign.EmbeddedNumber, Convert.ToInt16(relayToAssign.Channel));
            // Every schedule id of the area, from the cached Schedules, is sent to the relay's
            // port as one byte each. Schedules 3 and 7 send {3, 7}. An area with none sends the
            // single byte {0}, the same value UnassignRelay writes.
            List<byte> schedulesId = new List<byte>();

            foreach (Schedule schedule in this.Schedules.Values)
            {
                schedulesId.Add((byte)schedule.Id);
            }

            #region Interface Module Communciation Code Block
            CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, 
                                                    relayToAssign.PortNumber, 
                                                    SystemConfigDBSubProps.AreaSchedules, 
                                                    schedulesId.Count > 0 ? schedulesId.ToArray() : new[] { (byte)0 });
            // In every method of this class, a write of AreaSchedules is followed by ResetLatch
            // with the bytes from CommunicationMgr.GetTimeBytes.
            CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, relayToAssign.PortNumber,
                                                    SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
            #endregion Interface Module Communciation Code Block

            // The database row is written last, after both device writes. If a device write
            // throws, no AreaRelays row is added.
            ImportAssignRelay(relayToAssign);
        }
        /// <summary>
        /// Assign a Relay to the Area on Import.
        /// </summary>
        /// <param name="relayToAssign">The Relay to assign to the Area</param>
        public void ImportAssignRelay(Relay relayToAssign)
        {
            // Writes only the link row and sends nothing to the devices. Nothing here assigns
            // EmbeddedNumber, so the relay must already carry it when this is called directly on
            // import.
            string sql = @"INSERT INTO AreaRelays (AreaId, RelayId, EmbeddedDBEntryNumber) 
                    VALUES (@areaid, @relayid, @EmbeddedDBEntryNumber)";
            List<string> sqlParamNames = new List<string>()
                    {
                        "@areaid",
                        "@relayid",
                        "@EmbeddedDBEntryNumber"
                    };
            List<object> sqlParamValues = new List<object>()
                    {
                        this.Id,
                        relayToAssign.Id,
                        relayToAssign.EmbeddedNumber
                    };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
        }
        /// <summary>
        /// Break the association of a Relay to an Area.
        /// </summary>
        /// <param name="relayToUnassign">The Relay to remove from the Area</param>
        public void UnassignRelay(Relay relayToUnassign)
        {
            // Slot EmbeddedNumber of this area gets UInt16.MaxValue (65535) in place of a channel.
            // The relay must carry the entry number it was assigned with for the right slot to be
            // cleared.
            CommunicationMgr.UpdateAreaChannel((short)this.Id, relayToUnassign.EmbeddedNumber, UInt16.MaxValue);

            #region Interace Module Communication Code Block
            // The relay's port gets the schedule list {0} and a latch reset before the link row is
            // deleted.
            CommunicationMgr.WriteDeviceConfigValue(relayToUnassign.Subnet, relayToUnassign.NodeId, 0, 
                                                    relayToUnassign.PortNumber, 
                                                    SystemConfigDBSubProps.AreaSchedules, new byte[] { 0 });
            CommunicationMgr.WriteDeviceConfigValue(relayToUnassign.Subnet, relayToUnassign.NodeId, 0, 
                                                    relayToUnassign.PortNumber,
                                                    SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes()); 
            #endregion Interface Module Communication Code Block

            // Removes only this area's link to the relay. Links of the same relay to other areas
            // stay.
            string sql = @"DELETE AreaRelays
                           WHERE  AreaId = @areaId AND 
                                  RelayId = @relayId";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId", 
                    "@relayId"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id,
                    relayToUnassign.Id
                };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);

            // This touches only the field from the last Relays read, and the next read of Relays
            // queries again anyway. The key must be built exactly as in the getter, with the panel
            // description first.
            if (relays != null)
                relays.Remove(relayToUnassign.RelayPanelDescription + " " + relayToUnassign.Description + relayToUnassign.Id);


            // Devices keep their own relay lists, keyed by Description plus Id with no panel
            // prefix, for example "Hall12", so this key differs from the area's key. Each button
            // that holds the relay drops it, and its timestamp is refreshed only while a network
            // inventory is running.
            foreach (SwitchButton eachSwitchButton in this.SwitchButtons)
            {
                if (eachSwitchButton.Relays.ContainsKey(relayToUnassign.Description + relayToUnassign.Id))
                {
                    eachSwitchButton.UnassignRelay(relayToUnassign);
                    if (ConfigurationMgr.isNetworkInventoryProcessing)
                    {
                        eachSwitchButton.UpdateTimestamp();
                    }                   
                }
            }
            // The same check and cleanup for occupancy sensors, also through the cached list.
            foreach (OccSensor eachOccSensor in this.OccSensors)
            {
                if (eachOccSensor.Relays.ContainsKey(relayToUnassign.Description + relayToUnassign.Id))
                {
                    eachOccSensor.UnassignRelay(relayToUnassign);
                    if (ConfigurationMgr.isNetworkInventoryProcessing)
                    {
                        eachOccSensor.UpdateTimestamp();
                    }
                }
            }
            // Photocells hold relays at two levels, in each zone and directly, and both are
            // cleared here.
            foreach (Photocell eachPhotocell in this.Photocells.Values)
            {
                foreach (PhotocellZone pcZone in eachPhotocell.Zones.Values)
                {
                    // Each zone is checked on its own, so the relay is removed from every zone
                    // that holds it.
                    if (pcZone.Relays.ContainsKey(relayToUnassign.Description + relayToUnassign.Id))
                    {
                        pcZone.UnassignRelay(relayToUnassign);
                        if (ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            pcZone.UpdateTimestamp();
                        }
                    }
                }

                // The inner test checks the whole collection, not the loop variable, so the relay
                // is removed on the first pass. The loop then breaks at once, since the collection
                // has been modified.
                foreach (Relay eachRelay in eachPhotocell.Relays.Values)
                {
                    if (eachPhotocell.Relays.ContainsKey(relayToUnassign.Description + relayToUnassign.Id))
                    {
                        eachPhotocell.UnassignRelay(relayToUnassign);
                        if (ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            eachPhotocell.UpdateTimestamp();
                        }
                        // we need to exit the loop since the collection has been modified
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Assign a DRC Relay to the Area.
        /// </summary>
        /// <param name="drcRelayToAssign">The DRC Relay to assign to the Area</param>
        public void AssignDRCRelay(DRCRelay drcRelayToAssign)
        {

            // Uses the same UNION query as AssignRelay, so relays and DRC relays in one area draw
            // from one set of entry numbers.
            string findNextEmbedNumberSQL = "SELECT EmbeddedDBEntryNumber FROM AreaRelays WHERE AreaId = @id UNION SELECT EmbeddedDBEntryNumber FROM AreaDRCRelays WHERE AreaId = @id ORDER BY EmbeddedDBEntryNumber";
            int nextEmbedNumber = DBMgr.GetNextKey(1, findNextEmbedNumberSQL, new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@id", this.Id)
                });

            // Stored on the DRC relay object for ImportAssignDRCRelay to write.
            drcRelayToAssign.EmbeddedNumber = (byte)nextEmbedNumber;

            CommunicationMgr.UpdateAreaChannel((short)this.Id, drcRelayToAssign.EmbeddedNumber, Convert.ToInt16(drcRelayToAssign.Channel));
            List<byte> schedulesId = new List<byte>();

            foreach (Schedule schedule in this.Schedules.Values)
            {
                schedulesId.Add((byte)schedule.Id);
            }

            #region Interface Module Communciation Code Block
            // In this class DRC relays are always written at port 1 of their subnet and node.
            // Relays use their PortNumber instead. Otherwise the writes match AssignRelay.
            CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 1,
                                                    SystemConfigDBSubProps.AreaSchedules,
                                                    schedulesId.Count > 0 ? schedulesId.ToArray() : new[] { (byte)0 });
            CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 1,
                                                    SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
            #endregion Interface Module Communciation Code Block

            // The link row is inserted only after both device writes.
            ImportAssignDRCRelay(drcRelayToAssign);
        }
        /// <summary>
        /// Assign a DRC Relay to the Area on Import.
        /// </summary>
        /// <param name="drcRelayToAssign">The DRC Relay to assign to the Area</param>
        public void ImportAssignDRCRelay(DRCRelay drcRelayToAssign)
        {
            // The database-only counterpart. EmbeddedNumber must already be set on the DRC relay.
            string sql = @"INSERT INTO AreaDRCRelays (AreaId, DRCRelayId, EmbeddedDBEntryNumber) 
                    VALUES (@areaid, @drcrelayid, @EmbeddedDBEntryNumber)";
            List<string> sqlParamNames = new List<string>()
                    {
                        "@areaid",
                        "@drcrelayid",
                        "@EmbeddedDBEntryNumber"
                    };
            List<object> sqlParamValues = new List<object>()
                    {
                        this.Id,
                        drcRelayToAssign.Id,
                        drcRelayToAssign.EmbeddedNumber
                    };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
        }
        /// <summary>
        /// Break the association of a DRC Relay to an Area.
        /// </summary>
        /// <param name="drcRelayToUnassign">The DRC Relay to remove from the Area</param>
        public void UnassignDRCRelay(DRCRelay drcRelayToUnassign)
        {
            // Clears the area slot with UInt16.MaxValue, as for relays. The schedule zeroing and
            // latch reset that follow go to port 1.
            CommunicationMgr.UpdateAreaChannel((short)this.Id, drcRelayToUnassign.EmbeddedNumber, UInt16.MaxValue);

            #region Interface Module Communication Code Block
            CommunicationMgr.WriteDeviceConfigValue(drcRelayToUnassign.Subnet, drcRelayToUnassign.NodeId, 0,
                                                    1,
                                                    SystemConfigDBSubProps.AreaSchedules, new byte[] { 0 });
            CommunicationMgr.WriteDeviceConfigValue(drcRelayToUnassign.Subnet, drcRelayToUnassign.NodeId, 0,
                                                    1,
                                                    SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
            #endregion Interface Module Communication Code Block

            // Only this area's link row for the DRC relay is deleted.
            string sql = @"DELETE AreaDRCRelays
                           WHERE  AreaId = @areaId AND 
                                  DRCRelayId = @drcrelayId";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaId", 
                    "@drcrelayId"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id,
                    drcRelayToUnassign.Id
                };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);
            
            // For DRC relays loaded by DRCRelays, RelayPanelDescription equals
            // DRCSmartPackDescription, so this key matches the one built in the getter.
            if (drcRelays != null)
                drcRelays.Remove(drcRelayToUnassign.RelayPanelDescription + " " + drcRelayToUnassign.Description + drcRelayToUnassign.Id);


            // Downstream devices key DRC relays by Description plus Id, with no smart pack prefix.
            foreach (SwitchButton eachSwitchButton in this.SwitchButtons)
            {
                if (eachSwitchButton.DRCRelays.ContainsKey(drcRelayToUnassign.Description + drcRelayToUnassign.Id))
                {
                    eachSwitchButton.UnassignDRCRelay(drcRelayToUnassign);

                    if (ConfigurationMgr.isNetworkInventoryProcessing)
                    {
                        eachSwitchButton.UpdateTimestamp();
                    } 
                }
            }
            foreach (OccSensor eachOccSensor in this.OccSensors)
            {
                if (eachOccSensor.DRCRelays.ContainsKey(drcRelayToUnassign.Description + drcRelayToUnassign.Id))
                {
                    eachOccSensor.UnassignDRCRelay(drcRelayToUnassign);
                    if (ConfigurationMgr.isNetworkInventoryProcessing)
                    {
                        eachOccSensor.UpdateTimestamp();
                    }
                }
            }
            // DRC relay lists are cleared both in each zone and on the photocell itself.
            foreach (Photocell eachPhotocell in this.Photocells.Values)
            {
                foreach (PhotocellZone pcZone in eachPhotocell.Zones.Values)
                {
                    if (pcZone.DRCRelays.ContainsKey(drcRelayToUnassign.Description + drcRelayToUnassign.Id))
                    {
                        pcZone.UnassignDRCRelay(drcRelayToUnassign);

                        if (ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            pcZone.UpdateTimestamp();
                        }
                    }
                }

                // As in the relay case, the test looks at the whole collection, not at
                // eachDRCRelay. The first pass removes the entry and breaks before the changed
                // collection is walked further.
                foreach (DRCRelay eachDRCRelay in eachPhotocell.DRCRelays.Values)
                {
                    if (eachPhotocell.DRCRelays.ContainsKey(drcRelayToUnassign.Description + drcRelayToUnassign.Id))
                    {
                        eachPhotocell.UnassignDRCRelay(drcRelayToUnassign);
                        if (ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            eachPhotocell.UpdateTimestamp();
                        }    
                        // we need to exit the loop since the collection has been modified
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Assign a Schedule to the Area.
        /// </summary>
        /// <param name="scheduleToAssign">The Schedule to assign to the Area</param>
        public void AssignSchedule(Schedule scheduleToAssign)
        {
            // During import the entry number stays 1 and nothing is sent. Otherwise the number
            // comes from GetNextAreaScheduleEntryNumber for this area, is stored on the schedule
            // object, and is sent with UpdateAreaScheduleEntry before the row is inserted.
            byte embeddedEntryNumber = 1;
            if (!ConfigurationMgr.isImportProcessing)
            {
                embeddedEntryNumber = scheduleToAssign.GetNextAreaScheduleEntryNumber(Convert.ToInt16(this.Id));
                scheduleToAssign.EntryNumber = embeddedEntryNumber;
                CommunicationMgr.UpdateAreaScheduleEntry((short)this.Id, (byte)scheduleToAssign.Id, embeddedEntryNumber);
            }
            // cache them
            SortedList<int, Schedule> temp = this.Schedules;

            // Schedules was read above, so the cache holds the rows from before this INSERT. If
            // the first read came after the insert, the list would already contain the new
            // schedule, and the Add below would throw on the duplicate key.
            string sql = @"INSERT INTO ScheduleAreas (AreaId, ScheduleId, EmbeddedDBEntryNumber) 
                           VALUES (@areaid, @scheduleid, @entryNumber)";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaid", 
                    "@scheduleid", 
                    "@entryNumber" 
                };
            // The entry number written is the one sent to the devices, or 1 during import.
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id,
                    scheduleToAssign.Id,
                    embeddedEntryNumber
                };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);

            // Keeps the cache in step with the new row without another query.
            this.Schedules.Add(scheduleToAssign.Id, scheduleToAssign);

            // Outside import, every occupancy sensor, photocell and switch button gets the full
            // updated schedule list. Then every relay and DRC relay of the area gets the schedule
            // ids and a latch reset.
            if (!ConfigurationMgr.isImportProcessing)
            {
                foreach (OccSensor eachOccSensor in this.OccSensors)
                {
                    eachOccSensor.AssignSchedules(this.Schedules.Values);
                }
                foreach (Photocell eachPhotocell in this.Photocells.Values)
                {
                    eachPhotocell.AssignSchedules(this.Schedules.Values);
                }
                foreach (SwitchButton eachSwitchButton in this.SwitchButtons)
                {
                    eachSwitchButton.AssignSchedules(this.Schedules.Values);
                }

                #region Interface Module Communciation Code Block
                // Same byte list as in AssignRelay. It cannot be empty here, because a schedule
                // was just added, so the {0} branch is not taken.
                List<byte> schedulesId = new List<byte>();
                foreach (Schedule schedule in this.Schedules.Values)
                {
                    schedulesId.Add((byte)schedule.Id);
                }

                // Relays and DRCRelays each query once for their foreach.
                foreach (Relay relayToAssign in this.Relays.Values)
                {
                    CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, 
                                                            relayToAssign.PortNumber, 
                                                            SystemConfigDBSubProps.AreaSchedules,
                                                            schedulesId.Count > 0 ? schedulesId.ToArray() : new[] {(byte) 0});
                    CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, 
                                                            relayToAssign.PortNumber,
                                                            SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
                }
                foreach (DRCRelay drcRelayToAssign in this.DRCRelays.Values)
                {
                    CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 
                                                            1,
                                                            SystemConfigDBSubProps.AreaSchedules,
                                                            schedulesId.Count > 0 ? schedulesId.ToArray() : new[] { (byte)0 });
                    CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 
                                                            1,
                                                            SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
                }
                #endregion Interface Module Communciation Code Block
            }
        }
        /// <summary>
        /// Break the association of a Schedule to an Area.
        /// </summary>
        /// <param name="scheduleToUnassign">The Schedule to remove from the Area</param>
        public void UnassignSchedule(Schedule scheduleToUnassign)
        {
            // Writes schedule 0 into this schedule's entry slot for the area. The passed schedule
            // must carry the entry number it holds in this area.
            CommunicationMgr.UpdateAreaScheduleEntry(Convert.ToInt16(this.Id), 0, scheduleToUnassign.EntryNumber);

            // Only this area's link to the schedule is deleted.
            string sql = @"DELETE ScheduleAreas
                           WHERE AreaId = @areaid AND 
                                 ScheduleId = @scheduleid";
            List<string> sqlParamNames = new List<string>()
                {
                    "@areaid", 
                    "@scheduleid"
                };
            List<object> sqlParamValues = new List<object>()
                {
                    this.Id,
                    scheduleToUnassign.Id
                };
            DBMgr.ExecNonQuery(sql, sqlParamNames, sqlParamValues);

            // Removing an id that is not in the cache does nothing. Unlike AssignSchedule, nothing
            // below checks isImportProcessing, so the devices are updated on every call.
            this.Schedules.Remove(scheduleToUnassign.Id);

            // Each device gets the reduced list, which may now be empty.
            foreach (OccSensor eachOccSensor in this.OccSensors)
            {
                eachOccSensor.AssignSchedules(this.Schedules.Values);
            }
            foreach (Photocell eachPhotocell in this.Photocells.Values)
            {
                eachPhotocell.AssignSchedules(this.Schedules.Values);
            }
            foreach (SwitchButton eachSwitchButton in this.SwitchButtons)
            {
                eachSwitchButton.AssignSchedules(this.Schedules.Values);
            }

            #region Interface Module Communication Code Block
            // When the last schedule is removed the list is empty, and each relay port receives
            // {0}.
            List<byte> schedulesId = new List<byte>();
            foreach (Schedule schedule in this.Schedules.Values)
            {
                schedulesId.Add((byte)schedule.Id);
            }
            foreach (Relay relayToAssign in this.Relays.Values)
            {
                CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, 
                                                        relayToAssign.PortNumber, 
                                                        SystemConfigDBSubProps.AreaSchedules,
                                                        schedulesId.Count > 0 ? schedulesId.ToArray() : new[] { (byte)0 });
                CommunicationMgr.WriteDeviceConfigValue(relayToAssign.Subnet, relayToAssign.NodeId, 0, 
                                                        relayToAssign.PortNumber,
                                                        SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
            }
            foreach (DRCRelay drcRelayToAssign in this.DRCRelays.Values)
            {
                CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 
                                                        1,
                                                        SystemConfigDBSubProps.AreaSchedules,
                                                        schedulesId.Count > 0 ? schedulesId.ToArray() : new[] { (byte)0 });
                CommunicationMgr.WriteDeviceConfigValue(drcRelayToAssign.Subnet, drcRelayToAssign.NodeId, 0, 
                                                        1,
                                                        SystemConfigDBSubProps.ResetLatch, CommunicationMgr.GetTimeBytes());
            }
            #endregion Interface Module Communciation Code Block
        }
        /// <summary>
        /// A flag to indicate whether the Area contains any Dimming Relays or DRC Relays
        /// </summary>
        /// <returns>true if assigned, otherwise false</returns>
        public bool areDimmingRelaysAssigned()
        {
            // Both relay lists are queried. The first loop's break leaves only that loop, so
            // DRCRelays is still read after a dimming relay is found. Relay.IsDimmingRelayType
            // decides for relays, and a DRC relay counts as dimming when
            // DeviceOperationConfiguration is true. An area with no relays returns false.
            bool assigned = false;

            foreach (Relay r in Relays.Values)
            {
                if (Relay.IsDimmingRelayType(r))
                {
                    assigned = true;
                    break;
                }
            }
            foreach (DRCRelay r in DRCRelays.Values)
            {
                if (r.DeviceOperationConfiguration)
                {
                    assigned = true;
                    break;
                }
            }
            return assigned;
        }
        /// <summary>
        /// A flag to indicate whether the Area contains any Non-Dimming Relays or DRC Relays
        /// </summary>
        /// <returns>true if assigned, otherwise false</returns>
        public bool areNonDimmingRelaysAssigned()
        {
            // The mirror of areDimmingRelaysAssigned, with each test negated. An area holding both
            // kinds returns true from both methods.
            bool assigned = false;

            foreach (Relay r in Relays.Values)
            {
                if (!Relay.IsDimmingRelayType(r))
                {
                    assigned = true;
                    break;
                }
            }
            foreach (DRCRelay r in DRCRelays.Values)
            {
                if (!r.DeviceOperationConfiguration)
                {
                    assigned = true;
                    break;
                }
            }
            return assigned;
        }
        /// <summary>
        /// A flag to indicate whether the Area contains any Non-Dimming Groups
        /// </summary>
        /// <returns>true if assigned, otherwise false</returns>
        public bool areNonDimmingGroupsAssigned()
        {
            // Scans the groups of switch buttons, then occupancy sensors, then photocells, and
            // stops at the first non-dimming group. The flag carries the inner break out to the
            // outer loop and skips the later device kinds. Any device list not yet cached is
            // loaded. Relays and load-shed triggers are not examined.
            bool assigned = false;

            foreach (SwitchButton sb in SwitchButtons)
            {
                foreach (Group g in sb.Groups.Values)
                {
                    if (!g.IsDimmingGroup)
                    {
                        assigned = true;
                        break;
                    }
                }
                if (assigned)
                    break;
            }

            // Reached with false only when no switch button had a non-dimming group.
            if (!assigned)
            {
                foreach (OccSensor oc in OccSensors)
                {
                    foreach (Group g in oc.Groups.Values)
                    {
                        if (!g.IsDimmingGroup)
                        {
                            assigned = true;
                            break;
                        }
                    }
                    if (assigned)
                        break;
                }
            }

            // Photocell groups are checked last, and only if nothing matched before.
            if (!assigned)
            {
                foreach (Photocell pc in Photocells.Values)
                {
                    foreach (Group g in pc.Groups.Values)
                    {
                        if (!g.IsDimmingGroup)
                        {
                            assigned = true;
                            break;
                        }
                    }
                    if (assigned)
                        break;
                }
            }

            return assigned;
        }
        /// <summary>
        /// A flag to indicate whether the Area contains any Dimming Groups
        /// </summary>
        /// <returns>true if assigned, otherwise false</returns>
        public bool areDimmingGroupsAssigned()
        {
            // Same scan order and early exit as areNonDimmingGroupsAssigned, but looking for
            // IsDimmingGroup true. An area with no groups returns false from both.
            bool assigned = false;

            foreach (SwitchButton sb in SwitchButtons)
            {
                foreach (Group g in sb.Groups.Values)
                {
                    if (g.IsDimmingGroup)
                    {
                        assigned = true;
                        break;
                    }
                }
                if (assigned)
                    break;
            }

            // Occupancy sensors are scanned only when no switch button group was dimming.
            if (!assigned)
            {
                foreach (OccSensor oc in OccSensors)
                {
                    foreach (Group g in oc.Groups.Values)
                    {
                        if (g.IsDimmingGroup)
                        {
                            assigned = true;
                            break;
                        }
                    }
                    if (assigned)
                        break;
                }
            }

            // Photocells are scanned last, and only if no earlier match was found.
            if (!assigned)
            {
                foreach (Photocell pc in Photocells.Values)
                {
                    foreach (Group g in pc.Groups.Values)
                    {
                        if (g.IsDimmingGroup)
                        {
                            assigned = true;
                            break;
                        }
                    }
                    if (assigned)
                        break;
                }
            }

            return assigned;
        }
        #endregion ASSOCIATION FUNCTIONS
    }
}
