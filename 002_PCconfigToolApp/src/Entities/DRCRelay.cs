/*
 * Maps DRC relay channels between the SQL Server Compact tables DRCRelay and DRCSmartPack, the
 * in-memory DRCRelay objects, and the device settings pushed through CommunicationMgr. Static
 * loaders read rows into objects and fill NULL columns with the same default numbers as the field
 * initializers; the DR signals are the exception, defaulting to 15 when NULL. Save pushes the
 * settings to the device through Export unless ConfigurationMgr.isImportProcessing is set, then
 * writes them to the database. Channel changes flow through NetworkInventoryUpdate,
 * UpdateGroupsWithDRCChange and UpdateGroupNumbersToDRC, which rebuild each relay's group list
 * from Group ranges. UpdateDevicesWithDRCChange and RestoreFactoryDefaults detach or reset a relay
 * across switch buttons, sensors, photocells, areas and its smart pack.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Text;
using System.Windows.Forms;

using PCconfigToolApp.DataAccess;
using PrinoNo;
using SystemConfigDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;
using SystemConfigMetaDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// A Relay subtype that keeps one row of the DRCRelay table and the per-port blink, dimming,
    /// partial-level and demand-response settings written to the relay's device under its Subnet
    /// and NodeId.
    /// </summary>
    public class DRCRelay : Relay
    {
        /// <summary>
        /// Filled from the smart pack id column by every loader; CREATE does not set it on the
        /// object it returns, although it does insert it into the row.
        /// </summary>
        public int DRCSmartPackId { get; set; }
        /// <summary>
        /// None of the loaders in this class assign this value, so it stays null unless a caller
        /// sets it.
        /// </summary>
        public string DRCSmartPackDescription { get; set; }
        public byte EmbeddedNumber { get; set; }
        /// <summary>
        /// Starts at 1; none of the loaders or Save read or write it, so it lives only in memory.
        /// </summary>
        public int portNumber = 1;
        public int PortNumber
        {
            get { return portNumber; }
            set { portNumber = value; }
        }

        /// <summary>
        /// True selects on/off operation: Export then writes 0 to DOC_DIAG_OPTIONS, and false
        /// writes 1. GetAllDRCRelays also derives Type from the same column.
        /// </summary>
        public bool deviceOperationConfiguration = true;
        public bool DeviceOperationConfiguration
        {
            get { return deviceOperationConfiguration; }
            set { deviceOperationConfiguration = value; }
        }

        /// <summary>
        /// When false, Export still sends DOC_TIMER_BLINKWARNENABLED as 0 but skips all three blink
        /// timing writes, so the device keeps whatever timing it had.
        /// </summary>
        public bool blinkWarnEnabled = true;
        public bool BlinkWarnEnabled
        {
            get { return blinkWarnEnabled; }
            set { blinkWarnEnabled = value; }
        }

        /// <summary>
        /// The default of 5 matches the value loaders use when the BlinkTime column is NULL.
        /// </summary>
        public byte blinkTime = 5;
        public byte BlinkTime
        {
            get { return blinkTime; }
            set { blinkTime = value; }
        }
        /// <summary>
        /// Export sends this value to DOC_TIMER_BLINKWARNTICKS; loaders use 1 when the BlinkDelay
        /// column is NULL.
        /// </summary>
        public byte blinkDelayTime = 1;
        public byte BlinkDelayTime
        {
            get { return blinkDelayTime; }
            set { blinkDelayTime = value; }
        }
        /// <summary>
        /// Export sends this value to DOC_TIMER_BLINKDELAYTICKS; loaders use 4 when the BlinkOvrd
        /// column is NULL.
        /// </summary>
        public byte blinkOverrideTime = 4;
        public byte BlinkOverrideTime
        {
            get { return blinkOverrideTime; }
            set { blinkOverrideTime = value; }
        }
        /// <summary>
        /// Sent as one byte to DOC_PORTMAXLEVEL; 100 is also the fallback for a NULL DimmingMax
        /// column.
        /// </summary>
        public byte portDimmingMaxLevel = 100;
        public byte PortDimmingMaxLevel
        {
            get { return portDimmingMaxLevel; }
            set { portDimmingMaxLevel = value; }
        }

        /// <summary>
        /// Stored and reloaded through the DimmingCutOff column, but Export does not send it to the
        /// device.
        /// </summary>
        public byte portDimmingCutOffLevel = 0;
        public byte PortDimmingCutOffLevel
        {
            get { return portDimmingCutOffLevel; }
            set { portDimmingCutOffLevel = value; }
        }

        /// <summary>
        /// Sent to DOC_PORT_DIMMING_MIN_LEVEL by Export; NULL DimmingMin loads as 0.
        /// </summary>
        public byte portDimmingMinLevel = 0;
        public byte PortDimmingMinLevel
        {
            get { return portDimmingMinLevel; }
            set { portDimmingMinLevel = value; }
        }

        /// <summary>
        /// Export writes this byte to the six-byte address ending 65, 1 rather than through a named
        /// property; NULL PartialOn loads as 50.
        /// </summary>
        public byte portPartialOnLevel = 50;
        public byte PortPartialOnLevel
        {
            get { return portPartialOnLevel; }
            set { portPartialOnLevel = value; }
        }

        /// <summary>
        /// Export writes this byte to the address ending 65, 2; NULL PartialOff loads as 50.
        /// </summary>
        public byte portPartialOffLevel = 50;
        public byte PortPartialOffLevel
        {
            get { return portPartialOffLevel; }
            set { portPartialOffLevel = value; }
        }

        /// <summary>
        /// Sent as 1 or 0 to DOC_DEMAND_RESPONSE_ENABLED; also the one setting
        /// UpdateNetworkWithDefaults takes from the object instead of a fixed value.
        /// </summary>
        public bool portDemandResponeEnabled = true;
        public bool PortDemandResponeEnabled
        {
            get { return portDemandResponeEnabled; }
            set { portDemandResponeEnabled = value; }
        }

        /// <summary>
        /// The three signals are bytes in DOC_DEMAND_RESPONSE_BITMAP. A new object starts them at
        /// 0, but a NULL column loads as 15.
        /// </summary>
        public byte DemandResponseSignal1 { get; set; }
        public byte DemandResponseSignal2 { get; set; }
        public byte DemandResponseSignal3 { get; set; }

        /// <summary>
        /// Saved and reloaded through the UseSystemDefaults column; a NULL column loads as true.
        /// </summary>
        public bool useSystemDefaults = true;

        public bool UseSystemDefaults
        {
            get { return useSystemDefaults; }
            set { useSystemDefaults = value; }
        }

        /// <summary>
        /// Inserts a new DRCRelay row and returns a matching object. The object carries NodeId,
        /// Subnet, Channel and Description but not Id or DRCSmartPackId, so callers that need those
        /// must reload it.
        /// </summary>
        public static DRCRelay CREATE(int drcSmartPackId, byte Subnet, byte NodeId, int channelNumber)
        {
            // The label is one-based while the channel is stored as given, so channel 0 becomes
            // "DRC Relay 1" and channel 7 becomes "DRC Relay 8".
            string relayDescription = "DRC Relay " + (channelNumber + 1);
            DRCRelay newDrcRelay = new DRCRelay
            {
                NodeId = NodeId,
                Subnet = Subnet,
                Channel = channelNumber,
                Description = relayDescription
            };

            // Retrieve the next key for the relay.
            int ctrlRelayId = DBMgr.GetNextKey(1, "SELECT DRCRelayId FROM DRCRelay ORDER BY DRCRelayId", new List<SqlCeParameter>());

            // Create the statement and parameter list.
            string statement = @"INSERT INTO DRCRelay (DRCRelayId, DRCSmartPackId, DRCSubnet, DRCNodeId, DRCRelayChannel, DRCRelayDescription, DRCRelayUserDescription)
                           VALUES (@DRCRelayId, @DRCSmartPackId, @DRCSubnet, @DRCNodeId, @DRCRelayChannel, @DRCRelayDescription, @DRCRelayUserDescription)";

            // Names and values are matched by position, so both lists must keep the same order as
            // the INSERT columns. The description is used for both the default and the user
            // description columns.
            List<string> parameterNames = new List<string> { "@DRCRelayId", "@DRCSmartPackId", "@DRCSubnet", "@DRCNodeId", "@DRCRelayChannel", "@DRCRelayDescription", "@DRCRelayUserDescription" };
            // Subnet and NodeId go in as bytes and the key as an int, so their parameter types
            // follow these C# types.
            List<object> parameterValues = new List<object> { ctrlRelayId, drcSmartPackId, Subnet, NodeId, channelNumber, relayDescription, relayDescription };

            // The insert result is not checked; a failure surfaces only if ExecNonQuery throws.
            DBMgr.ExecNonQuery(statement, parameterNames, parameterValues);

            Logger.LogMessage("DRCRelay Values entered into the database, drcSmartpackId:" + drcSmartPackId + "Desc:" + relayDescription);

            // Nothing is sent to the device here; Export or Save must be called later to push
            // settings.
            return newDrcRelay;
        }

        /// <summary>
        /// Loads every relay that has a matching DRCSmartPack row, ordered by channel. A relay
        /// whose smart pack row is missing is dropped by the inner join.
        /// </summary>
        public static List<DRCRelay> GetAllDRCRelays()
        {
            List<DRCRelay> allRelays = new List<DRCRelay>();

            // The column list is the same one used by the other loaders, so schema changes must be
            // mirrored in all four queries and in Save.
            const string qs = @"SELECT   DRCRelayId, DRCRelay.DRCSmartPackId, DRCSubnet, DRCNodeId, DRCRelayChannel, DRCRelayUserDescription, 
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, 
                                            BlinkDelay, AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff, DemandResponseEnabled, DRSignal1, 
                                            DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN 
                                            DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   ORDER BY DRCRelayChannel";
            // The query has no parameters, so an empty list is passed.
            List<SqlCeParameter> pqs = new List<SqlCeParameter>();
            // This loader reads from dr without a null check, unlike the other loaders, so a null
            // reader throws here.
            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                while (dr.Read())
                {
                    // Ids are unboxed as short and channels as int, so the columns must hold
                    // exactly those SQL types or the cast throws. Each NULL column falls back to
                    // the same number as the field default, except the DR signals, which fall back
                    // to 15. Only this loader also sets Type: NULL or true AnalogOperationEnabled
                    // gives OffOnDRC, and false gives DimmableDRC.
                    DRCRelay newRelay = new DRCRelay
                    {
                        Id = (short)dr["DRCRelayId"],
                        DRCSmartPackId = (short)dr["DRCSmartPackId"],
                        Subnet = (byte)dr["DRCSubnet"],
                        NodeId = (byte)dr["DRCNodeId"],
                        Channel = (int)dr["DRCRelayChannel"],
                        Description = dr["DRCRelayUserDescription"] == DBNull.Value ? string.Empty : ((string)dr["DRCRelayUserDescription"]).Trim(),
                        BlinkWarnEnabled = dr["BlinkWarnEnabled"] == DBNull.Value || (bool)dr["BlinkWarnEnabled"],
                        BlinkOverrideTime = dr["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)dr["BlinkOvrd"],
                        BlinkTime = dr["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)dr["BlinkTime"],
                        BlinkDelayTime = dr["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)dr["BlinkDelay"],
                        DeviceOperationConfiguration = dr["AnalogOperationEnabled"] == DBNull.Value || (bool)dr["AnalogOperationEnabled"],
                        Type = dr["AnalogOperationEnabled"] == DBNull.Value || (bool)dr["AnalogOperationEnabled"] == true ?
                            (byte)DeviceType.OffOnDRC : (byte)DeviceType.DimmableDRC,
                        PortDimmingMaxLevel = dr["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)dr["DimmingMax"],
                        PortDimmingCutOffLevel = dr["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingCutOff"],
                        PortDimmingMinLevel = dr["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingMin"],
                        PortPartialOnLevel = dr["PartialOn"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOn"],
                        PortPartialOffLevel = dr["PartialOff"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOff"],
                        PortDemandResponeEnabled = dr["DemandResponseEnabled"] == DBNull.Value || (bool)dr["DemandResponseEnabled"],
                        DemandResponseSignal1 = dr["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal1"],
                        DemandResponseSignal2 = dr["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal2"],
                        DemandResponseSignal3 = dr["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal3"],
                        UseSystemDefaults = dr["UseSystemDefaults"] == DBNull.Value || (bool)dr["UseSystemDefaults"]
                    };
                    allRelays.Add(newRelay);
                }
                // Closing inside the using block is redundant with Dispose but harmless; the
                // reader is released either way.
                dr.Close();
            }

            // Returns an empty list when no rows match; it never returns null.
            return allRelays;
        }

        /// <summary>
        /// Same mapping as GetAllDRCRelays, limited to one smart pack, but Type is left at its
        /// default because this initializer does not set it.
        /// </summary>
        public static List<DRCRelay> GetRelaysFromDRCSmartPack(int drcSmartPackId)
        {
            List<DRCRelay> allRelays = new List<DRCRelay>();

            const string qs = @"SELECT   DRCRelayId, DRCRelay.DRCSmartPackId, DRCSubnet, DRCNodeId, DRCRelayChannel, DRCRelayUserDescription, 
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, 
                                            BlinkDelay, AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff, DemandResponseEnabled, DRSignal1, 
                                            DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN 
                                            DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   WHERE    DRCRelay.DRCSmartPackId=@drcSmartPackId
                                   ORDER BY DRCRelayChannel";
            // The id is bound by name, so the parameter name must match @drcSmartPackId in the
            // query text.
            List<SqlCeParameter> pqs = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@drcSmartPackId", drcSmartPackId)
                                            };
            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                // The null check lets a null reader produce an empty list instead of an exception.
                while (dr != null && dr.Read())
                {
                    DRCRelay newRelay = new DRCRelay
                    {
                        Id = (short)dr["DRCRelayId"],
                        DRCSmartPackId = (short)dr["DRCSmartPackId"],
                        Subnet = (byte)dr["DRCSubnet"],
                        NodeId = (byte)dr["DRCNodeId"],
                        Channel = (int)dr["DRCRelayChannel"],
                        Description = dr["DRCRelayUserDescription"] == DBNull.Value ? string.Empty : ((string)dr["DRCRelayUserDescription"]).Trim(),
                        BlinkWarnEnabled = dr["BlinkWarnEnabled"] == DBNull.Value || (bool)dr["BlinkWarnEnabled"],
                        BlinkOverrideTime = dr["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)dr["BlinkOvrd"],
                        BlinkTime = dr["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)dr["BlinkTime"],
                        BlinkDelayTime = dr["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)dr["BlinkDelay"],
                        DeviceOperationConfiguration = dr["AnalogOperationEnabled"] == DBNull.Value || (bool)dr["AnalogOperationEnabled"],
                        PortDimmingMaxLevel = dr["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)dr["DimmingMax"],
                        PortDimmingCutOffLevel = dr["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingCutOff"],
                        PortDimmingMinLevel = dr["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingMin"],
                        PortPartialOnLevel = dr["PartialOn"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOn"],
                        PortPartialOffLevel = dr["PartialOff"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOff"],
                        PortDemandResponeEnabled = dr["DemandResponseEnabled"] == DBNull.Value || (bool)dr["DemandResponseEnabled"],
                        DemandResponseSignal1 = dr["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal1"],
                        DemandResponseSignal2 = dr["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal2"],
                        DemandResponseSignal3 = dr["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal3"],
                        UseSystemDefaults = dr["UseSystemDefaults"] == DBNull.Value || (bool)dr["UseSystemDefaults"]
                    };
                    allRelays.Add(newRelay);
                }
                // Only closes a reader that exists; a null reader is also skipped by the using
                // block's dispose.
                if (dr != null)
                    dr.Close();
            }

            return allRelays;
        }
        /// <summary>
        /// Looks up the relay on one channel. If several rows share the channel, each overwrites
        /// the last and the final row read wins; with no match the result is null.
        /// </summary>
        public static DRCRelay GetDRCRelayFromChannel(int channel)
        {
            Logger.LogMessage("Retrieving DRCRelay with channel number " + channel);
            // Stays null unless at least one row is read, which is the signal
            // UpdateGroupNumbersToDRC checks.
            DRCRelay drcRelay = null;

            const string qs = @"SELECT   DRCRelayId, DRCRelay.DRCSmartPackId, DRCSubnet, DRCNodeId, DRCRelayChannel, DRCRelayUserDescription, 
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, 
                                            BlinkDelay, AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff, 
                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN 
                                            DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   WHERE    DRCRelay.DRCRelayChannel = @drcRelayChannel";

            List<SqlCeParameter> pqs = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@drcRelayChannel", channel)
                                            };
            // The query has no ORDER BY, so when several rows share a channel, which one is read
            // last depends on the database.
            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                while (dr != null && dr.Read())
                {
                    drcRelay = new DRCRelay
                    {
                        Id = (short)dr["DRCRelayId"],
                        DRCSmartPackId = (short)dr["DRCSmartPackId"],
                        Subnet = (byte)dr["DRCSubnet"],
                        NodeId = (byte)dr["DRCNodeId"],
                        Channel = (int)dr["DRCRelayChannel"],
                        Description = dr["DRCRelayUserDescription"] == DBNull.Value ? string.Empty : ((string)dr["DRCRelayUserDescription"]).Trim(),
                        BlinkWarnEnabled = dr["BlinkWarnEnabled"] == DBNull.Value || (bool)dr["BlinkWarnEnabled"],
                        BlinkOverrideTime = dr["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)dr["BlinkOvrd"],
                        BlinkTime = dr["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)dr["BlinkTime"],
                        BlinkDelayTime = dr["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)dr["BlinkDelay"],
                        DeviceOperationConfiguration = dr["AnalogOperationEnabled"] == DBNull.Value || (bool)dr["AnalogOperationEnabled"],
                        PortDimmingMaxLevel = dr["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)dr["DimmingMax"],
                        PortDimmingCutOffLevel = dr["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingCutOff"],
                        PortDimmingMinLevel = dr["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingMin"],
                        PortPartialOnLevel = dr["PartialOn"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOn"],
                        PortPartialOffLevel = dr["PartialOff"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOff"],
                        PortDemandResponeEnabled = dr["DemandResponseEnabled"] == DBNull.Value || (bool)dr["DemandResponseEnabled"],
                        DemandResponseSignal1 = dr["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal1"],
                        DemandResponseSignal2 = dr["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal2"],
                        DemandResponseSignal3 = dr["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal3"],
                        UseSystemDefaults = dr["UseSystemDefaults"] == DBNull.Value || (bool)dr["UseSystemDefaults"]
                    };
                }
                if (dr != null)
                    dr.Close();
            }

            // Callers must handle null, as UpdateGroupNumbersToDRC does.
            return drcRelay;
        }
        /// <summary>
        /// Returns relays whose id does not appear in AreaDRCRelays. It uses no instance state, so
        /// any DRCRelay object can be used to call it.
        /// </summary>
        public List<DRCRelay> GetAllDRCRelaysNotAssignedToAreas()
        {
            List<DRCRelay> DRCs = new List<DRCRelay>();

            // The subquery excludes every relay listed in AreaDRCRelays; the inner join still
            // drops relays whose smart pack row is missing.
            const string qs = @"SELECT      DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, DRCRelayUserDescription, 
                                             DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,
                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,
                                             DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN
	                                        DRCSmartPack ON DRCRelay.DRCSmartPackId = DRCSmartPack.DRCSmartPackId
                                   WHERE    DRCRelay.DRCRelayId NOT IN (SELECT DRCRelayId FROM AreaDRCRelays)";
            List<SqlCeParameter> pqs = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter()
                                            };

            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                // A null reader gives an empty list.
                while (dr != null && dr.Read())
                {
                    // Logged once per row read, so the log grows with the number of unassigned
                    // relays.
                    Logger.LogMessage("Getting Available DRCRelays");

                    // The same field mapping and NULL defaults as the other loaders; Type and
                    // DRCSmartPackDescription are not set here.
                    DRCRelay relay = new DRCRelay
                    {
                        Id = (short)dr["DRCRelayId"],
                        DRCSmartPackId = (short)dr["DRCSmartPackId"],
                        Subnet = (byte)dr["DRCSubnet"],
                        NodeId = (byte)dr["DRCNodeId"],
                        Channel = (int)dr["DRCRelayChannel"],
                        Description = dr["DRCRelayUserDescription"] == DBNull.Value ? string.Empty : ((string)dr["DRCRelayUserDescription"]).Trim(),
                        BlinkWarnEnabled = dr["BlinkWarnEnabled"] == DBNull.Value || (bool)dr["BlinkWarnEnabled"],
                        BlinkOverrideTime = dr["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)dr["BlinkOvrd"],
                        BlinkTime = dr["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)dr["BlinkTime"],
                        BlinkDelayTime = dr["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)dr["BlinkDelay"],
                        DeviceOperationConfiguration = dr["AnalogOperationEnabled"] == DBNull.Value || (bool)dr["AnalogOperationEnabled"],
                        PortDimmingMaxLevel = dr["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)dr["DimmingMax"],
                        PortDimmingCutOffLevel = dr["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingCutOff"],
                        PortDimmingMinLevel = dr["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)dr["DimmingMin"],
                        PortPartialOnLevel = dr["PartialOn"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOn"],
                        PortPartialOffLevel = dr["PartialOff"] == DBNull.Value ? (byte)50 : (byte)dr["PartialOff"],
                        PortDemandResponeEnabled = dr["DemandResponseEnabled"] == DBNull.Value || (bool)dr["DemandResponseEnabled"],
                        DemandResponseSignal1 = dr["DRSignal1"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal1"],
                        DemandResponseSignal2 = dr["DRSignal2"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal2"],
                        DemandResponseSignal3 = dr["DRSignal3"] == DBNull.Value ? (byte)15 : (byte)dr["DRSignal3"],
                        UseSystemDefaults = dr["UseSystemDefaults"] == DBNull.Value || (bool)dr["UseSystemDefaults"]
                    };

                    DRCs.Add(relay);
                }
                if (dr != null)
                    dr.Close();
            }

            // Never null; empty when every relay is assigned to an area.
            return DRCs;
        }

        /// <summary>
        /// Pushes the current settings to the device first and then writes them to the database.
        /// During an import the device step is skipped, so the database alone is updated.
        /// </summary>
        public void Save()
        {
            //Export to network
            if(!ConfigurationMgr.isImportProcessing)
                Export();

            // Updates only the user description and settings; the channel, subnet, node and
            // default description columns are changed elsewhere.
            const string qs = @"UPDATE   DRCRelay
                            SET     DRCRelayUserDescription = @DRCRelayDescription,
                                    BlinkWarnEnabled = @BlinkWarnEnabled,
                                    BlinkOvrd = @BlinkOvrd,
                                    BlinkTime = @BlinkTime,                                        
                                    BlinkDelay = @BlinkDelay,
                                    AnalogOperationEnabled = @AnalogOperationEnabled,
                                    DimmingMax = @DimmingMax,
                                    DimmingCutOff = @DimmingCutOff,
                                    DimmingMin = @DimmingMin,
                                    PartialOn = @PartialOn,
                                    PartialOff = @PartialOff,
                                    DemandResponseEnabled = @DemandResponseEnabled,
                                    DRSignal1 = @DRSignal1,
                                    DRSignal2 = @DRSignal2,
                                    DRSignal3 = @DRSignal3,
                                    UseSystemDefaults = @UseSystemDefaults
                                    WHERE DRCRelayId = @DRCRelayId";

            // The order here must match the value list below item for item, ending with the key
            // used in the WHERE clause.
            List<string> paramNames = new List<string>
                                          {
                                               "@DRCRelayDescription", "@BlinkWarnEnabled", "@BlinkOvrd", "@BlinkTime", "@BlinkDelay", "@AnalogOperationEnabled", "@DimmingMax",  "@DimmingCutOff",  "@DimmingMin",  "@PartialOn",  "@PartialOff",  "@DemandResponseEnabled", "@DRSignal1", "@DRSignal2", "@DRSignal3", "@UseSystemDefaults", "@DRCRelayId"
                                           };
            // Seventeen values match the seventeen names above; DeviceOperationConfiguration is
            // stored as AnalogOperationEnabled.
            List<object> pqs = new List<object>
                                    {
                                        Description, BlinkWarnEnabled, BlinkOverrideTime, BlinkTime, BlinkDelayTime, DeviceOperationConfiguration, PortDimmingMaxLevel, PortDimmingCutOffLevel, PortDimmingMinLevel, PortPartialOnLevel, PortPartialOffLevel, PortDemandResponeEnabled, DemandResponseSignal1, DemandResponseSignal2, DemandResponseSignal3, UseSystemDefaults, Id
                                    };
            // A relay whose Id has no row updates zero rows without an error; the count is only
            // logged.
            int rowsAffected = DBMgr.ExecNonQuery(qs, paramNames, pqs);

            Logger.LogMessage("DRCRelay Values entered into the database, drcRelayId:" + Id + "Desc:" + Description + "rowsAffected : " + rowsAffected);
            Logger.LogMessage("BlinkTime : " + BlinkTime + "BlinkDelayTime :" + BlinkDelayTime + "BlinkOverrideTime : " + BlinkOverrideTime);
            Logger.LogMessage("DeviceOperationCon : " + DeviceOperationConfiguration);
        }

        /// <summary>
        /// Counts rows in the occupancy sensor link table for this relay; any count above zero
        /// means assigned.
        /// </summary>
        public bool IsAssignedToOccSensor()
        {
            string sqlTest = "SELECT COUNT(*) FROM OccSensorDRCRelays WHERE DRCRelayId = @Id";

            // COUNT(*) comes back boxed as an int, which is why the direct unbox works.
            int count = (int)DBMgr.ExecScalar(sqlTest, new List<string> { "@Id" },
                                                        new List<object> { Id });

            return count > 0;
        }
        /// <summary>
        /// Same count test against the photocell link table.
        /// </summary>
        public bool IsAssignedToPhotocell()
        {
            string sqlTest = "SELECT COUNT(*) FROM PhotocellDRCRelays WHERE DRCRelayId = @Id";

            int count = (int)DBMgr.ExecScalar(sqlTest, new List<string> { "@Id" },
                                                        new List<object> { Id });

            return count > 0;
        }
        /// <summary>
        /// Same count test against the digital switch button link table.
        /// </summary>
        public bool IsAssignedToDigitalSwitchButton()
        {
            string sqlTest = "SELECT COUNT(*) FROM DigitalSwitchButtonDRCRelays WHERE DRCRelayId = @Id";

            int count = (int)DBMgr.ExecScalar(sqlTest, new List<string> { "@Id" },
                                                        new List<object> { Id });

            return count > 0;
        }
        /// <summary>
        /// Same count test against the low-voltage switch button link table.
        /// </summary>
        public bool IsAssignedToLVSwitchButton()
        {
            string sqlTest = "SELECT COUNT(*) FROM LVSwitchButtonDRCRelays WHERE DRCRelayId = @Id";

            int count = (int)DBMgr.ExecScalar(sqlTest, new List<string> { "@Id" },
                                                        new List<object> { Id });

            return count > 0;
        }
        /// <summary>
        /// Lists the channel of every relay that has a smart pack row, in ascending order.
        /// Duplicate channels are kept, and UpdateGroupNumbersToDRC then processes them once each.
        /// </summary>
        public static List<int> ChannelNumbersAssignedToDRCRelays()
        {
            Logger.LogMessage("DRCRelay.ChannelNumbersAssignedToDRCRelays");
            List<int> DRCChannels = new List<int>();

            // DRCRelayId is selected but not read; only the channel column is used.
            const string qs = @"SELECT   DRCRelayId, DRCRelayChannel
                                   FROM     DRCRelay INNER JOIN 
                                            DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   ORDER BY DRCRelayChannel";
            List<SqlCeParameter> pqs = new List<SqlCeParameter>();

            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                // The reader is used without a null check, so a null reader throws here.
                while (dr.Read())
                {
                    int DRCRelayChannel = (int)dr["DRCRelayChannel"];
                    DRCChannels.Add(DRCRelayChannel);
                }
            }

            return DRCChannels;
        }
        /// <summary>
        /// Returns the first area linked to this relay through areadrcrelays, or null when it has
        /// none. Extra links are ignored.
        /// </summary>
        public Area GetAreaDRCRelayAssignedTo()
        {
            Area area = null;

            // Uses an implicit join in the WHERE clause; it matches the same rows an inner join on
            // AreaId would.
            const string qs = "SELECT  a.AreaId, a.AreaDescription " +
                            "from  area a, areadrcrelays ar " +
                            "where a.AreaId = ar.AreaId " +
                            "  and ar.DRCRelayId = @drcrelayId";

            List<SqlCeParameter> pqs = new List<SqlCeParameter>
                                       {
                                           new SqlCeParameter("@drcrelayId", Id)
                                       };

            using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
            {
                // A single Read takes only the first match.
                if (dr.Read())
                {
                    area = new Area
                    {
                        Id = (short)dr["AreaId"],
                        Description = ((string)dr["AreaDescription"]).Trim()
                    };
                }
                dr.Close();
            }

            return area;
        }
        /// <summary>
        /// Moves this relay to a new channel in the database, in ChannelInfo and on the device,
        /// then calls Save. Save runs Export unless importing, so the device number is sent twice.
        /// </summary>
        public void NetworkInventoryUpdate(int channel)
        {
            Logger.LogMessage("DRCSmartpack channel number " + channel + "being updated for " + Id);
            // Both the relay id and the smart pack id must match, so an object with a stale
            // DRCSmartPackId updates nothing.
            const string qs = @"UPDATE DRCRelay
                           SET    DRCRelayChannel = @channel
                           WHERE  DRCRelayId = @drcRelayId AND DRCSmartPackId = @drcSmartPackId";

            List<string> paramNames = new List<string> { "@channel", "@drcRelayId", "@drcSmartPackId" };
            List<object> pqs = new List<object> { channel, Id, DRCSmartPackId };

            DBMgr.ExecNonQuery(qs, paramNames, pqs);

            // The in-memory channel is set before Save so that Export sends the new number.
            Channel = channel;
            // The new channel is passed for both number arguments of SaveChannelNumber, keyed by
            // this relay's NodeId.
            ChannelInfo ch = new ChannelInfo();
            ch.SaveChannelNumber(NodeId, channel, channel);

            // Writes the same fixed byte that Export and UpdateNetworkWithDefaults send to
            // DOC_DEVICEENABLED.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICEENABLED, new byte[] { 9 });

            // The channel is cut to 16 bits and sent high byte first. On a little-endian machine
            // channel 300 (0x012C) gives bytes {0x2C, 0x01}, sent as {0x01, 0x2C}.
            byte[] bytes = BitConverter.GetBytes((Int16)channel);
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICENUMBER, new byte[] { bytes[1], bytes[0] });

            // A fresh timestamp from GetTimeBytes goes with the number change.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_TIMESTAMP, CommunicationMgr.GetTimeBytes());
            // Persists the rest of the settings and, outside an import, repeats the device writes
            // through Export.
            Save();
        }

        /// <summary>
        /// Writes fixed factory values to the device for this relay's subnet and node. Apart from
        /// the demand-response flag and the Description, nothing comes from the object's
        /// properties, and the database is not touched.
        /// </summary>
        public void UpdateNetworkWithDefaults()
        {
            Logger.LogMessage("DRCRelay.UpdateNetworkWithDefaults");
            byte subnet = Subnet;
            byte nodeId = NodeId;

            // The enable byte is sent first, then the diagnostic options, matching the order
            // Export uses.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICEENABLED, new byte[] { 9 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_OPTIONS, new byte[] { 0 });

            // The device number is reset to 0 as two big-endian bytes, {0, 0}.
            byte[] bytes = BitConverter.GetBytes((Int16)0);
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICENUMBER, new byte[] { bytes[1], bytes[0] });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKWARNENABLED, new byte[] { Convert.ToByte(true) });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKTIME, new byte[] { 10 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKWARNTICKS, new byte[] { 1 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKDELAYTICKS, new byte[] { 30 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORTMAXLEVEL, new byte[] { 100 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORT_DIMMING_MIN_LEVEL, new byte[] { 0 });
            // This write takes the current PortDemandResponeEnabled, so the result depends on the
            // object's state, unlike the fixed values around it.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEMAND_RESPONSE_ENABLED, new byte[] { Convert.ToByte(PortDemandResponeEnabled) });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICEENABLED, Encoding.ASCII.GetBytes(Description));
            // The same {3, 1, s1, 2, s2, 3, s3} layout as Export, with all three signals set to
            // 15.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEMAND_RESPONSE_BITMAP, new byte[] { 3, 1, 15, 2, 15, 3, 15 });

            // A raw six-byte address whose first two bytes are replaced by subnet and node; the
            // partial-on default 50 goes to the address ending 1.
            byte[] timerQueryBytes = { 0, 0, 0, 1, 65, 1 };
            timerQueryBytes[0] = subnet;
            timerQueryBytes[1] = nodeId;
            CommunicationMgr.WriteDeviceConfigValue(timerQueryBytes, new byte[] { 50 });

            // The address ending 2 gets the partial-off default 30.
            byte[] timerQueryBytesPO = { 0, 0, 0, 1, 65, 2 };
            timerQueryBytesPO[0] = subnet;
            timerQueryBytesPO[1] = nodeId;
            CommunicationMgr.WriteDeviceConfigValue(timerQueryBytesPO, new byte[] { 30 });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORTMATRIX_FIELD_CONFIG, new byte[] { 0 });
            // An empty list gives a zero-length value, which clears the port group list on the
            // device.
            List<byte> PortMatrixConfiguration = new List<byte>();
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORTGROUPS, PortMatrixConfiguration.ToArray());
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICE_BLOCK, new byte[] { 1 });
            // The description is sent as null-terminated big-endian Unicode through the metadata
            // property path rather than the device config path.
            CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, 0, 1, SystemConfigMetaDBSubProps.META_DIAG_CT2, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Description));
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_RESETREASON, new byte[] { 1 });
            // The timestamp is reset to a single zero byte here, while the other methods send
            // GetTimeBytes.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_TIMESTAMP, new byte[] { 0 });
        }
        /// <summary>
        /// Pushes this relay's current settings to the device as a sequence of writes, without
        /// touching the database. Save calls it first unless an import is running.
        /// </summary>
        public void Export()
        {
            byte subnet = Subnet;
            byte nodeId = NodeId;

            // The same fixed enable byte that NetworkInventoryUpdate and UpdateNetworkWithDefaults
            // send.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICEENABLED, new byte[] { 9 });

            // The channel goes out as two big-endian bytes; channel 5 becomes {0, 5}.
            byte[] bytes = BitConverter.GetBytes((Int16)Channel);
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEVICENUMBER, new byte[] { bytes[1], bytes[0] });

            // On/off mode (true) sends 0 and dimmable mode sends 1.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_OPTIONS, new byte[] { (DeviceOperationConfiguration ? (byte)0 : (byte)1) });

            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKWARNENABLED, new byte[] { (BlinkWarnEnabled ? (byte)1 : (byte)0) });
            // Blink timing is sent only when blink warning is enabled, so disabling it leaves the
            // device's previous timings in place.
            if (BlinkWarnEnabled)
            {
                CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKTIME, new byte[] { BlinkTime });
                CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKWARNTICKS, new byte[] { BlinkDelayTime });
                CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_TIMER_BLINKDELAYTICKS, new byte[] { BlinkOverrideTime });
            }

            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORTMAXLEVEL, new byte[] { PortDimmingMaxLevel });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_PORT_DIMMING_MIN_LEVEL, new byte[] { PortDimmingMinLevel });
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEMAND_RESPONSE_ENABLED, new byte[] { (PortDemandResponeEnabled ? (byte)1 : (byte)0) });
            // Layout is a leading 3 followed by three pairs of index and signal; signals 10, 20,
            // 30 give {3, 1, 10, 2, 20, 3, 30}.
            byte[] demendResp = new byte[] { 3, 1, DemandResponseSignal1,
                                            2, DemandResponseSignal2,
                                            3, DemandResponseSignal3 };
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DEMAND_RESPONSE_BITMAP, demendResp);


            // The first two bytes are overwritten with subnet and node, so subnet 2 and node 9
            // give {2, 9, 0, 1, 65, 1}, which carries the partial-on level.
            byte[] timerQueryBytes = { 0, 0, 0, 1, 65, 1 };
            timerQueryBytes[0] = subnet;
            timerQueryBytes[1] = nodeId;
            CommunicationMgr.WriteDeviceConfigValue(timerQueryBytes, new byte[] { PortPartialOnLevel });

            // The same address pattern ending in 2 carries the partial-off level.
            byte[] timerQueryBytesPO = { 0, 0, 0, 1, 65, 2 };
            timerQueryBytesPO[0] = subnet;
            timerQueryBytesPO[1] = nodeId;
            CommunicationMgr.WriteDeviceConfigValue(timerQueryBytesPO, new byte[] { PortPartialOffLevel });

            // The timestamp follows the setting writes and comes from GetTimeBytes.
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_TIMESTAMP, CommunicationMgr.GetTimeBytes());
            // The description goes out as null-terminated big-endian Unicode metadata, the same
            // encoding UpdateNetworkWithDefaults uses.
            CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, 0, 1, SystemConfigMetaDBSubProps.META_DIAG_CT2, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Description));
            CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_RESETREASON, new byte[] { 1 });
            // Finishes with a lock status of 1 through the metadata path;
            // UpdateNetworkWithDefaults does not send this write.
            CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, 0, 1, SystemConfigMetaDBSubProps.META_DIAG_LOCKSTATUS, new byte[] { 1 });
        }
        /// <summary>
        /// Removes the given channel from every group range that contains it, then pushes fresh
        /// group lists to all relays. The channel does not have to be this relay's own.
        /// </summary>
        public void UpdateGroupsWithDRCChange(int channel)
        {
            Logger.LogMessage("DRCRelay.UpdateGroupsWithDRCChange");
            List<Group> Groups = Group.GetAllGroups();

            foreach (Group gr in Groups)
            {
                foreach (GroupChannelRange rangeBeingEdited in gr.Ranges.Values)
                {
                    // The loop walks every number from start to stop inclusive, so a range from 10
                    // to 12 tests 10, 11 and 12.
                    for (int x = rangeBeingEdited.RangeStart; x <= rangeBeingEdited.RangeStop; x++)
                    {
                        if (channel == x)
                        {
                            // The total range count of the group is passed along with the channel,
                            // so RemoveChannelFromRange can handle the group's other ranges.
                            rangeBeingEdited.RemoveChannelFromRange(channel, gr.Ranges.Count);
                        }
                    }
                }
            }
            // Runs after every range is edited, so the group lists sent to devices already leave
            // out the removed channel.
            UpdateGroupNumbersToDRC();
        }
        /// <summary>
        /// For each assigned relay channel, gathers the ids of groups whose ranges cover it and
        /// writes them to that relay's DOC_PORTGROUPS. It reads all groups once and then queries
        /// the relay for each channel.
        /// </summary>
        public static void UpdateGroupNumbersToDRC()
        {
            Logger.LogMessage("DRCRelay.UpdateGroupNumbersToDRC");
            List<Group> Groups = Group.GetAllGroups();

            List<int> groupNumbersForDRC;
            // Channels come back ascending and may repeat, in which case the same lookup and
            // writes run again.
            foreach (int chNUm in ChannelNumbersAssignedToDRCRelays())
            {
                groupNumbersForDRC = new List<int>();

                foreach (Group gr in Groups)
                {
                    foreach (GroupChannelRange rangeBeingEdited in gr.Ranges.Values)
                    {
                        // A group is added once per covering range, so two overlapping ranges in
                        // one group list its id twice.
                        for (int x = rangeBeingEdited.RangeStart; x <= rangeBeingEdited.RangeStop; x++)
                        {
                            if (chNUm == x)
                            {
                                groupNumbersForDRC.Add(gr.Id);
                            }
                        }
                    }
                }

                Logger.LogMessage("groupNumbersForDRC retrieved");

                // The payload is a count byte followed by each id as two bytes, high byte first.
                // Groups 5 and 258 give {2, 0, 5, 1, 2}.
                List<byte> groupNumbers = new List<byte>();
                // The count is cast to a byte, so only counts up to 255 are sent as they are.
                groupNumbers.Add((byte)groupNumbersForDRC.Count);
                foreach (int grNum in groupNumbersForDRC)
                {
                    // Only the low two bytes of the four-byte int are sent, taken on a
                    // little-endian machine as index 1 then index 0.
                    int convertToInt = Convert.ToInt32(grNum);
                    byte[] grNumConvered = BitConverter.GetBytes(convertToInt);
                    groupNumbers.Add(grNumConvered[1]);
                    groupNumbers.Add(grNumConvered[0]);
                }

                // Each channel triggers a separate database lookup; a null result skips the device
                // writes for that channel.
                DRCRelay relay = GetDRCRelayFromChannel(chNUm);

                // A channel with no relay row sends nothing; a channel with no groups still sends
                // {0}, which clears the list.
                if (relay != null)
                {
                    CommunicationMgr.WriteDeviceConfigValue(relay.Subnet, relay.NodeId, (byte)0, (byte)1,
                                                        SystemConfigDBSubProps.DOC_PORTGROUPS, groupNumbers.ToArray());

                    CommunicationMgr.WriteDeviceConfigValue(relay.Subnet, relay.NodeId, 0, 1, SystemConfigDBSubProps.DOC_DIAG_TIMESTAMP, CommunicationMgr.GetTimeBytes());

                }
            }
        }
        /// <summary>
        /// Changes this relay's operation mode to isAnalog by detaching it from each kind of device
        /// that uses it and attaching it again, so the new mode reaches those devices. Photocells
        /// are only detached, and areas are detached when their first schedule uses partial on/off.
        /// If the relay has no switch button, sensor or photocell, DeviceOperationConfiguration is
        /// left unchanged.
        /// </summary>
        public void UpdateDevicesWithDRCChange(bool isAnalog)
        {
            Logger.LogMessage("DRCRelay.UpdateDevicesWithDRCChange");
            // Each check is a separate COUNT query; all branches can run for one relay.
            if (IsAssignedToDigitalSwitchButton())
            {
                Logger.LogMessage("IsAssignedToDigitalSwitchButton");
                const string qs = @"SELECT DigitalSwitchButtonId FROM DigitalSwitchButtonDRCRelays WHERE DRCRelayId=@Id";
                List<SqlCeParameter> pqs = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", Id)
                                            };
                // If several buttons link to this relay, each row overwrites the last and only the
                // final id is used.
                short sbId = 0;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qs, pqs))
                {
                    while (dr.Read())
                    {
                        // The link column is read as int and narrowed to short, so ids above 32767
                        // do not come through as stored.
                        sbId = (short)(int)dr["DigitalSwitchButtonId"];
                    }
                }

                const string qsType = @"SELECT DSSwitchButtonType FROM DigitalSwitchButton WHERE DigitalSwitchButtonId=@Id";
                List<SqlCeParameter> pqsType = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", sbId)
                                            };
                // Stays MomentaryDSButton when the type query returns no row.
                DeviceType sbType = DeviceType.MomentaryDSButton;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qsType, pqsType))
                {
                    while (dr.Read())
                    {
                        sbType = (DeviceType)(byte)dr["DSSwitchButtonType"];
                    }
                }

                // GetSwitchButton needs both the id and the type to load the right kind of button.
                SwitchButton sb = SwitchButton.GetSwitchButton(sbId, sbType);

                // Unassigning before the mode change and assigning after it means AssignDRCRelay
                // sees the new mode.
                sb.UnassignDRCRelay(this);
                DeviceOperationConfiguration = isAnalog;
                sb.AssignDRCRelay(this);
            }
            // Same detach, set and reattach sequence for low-voltage switch buttons, with the same
            // default type when no row is found.
            if (IsAssignedToLVSwitchButton())
            {
                Logger.LogMessage("IsAssignedToLVSwitchButton");
                const string qsLV = @"SELECT LVSwitchButtonId FROM LVSwitchButtonDRCRelays WHERE DRCRelayId=@Id";
                List<SqlCeParameter> pqsLV = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", Id)
                                            };
                short sbId = 0;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qsLV, pqsLV))
                {
                    while (dr.Read())
                    {
                        sbId = (short)(int)dr["LVSwitchButtonId"];
                    }
                }

                const string qsType = @"SELECT LVSwitchType FROM LVSwitchButton WHERE LVSwitchButtonId=@Id";
                List<SqlCeParameter> pqsType = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", sbId)
                                            };
                DeviceType sbType = DeviceType.MomentaryDSButton;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qsType, pqsType))
                {
                    while (dr.Read())
                    {
                        sbType = (DeviceType)(byte)dr["LVSwitchType"];
                    }
                }

                SwitchButton sb = SwitchButton.GetSwitchButton(sbId, sbType);
                sb.UnassignDRCRelay(this);
                DeviceOperationConfiguration = isAnalog;
                sb.AssignDRCRelay(this);
            }
            // For occupancy sensors the id column is read straight as short, unlike the switch
            // button links.
            if (IsAssignedToOccSensor())
            {
                Logger.LogMessage("IsAssignedToOccSensor");
                const string qsOS = @"SELECT OccupancySensorId FROM OccSensorDRCRelays WHERE DRCRelayId=@Id";
                List<SqlCeParameter> pqsOS = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", Id)
                                            };
                short osId = 0;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qsOS, pqsOS))
                {
                    while (dr.Read())
                    {
                        osId = (short)dr["OccupancySensorId"];
                    }
                }

                // An osId of 0 is used if no row is read, even though the count showed a link.
                OccSensor os = OccSensor.GetOccSensor(osId);
                os.UnassignDRCRelay(this);
                DeviceOperationConfiguration = isAnalog;
                os.AssignDRCRelay(this);
            }
            // Photocells get only the unassign and the mode change.
            if (IsAssignedToPhotocell())
            {
                Logger.LogMessage("IsAssignedToPhotocell");
                const string qsPC = @"SELECT PhotocellId FROM PhotocellDRCRelays WHERE DRCRelayId=@Id";
                List<SqlCeParameter> pqsPC = new List<SqlCeParameter>
                                            {
                                                new SqlCeParameter("@Id", Id)
                                            };
                short pcId = 0;
                using (SqlCeDataReader dr = DBMgr.GetQueryReader(qsPC, pqsPC))
                {
                    while (dr.Read())
                    {
                        pcId = (short)dr["PhotocellId"];
                    }
                }

                Photocell pc = Photocell.GetPhotocell(pcId);
                pc.UnassignDRCRelay(this);
                DeviceOperationConfiguration = isAnalog;
                // The modal message blocks the caller until the user dismisses it.
                MessageBox.Show("This unassigns the DRC Relay from Photocell. " +
                                "Please re-assign the DRC Relay to Photocell for future use.");
            }
            {
                // The area is checked on every call, whatever devices were found above.
                Area a = GetAreaDRCRelayAssignedTo();
                if (a != null)
                {
                    // Schedules.Values[0] needs at least one schedule on the area; only that first
                    // schedule is checked.
                    if (a.Schedules.Values[0].UsesPartialOnOffBehavior())
                    {
                        a.UnassignDRCRelay(this);
                    }
                }
            }
        }
        /// <summary>
        /// Writes factory defaults to the device, then removes the relay's smart pack together with
        /// its channel entry and group memberships. The relay object itself is left as it is.
        /// </summary>
        public void RestoreFactoryDefaults()
        {
            // Device writes come first, while Subnet and NodeId still refer to a live pack.
            UpdateNetworkWithDefaults();
            // Every smart pack is loaded and matched by id; each match runs the deletion steps,
            // and the loop keeps going over the rest of the list.
            List<DRCSmartPack> allSmartPacks = DRCSmartPack.GetAllSmartPacks();
            foreach (DRCSmartPack drc in allSmartPacks)
            {
                if (drc.Id == DRCSmartPackId)
                {
                    // The channel entry is removed by the smart pack's NodeId, not the relay's.
                    ChannelInfo.DeleteEntry(drc.NodeId);
                    // The relay's own channel is passed here, as other callers do.
                    UpdateGroupsWithDRCChange(Channel);

                    // Runs after the group update, so the group lists pushed there still find this
                    // relay's row.
                    drc.Delete();
                }
            }
        }
        /// <summary>
        /// Deletes every DRCRelay row whose DRCSmartPackId equals the argument, so all relays of
        /// one smart pack go in one statement.
        /// </summary>
        public static void Delete(int Id)
        {
            // DELETE without FROM is accepted by SQL Server Compact; no rows match when the pack
            // has no relays, which is not an error.
            const string qs = @"DELETE DRCRelay WHERE DRCRelay.DRCSmartPackId = @Id";
            DBMgr.ExecNonQuery(qs, new List<string> { "@Id" },
                                    new List<object> { Id });
        }
    }
}
