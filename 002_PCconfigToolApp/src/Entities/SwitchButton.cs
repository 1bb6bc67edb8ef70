/*
 * Represents one switch button, either a low-voltage switch button or a digital switch button, and
 * keeps its database row in step with the device on the LumaCAN network. The device type decides
 * which table family every query and write targets. IsLVSwitchType and IsDSType split DeviceType
 * values into two sets, and each method picks the LVSwitchButton or DigitalSwitchButton tables
 * from them. Creating, saving and area assignment send configuration through CommunicationMgr and
 * then write SQL Server Compact rows through DBMgr; ConfigurationMgr's import, export and
 * network-inventory flags switch one side off. Relay, DRC relay and group links live in join
 * tables: Relays and DRCRelays requery on every read, while Groups loads once and is then kept
 * current by the assign and unassign methods.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using PCconfigToolApp.Exceptions;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Implements Device and IEntityListItem for switch buttons. One class serves both the
    /// low-voltage and the digital families, and most members branch on Type through IsDSType or
    /// IsLVSwitchType to pick table and column names.
    /// </summary>
    public class SwitchButton : Device, IEntityListItem
    {
        /// <summary>
        /// Row key in LVSwitchButton or DigitalSwitchButton, depending on Type, so an Id only
        /// identifies a button together with its type family.
        /// </summary>
        public override int Id { get; set; }
        /// <summary>
        /// Key of the parent LVSwitch or DigitalSwitch row the button belongs to.
        /// </summary>
        public short SwitchId { get; set; }
        /// <summary>
        /// Optional id that Export sends as two bytes, with null sent as 0.
        /// </summary>
        public override short? UserDefinedId { get; set; }
        public override string Description { get; set; }
        /// <summary>
        /// Description of the input the button sits on: the AI board description for low-voltage
        /// buttons, or the digital switch description for digital buttons, as filled by
        /// GetAvailableSwitchButtons.
        /// </summary>
        public string InputDescription { get; set; }
        /// <summary>
        /// Type held before an edit. Save compares it with Type; when it differs and is not
        /// Undefined, Save rewrites the matching AreaDevices row so the area link follows the new
        /// type.
        /// </summary>
        public DeviceType PreviousType { get; set; }
        public override DeviceType Type { get; set; }
        /// <summary>
        /// Set in CreateLVSwitchButton from ConfigurationMgr.GetDeviceTypeDescription; the loaders
        /// in this class leave it null.
        /// </summary>
        public override string TypeDescription { get; set; }
        /// <summary>
        /// Off delay, sent as OffDelayTime by Export and stored as OffDelay. Whether it is null
        /// also steers GetEmbeddedSwitchButtonType: any value, even 0, selects the timed embedded
        /// types.
        /// </summary>
        public int? Delay { get; set; }
        public override byte Subnet { get; set; }
        public override byte NodeId { get; set; }
        /// <summary>
        /// Subnet, NodeId and Port form the network address used by every CommunicationMgr call.
        /// Port is the AI port for low-voltage buttons and the button number for digital ones.
        /// </summary>
        public override byte Port { get; set; }
        public override byte? Number { get; set; }
        /// <summary>
        /// Slot of this button in its area's embedded device table. AssignToArea sets it from the
        /// next free key, UnassignFromArea() sets it from the area lookup, and
        /// UnassignFromArea(Area) reads it to clear that slot on the controller.
        /// </summary>
        public byte EntryNumber { get; set; }
        /// <summary>
        /// Exported only for brighten and dim types, and only when not null.
        /// </summary>
        public byte? SwitchOverrideTime { get; set; }
        /// <summary>
        /// Initial on level. Export multiplies it by 2.55 and rounds before sending, so 100 goes
        /// out as 255 and 20 as 51; digital buttons are created with 50.
        /// </summary>
        public byte InitialLevel { get; set; }

        /// <summary>
        /// Backing field that Relays replaces on every read and UnassignRelayLocal edits by key; it
        /// stays null until Relays has been read on this object.
        /// </summary>
        private SortedList<string, Relay> relays;
        /// <summary>
        /// Loads the relays linked to this button on every access, joining the family's link table
        /// to Relay and RelayPanel. Nothing is cached between reads, so a link added by
        /// AssignRelayLocal shows up on the next read without touching the list.
        /// </summary>
        public override SortedList<string, Relay> Relays
        {
            get
            {
                var query = string.Empty;

                // get the switch button based on the type.
                if (IsLVSwitchType(Type))
                {
                    // Low-voltage buttons read their links from LVSwitchButtonRelays. The digital
                    // query below differs only in the join table and its key column, so the column
                    // list and the row mapping after it are shared.
                    query = "SELECT   Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, " +
                            "                         RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, " +
                            "                         LumacanSubnet, LumacanNodeId," +
                            "                         BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay," +
                            "                         IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime" +
                            "                FROM     LVSwitchButtonRelays INNER JOIN" +
                            "                         Relay ON LVSwitchButtonRelays.RelayId = Relay.RelayId INNER JOIN" +
                            "                         RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId" +
                            "                WHERE    LVSwitchButtonRelays.LVSwitchButtonId = @Id" +
                            "                ORDER BY LumacanSubnet, LumacanNodeId, RelayDescription";
                }
                if (IsDSType(Type))
                {
                    query = "SELECT   Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, " +
                            "                         RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, " +
                            "                         LumacanSubnet, LumacanNodeId," +
                            "                         BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay," +
                            "                         IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime" +
                            "                FROM     DigitalSwitchButtonRelays INNER JOIN" +
                            "                         Relay ON DigitalSwitchButtonRelays.RelayId = Relay.RelayId INNER JOIN" +
                            "                         RelayPanel ON Relay.RelayPanelId = RelayPanel.RelayPanelId" +
                            "                WHERE    DigitalSwitchButtonRelays.DigitalSwitchButtonId = @Id" +
                            "                ORDER BY LumacanSubnet, LumacanNodeId, RelayDescription";
                }

                // One @Id parameter serves both queries, because each filters on its own button-id
                // column.
                var dbParms = new List<SqlCeParameter> {new SqlCeParameter("@Id", Id) };

                var tempList = new List<Relay>();
                using (var drg = DBMgr.GetQueryReader(query, dbParms))
                {
                    while (drg.Read())
                    {
                        // Nullable blink and relay flags are read with as, so DBNull becomes null.
                        // A null off pulse time falls back to 50, a null on pulse time to 30, and
                        // null IsPulse or IsNormal become false. Both descriptions are trimmed,
                        // with DBNull turned into an empty string.
                        tempList.Add(new Relay
                        {
                            Id                   = (int)drg["RelayId"],
                            PortNumber           = (byte) drg["RelayPortNumber"],
                            Channel              = (int) drg["RelayChannel"],
                            Description          = (drg["RelayDescription"] == DBNull.Value) ? string.Empty : ((string) drg["RelayDescription"]).Trim(),
                            Type                 = (byte) drg["RelayType"],
                            TypeDescription      = ConfigurationMgr.GetRelayTypeDescription((byte)drg["RelayType"]),
                            RelayPanelId         = (short)drg["RelayPanelId"],
                            RelayPanelDescription = (drg["RelayPanelDescription"] == DBNull.Value) ? string.Empty : ((string)drg["RelayPanelDescription"]).Trim(),
                            Subnet               = (byte) drg["LumacanSubnet"],
                            NodeId               = (byte) drg["LumacanNodeId"],
                            BlinkWarnEnabled     = drg["BlinkWarnEnabled"] as bool?,
                            BlinkOverride        = drg["BlinkOvrd"] as byte?,
                            BlinkTime            = drg["BlinkTime"] as byte?,
                            Emergency            = drg["Emergency"] as byte?,
                            BlinkDelay           = drg["BlinkDelay"] as byte?,
                            OFFPulseTime         = (drg["OFFPulseTime"] == DBNull.Value) ? 50 : (int)drg["OFFPulseTime"],
                            OffRelay             = drg["OffRelay"] as bool?,
                            ONPulseTime          = (drg["ONPulseTime"] == DBNull.Value) ? 30 : (int)drg["ONPulseTime"],
                            OnRelay              = drg["OnRelay"] as bool?,
                            IsPulse              = (drg["IsPulse"] != DBNull.Value) && (bool)drg["IsPulse"],
                            IsNormal             = (drg["IsNormal"] != DBNull.Value) && (bool)drg["IsNormal"]
                        });
                    }
                    drg.Close();
                }

                // Keys are the description followed by the id, so a relay "Hall" with id 12 is
                // stored as "Hall12". The SortedList therefore orders relays by that key string
                // rather than by the query's subnet and node order, and the id suffix keeps relays
                // with equal descriptions apart.
                relays = new SortedList<string, Relay>();
                foreach (var relay in tempList)
                    relays.Add(relay.Description + relay.Id, relay);

                return relays;
            }
        }

        /// <summary>
        /// Backing field that DRCRelays replaces on every read and UnassignDRCRelayLocal edits by
        /// key; it stays null until DRCRelays has been read.
        /// </summary>
        private SortedList<string, DRCRelay> drcRelays;
        /// <summary>
        /// Loads the DRC relays linked to this button on every access, joined to their
        /// DRCSmartPack, from LVSwitchButtonDRCRelays or DigitalSwitchButtonDRCRelays according to
        /// the type family.
        /// </summary>
        public override SortedList<string, DRCRelay> DRCRelays
        {
            get
            {
                var query = string.Empty;

                // get the switch button based on the type.
                if (IsLVSwitchType(Type))
                {
                    query = "SELECT   DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, " + 
                            "                                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId," +
                            "                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay," +
                            "                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff," +
                            "                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults" +
                            "                                FROM     LVSwitchButtonDRCRelays INNER JOIN" +
                            "                                         DRCRelay ON LVSwitchButtonDRCRelays.DRCRelayId = DRCRelay.DRCRelayId INNER JOIN" +
                            "                                         DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId" +
                            "                                WHERE    LVSwitchButtonDRCRelays.LVSwitchButtonId = @Id" +
                            "                                ORDER BY DRCSubnet, DRCNodeId, DRCRelayDescription";
                }
                if (IsDSType(Type))
                {
                    query = "SELECT   DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, " +
                            "                                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId," +
                            "                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay," +
                            "                                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff," +
                            "                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults" +
                            "                                FROM     DigitalSwitchButtonDRCRelays INNER JOIN" +
                            "                                         DRCRelay ON DigitalSwitchButtonDRCRelays.DRCRelayId = DRCRelay.DRCRelayId INNER JOIN" +
                            "                                         DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId" +
                            "                                WHERE    DigitalSwitchButtonDRCRelays.DigitalSwitchButtonId = @Id" +
                            "                                ORDER BY DRCSubnet, DRCNodeId, DRCRelayDescription";
                }

                var dbParms = new List<SqlCeParameter> { new SqlCeParameter("@Id", Id) };

                var tempList = new List<DRCRelay>();
                using (var drg = DBMgr.GetQueryReader(query, dbParms))
                {
                    // The reader is checked for null here and again before Close, so a null reader
                    // from DBMgr yields an empty list instead of an exception.
                    while (drg != null && drg.Read())
                    {
                        // Panel and smart pack descriptions are both built from subnet and node;
                        // subnet 2 and node 15 give "DRD07@2:15". Null columns take fixed
                        // defaults: blink warning, analog operation, demand response and
                        // UseSystemDefaults become true. Blink override becomes 4, blink time 5,
                        // blink delay 1, dimming max 100, cut-off and min 0, partial on and off
                        // 50, and each demand response signal 15.
                        tempList.Add(new DRCRelay
                        {
                            Id                      = (short)drg["DRCRelayId"],
                            DRCSmartPackId          = (short)drg["DRCSmartPackId"],
                            Subnet                  = (byte)drg["DRCSubnet"],
                            NodeId                  = (byte)drg["DRCNodeId"],
                            Channel                 = (int)drg["DRCRelayChannel"],
                            RelayPanelDescription   = $"DRD07@{(byte)drg["DRCSubnet"]}:{(byte)drg["DRCNodeId"]}",
                            DRCSmartPackDescription = $"DRD07@{(byte)drg["DRCSubnet"]}:{(byte)drg["DRCNodeId"]}",
                            Description             = (drg["DRCRelayDescription"] == DBNull.Value) ? string.Empty : ((string)drg["DRCRelayDescription"]).Trim(),
                            BlinkWarnEnabled        = drg["BlinkWarnEnabled"] == DBNull.Value || (bool)drg["BlinkWarnEnabled"],
                            BlinkOverrideTime       = (drg["BlinkOvrd"] == DBNull.Value) ? (byte)4 : (byte)drg["BlinkOvrd"],
                            BlinkTime               = (drg["BlinkTime"] == DBNull.Value) ? (byte)5 : (byte)drg["BlinkTime"],
                            BlinkDelayTime          = (drg["BlinkDelay"] == DBNull.Value) ? (byte)1 : (byte)drg["BlinkDelay"],
                            DeviceOperationConfiguration = drg["AnalogOperationEnabled"] == DBNull.Value || (bool)drg["AnalogOperationEnabled"],
                            PortDimmingMaxLevel     = (drg["DimmingMax"] == DBNull.Value) ? (byte)100 : (byte)drg["DimmingMax"],
                            PortDimmingCutOffLevel  = (drg["DimmingCutOff"] == DBNull.Value) ? (byte)0 : (byte)drg["DimmingCutOff"],
                            PortDimmingMinLevel     = (drg["DimmingMin"] == DBNull.Value) ? (byte)0 : (byte)drg["DimmingMin"],
                            PortPartialOnLevel      = (drg["PartialOn"] == DBNull.Value) ? (byte)50 : (byte)drg["PartialOn"],
                            PortPartialOffLevel     = (drg["PartialOff"] == DBNull.Value) ? (byte)50 : (byte)drg["PartialOff"],
                            PortDemandResponeEnabled = (drg["DemandResponseEnabled"] == DBNull.Value) || (bool)drg["DemandResponseEnabled"],
                            DemandResponseSignal1   = (drg["DRSignal1"] == DBNull.Value) ? (byte)15 : (byte)drg["DRSignal1"],
                            DemandResponseSignal2   = (drg["DRSignal2"] == DBNull.Value) ? (byte)15 : (byte)drg["DRSignal2"],
                            DemandResponseSignal3   = (drg["DRSignal3"] == DBNull.Value) ? (byte)15 : (byte)drg["DRSignal3"],
                            UseSystemDefaults       = (drg["UseSystemDefaults"] == DBNull.Value) || (bool)drg["UseSystemDefaults"]
                        });
                    }
                    if (drg != null) drg.Close();
                }

                // Unlike Relays and Groups, a repeated description-plus-id key is skipped here,
                // keeping the first row read for that key.
                drcRelays = new SortedList<string, DRCRelay>();
                foreach (var drcRelay in tempList)
                    if (!drcRelays.ContainsKey(drcRelay.Description + drcRelay.Id))
                        drcRelays.Add(drcRelay.Description + drcRelay.Id, drcRelay);

                return drcRelays;
            }
        }

        /// <summary>
        /// Cache for Groups. It is filled on first read and afterwards changed only by
        /// AssignGroupLocal and UnassignGroupLocal.
        /// </summary>
        private SortedList<string, Group> groups;
        public override SortedList<string, Group> Groups
        {
            get
            {
                // The query runs only while the cache is null; after that, reads return the cached
                // list as the two group methods leave it.
                if (groups == null)
                {
                    var query = string.Empty;

                    // get the switch button based on the type.
                    if (IsLVSwitchType(Type))
                    {
                        // Both queries return group id, description and dimming flag through a
                        // join on the family's group link table, filtered by this button's Id.
                        query = "SELECT Groups.GroupId, GroupDescription, IsDimmingGroup\r\n" +
                                "                                FROM   Groups INNER JOIN\r\n" +
                                "                                       LVSwitchButtonGroups ON LVSwitchButtonGroups.GroupId = Groups.GroupId\r\n" +
                                "                                WHERE  LVSwitchButtonGroups.LVSwitchButtonId = @Id";
                    }
                    if (IsDSType(Type))
                    {
                        query = "SELECT Groups.GroupId, GroupDescription, IsDimmingGroup\r\n" +
                                "                                FROM   Groups INNER JOIN\r\n" +
                                "                                       DigitalSwitchButtonGroups ON DigitalSwitchButtonGroups.GroupId = Groups.GroupId\r\n" +
                                "                                WHERE  DigitalSwitchButtonGroups.DigitalSwitchButtonId = @Id";
                    }

                    var dbParms = new List<SqlCeParameter> { new SqlCeParameter("@Id", Id) };

                    var tempList = new List<Group>();
                    using (var drg = DBMgr.GetQueryReader(query, dbParms))
                    {
                        while (drg.Read())
                        {
                            // IsDimmingGroup is cast directly, so that column has to be non-null;
                            // a null description becomes an empty string.
                            tempList.Add(new Group
                            {
                                Id = (short)drg["GroupId"],
                                Description = (drg["GroupDescription"] == DBNull.Value) ? string.Empty : ((string)drg["GroupDescription"]).Trim(),
                                IsDimmingGroup = (bool) drg["IsDimmingGroup"]
                            });
                        }
                        drg.Close();
                    }

                    // Keyed by description plus id like Relays, so UnassignGroupLocal can find an
                    // entry by rebuilding the key from the group it is given.
                    groups = new SortedList<string, Group>();
                    foreach (var group in tempList)
                        groups.Add(group.Description + group.Id, group);
                }

                return groups;
            }
        }

        #region LVSwitchButton Specific Members
        
        // Determine if type is an LV Switch Button type
        public static bool IsLVSwitchType(DeviceType type)
        {
            // Seven low-voltage types count. Every other value, including Undefined and every
            // digital type, returns false.
            if (type == DeviceType.MomentaryContactLVSwitchButton ||
                type == DeviceType.MaintainedLVSwitchButton ||
                type == DeviceType.OnOffLVSwitchButton ||
                type == DeviceType.OnOnlyLVSwitchButton ||
                type == DeviceType.BrightenLVSwitchButton ||
                type == DeviceType.DimLVSwitchButton ||
                type == DeviceType.OffOnlyLVSwitchButton)
                return true;

            return false;
        }

        /// <summary>
        /// Builds a comma-separated list of the byte values of the seven types IsLVSwitchType
        /// accepts, for use inside a SQL IN (...) clause; the list and that method have to change
        /// together.
        /// </summary>
        public static string GetLVSwitchTypesString()
        {
            return (byte)DeviceType.MomentaryContactLVSwitchButton + "," +
                   (byte)DeviceType.MaintainedLVSwitchButton + "," +
                   (byte)DeviceType.OnOffLVSwitchButton + "," +
                   (byte)DeviceType.OnOnlyLVSwitchButton + "," +
                   (byte)DeviceType.BrightenLVSwitchButton + "," +
                   (byte)DeviceType.DimLVSwitchButton + "," +
                   (byte)DeviceType.OffOnlyLVSwitchButton;
        }
        
        // Determine if type is an DigitalSwitch Button type
        public static bool IsDSType(DeviceType type)
        {
            // Six digital types count, KeySwitchButton among them. Methods below that branch with
            // IsDSType send any type it rejects, Undefined included, to the low-voltage tables.
            if (type == DeviceType.MomentaryDSButton ||
                type == DeviceType.OnOnlyDSButton ||
                type == DeviceType.BrightenDSButton ||
                type == DeviceType.DimDSButton ||
                type == DeviceType.OffOnlyDSButton ||
                type == DeviceType.KeySwitchButton)
                return true;

            return false;
        }
        /// <summary>
        /// Digital counterpart of GetLVSwitchTypesString, listing the byte values of the six types
        /// IsDSType accepts.
        /// </summary>
        public static string GetDSTypesString()
        {
            return (byte)DeviceType.MomentaryDSButton + "," +
                  (byte)DeviceType.OnOnlyDSButton + "," +
                  (byte)DeviceType.BrightenDSButton + "," +
                  (byte)DeviceType.DimDSButton + "," +
                  (byte)DeviceType.OffOnlyDSButton + "," +
                  (byte)DeviceType.KeySwitchButton;
        }


        // Get any available switch buttons (aka not assigned to an area)
        public static List<SwitchButton> GetAvailableSwitchButtons()
        {
            // Returns unassigned buttons from both families in one UNION query. A low-voltage
            // button is left out when AreaDevices holds its id under any low-voltage type, and a
            // digital button when its id appears under any digital type. Matching on the type
            // family as well as the id matters because the two tables can hold the same id
            // numbers.
            var availableDevices = new List<SwitchButton>();

            // Both halves alias their columns to the same names (Id, SwitchId, InputDescription,
            // ButtonDescription, Type, Port, ButtonNumber), so one row mapping reads either
            // family. Digital buttons have no AI port, so their button number fills both Port and
            // ButtonNumber. Rows are sorted by subnet, node and button number.
            var query = "SELECT LVSwitchButtonId AS Id, LVSwitch.LVSwitchId AS SwitchId, " +
                        "                                   UserDefinedId, AIBoardDescription AS InputDescription," +
                        "                                   LVSwitchButtonDescription AS ButtonDescription, LVSwitchType AS Type," +
                        "                                   LumaCANSubnet, LumaCANNodeId, AIPort AS Port," +
                        "                                   ButtonNumber, InitialOnLevel" +
                        "                           FROM   LVSwitch INNER JOIN " +
                        "                                  AIBoard ON LVSwitch.AIBoardId = AIBoard.AIBoardId INNER JOIN" +
                        "\t                              LVSwitchButton ON LVSwitch.LVSwitchId = LVSwitchButton.LVSwitchId " +
                        "                           WHERE  LVSwitchButtonId NOT IN (SELECT DeviceId " +
                        "                                                           FROM AreaDevices" +
                        "                                                           WHERE DeviceType IN (" + GetLVSwitchTypesString() + "))" +
                        "                           UNION" +
                        "                           SELECT DigitalSwitchButtonId AS Id, DigitalSwitch.DigitalSwitchId AS SwitchId, " +
                        "                                   UserDefinedId, DigitalSwitchDescription AS InputDescription,"+
                        "                                   DigitalSwitchButtonDescription AS ButtonDescription, DSSwitchButtonType As Type," +
                        "                                   LumaCANSubnet, LumaCANNodeId, DigitalSwitchButtonNumber AS Port," +
                        "                                   DigitalSwitchButtonNumber as ButtonNumber, InitialOnLevel" +
                        "                           FROM   DigitalSwitch INNER JOIN" +
                        "                                  DigitalSwitchButton ON DigitalSwitch.DigitalSwitchId = DigitalSwitchButton.DigitalSwitchId" +
                        "                           WHERE  DigitalSwitchButtonId NOT IN (SELECT DeviceId " +
                        "                                                                FROM AreaDevices" +
                        "                                                                WHERE DeviceType IN (" + GetDSTypesString() + "))" +
                        "                           ORDER BY LumaCANSubnet, LumaCANNodeId, ButtonNumber";

            List<SqlCeParameter> dbParms = new List<SqlCeParameter>();
            dbParms.Add(new SqlCeParameter("@AreaId", ConfigurationMgr.CurrentArea.Id));

            using (var drg = DBMgr.GetQueryReader(query, dbParms))
            {
                while (drg.Read())
                {
                    // Type is stored as a byte and converted to DeviceType. UserDefinedId becomes
                    // null for DBNull through as, and both descriptions are trimmed, with DBNull
                    // turned into an empty string.
                    availableDevices.Add(new SwitchButton
                    {
                        Id = (int)drg["Id"],
                        SwitchId = (short)drg["SwitchId"],
                        UserDefinedId = drg["UserDefinedId"] as short?,
                        InputDescription = drg["InputDescription"] == DBNull.Value ? string.Empty : ((string)drg["InputDescription"]).Trim(),
                        Description = drg["ButtonDescription"] == DBNull.Value ? string.Empty : ((string)drg["ButtonDescription"]).Trim(),
                        Type = (DeviceType)(byte)drg["Type"],
                        Subnet = (byte)drg["LumaCANSubnet"],
                        NodeId = (byte)drg["LumaCANNodeId"],
                        Port = (byte)drg["Port"],
                        Number = (byte)drg["ButtonNumber"],
                        InitialLevel = (byte)drg["InitialOnLevel"]
                    });
                }
                drg.Close();
            }

            return availableDevices;
        }

        // Create the LV switch in the DB and export to it to network.
        public static SwitchButton CreateLVSwitchButton(AIBoard aiBoard, short lvSwitchId, byte port, byte buttonNumber, string description, short? userDefinedId, DeviceType type, byte? delay, byte initialLevel, byte? overrideVal)
        {
            // Get the next switch button id to use.
            var query = "SELECT LVSwitchButtonId FROM LVSwitchButton ORDER BY LVSwitchButtonId";
            // Creates a low-voltage button. It picks the next id from the ordered LVSwitchButtonId
            // list through DBMgr.GetNextKey, builds the object, exports it unless an import is
            // running, then inserts the row. Because Export runs first, an exception from it
            // leaves no row behind. Subnet and node come from the AI board, and the byte delay is
            // widened to an int so that null stays null.
            var id = DBMgr.GetNextKey(1, query, new List<SqlCeParameter>());

            // Create it on the network
            var switchButtonToCreate = new SwitchButton
            {
                Id = id,
                Subnet = aiBoard.Subnet,
                NodeId = aiBoard.NodeId,
                SwitchId = lvSwitchId,
                Port = port,
                Number = buttonNumber,
                Description = description,
                UserDefinedId = userDefinedId,
                Type = type,
                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(type),
                Delay = delay == null ? (Int32?)null : Convert.ToInt32(delay),
                InitialLevel = initialLevel,
                SwitchOverrideTime = overrideVal
            };

            // While ConfigurationMgr.isImportProcessing is set, nothing is sent to the network and
            // only the database row is written.
            if (!ConfigurationMgr.isImportProcessing)
                Export(switchButtonToCreate);

            // insert into db
            query = "INSERT INTO LVSwitchButton (LVSwitchButtonId, LVSwitchId, AIPort, OffDelay, \r\n                                                       LVSwitchType, ButtonNumber, LVSwitchButtonDescription,   \r\n                                                       SwitchOverrideTime, InitialOnLevel)\r\n" +
                    "                           VALUES (@LVSwitchButtonId, @LVSwitchId, @AIPort, @OffDelay, @LVSwitchType, \r\n                                   @ButtonNumber, @LVSwitchButtonDescription, @SwitchOverrideTime, @InitialOnLevel)";

            // Each name pairs with the value at the same index in the next list, so adding a
            // column means adding to both lists at the same position. The type is stored as its
            // byte value.
            var dbParms = new List<string>() { "@LVSwitchButtonId", "@LVSwitchId", "@AIPort", "@OffDelay", "@LVSwitchType", "@ButtonNumber", "@LVSwitchButtonDescription", "@SwitchOverrideTime", "@InitialOnLevel" };
            var parmValues = new List<object>() { id, lvSwitchId, port, delay, (byte)type, buttonNumber, description, overrideVal, initialLevel };
            DBMgr.ExecNonQuery(query, dbParms, parmValues);

            return switchButtonToCreate;
        }

        /// <summary>
        /// Writes the button's configuration to its device at Subnet, NodeId and Port, with 0 as
        /// the third argument of each call. It sends enable, the embedded type from
        /// GetEmbeddedSwitchButtonType, input type 1 and the initial level scaled by 2.55 and
        /// rounded. Override and off delay follow, then the low-voltage button number, user id,
        /// description and instruction value 1. A timestamp comes last unless network inventory is
        /// running. Nothing is read back, and no database row is touched.
        /// </summary>
        public static void Export(SwitchButton button)
        {
            // enable the device
            CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.EnableDisable, new [] { (byte)1 });

            CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.EmbeddedDeviceType, new [] { (byte)button.GetEmbeddedSwitchButtonType() });
            CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.InputTypeConfig, new [] { (byte)1 });

            // export the intial level
            CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.InitialSwitchButtonLevel, new [] { (byte)Math.Round(button.InitialLevel * 2.55, 0) });

            // Off-only buttons get neither an override time nor an off delay. Every other type
            // gets an OffDelayTime write, and only brighten and dim types add SwitchOverrideTime
            // when it is set.
            if (button.Type != DeviceType.OffOnlyLVSwitchButton && button.Type != DeviceType.OffOnlyDSButton)
            {
                // export button override delay for dim and brighten
                if (button.Type == DeviceType.BrightenDSButton || button.Type == DeviceType.DimDSButton ||
                    button.Type == DeviceType.BrightenLVSwitchButton || button.Type == DeviceType.DimLVSwitchButton)
                {
                    if (button.SwitchOverrideTime != null)
                        CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0/*embebeded*/, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SwitchOverrideTime, 
                                    new [] { (byte)button.SwitchOverrideTime });
                }

                // Starts at 0, so for any LumicanVersion other than 2 or 3 the off delay is sent
                // as 0.
                var delayTime = 0;

                // export OFF delay
                if (Project.LumicanVersion == 3)
                {
                    // Version 3 swaps the meaning of 255 and null: a stored 255 is sent as 0, a
                    // null delay as 255, and any other value, such as 30, unchanged.
                    delayTime = button.Delay == 255 && button.Delay != null ? 0 : button.Delay ?? 255;
                }
                else if (Project.LumicanVersion == 2)
                {
                    // Version 2 sends null as 0 and also sends a stored 128 as 0; other values
                    // pass through, so 45 stays 45.
                    delayTime = button.Delay ?? 0;
                    if (delayTime == 128)
                        delayTime = 0;
                }

                // The value is cast to a byte for the one-byte payload.
                CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.OffDelayTime, new [] { (byte)delayTime });
            }

            // the remaining only apply to LV Switch Buttons
            if (IsLVSwitchType(button.Type))
            {
                // export index on controller
                CommunicationMgr.WriteSysConfigMetadataProp(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.SwitchButtonNumber, new [] { (byte)button.Number });
            }

            // export user defined Id
            var userDefinedBytes = BitConverter.GetBytes(button.UserDefinedId ?? 0);
            // The id, with null taken as 0, is sent as indexes 1 then 0 of BitConverter's output.
            // On a little-endian host that is high byte first, so 300 (0x012C) goes out as 0x01,
            // 0x2C. The description, instruction value and timestamp writes follow in that order,
            // and the timestamp is left out during network inventory.
            CommunicationMgr.WriteSysConfigMetadataProp(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.UserDefinedId, new [] { userDefinedBytes[1], userDefinedBytes[0] });
            
            // Export Descriptions
            CommunicationMgr.WriteSysConfigMetadataProp(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.DeviceDescription,
                                            CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(button.Description));

            // Export instruction value
            CommunicationMgr.WriteSysConfigMetadataProp(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.Instructions, 
                                new [] { (byte)1 });

            // write the date\time that it was changed on the device to the device.
            if (!ConfigurationMgr.isNetworkInventoryProcessing) // skip when doing inventory since it will write it's own from data
                CommunicationMgr.WriteDeviceConfigValue(button.Subnet, button.NodeId, 0, button.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.CAN_DATE_TIME, CommunicationMgr.GetTimeBytes());
        }

        #endregion LVSwitchButton Specific Members

        #region DSButton Specific Members

        // Create the switch in the DB and export to it to network.
        public static SwitchButton CreateDSButton(DigitalSwitch digitalSwitch, DeviceType buttonType, byte buttonNumber, short? userDefinedId)
        {
            // Get the next switch button id to use.
            var query = "SELECT DigitalSwitchButtonId FROM DigitalSwitchButton order by DigitalSwitchButtonId";
            // Creates a digital button. The next id comes from DBMgr.GetNextKey over the ordered
            // DigitalSwitchButtonId list; the button is exported unless an import is running, the
            // row is inserted, and the new object is appended to digitalSwitch.Buttons. The button
            // number doubles as Port, InitialLevel is fixed at 50, and Delay stays null, so the
            // untimed embedded type is exported.
            var id = DBMgr.GetNextKey(1, query, new List<SqlCeParameter>());

            // get some type specific values
            var type = string.Empty;
            // The local named type holds the description: key switches get "Lock " plus the
            // number, all other buttons "Button " plus the number, so button 3 becomes "Button 3".
            if (buttonType == DeviceType.KeySwitchButton)
                type = "Lock " + buttonNumber;
            else
                type = "Button " + buttonNumber;
            // Only under the en-US culture is the English type description from
            // ConfigurationMgr.EnglishDeviceTypeDesc, indexed by the enum's int value, put in
            // front with no separator added, so that description is directly followed by "Button
            // 3".
            if (CultureInfo.CurrentCulture.Name == "en-US")
                type = ConfigurationMgr.EnglishDeviceTypeDesc[(int) buttonType] + type;

            // Create it on the network
            
            var switchButtonToCreate = new SwitchButton
            {
                Id = id,
                SwitchId = (short)digitalSwitch.Id,
                Subnet = digitalSwitch.Subnet,
                NodeId = digitalSwitch.NodeId,
                Type = buttonType,
                Number = buttonNumber,
                Port = buttonNumber,
                Description = type,
                InitialLevel = 50
            };

            if (!ConfigurationMgr.isImportProcessing)
            {
                // A lost LumaCAN message is tolerated only while network inventory is running, and
                // then the insert below still happens. In any other case the exception is rethrown
                // and no row is written; other exception types are not caught here.
                try
                {
                    Export(switchButtonToCreate);
                }
                catch (LumaCANMessageLostException)
                {
                    // if uploading network inventory and message lost, then continue and redo
                    if (!ConfigurationMgr.isNetworkInventoryProcessing)
                    {
                        throw;
                    }
                }
            }

            // insert into db
            query = "INSERT INTO DigitalSwitchButton (DigitalSwitchButtonId, DigitalSwitchId, \r\n                                                            DSSwitchButtonType, DigitalSwitchButtonNumber, \r\n                                                            DigitalSwitchButtonDescription)\r\n" +
                    "                           VALUES (@DigitalSwitchButtonId, @DigitalSwitchId, @DSSwitchButtonType, \r\n                                   @DigitalSwitchButtonNumber, @DigitalSwitchButtonDescription)";

            // The insert holds only id, parent switch, type byte, number and description;
            // InitialLevel and the other settings on the returned object are not part of it.
            var dbParms = new List<string>() { "@DigitalSwitchButtonId", "@DigitalSwitchId", "@DSSwitchButtonType", "@DigitalSwitchButtonNumber", "@DigitalSwitchButtonDescription" };
            var parmValues = new List<object>() { id, digitalSwitch.Id, (byte)buttonType, buttonNumber, type };
            DBMgr.ExecNonQuery(query, dbParms, parmValues);
            // The parent's in-memory list is updated here, so callers holding that DigitalSwitch
            // see the new button without reloading.
            digitalSwitch.Buttons.Add(switchButtonToCreate);

            return switchButtonToCreate;
        }

        #endregion DSButton Specific Members

        // Get the specified switch
        public static SwitchButton GetSwitchButton(short switchButtonId, DeviceType type)
        {
            // Loads one button by id from the table family chosen by type, or returns null when no
            // row matches. The result carries the type passed in rather than one read from the
            // row, and Delay and UserDefinedId are not part of either query, so they stay null.
            SwitchButton switchButton = null;
            var queryString = string.Empty;
            if (IsDSType(type))
            {
                // The digital query aliases its columns to the low-voltage names (LVSwitchId,
                // ButtonNumber, LVSwitchButtonDescription), so the single mapping below reads
                // either result; it has no AIPort column.
                queryString = "SELECT DigitalSwitchButton.DigitalSwitchId LVSwitchId, DigitalSwitchButtonNumber ButtonNumber, \r\n\t                           DigitalSwitchButtonDescription LVSwitchButtonDescription, LumaCANSubnet, LumaCANNodeId, \r\n                               SwitchOverrideTime, InitialOnLevel\r\n                        FROM   DigitalSwitchButton INNER JOIN\r\n\t                           DigitalSwitch ON DigitalSwitch.DigitalSwitchId = DigitalSwitchButton.DigitalSwitchId\r\n                        WHERE  DigitalSwitchButtonId = @switchButtonId";
            }
            else
            {
                queryString = "SELECT LVSwitchButton.LVSwitchId, AIPort, ButtonNumber, LVSwitchButtonDescription,\r\n\t                           LumaCANSubnet, LumaCANNodeId, SwitchOverrideTime, InitialOnLevel\r\n                        FROM   LVSwitchButton INNER JOIN\r\n                               LVSwitch ON LVSwitch.LVSwitchId = LVSwitchButton.LVSwitchId INNER JOIN\t\r\n\t                           AIBoard ON AIBoard.AIBoardId = LVSwitch.AIBoardId\r\n                        WHERE  LVSwitchButton.LVSwitchButtonId = @switchButtonId";
            }

            var dbParms = new List<SqlCeParameter>() { new SqlCeParameter("@switchButtonId", switchButtonId) };
            using (var drg = DBMgr.GetQueryReader(queryString, dbParms))
            {
                if (drg.Read())
                {
                    // DS buttons have no AIPort column, so their button number is used as Port.
                    byte port = 0;
                    if (!IsDSType(type))
                        port = (byte)drg["AIPort"];
                    else
                        port = (byte)drg["ButtonNumber"];

                    switchButton = new SwitchButton
                    {
                        Id = switchButtonId,
                        SwitchId = (short)drg["LVSwitchId"],
                        Subnet = (byte)drg["LumaCANSubnet"],
                        NodeId = (byte)drg["LumaCANNodeId"],
                        Port = port,
                        Number = (byte)drg["ButtonNumber"],
                        Description = (string)drg["LVSwitchButtonDescription"],
                        Type = type,
                        SwitchOverrideTime = drg["SwitchOverrideTime"] as byte?,
                        InitialLevel = (byte)drg["InitialOnLevel"]
                    };
                }
                drg.Close();
            }
            return switchButton;
        }

        // Gets a switch button based on the subnet, nodeId and aiPort
        public static SwitchButton GetSwitchButton(DeviceType type, byte AISubnet, byte AINodeId, byte AIPort)
        {
            // Finds a button by network address: the subnet and node of its AI board or digital
            // switch, plus the AI port or, for digital buttons, the button number. Both queries
            // alias switch id, button id and description to SwitchId, Id and Description so one
            // mapping serves both, and only the first matching row is read.
            SwitchButton switchButton = null;
            string queryString = string.Empty;
            if (IsDSType(type))
            {
                queryString = "SELECT DigitalSwitchButton.DigitalSwitchId AS SwitchId, DigitalSwitchButtonId AS Id, \r\n                               DigitalSwitchButtonNumber AS ButtonNumber, DigitalSwitchButtonDescription AS Description, \r\n                               LumaCANSubnet, LumaCANNodeId, SwitchOverrideTime, InitialOnLevel\r\n                        FROM   DigitalSwitchButton INNER JOIN\r\n                               DigitalSwitch ON DigitalSwitch.DigitalSwitchId = DigitalSwitchButton.DigitalSwitchId\r\n                        WHERE  LumaCANSubnet = @subnet AND\r\n\t                           LumaCANNodeId = @nodeId AND\r\n\t                           DigitalSwitchButtonNumber = @port";
            }
            else
            {
                queryString = "SELECT LVSwitchButton.LVSwitchId AS SwitchId, LVSwitchButtonId AS Id, AIPort, ButtonNumber, \r\n                               LVSwitchButtonDescription AS Description, LumaCANSubnet, LumaCANNodeId, \r\n                               SwitchOverrideTime, InitialOnLevel\r\n                        FROM   LVSwitchButton INNER JOIN\r\n                               LVSwitch ON LVSwitch.LVSwitchId = LVSwitchButton.LVSwitchId INNER JOIN\t\r\n\t                           AIBoard ON AIBoard.AIBoardId = LVSwitch.AIBoardId\r\n                        WHERE  LumaCANSubnet = @subnet AND\r\n\t                           LumaCANNodeId = @nodeId AND\r\n\t                           AIPort = @port;";
            }

            var dbParms = new List<SqlCeParameter>() { new SqlCeParameter("@subnet", AISubnet), new SqlCeParameter("@nodeId", AINodeId), new SqlCeParameter("@port", AIPort) };
            using (var drg = DBMgr.GetQueryReader(queryString, dbParms))
            {
                // Port is set from the port the row was matched on. Returns null when
                // nothing matches.
                if (drg.Read())
                    switchButton = new SwitchButton
                    {
                        Id = (int)drg["Id"],
                        SwitchId = (short)drg["SwitchId"],
                        Subnet = (byte)drg["LumaCANSubnet"],
                        NodeId = (byte)drg["LumaCANNodeId"],
                        Port = AIPort,
                        Number = (byte)drg["ButtonNumber"],
                        Description = (string)drg["Description"],
                        Type = type,
                        SwitchOverrideTime = drg["SwitchOverrideTime"] as byte?,
                        InitialLevel = (byte)drg["InitialOnLevel"]
                    };
                drg.Close();
            }
            return switchButton;
        }

        /// <summary>
        /// Pushes this object to the device and then to its row. Export is skipped during import,
        /// and the database update plus the AreaDevices type change are skipped during export
        /// processing, so each flag turns off one side only. The update writes type, off delay,
        /// description, button number, override time and initial level, but not SwitchId, Port or
        /// UserDefinedId.
        /// </summary>
        public void Save()
        {
            if (!ConfigurationMgr.isImportProcessing)
                Export(this);

            if (!ConfigurationMgr.isExportProcessing)
            {
                var query = string.Empty;
                // figure out if need to set LV or DigitalSwitch Button
                if (IsDSType(this.Type))
                {
                    // Both updates set the same six values under each family's own column names,
                    // keyed by this button's Id.
                    query = "UPDATE DigitalSwitchButton\r\n                            SET    DSSwitchButtonType = @type,\r\n                                   OffDelay = @offDelay,\r\n                                   DigitalSwitchButtonDescription = @Description, \r\n                                   DigitalSwitchButtonNumber = @buttonNumber,\r\n                                   SwitchOverrideTime = @SwitchOverrideTime,\r\n                                   InitialOnLevel = @InitialOnLevel\r\n                            WHERE  DigitalSwitchButtonId = @Id";
                }
                else
                {
                    query = "UPDATE LVSwitchButton\r\n                            SET    LVSwitchType = @type,\r\n                                   OffDelay = @offDelay,\r\n                                   LVSwitchButtonDescription = @Description, \r\n                                   ButtonNumber = @buttonNumber,\r\n                                   SwitchOverrideTime = @SwitchOverrideTime,\r\n                                   InitialOnLevel = @InitialOnLevel\r\n                            WHERE  LVSwitchButtonId = @Id";
                }

                // Each name pairs with the value at the same index in the next list, so a new
                // column needs an entry in both at the same position.
                var dbParms = new List<string>() { "@type", "@offDelay", "@Description", "@buttonNumber", "@SwitchOverrideTime", "@InitialOnLevel", "@Id" };
                var parmValues = new List<object>() { Type, Delay, Description, Number, SwitchOverrideTime, InitialLevel, Id };
                DBMgr.ExecNonQuery(query, dbParms, parmValues);

                // update the type in area devices as well if assigned to an area
                if (PreviousType != DeviceType.Undefined && PreviousType != Type)
                {
                    // AreaDevices stores the type next to the id, so after a type change the old
                    // pair no longer matches this button. Only the row holding the old type is
                    // rewritten, and a button in no area matches nothing.
                    query = "UPDATE AreaDevices \r\n                            SET    DeviceType = @newDeviceType\r\n" +
                            "                            WHERE  DeviceId = @switchButtonId AND\r\n" +
                            "                                   DeviceType = @oldDeviceType";
                    dbParms = new List<string>() { "@newDeviceType", "@switchButtonId", "@oldDeviceType" };
                    parmValues = new List<object>() { Type, Id, PreviousType };
                    DBMgr.ExecNonQuery(query, dbParms, parmValues);
                }
            }
        }

        /// <summary>
        /// Removes the device from the network at Subnet, NodeId and Port first, then deletes the
        /// button row from its family's table. Area, relay and group link rows are handled by
        /// UnassignFromArea(Area), not here.
        /// </summary>
        public void Delete()
        {
            // Delete it on the system
            CommunicationMgr.DeleteDevice(Subnet, NodeId, Port);

            string queryString = string.Empty;
            if (IsDSType(Type))
            {
                queryString = "DELETE DigitalSwitchButton                        \r\n                        WHERE  DigitalSwitchButtonId = @Id";
            }
            else
            {
                queryString = "DELETE LVSwitchButton\r\n                        WHERE  LVSwitchButtonId = @Id";
            }

            var dbParms = new List<string>() { "@Id" };
            var parmValues = new List<object>() { Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);
        }

        // Assign the device to the specified area
        public void AssignToArea(Area areaToAssignTo)
        {            
            // Get the next entry number to use based on what's in the DB for the area we're assigning to.
            string queryString = "SELECT EmbeddedDBEntryNumber " +
                                 "                           FROM   AreaDevices " +
                                 "                           WHERE  AreaId = @AreaId" +
                                 "                           ORDER BY EmbeddedDBEntryNumber";
            // Assigns in three steps: it picks the next EmbeddedDBEntryNumber among the area's
            // rows, writes the entry, schedules and timestamp to the controller, then records the
            // assignment through ImportIntoArea. The key is cast to a byte and also kept in
            // EntryNumber for a later unassign.
            List<SqlCeParameter> dbParms = new List<SqlCeParameter>() { new SqlCeParameter("@AreaId", areaToAssignTo.Id) };
            byte entryNumber = (byte)DBMgr.GetNextKey(1, queryString, dbParms);
            this.EntryNumber = entryNumber;

            // Export it to the controller
            CommunicationMgr.UpdateAreaDevice((short)areaToAssignTo.Id, entryNumber, Subnet, NodeId, Port, Type);

            // Export the specified schedules to it
            var schedules = new List<byte>();
            // The area's schedule ids are sent as bytes. An area with no schedules sends a single
            // 0 byte instead of an empty payload, the same rule AssignSchedules follows.
            foreach (var schedule in areaToAssignTo.Schedules.Values)
                schedules.Add((byte)schedule.Id);
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SwitchButtonSchedules, schedules.Count > 0 ? schedules.ToArray() : new [] { (byte)0 });

            // write the date/time that it was changed on the device to the device.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.CAN_DATE_TIME, CommunicationMgr.GetTimeBytes());

            // The database is written only after the controller calls return, so an exception from
            // one of them leaves no AreaDevices row.
            ImportIntoArea(areaToAssignTo, entryNumber);
        }

        /// <summary>
        /// Records an assignment without contacting the network: it inserts the AreaDevices row and
        /// appends this button to the area's SwitchButtons list. The caller supplies the entry
        /// number, so no key lookup is made here.
        /// </summary>
        public void ImportIntoArea(Area areaToAssignTo, byte embeddedEntryNumber)
        {
            // insert into db
            const string query = "INSERT INTO AreaDevices (AreaId, DeviceId, DeviceType, EmbeddedDBEntryNumber)\r\n" +
                        "                           VALUES (@AreaId, @DeviceId, @DeviceType, @EmbeddedDBEntryNumber)";

            var dbParms = new List<string> { "@AreaId", "@DeviceId", "@DeviceType", "@EmbeddedDBEntryNumber" };
            // Area id and device id are narrowed to short, and the type to its byte value.
            var parmValues = new List<object> { (short)areaToAssignTo.Id, (short)Id, (byte)Type, embeddedEntryNumber };
            DBMgr.ExecNonQuery(query, dbParms, parmValues);

            areaToAssignTo.SwitchButtons.Add(this);
        }

        // Unassign the device from it's assigned area as determined by the area its in.
        public void UnassignFromArea()
        {
            // Looks up the area this button is assigned to; a button in no area returns without
            // any network or database change. The entry number is copied from the lookup result
            // before the overload below uses it to clear the controller slot.
            var areaDeviceAssignedTo = Area.GetAreaDeviceAssignedTo(this);
            if (areaDeviceAssignedTo == null)
                return;

            this.EntryNumber = areaDeviceAssignedTo.EntryNumber;
            UnassignFromArea(areaDeviceAssignedTo);
        }

        // Unassign the device from the specified area
        public void UnassignFromArea(Area areaToUnassignFrom)
        {
            // Export it to the controller
            CommunicationMgr.UpdateAreaDevice((short)areaToUnassignFrom.Id, EntryNumber, 0, 0, 0, DeviceType.Undefined);

            // remove the schedules as well
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SwitchButtonSchedules, new byte[] { 0 });

            // clear channels and groups
            ClearChannelsAndGroups();

            // write the date/time that it was changed on the device to the device.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.CAN_DATE_TIME, CommunicationMgr.GetTimeBytes());

            // remove from db
            string queryString = "DELETE AreaDevices " +
                                 "                           WHERE  DeviceId = @switchButtonId AND" +
                                 "                                  AreaId = @areaId AND" +
                                 "                                  DeviceType = @deviceType";

            // The controller steps above run first. The area slot at EntryNumber is overwritten
            // with a zero address and Undefined type, the schedules become a single 0 byte,
            // channels and groups are cleared through ClearChannelsAndGroups, and a timestamp is
            // written. Only then is the AreaDevices row deleted, matched on id, area and type, so
            // a same-numbered button of the other family stays assigned.
            List<string> dbParms = new List<string>() { "@switchButtonId", "@areaId", "@deviceType" };
            List<object> parmValues = new List<object>() { Id, areaToUnassignFrom.Id, Type };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // remove all the relay associations
            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonRelays WHERE DigitalSwitchButtonId = @id";
            else
                queryString = "DELETE LVSwitchButtonRelays WHERE LVSwitchButtonId = @id";

            // Next, every relay link of this button is removed, with the join table picked by type
            // family.
            dbParms = new List<string>() { "@id" };
            parmValues = new List<object>() { Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonDRCRelays WHERE DigitalSwitchButtonId = @id";
            else
                queryString = "DELETE LVSwitchButtonDRCRelays WHERE LVSwitchButtonId = @id";

            // DRC relay links go the same way. These dbParms and parmValues are then reused
            // unchanged for the group delete below, which uses the same @id.
            dbParms = new List<string>() { "@id" };
            parmValues = new List<object>() { Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // remove all the group associations
            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonGroups WHERE DigitalSwitchButtonId = @id";
            else
                queryString = "DELETE LVSwitchButtonGroups WHERE LVSwitchButtonId = @id";
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // Finally the area's in-memory list drops this button, mirroring the Add in
            // ImportIntoArea.
            areaToUnassignFrom.SwitchButtons.Remove(this);
        }

        // Associate the specified relay with the device
        public override void AssignRelayLocal(Relay relayToAssign)
        {
            // associate it in db
            string queryString = string.Empty;
            // Adds only the join row and sends no network message. The relays field is left alone
            // because Relays requeries on each read, so the new link appears on the next read.
            if (IsDSType(this.Type))
                queryString = "INSERT INTO DigitalSwitchButtonRelays (DigitalSwitchButtonId, RelayId) " +
                              "                        VALUES (@Id, @relayid)";
            else
                queryString = "INSERT INTO LVSwitchButtonRelays (LVSwitchButtonId, RelayId) " +
                              "                        VALUES (@Id, @relayid)";
            List<string> dbParms = new List<string>() { "@Id", "@relayid" };
            List<object> parmValues = new List<object>() { Id, relayToAssign.Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);
        }

        // Unassign the relay from the panel
        public override void UnassignRelayLocal(Relay relayToUnassign)
        {
            // unassociate it in db
            string queryString = string.Empty;
            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonRelays" +
                              "                        WHERE  DigitalSwitchButtonId = @Id AND " +
                              "                               RelayId = @relayId";
            else
                queryString = "DELETE LVSwitchButtonRelays" +
                              "                        WHERE  LVSwitchButtonId = @Id AND " +
                              "                               RelayId = @relayId";
            List<string> dbParms = new List<string>() { "@Id", "@relayId" };
            List<object> parmValues = new List<object>() { Id, relayToUnassign.Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // Removes the in-memory entry by rebuilding its description-plus-id key, which matches
            // only if the relay carries the description and id it was loaded with. Relays has to
            // have been read on this object, since that read creates the field.
            relays.Remove(relayToUnassign.Description + relayToUnassign.Id);
        }

        // Associate the specified DRC Relay with the device
        public override void AssignDRCRelayLocal(DRCRelay drcRelayToAssign)
        {
            // associate it in db
            string queryString = string.Empty;
            // Digital buttons link through DigitalSwitchButtonDRCRelays and all others through
            // LVSwitchButtonDRCRelays. As with relays, only the join row is written, and DRCRelays
            // shows the link on its next read.
            if (IsDSType(this.Type))
                queryString = "INSERT INTO DigitalSwitchButtonDRCRelays (DigitalSwitchButtonId, DRCRelayId) " +
                              "                        VALUES (@Id, @relayid)";
            else
                queryString = "INSERT INTO LVSwitchButtonDRCRelays (LVSwitchButtonId, DRCRelayId) " +
                              "                        VALUES (@Id, @relayid)";
            List<string> dbParms = new List<string>() { "@Id", "@relayid" };
            List<object> parmValues = new List<object>() { Id, drcRelayToAssign.Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);
        }

        // Unassign the DRC relay from the panel
        public override void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign)
        {
            // unassociate it in db
            string queryString = string.Empty;
            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonDRCRelays" +
                              "                        WHERE  DigitalSwitchButtonId = @Id AND " +
                              "                               DRCRelayId = @relayId";
            else
                queryString = "DELETE LVSwitchButtonDRCRelays" +
                              "                        WHERE  LVSwitchButtonId = @Id AND " +
                              "                               DRCRelayId = @relayId";
            List<string> dbParms = new List<string>() { "@Id", "@relayId" };
            List<object> parmValues = new List<object>() { Id, drcRelayToUnassign.Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);


            // Uses the same key rebuild and precondition as the relay case: DRCRelays must have
            // been read so that drcRelays exists.
            drcRelays.Remove(drcRelayToUnassign.Description + drcRelayToUnassign.Id);
        }

        // Assign the specified group to the device
        public override void AssignGroupLocal(Group groupToAssign)
        {
            // Reading Groups first makes sure the cache exists and holds the stored links before
            // the new row is inserted. Loading it after the insert would already include the new
            // group, and the Add below would then meet its key a second time.
            var groupsTemp = Groups;

            // assign it in db
            string queryString = string.Empty;
            if (IsDSType(this.Type))
                queryString = "INSERT INTO DigitalSwitchButtonGroups (DigitalSwitchButtonId, GroupId) " +
                              "                        VALUES (@Id, @groupid)";
            else
                queryString = "INSERT INTO LVSwitchButtonGroups (LVSwitchButtonId, GroupId) " +
                              "                        VALUES (@Id, @groupid)";
            List<string> dbParms = new List<string>() { "@Id", "@groupid" };
            List<object> parmValues = new List<object>() { Id, groupToAssign.Id };
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // update memory
            groupsTemp.Add(groupToAssign.Description + groupToAssign.Id, groupToAssign);
        }

        // Unassign the group from the device
        public override void UnassignGroupLocal(Group groupToUnassign)
        {
            // unassigned it in db
            string queryString = string.Empty;
            if (IsDSType(this.Type))
                queryString = "DELETE DigitalSwitchButtonGroups" +
                              "                        WHERE  DigitalSwitchButtonId = @Id AND " +
                              "                               GroupId = @groupid";
            else
                queryString = "DELETE LVSwitchButtonGroups" +
                              "                        WHERE  LVSwitchButtonId = @Id AND " +
                              "                               GroupId = @groupid";
            List<string> dbParms = new List<string>() { "@Id", "@groupid" };
            List<object> parmValues = new List<object>() { Id, groupToUnassign.Id };
            // The cached list is then trimmed by the description-plus-id key; it exists only once
            // Groups has been read on this object.
            DBMgr.ExecNonQuery(queryString, dbParms, parmValues);

            // remove from memory
            groups.Remove(groupToUnassign.Description + groupToUnassign.Id);
        }

        // Assign the specified schedules to the device.
        public void AssignSchedules(IList<Schedule> schedules)
        {
            // Sends the given schedule ids, one byte each, to the button's schedule list on the
            // device, followed by a timestamp; nothing is written to the database. An empty list
            // goes out as { 0 }, while schedules 2 and 5 go out as { 2, 5 }.
            var schedulesToAssign = new List<byte>();

            foreach (var schedule in schedules)
                schedulesToAssign.Add((byte)schedule.Id);

            if (schedulesToAssign.Count == 0)
                schedulesToAssign.Add(0);

            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.SwitchButtonSchedules, schedulesToAssign.ToArray());

            // write the date\time that it was changed on the device to the device.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.CAN_DATE_TIME, CommunicationMgr.GetTimeBytes());
        }

        /// <summary>
        /// Maps Type to the embedded device type that Export writes. A non-null Delay of any value
        /// picks the timed variants, and a null Delay picks the untimed ones. Key switches map like
        /// momentary buttons. Off-only buttons map to Relay only when Delay is null; with a delay
        /// set they stay NotConfigured, like any type not listed.
        /// </summary>
        public EmbeddedDeviceType GetEmbeddedSwitchButtonType()
        {
            var embeddedType = EmbeddedDeviceType.NotConfigured;
            if (Delay != null)
            {
                switch (Type)
                {
                    case DeviceType.MomentaryContactLVSwitchButton:
                    case DeviceType.MomentaryDSButton:
                    case DeviceType.KeySwitchButton:
                        embeddedType = EmbeddedDeviceType.ContactClosure;
                        break;

                    case DeviceType.MaintainedLVSwitchButton:
                        embeddedType = EmbeddedDeviceType.MaintainedTimedSwitchButton;
                        break;

                    case DeviceType.OnOffLVSwitchButton:
                        embeddedType = EmbeddedDeviceType.OnOffTimedSwitchButton;
                        break;

                    case DeviceType.OnOnlyLVSwitchButton:
                    case DeviceType.OnOnlyDSButton:
                        embeddedType = EmbeddedDeviceType.OnOnlyTimedSwitchButton;
                        break;

                    case DeviceType.BrightenLVSwitchButton:
                    case DeviceType.BrightenDSButton:
                        embeddedType = EmbeddedDeviceType.BrightenTimedSwitchButton;
                        break;

                    case DeviceType.DimLVSwitchButton:
                    case DeviceType.DimDSButton:
                        embeddedType = EmbeddedDeviceType.DimTimedSwitchButton;
                        break;
                }
            }
            else
            {
                switch (Type)
                {
                    case DeviceType.MomentaryContactLVSwitchButton:
                    case DeviceType.MomentaryDSButton:
                    case DeviceType.KeySwitchButton:
                        embeddedType = EmbeddedDeviceType.Switch;
                        break;

                    case DeviceType.MaintainedLVSwitchButton:
                        // Without a delay, maintained low-voltage buttons are reported as
                        // OccupancySensor and on/off ones as Photocell.
                        embeddedType = EmbeddedDeviceType.OccupancySensor;
                        break;

                    case DeviceType.OnOffLVSwitchButton:
                        embeddedType = EmbeddedDeviceType.Photocell;
                        break;

                    case DeviceType.OnOnlyLVSwitchButton:
                    case DeviceType.OnOnlyDSButton:
                        embeddedType = EmbeddedDeviceType.OnOnlySwitchButton;
                        break;

                    case DeviceType.BrightenLVSwitchButton:
                    case DeviceType.BrightenDSButton:
                        embeddedType = EmbeddedDeviceType.BrightenSwitchButton;
                        break;

                    case DeviceType.DimLVSwitchButton:
                    case DeviceType.DimDSButton:
                        embeddedType = EmbeddedDeviceType.DimSwitchButton;
                        break;

                    case DeviceType.OffOnlyLVSwitchButton:
                    case DeviceType.OffOnlyDSButton:
                        embeddedType = EmbeddedDeviceType.Relay;
                        break;
                }
            }

            return embeddedType;
        }
    }
}
