/*
 * Holds one relay panel's LumaCAN address, size, start channel, Ethernet and BACnet settings, and
 * keeps that panel's row in the SQL Server Compact database in step with the device's
 * configuration processor. Reads go through DBMgr queries: all panels, the relays of one panel,
 * the groups covering its channels, and the start channels still free. Most changes write to the
 * device through CommunicationMgr first and update the database afterwards, so a device write that
 * throws leaves the row as it was. Create is the way new panels are made: under a static lock it
 * picks a key, then either pushes default settings to the device or, during import, reads them
 * from it, and inserts the row. ConfigurationMgr's import, export and network-inventory flags
 * decide which device writes happen and which lost-message errors are tolerated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;
using System.IO.Ports;
using PCconfigToolApp.UI.StringResources;
using System.Windows.Forms;
using PrinoNo;
using SystemConfigDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;
using SystemConfigMetaDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps;
using PCconfigToolApp.UI;
using PCconfigToolApp.Exceptions;
using PacketSniffer;

namespace PCconfigToolApp.Entities 
{
    /// <summary>
    /// The RelayPanel class.
    /// </summary>
    public class RelayPanel : ILumaCanDevice, IEntityListItem
    {
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the relay panel description.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets the enumeration description of the panel type.
        /// </summary>
        public string TypeDescription { get; set; }

        /// <summary>
        /// Gets or sets the size of the RelayPanel.
        /// </summary>
        public byte Size { get; set; }

        /// <summary>
        /// Gets or sets the Relay Panels starting channel number.
        /// </summary>
        public int StartingChannelNumber { get; set; }

        /// <summary>
        /// Gets or sets the Channel Number range of relay panel.
        /// </summary>
        public string ChannelNumberRange { get; set; }

        /// <summary>
        /// Gets or sets the relay panels subnet.
        /// </summary>
        public byte Subnet { get; set; }

        /// <summary>
        /// Gets or sets the relay panels node id.
        /// </summary>
        public byte NodeId { get; set; }

        /// <summary>
        /// Gets or sets the relay panels subnet:node id
        /// </summary>
        public String LumaCANAddress { get; set; }

        /// <summary>
        /// Gets or sets whether the RelayPanel is the PermanentTimeMaster
        /// </summary>
        public bool IsPermanentTimeMaster { get; set; }

        /// <summary>
        /// Gets or sets whether or not the panel has DHCP enabled
        /// </summary>
        public bool IsDHCPEnabled { get; set; }

        /// <summary>
        /// Gets or sets the panel's static IP Address
        /// </summary>
        public int? StaticIP { get; set; }

        /// <summary>
        /// Gets or sets the panel's subnet mask
        /// </summary>
        public int? SubnetMask { get; set; }

        /// <summary>
        /// Gets or sets the panel's gateway
        /// </summary>
        public int? Gateway { get; set; }

        /// <summary>
        /// Gets or sets the panel's preferred DNS
        /// </summary>
        public int? PreferredDNS { get; set; }

        /// <summary>
        /// Gets or sets the panel's alternate DNS
        /// </summary>
        public int? AlternateDNS { get; set; }

        /// <summary>
        /// Gets or sets the panel's BACnet BMS port
        /// </summary>
        public int BACnetBMSPort { get; set; }

        /// <summary>
        /// Gets or sets the panel's BACnet private transfer
        /// </summary>
        public int BACnetPrivateTransferPort { get; set; }

        ///
        /// BACnet
        /// 

        /// <summary>
        /// Gets or sets the BACnet device id.
        /// </summary>
        public int BACnetDeviceId { get; set; }
        /// <summary>
        /// Gets or sets the BACnet device name.
        /// </summary>
        public string BACnetDeviceName { get; set; }
        /// <summary>
        /// Gets or sets the BACnet device description.
        /// </summary>
        public string BACnetDeviceDescription { get; set; }
        /// <summary>
        /// Gets or sets the BACnet device location.
        /// </summary>
        public string BACnetDeviceLocation { get; set; }
        /// <summary>
        /// Gets or sets the BACnet mode.
        /// </summary>
        public int BACnetMode { get; set; }

        /// <summary>
        /// Static, so one lock is shared by every RelayPanel. Create holds it from choosing the
        /// next RelayPanelId until the row is inserted, so two creations in this process cannot
        /// pick the same key between those steps.
        /// </summary>
        private static object syncLock = new object();

        /// <summary>
        /// Backing field that every read of Relays replaces with a freshly built list; no other
        /// member reads it.
        /// </summary>
        private List<Relay> relays;
        /// <summary>
        /// Gets the relays.
        /// </summary>
        public List<Relay> Relays
        {
            // Each get runs the query again and returns a new list. A list obtained earlier will
            // not see later changes, and reading Relays inside a loop hits the database on every
            // pass.
            get
            {
                relays = new List<Relay>();

                // The join with RelayPanel supplies LumacanSubnet and LumacanNodeId, so every
                // relay takes its panel's address. The firmware columns carry the Relay prefix
                // because RelayPanel has columns of the same names. Rows come back ordered by port
                // number, which fixes the order of the returned list.
                string query = @"SELECT   RelayId, Relay.RelayPanelId, RelayPortNumber, RelayDescription, 
                                            RelayType, RelayChannel, BlinkWarnEnabled, BlinkOvrd, BlinkTime, 
                                            Emergency, BlinkDelay, IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime, LumacanSubnet, 
                                            LumacanNodeId, Relay.FirmwareVersionMajor, Relay.FirmwareVersionMinor
                                   FROM     Relay INNER JOIN 
                                            RelayPanel ON RelayPanel.RelayPanelId = Relay.RelayPanelId
                                   WHERE    Relay.RelayPanelId=@panelId
                                   ORDER BY RelayPortNumber";

                // The panel's own Id is the only filter. It is passed as a parameter, not pasted
                // into the SQL text.
                List<SqlCeParameter> paramList = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@panelId", this.Id),
                };

                // The using block disposes the reader even if a cast throws partway through a row,
                // leaving relays half built.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, paramList))
                {
                    while(reader.Read())
                    {
                        // Required columns are cast directly and throw InvalidCastException on a
                        // database null. Nullable columns map DBNull to null through 'as'. The
                        // description becomes a trimmed string, or empty when null. IsPulse and
                        // IsNormal default to false, and the firmware bytes to 0. A null
                        // OFFPulseTime becomes 50 and a null ONPulseTime becomes 30. The type
                        // description is looked up from the raw type byte through
                        // ConfigurationMgr.
                        relays.Add(new Relay()
                        {
                            Id = (int)reader["RelayId"],
                            RelayPanelId = (short)reader["RelayPanelId"],
                            PortNumber = (byte)reader["RelayPortNumber"],
                            Channel = (int)reader["RelayChannel"],
                            Description = (reader["RelayDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayDescription"]).Trim()),
                            Type = (byte)reader["RelayType"],
                            TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)reader["RelayType"]),
                            BlinkWarnEnabled = reader["BlinkWarnEnabled"] as bool?,
                            BlinkOverride = reader["BlinkOvrd"] as byte?,
                            BlinkTime = reader["BlinkTime"] as byte?,
                            Emergency = reader["Emergency"] as byte?,
                            BlinkDelay = reader["BlinkDelay"] as byte?,
                            OFFPulseTime = (reader["OFFPulseTime"] == DBNull.Value) ? 50 : (int)reader["OFFPulseTime"], //100ms entries are in tenths of a second
                            OffRelay = reader["OffRelay"] as bool?,
                            ONPulseTime = (reader["ONPulseTime"] == DBNull.Value) ? 30 : (int)reader["ONPulseTime"],  //100ms entries are in tenths of a second
                            OnRelay = reader["OnRelay"] as bool?,
                            IsPulse = reader["IsPulse"] == DBNull.Value ? false : (bool)reader["IsPulse"],
                            IsNormal = reader["IsNormal"] == DBNull.Value ? false : (bool)reader["IsNormal"],
                            Subnet = (byte)reader["LumacanSubnet"],
                            NodeId = (byte)reader["LumacanNodeId"],
                            FirmwareVersionMajor = reader["FirmwareVersionMajor"] == DBNull.Value ? (byte) 0: (byte)reader["FirmwareVersionMajor"],
                            FirmwareVersionMinor = reader["FirmwareVersionMinor"] == DBNull.Value ? (byte) 0: (byte)reader["FirmwareVersionMinor"]
                        });
                    }
                    reader.Close();
                }
                // The returned list is the same object now held in the relays field. A panel with
                // no relays gives an empty list, not null.
                return relays;
            }
        }
        
        /// <summary>
        /// Creates a new Relay Panel.
        /// </summary>
        /// <param name="subnet">The subnet.</param>
        /// <param name="nodeId">The node id.</param>
        /// <param name="size">The size.</param>
        /// <param name="firmwareVersionMajor">Firmware version of panel</param>
        /// <param name="firmwareVersionMinor">Firmware version of panel</param>
        /// <returns>
        /// A relay panel object.
        /// </returns>
        public static RelayPanel Create(byte subnet, byte nodeId, byte size, byte firmwareVersionMajor,
            byte firmwareVersionMinor, byte firmwareVersionMaint, LumaCanNetwork lumacan)
        {
            lock (syncLock)
            {
                // A new panel starts with Id 0, which is replaced below, and with DHCP on. Its
                // description is ConfigResources.Panel followed by '@', subnet, ':' and node id;
                // for example, subnet 2 and node 7 give the resource text followed by '@2:7'. The
                // BACnet defaults are built from the same pair, for example a device name ending
                // in '[2.7].DEV', with both ports set to 47808. During import, these values may be
                // replaced by values read from the device.
                RelayPanel panel = new RelayPanel()
                {
                    Id = 0,
                    Size = size,
                    Subnet = subnet,
                    NodeId = nodeId,
                    Description = ConfigResources.Panel + "@" + subnet + ":" + nodeId,
                    IsDHCPEnabled = true,

                    // since this is new we will default in the BACnet properties
                    BACnetBMSPort = 47808,
                    BACnetPrivateTransferPort = 47808,
                    BACnetDeviceId = 0,
                    BACnetMode = 1,
                    BACnetDeviceName = "GreenMAX[" + subnet + "." + nodeId + "].DEV",
                    BACnetDeviceDescription = "GreenMAX " + size + " Relay Cabinet[" + subnet + "." + nodeId + "].DEV",
                    BACnetDeviceLocation = "GreenMAX Cabinet[" + subnet + "." + nodeId + "]??? location",
                };

                // DBMgr.GetNextKey picks the key from the ordered list of existing ids. The cast
                // to short matches GetAllRelayPanels, which reads RelayPanelId back as a short.
                panel.Id = (short)DBMgr.GetNextKey(1, "SELECT RelayPanelId FROM RelayPanel ORDER BY RelayPanelId",
                    new List<SqlCeParameter>());

                //if we are importing then we will do the settings write later (after we write Start Chan Num)
                if (!ConfigurationMgr.isImportProcessing)
                {
                    // Outside import, the defaults are pushed to the device before the row exists,
                    // so an exception that escapes here means nothing is inserted.
                    try
                    {
                        // Export runs before ExportNetworkSettings. The start channel, description
                        // and configure-done flag therefore reach the device before the Ethernet
                        // and BACnet settings.
                        panel.Export();
                        panel.ExportNetworkSettings();
                    }
                    catch (LumaCANMessageLostException)
                    {
                        // A lost LumaCAN message is tolerated only while ConfigurationMgr is doing
                        // network inventory. The panel is then still inserted with its defaults,
                        // even though the device may not have received them. In every other case
                        // the exception is rethrown, and neither the row nor the panel is created.
                        if (!ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            throw;
                        }
                    }
                }
                else
                {
                    //config microprocessor: retrieve description
                    Byte[] relayPanelDescription = CommunicationMgr.QueryConfigMetaDatabaseProperty(
                        Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), subnet, nodeId, 0, 100, SystemConfigMetaDBSubProps.RelayPanelDescription, lumacan);
                    // During import nothing is written to the device; instead, the description and
                    // each BACnet setting are read from it. The description query passes the
                    // multicast address's node id as its first argument. Each property is checked
                    // on its own: a null or empty reply keeps that property's default, logs a
                    // message, and the remaining queries still run.
                    if (relayPanelDescription != null
                        && relayPanelDescription.Length > 0)
                    {
                        // The reply bytes are turned into text by
                        // CommunicationMgr.GetStringFromMPUBytes. Export writes this property as
                        // null-terminated big-endian Unicode bytes.
                        panel.Description = CommunicationMgr.GetStringFromMPUBytes(relayPanelDescription);

                    }
                    else //couldn't not retrieve from config MPU
                    {
                        // This is only logged; the default description built above is kept, and
                        // the panel is still created.
                        Logger.LogMessage("Description for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }


                    /// BACnet
                    /// 
                    //BACnet: Config MPU 100, sub-prop 110.7: BACnetMode
                    Byte[] bacnetMode = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetDevice, SystemConfigDBSubProps.BACnetMode }, lumacan);
                    // Only the first reply byte becomes the mode. This matches
                    // ExportNetworkSettings, which writes just one byte of BACnetMode.
                    if (bacnetMode != null
                        && bacnetMode.Length > 0)
                    {
                        panel.BACnetMode = bacnetMode[0];
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        // The default mode of 1 set above stays in place.
                        Logger.LogMessage("BACnetMode for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }

                    //BACnet: Config MPU 100, sub-prop 111.1
                    Byte[] bacnetBMSPort = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerDevicePortNumbers, SystemConfigDBSubProps.BACnetBMSPort }, lumacan);
                    if (bacnetBMSPort != null
                        && bacnetBMSPort.Length > 0)
                    {
                        // The reply goes through CommunicationMgr.ReverseEndianBytes before
                        // BitConverter reads it as an unsigned 16-bit value. ExportNetworkSettings
                        // sends ports high byte first.
                        panel.BACnetBMSPort = BitConverter.ToUInt16(CommunicationMgr.ReverseEndianBytes(bacnetBMSPort), 0);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetBMSPort for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }
                    //BACnet: Config MPU 100, sub-prop 111.2
                    Byte[] bacnetPrivateTransferPort = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerDevicePortNumbers, SystemConfigDBSubProps.BACnetPrivateTransferPort }, lumacan);
                    if (bacnetPrivateTransferPort != null
                        && bacnetPrivateTransferPort.Length > 0)
                    {
                        // Decoded the same way as the BMS port just above.
                        panel.BACnetPrivateTransferPort = BitConverter.ToUInt16(CommunicationMgr.ReverseEndianBytes(bacnetPrivateTransferPort), 0);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetPrivateTransferPort for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }

                    //BACnet: Config MPU 100, sub-prop 112.1
                    Byte[] bacnetDeviceId = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerIdentification, SystemConfigDBSubProps.BACnetDeviceID }, lumacan);
                    if (bacnetDeviceId != null
                        && bacnetDeviceId.Length > 0)
                    {
                        // Passed through CommunicationMgr.ReverseEndianBytes, then read as a
                        // signed 32-bit value. ExportNetworkSettings writes the id as four bytes,
                        // most significant first.
                        panel.BACnetDeviceId = BitConverter.ToInt32(CommunicationMgr.ReverseEndianBytes(bacnetDeviceId), 0);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetDeviceId for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }
                    //BACnet: Config MPU 100, sub-prop 112.2
                    Byte[] bacnetDeviceName = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerIdentification, SystemConfigDBSubProps.BACnetDeviceName }, lumacan);
                    if (bacnetDeviceName != null
                        && bacnetDeviceName.Length > 0)
                    {
                        // The name, description and location are read through
                        // GetASCIIStringFromMPUBytes. ExportNetworkSettings writes these three as
                        // ASCII bytes followed by a zero byte.
                        panel.BACnetDeviceName = CommunicationMgr.GetASCIIStringFromMPUBytes(bacnetDeviceName);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetDeviceName for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }
                    //BACnet: Config MPU 100, sub-prop 112.3
                    Byte[] bacnetDeviceDescription = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerIdentification, SystemConfigDBSubProps.BACnetDeviceDescription }, lumacan);
                    if (bacnetDeviceDescription != null
                        && bacnetDeviceDescription.Length > 0)
                    {
                        panel.BACnetDeviceDescription = CommunicationMgr.GetASCIIStringFromMPUBytes(bacnetDeviceDescription);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetDeviceDescription for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }
                    //BACnet: Config MPU 100, sub-prop 112.4
                    Byte[] bacnetDeviceLocation = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new Byte[] { 0, 100 },
                            new SystemConfigDBSubProps[] { SystemConfigDBSubProps.BACnetServerIdentification, SystemConfigDBSubProps.BACnetDeviceLocation }, lumacan);
                    if (bacnetDeviceLocation != null
                        && bacnetDeviceLocation.Length > 0)
                    {
                        panel.BACnetDeviceLocation = CommunicationMgr.GetASCIIStringFromMPUBytes(bacnetDeviceLocation);
                    }
                    else //couldn't not retrieve from config MPU
                    {
                        Logger.LogMessage("BACnetDeviceLocation for Panel Id " + nodeId.ToString() + " not retrieved from MPU. ");
                    }
                }

                // DHCP is always enabled in the inserted row. The five address properties are
                // never set in Create, so their entries in paramValues are null.
                // StartingChannelNumber and IsPermanentTimeMaster are not part of this insert;
                // SetStartingChannelNumber and SetAsPermanentTimeMaster are the methods in this
                // class that update those columns.
                string query = @"INSERT INTO RelayPanel (RelayPanelId, RelayPanelSize, LumacanSubnet, LumacanNodeId, 
                                                       RelayPanelDescription, FirmwareVersionMajor, 
                                                       FirmwareVersionMinor, firmwareVersionMaint, BACnetDeviceId, BACnetDeviceName,
	                                                   BACnetDeviceDescription, BACnetDeviceLocation, BACnetMode,
                                                       DHCPEnabled, StaticIP, SubnetMask, Gateway, PreferredDNS,
                                                       AlternateDNS, BACnetBMSPort, BACnetPrivateTransferPort)
                               VALUES(@relayPanelId, @relayPanelSize, @lumacansubnet, @lumancannodeid, 
                                      @relayPanelDescription, @firmwareVerMajor, @firmwareVerMinor, @firmwareVerMaint,
                                      @BACnetDeviceId, @BACnetDeviceName, @BACnetDeviceDescription, 
                                      @BACnetDeviceLocation, @BacnetMode, @DHCPEnabled, @StaticIP, @SubnetMask, @Gateway,
                                      @PreferredDNS, @AlternateDNS, @BACnetBMSPort, 
                                      @BACnetPrivateTransferPort)";
                // Names and values are two parallel lists: entry n of paramNames goes with entry n
                // of paramValues. A new column must be added to both lists at the same position.
                List<string> paramNames = new List<string>()
                        {
                            "@relayPanelId",
                            "@relayPanelSize",
                            "@lumacansubnet",
                            "@lumancannodeid",
                            "@relayPanelDescription",
                            "@firmwareVerMajor",
                            "@firmwareVerMinor",
                            "@firmwareVerMaint",
                            "@BACnetDeviceId",
                            "@BACnetDeviceName",
                            "@BACnetDeviceDescription",
                            "@BACnetDeviceLocation",
                            "@BACnetMode",
                            "@DHCPEnabled",
                            "@StaticIP",
                            "@SubnetMask",
                            "@Gateway",
                            "@PreferredDNS",
                            "@AlternateDNS",
                            "@BACnetBMSPort",
                            "@BACnetPrivateTransferPort"
                        };
                // The three firmware version arguments are stored only here; the panel object has
                // no firmware properties.
                List<object> paramValues = new List<object>()
                        {
                            panel.Id,
                            size,
                            subnet,
                            nodeId,
                            panel.Description,
                            firmwareVersionMajor,
                            firmwareVersionMinor,
                            firmwareVersionMaint,
                            panel.BACnetDeviceId,
                            panel.BACnetDeviceName,
                            panel.BACnetDeviceDescription,
                            panel.BACnetDeviceLocation,
                            panel.BACnetMode,
                            panel.IsDHCPEnabled,
                            panel.StaticIP,
                            panel.SubnetMask,
                            panel.Gateway,
                            panel.PreferredDNS,
                            panel.AlternateDNS,
                            panel.BACnetBMSPort,
                            panel.BACnetPrivateTransferPort
                        };

                // This still runs inside the lock, so the key chosen above is taken before another
                // Create can read the key list.
                DBMgr.ExecNonQuery(query, paramNames, paramValues);

                // The returned panel has its Id, address, size, description, DHCP flag and BACnet
                // values set. StartingChannelNumber, ChannelNumberRange and LumaCANAddress are
                // left at their defaults.
                return panel;
            }
        }

        /// <summary>
        /// Gets a list of all the relay panels.
        /// </summary>
        /// <returns>
        /// A list of Relay Panels.
        /// </returns>
        public static List<RelayPanel> GetAllRelayPanels()
        {
            List<RelayPanel> relayPanels = new List<RelayPanel>();
            // SQL builds LumaCANAddress by converting subnet and node id to text and joining them
            // with ':'. Panels are sorted by subnet, then node id, and the returned list keeps
            // that order.
            String query = @"SELECT RelayPanelId, LumacanSubnet, LumacanNodeId,
	                              Convert(nchar, LumacanSubnet) + ':' + Convert(nchar, LumacanNodeId) AS LumaCANAddress, 
                                  RelayPanelDescription, RelayPanelSize, StartingChannelNumber, IsPermanentTimeMaster,
                                  DHCPEnabled, StaticIP, SubnetMask, Gateway, PreferredDNS, AlternateDNS,
	                              BACnetBMSPort, BACnetPrivateTransferPort, BACnetDeviceId, BACnetDeviceName,
	                              BACnetDeviceDescription, BACnetDeviceLocation, BACnetMode
                            FROM  RelayPanel
                            ORDER BY LumacanSubnet, LumacanNodeId";

            using(SqlCeDataReader reader = DBMgr.GetQueryReader(query, new List<SqlCeParameter>()))
            {
                while(reader.Read())
                {
                    // StartingChannelNumber, IsPermanentTimeMaster, DHCPEnabled, the two port
                    // columns and BACnetDeviceId are cast without null checks, so every row needs
                    // them. Text columns become trimmed strings, with null turned into empty.
                    // Address columns become null through 'as'. A null BACnetMode becomes 1, the
                    // default Create uses. ChannelNumberRange runs from one past the stored start
                    // to start plus size; for example, start 32 and size 16 give '33 - 48'.
                    relayPanels.Add(new RelayPanel()
                    {
                        Id = (short)reader["RelayPanelId"],
                        Description = (reader["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayPanelDescription"]).Trim()),
                        Size = (byte)reader["RelayPanelSize"],
                        StartingChannelNumber = (int)reader["StartingChannelNumber"],
                        ChannelNumberRange = ((int)reader["StartingChannelNumber"] + 1) + " - " + (((int)reader["StartingChannelNumber"] + (byte)reader["RelayPanelSize"])).ToString(),
                        Subnet = (byte)reader["LumacanSubnet"],
                        NodeId = (byte)reader["LumacanNodeId"],
                        LumaCANAddress = (String)reader["LumaCANAddress"],
                        IsPermanentTimeMaster = (bool)reader["IsPermanentTimeMaster"],
                        IsDHCPEnabled = (bool)reader["DHCPEnabled"],
                        StaticIP = reader["StaticIP"] as int?,
                        SubnetMask = reader["SubnetMask"] as int?,
                        Gateway = reader["Gateway"] as int?,
                        PreferredDNS = reader["PreferredDNS"] as int?,
                        AlternateDNS = reader["AlternateDNS"] as int?,
                        BACnetBMSPort = (int)reader["BACnetBMSPort"],
                        BACnetPrivateTransferPort = (int)reader["BACnetPrivateTransferPort"],

                        // BACnet
                        BACnetDeviceId = (Int32)reader["BACnetDeviceId"],
                        BACnetDeviceName = (reader["BACnetDeviceName"] == DBNull.Value ? string.Empty : ((String)reader["BACnetDeviceName"]).Trim()),
                        BACnetDeviceDescription = (reader["BACnetDeviceDescription"] == DBNull.Value ? string.Empty : ((String)reader["BACnetDeviceDescription"]).Trim()),
                        BACnetDeviceLocation = (reader["BACnetDeviceLocation"] == DBNull.Value ? string.Empty : ((String)reader["BACnetDeviceLocation"]).Trim()),
                        BACnetMode = (reader["BACnetMode"] == DBNull.Value ? 1 : (Int32)reader["BACnetMode"]),
                    });
                }
                reader.Close();
            }
            // An empty table gives an empty list, not null.
            return relayPanels;
        }

        /// <summary>
        /// Gets a list of all the channel groups in this panel.
        /// As as example with the SAMPLE database, this will return
        /// 'Corridor W3C' on the 16 channel in the panel starting 
        /// at 33.
        /// </summary>
        /// <param name="PanelId">The panel id.</param>
        /// <returns>A list of groups.</returns>
        public static List<Group> GetAllChannelGroups(int PanelId)
        {
            // Stays empty when no relay of the panel falls inside any group's channel range.
            List<Group> Groups = new List<Group>();
            // A relay belongs to a group when its channel lies within a GroupChannelRange row,
            // with both ends included. For example, a range 33 to 48 covers a relay on channel 48
            // but not one on 49. DISTINCT lists a group once however many relays or ranges match,
            // and groups are ordered by description.
            string query = @"Select distinct gr.GroupDescription, gr.GroupId
                            FROM  Groups gr, GroupChannelRange gc, RelayPanel rp, Relay r
                            WHERE gr.groupid = gc.groupid
                              and rp.RelayPanelId = r.RelayPanelId
                              and r.RelayChannel >= gc.RangeStart 
                              and r.RelayChannel <= gc.RangeStop
                              and rp.relayPanelid = @relayPanelId 
                            ORDER BY gr.GroupDescription 
                        ";

            var paramList = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@relayPanelId", PanelId)
            };

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, paramList))
            {
                while (reader.Read())
                {
                    // A null description becomes an empty string before trimming, and GroupId is
                    // read as a short.
                    Groups.Add(new Group()
                    {
                        Description = ((reader["GroupDescription"] == DBNull.Value ? string.Empty : (string)reader["GroupDescription"]).Trim()),
                        Id = (short)reader["GroupId"]
                    });
                }
                reader.Close();
            }

            return Groups;
        }

        /// <summary>
        /// Saves the relay panel properties.  Currently just description, subnet, and node Id.
        /// </summary>
        public void Save()
        {
            // Export runs before the update, so if a device write throws, the database keeps the
            // old description and address. Export addresses the device through the object's
            // current Subnet and NodeId, which are the values about to be saved.
            Export();
            // Only description, subnet and node id are written here; the network and BACnet
            // columns are written by SaveNetworkSettings.
            string query = @"UPDATE RelayPanel 
                           SET    RelayPanelDescription = @description,
                                  LumaCANSubnet =  @RelayPanelSubnet,  
                                  LumaCANNodeId =  @RelayPanelNodeId
                           WHERE  RelayPanelId = @panelId";

            // The two lists pair up by position: description, panel id, subnet, node id in both.
            List<string> paramNames = new List<string>()
                    {
                        "@description",
                        "@panelId",
                        "@RelayPanelSubnet",
                        "@RelayPanelNodeId",
                    };
            List<object> paramValues = new List<object>()
                    {
                        this.Description,
                        this.Id,
                        this.Subnet,
                        this.NodeId
                    };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// Saves the network settings for the relay panel.
        /// </summary>
        public void SaveNetworkSettings()
        {
            // Same order as Save: the device settings are sent first, and the database is updated
            // only if that returns without throwing.
            ExportNetworkSettings();
            string query = @"UPDATE RelayPanel 
                           SET    DHCPEnabled = @dhcpEnabled,
	                              StaticIP = @staticIP,
	                              SubnetMask = @subnetMask,
	                              Gateway = @gateway,
	                              PreferredDNS = @preferredDNS,
	                              AlternateDNS = @alternateDNS,
	                              BACnetBMSPort = @bmsPort,
	                              BACnetPrivateTransferPort = @privateTransferPort,
	                              BACnetDeviceId = @bacnetDeviceId,
	                              BACnetDeviceName = @deviceName,
	                              BACnetDeviceDescription = @deviceDescription,
                                  BACnetDeviceLocation = @deviceLocation,
                                  BACnetMode = @BACnetMode
                           WHERE  RelayPanelId = @panelId";

            List<string> paramNames = new List<string>()
                    {
                        "@dhcpEnabled",
                        "@staticIP",
                        "@subnetMask",
                        "@gateway",
                        "@preferredDNS",
                        "@alternateDNS",
                        "@bmsPort",
                        "@privateTransferPort",
                        "@bacnetDeviceId",
                        "@deviceName",
                        "@deviceDescription",
                        "@deviceLocation",
                        "@panelId",
                        "@BACnetMode"
                    };
            // Unset address properties are passed as DBNull.Value so that their columns are
            // cleared. The value order must follow paramNames, which is why Id comes before
            // BACnetMode here.
            List<object> paramValues = new List<object>()
                    {
                        this.IsDHCPEnabled,
                        (this.StaticIP == null ? (object)DBNull.Value : (object)this.StaticIP),
                        (this.SubnetMask == null ? (object)DBNull.Value : (object)this.SubnetMask),
                        (this.Gateway == null ? (object)DBNull.Value : (object)this.Gateway),
                        (this.PreferredDNS == null ? (object)DBNull.Value : (object)this.PreferredDNS),
                        (this.AlternateDNS == null ? (object)DBNull.Value : (object)this.AlternateDNS),
                        this.BACnetBMSPort,
                        this.BACnetPrivateTransferPort,
                        this.BACnetDeviceId,
                        this.BACnetDeviceName,
                        this.BACnetDeviceDescription,
                        this.BACnetDeviceLocation,
                        this.Id,
                        this.BACnetMode
                    };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary> Exports this instance. </summary>
        public void Export()
        {
            // The permanent time master flag is written to the device here only while
            // ConfigurationMgr is exporting. Outside that, SetAsPermanentTimeMaster writes it.
            if (ConfigurationMgr.isExportProcessing)
            {
                //write permanent timemaster
                CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig, 
                    SystemConfigDBSubProps.RPIsPermanentTimeMaster, 
                    new byte[] { (byte)(this.IsPermanentTimeMaster ? 1 : 0) });
            }

            //write starting channel configuration
            byte[] startChannelBytes = BitConverter.GetBytes((Int16)this.StartingChannelNumber);
            // The start channel is cast to Int16 and sent high byte first by swapping
            // BitConverter's two bytes. For example, 33 is 0x0021, which BitConverter gives as
            // {0x21, 0x00} on a little-endian machine, so {0x00, 0x21} is sent. It uses the
            // DevicePreferedHost sub-property, the same one SetStartingChannelNumber writes. After
            // it come the description as null-terminated big-endian Unicode, the configure-done
            // flag and a has-time-master flag of 1, in that order.
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig,
                    SystemConfigDBSubProps.DevicePreferedHost,
                    new byte[] { startChannelBytes[1], startChannelBytes[0] });

            //panel description now gets saved when we save the panel.
            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig, SystemConfigMetaDBSubProps.RelayPanelDescription,
                    CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(this.Description));

            //panel has positively been configured
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig,
                    SystemConfigDBSubProps.ConfigureDone,
                    new byte[] { 1 });

            //panel has Timemaster support
            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig, SystemConfigMetaDBSubProps.RelayPanelHasTimeMaster,
                    new Byte[] { 1 });
        }

        /// <summary>
        /// Exports the network settings for this panel.
        /// </summary>
        public void ExportNetworkSettings()
        {
            //Ethernet - Config MPU 100, sub-prop 110 (Ethernet Settings)
            Byte[] dhcpEnabledNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 1 };
            // Every six-byte modifier holds subnet, node id, a zero byte, the RelayPanelConfig
            // broadcast type and a two-byte sub-property path. The first two bytes are filled from
            // this panel just before sending, so the same layout addresses any panel.
            dhcpEnabledNodePropModifier[0] = this.Subnet;
            dhcpEnabledNodePropModifier[1] = this.NodeId;
            // The DHCP flag is inverted on the wire: 0 means enabled and 1 means disabled. The
            // five addresses are sent only when DHCP is off.
            if (this.IsDHCPEnabled)
            {
                CommunicationMgr.WriteDeviceConfigValue(dhcpEnabledNodePropModifier, new Byte[] { 0x00 });//DHCP setting is 0 if it is enabled
            }
            else
            {
                CommunicationMgr.WriteDeviceConfigValue(dhcpEnabledNodePropModifier, new Byte[] { 0x01 });//DHCP setting is 1 if it is disabled
                    
                //Static IP
                Byte[] staticIPNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 2 };
                staticIPNodePropModifier[0] = this.Subnet;
                staticIPNodePropModifier[1] = this.NodeId;
                // The (int) cast needs StaticIP to have a value; a null int? makes it throw
                // InvalidOperationException. The same holds for the next four addresses, so a
                // panel with DHCP off needs all five set. Addresses go out in BitConverter's
                // machine byte order with no swap, unlike the ports and device id below.
                CommunicationMgr.WriteDeviceConfigValue(staticIPNodePropModifier, BitConverter.GetBytes((int)this.StaticIP));

                //Subnet Mask
                Byte[] subnetMaskNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 3 };
                subnetMaskNodePropModifier[0] = this.Subnet;
                subnetMaskNodePropModifier[1] = this.NodeId;
                // The last modifier byte steps from 2 to 6 through static IP, subnet mask,
                // gateway, preferred DNS and alternate DNS, in that order.
                CommunicationMgr.WriteDeviceConfigValue(subnetMaskNodePropModifier, BitConverter.GetBytes((int)this.SubnetMask));

                //Gateway
                Byte[] gatewayNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 4 };
                gatewayNodePropModifier[0] = this.Subnet;
                gatewayNodePropModifier[1] = this.NodeId;
                CommunicationMgr.WriteDeviceConfigValue(gatewayNodePropModifier, BitConverter.GetBytes((int)this.Gateway));
                    
                //Preferred DNS
                Byte[] preferredDNSNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 5 };
                preferredDNSNodePropModifier[0] = this.Subnet;
                preferredDNSNodePropModifier[1] = this.NodeId;
                CommunicationMgr.WriteDeviceConfigValue(preferredDNSNodePropModifier, BitConverter.GetBytes((int)this.PreferredDNS));
                    
                //Alternate DNS
                Byte[] alternateDNSNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.EthernetSettings, 6 };
                alternateDNSNodePropModifier[0] = this.Subnet;
                alternateDNSNodePropModifier[1] = this.NodeId;
                CommunicationMgr.WriteDeviceConfigValue(alternateDNSNodePropModifier, BitConverter.GetBytes((int)this.AlternateDNS));
            }

            // BACnet
            //Config MPU 100, sub-prop 111.1 bacnet BMS port
            Byte[] bacnetBMSPortNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerDevicePortNumbers, (byte)SystemConfigDBSubProps.BACnetBMSPort };
            // The BACnet settings are sent whether DHCP is on or off.
            bacnetBMSPortNodePropModifier[0] = this.Subnet;
            bacnetBMSPortNodePropModifier[1] = this.NodeId;
            // Ports are cast to Int16 and sent high byte first, so only the low 16 bits travel.
            // For example, 47808 is 0xBAC0; in the default unchecked context it wraps to -17728 as
            // an Int16 but keeps the same two bytes, so {0xBA, 0xC0} is sent.
            Byte[] bacnetBMSPortBytes = BitConverter.GetBytes(((Int16)this.BACnetBMSPort));
            CommunicationMgr.WriteDeviceConfigValue(bacnetBMSPortNodePropModifier, new Byte[] { bacnetBMSPortBytes[1], bacnetBMSPortBytes[0] });

            //Config MPU 100, sub-prop 111.2 bacnet Private Transfer port
            Byte[] bacnetPrivateTransferPortNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerDevicePortNumbers, (byte)SystemConfigDBSubProps.BACnetPrivateTransferPort };
            bacnetPrivateTransferPortNodePropModifier[0] = this.Subnet;
            bacnetPrivateTransferPortNodePropModifier[1] = this.NodeId;
            // Same two-byte, high-byte-first encoding as the BMS port.
            Byte[] bacnetPrivateTransferPortBytes = BitConverter.GetBytes(((Int16)this.BACnetPrivateTransferPort));
            CommunicationMgr.WriteDeviceConfigValue(bacnetPrivateTransferPortNodePropModifier,
                new Byte[] { bacnetPrivateTransferPortBytes[1], bacnetPrivateTransferPortBytes[0] });

            //Config MPU 100, sub-prop 110.7 bacnetmode
            Byte[] bacnetModeNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig, (byte)SystemConfigDBSubProps.BACnetDevice, (byte)SystemConfigDBSubProps.BACnetMode };
            bacnetModeNodePropModifier[0] = this.Subnet;
            bacnetModeNodePropModifier[1] = this.NodeId;
            // Only bacnetModeBytes[0] is sent, which is the lowest byte on a little-endian
            // machine, so a mode above 255 loses its upper bits.
            Byte[] bacnetModeBytes = BitConverter.GetBytes(((Int32)this.BACnetMode));
            CommunicationMgr.WriteDeviceConfigValue(bacnetModeNodePropModifier, new Byte[] { bacnetModeBytes[0] });

            //Config MPU 100, sub-prop 112.1 bacnet id
            Byte[] bacnetDeviceIdNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerIdentification, (byte)SystemConfigDBSubProps.BACnetDeviceID };
            bacnetDeviceIdNodePropModifier[0] = this.Subnet;
            bacnetDeviceIdNodePropModifier[1] = this.NodeId;
            // The device id goes out as four bytes, most significant first, by reversing
            // BitConverter's order. For example, 1000 is 0x000003E8 and is sent as {0x00, 0x00,
            // 0x03, 0xE8}.
            Byte[] bacnetDeviceIdBytes = BitConverter.GetBytes(((Int32)this.BACnetDeviceId));
            CommunicationMgr.WriteDeviceConfigValue(bacnetDeviceIdNodePropModifier,
                new Byte[] { bacnetDeviceIdBytes[3], bacnetDeviceIdBytes[2], bacnetDeviceIdBytes[1], bacnetDeviceIdBytes[0] });

            //Config MPU 100, sub-prop 112.2 bacnet device name
            Byte[] bacnetDeviceNameNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerIdentification, (byte)SystemConfigDBSubProps.BACnetDeviceName };
            bacnetDeviceNameNodePropModifier[0] = this.Subnet;
            bacnetDeviceNameNodePropModifier[1] = this.NodeId;
            List<Byte> bacnetDeviceNameBytes = new List<Byte>();
            // The name is trimmed and encoded as ASCII, where characters outside ASCII become '?'.
            // A null name makes Trim throw. GetAllRelayPanels turns null names into empty strings,
            // and an empty name still sends the single terminating zero.
            bacnetDeviceNameBytes.AddRange(System.Text.Encoding.ASCII.GetBytes(this.BACnetDeviceName.Trim()));
            bacnetDeviceNameBytes.Add((Byte)0x00);//null terminate the name
            CommunicationMgr.WriteDeviceConfigValue(bacnetDeviceNameNodePropModifier, bacnetDeviceNameBytes.ToArray());

            //Config MPU 100, sub-prop 112.3 bacnet device description
            Byte[] bacnetDeviceDescriptionNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerIdentification, (byte)SystemConfigDBSubProps.BACnetDeviceDescription };
            bacnetDeviceDescriptionNodePropModifier[0] = this.Subnet;
            bacnetDeviceDescriptionNodePropModifier[1] = this.NodeId;
            List<Byte> bacnetDeviceDescriptionBytes = new List<Byte>();
            // The description uses the same ASCII-plus-zero encoding as the name.
            bacnetDeviceDescriptionBytes.AddRange(System.Text.Encoding.ASCII.GetBytes(this.BACnetDeviceDescription.Trim()));
            bacnetDeviceDescriptionBytes.Add((Byte)0x00);//null terminate the name
            CommunicationMgr.WriteDeviceConfigValue(bacnetDeviceDescriptionNodePropModifier, bacnetDeviceDescriptionBytes.ToArray());

            //Config MPU 100, sub-prop 112.4 bacnet device location
            Byte[] bacnetDeviceLocationNodePropModifier = { 0x00, 0x00, 0x00, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                (byte)SystemConfigDBSubProps.BACnetServerIdentification, (byte)SystemConfigDBSubProps.BACnetDeviceLocation };
            bacnetDeviceLocationNodePropModifier[0] = this.Subnet;
            bacnetDeviceLocationNodePropModifier[1] = this.NodeId;
            List<Byte> bacnetDeviceLocationBytes = new List<Byte>();
            // The location uses the same encoding and is the last write of the method.
            bacnetDeviceLocationBytes.AddRange(System.Text.Encoding.ASCII.GetBytes(this.BACnetDeviceLocation.Trim()));
            bacnetDeviceLocationBytes.Add((Byte)0x00);//null terminate the name
            CommunicationMgr.WriteDeviceConfigValue(bacnetDeviceLocationNodePropModifier, bacnetDeviceLocationBytes.ToArray());
        }

        /// <summary>
        /// Deletes this instance.
        /// </summary>
        public void Delete()
        {
            //remove this panel from time master controls
            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, (byte)0,
                (byte)SystemConfigBroadcastType.RelayPanelConfig, SystemConfigMetaDBSubProps.RelayPanelHasTimeMaster,
                new Byte[] { 0 });

            // The device is first told that this panel no longer supports the time master, and the
            // row is deleted afterwards. If that write throws, the row stays.
            string query = "DELETE RelayPanel WHERE RelayPanelId = @id";

            DBMgr.ExecNonQuery(query, new List<string>() { "@id" }, new List<object>() { this.Id });
        }

        /// <summary>
        /// Sets as permanent time master.
        /// </summary>
        public void SetAsPermanentTimeMaster()
        {
            Logger.LogMessage("setting PTM");
            string query = string.Empty;

            // During import the device write is skipped, and only the database and project state
            // change.
            if (!ConfigurationMgr.isImportProcessing)
            {
                CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0,
                    (byte)SystemConfigBroadcastType.RelayPanelConfig, SystemConfigDBSubProps.RPIsPermanentTimeMaster, new byte[] { (byte)1 });
            }

            // This panel's row is flagged before any other panel is cleared.
            query = "UPDATE RelayPanel SET IsPermanentTimeMaster = 1 " +
                "WHERE RelayPanelId = @id";

            DBMgr.ExecNonQuery(query, new List<string>() { "@id" }, new List<object>() { this.Id });
            

            // Other panels are cleared only when the project already has a permanent time master.
            // If none is set, no other row or device is touched.
            if (Project.Current.PermanentTimeMaster != null)
            {
                Project.Current.PermanentTimeMaster = null;
                
                // GetAllRelayPanels reads every panel again from the database, including this one,
                // which the Id check skips. Unlike the write above, these clearing writes are not
                // skipped during import.
                foreach (RelayPanel panel in RelayPanel.GetAllRelayPanels())
                {
                    if (panel.Id != this.Id)
                    {
                        // This write uses the panel's own subnet and node id.
                        CommunicationMgr.WriteDeviceConfigValue(panel.Subnet, Convert.ToByte(panel.NodeId), 0,
                            (byte)SystemConfigBroadcastType.RelayPanelConfig, SystemConfigDBSubProps.RPIsPermanentTimeMaster, new byte[] { 0 });
                    }
                }
                // Clears the flag on all other rows in one statement, so in this branch the
                // database ends with only this panel flagged.
                query = "UPDATE RelayPanel SET IsPermanentTimeMaster = 0 " +
                        "WHERE RelayPanelId != @id";
                DBMgr.ExecNonQuery(query, new List<string>() { "@id" }, new List<object>() { this.Id });
                
            }
            // The project then points at this panel, and Project.IsTempPTMSet is set to false.
            if (Project.Current != null)
            {
                Project.Current.PermanentTimeMaster = this;
                Project.IsTempPTMSet = false;
            }

            Logger.LogMessage("PTM set");
        }

        /// <summary>
        /// Sets the starting channel number.
        /// </summary>
        /// <param name="startingChannelNumber">The starting channel number.</param>
        public void SetStartingChannelNumber(int startingChannelNumber)
        {
            //write config channel   
            byte[] startChannelBytes = BitConverter.GetBytes(startingChannelNumber);
            // Only the low 16 bits of the int are sent, high byte first. For example, 300 is
            // 0x012C: BitConverter gives {0x2C, 0x01, 0x00, 0x00} on a little-endian machine, and
            // {0x01, 0x2C} is sent. This is the same sub-property Export uses for the start
            // channel.
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                SystemConfigDBSubProps.DevicePreferedHost,
                new byte[] { startChannelBytes[1], startChannelBytes[0] });

            //write config completion flag
            CommunicationMgr.WriteDeviceConfigValue(this.Subnet, this.NodeId, (byte)0, (byte)SystemConfigBroadcastType.RelayPanelConfig,
                SystemConfigDBSubProps.ConfigureDone, new byte[] { (byte)1 });

            // The device receives the start channel and then the configure-done flag before the
            // database is updated. If either write throws, the row and StartingChannelNumber stay
            // unchanged.
            string query = @"UPDATE RelayPanel 
                           SET    StartingChannelNumber = @number
                           WHERE  RelayPanelId = @id";
            DBMgr.ExecNonQuery(query, new List<string>() { "@number", "@id" }, new List<object>() { startingChannelNumber, this.Id });
            // The in-memory value changes only after the update returns. ChannelNumberRange is not
            // recomputed here.
            this.StartingChannelNumber = startingChannelNumber;
        }

       ///<summary>
        ///Gets the MAC Address from the MPU
        ///</summary>
        ///<returns>A MAC Address as a string of form
        ///  xx:xx:xx:xx:xx:xx
        ///  where each xx is a hexadecimal two-digit value
        ///</returns>
        ///<remarks>
        ///In addition, if there was an error returning data from the MPU
        ///(most likely a LumaCANMessageLost exception)
        ///the function will return an empty string ""
        ///</remarks>
        public String GetMACAddress()
        {
            Byte[] dataFromMPU = null;
            try
            {
                // A unicast query with a fixed four-byte property path and no extra
                // sub-properties.
                dataFromMPU = CommunicationMgr.QueryConfigDatabasePropertyButUnicastIt(this.Subnet, this.NodeId,
                    new Byte[] { 0x00, 0x64, 0x6E, 0x08 }, new SystemConfigDBSubProps[0]);
                // Exactly six bytes are needed. Each is formatted with X2 as two upper-case hex
                // digits; for example, {0x00, 0x1A, 0x2B, 0x3C, 0x4D, 0x5E} gives
                // '00:1A:2B:3C:4D:5E'.
                if (dataFromMPU.Length == 6)//awesome, we have each of the MAC address bytes
                {
                    Byte[] macBytes = dataFromMPU;
                    return macBytes[0].ToString("X2")
                    + ":" + macBytes[1].ToString("X2")
                    + ":" + macBytes[2].ToString("X2")
                    + ":" + macBytes[3].ToString("X2")
                    + ":" + macBytes[4].ToString("X2")
                    + ":" + macBytes[5].ToString("X2");
                }
                else
                {
                    // Any other reply length gives '--', which differs from the empty string
                    // returned for a lost message, so callers can tell the two cases apart.
                    return "--";
                }
            }
            catch (LumaCANMessageLostException)
            {
                return String.Empty;
            }
        }

        ///<summary>
        ///Returns a list of all available start channel numbers for the specified panel
        ///</summary>
        ///<param name="panelSize">the panel size (as bytes)</param>
        ///<param name="numRelayPanels">the # of panels currently created</param>
        ///<param name="currentPanelId">optional id of the panel whose own channel range is ignored</param>
        ///<returns>A list of available start channel numbers</returns>
        public static List<Int32> GetAvailableStartChannelNumbers(Int32 panelSize, Int32 numRelayPanels, Int32? currentPanelId)
        {
            List<Int32> availableStartChannelNumbers = new List<int>();
            try
            {
                /**
                 * 2d array where 
                 * [,0] is RelayPanelSize (e.g. 32)
                 * [,1] is startingChannelNumber (e.g. 33)
                 * [,2] is EndingChannelNumber (e.g. 64)
                 **/
                Int32[,] takenStartNumbers = new Int32[numRelayPanels, 3];

                // pos counts the rows read. Rows are stored in start-channel order, so row 0 has
                // the lowest start. numRelayPanels must be at least the number of rows the query
                // returns, or the array index throws. Column 2 is computed as start plus size.
                Int32 pos = 0;

                string query = @"SELECT StartingChannelNumber, RelayPanelSize, RelayPanelId
                            FROM  RelayPanel
                            WHERE RelayPanelId != @panelId
                            ORDER BY StartingChannelNumber";
                // With no current panel, -1 is the excluded id. Otherwise the current panel's own
                // row is left out, so its old range counts as free.
                List<SqlCeParameter> paramList = new List<SqlCeParameter>()
                {
                    new SqlCeParameter("@panelId", currentPanelId == null ? -1 : currentPanelId)
                };

                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, paramList))
                {
                    while (reader.Read())
                    {
                        takenStartNumbers[pos, 0] = (byte)reader["RelayPanelSize"];
                        takenStartNumbers[pos, 1] = (int)reader["StartingChannelNumber"];
                        // For example, start 32 and size 16 give 48, the same last channel that
                        // ChannelNumberRange shows for that panel.
                        takenStartNumbers[pos, 2] = (int)reader["StartingChannelNumber"] +
                            (byte)reader["RelayPanelSize"];
                        pos++;
                    }
                    reader.Close();
                }


                // With no other panels, both gap scans are skipped and the list is filled from 1
                // below.
                if (pos != 0)
                {
                    //add open channel numbers at beginning
                    for (Int32 j = 1; j < takenStartNumbers[0, 1]; j++)
                    {
                        // A start j before the first panel fits when its last channel, j +
                        // panelSize - 1, does not pass that panel's stored start. For example,
                        // with panelSize 16 and a first panel stored at 32, j from 1 to 17 is
                        // accepted.
                        if (j + panelSize - 1 <= takenStartNumbers[0, 1])
                        {
                            availableStartChannelNumbers.Add(j);
                        }
                    }

                    if (pos > 1)
                    {
                        for (Int32 i = 1; i < pos; i++)
                        {
                            // Between consecutive panels, the next stored start minus the previous
                            // end must be at least panelSize. For example, a previous panel ending
                            // at 48 and the next stored at 80 leave 32, which is enough for 16.
                            if ((takenStartNumbers[i, 1] - takenStartNumbers[i - 1, 2])
                                >= panelSize)//there is room for our panel at [i-1] ... [i]
                            {
                                // Starts run from one past the previous end while the new panel's
                                // last channel stays within the next stored start. In the example
                                // above, that gives 49 to 65.
                                for (Int32 j = takenStartNumbers[i - 1, 2] + 1;
                                    j + panelSize - 1 <= takenStartNumbers[i, 1]; j++)
                                {
                                    availableStartChannelNumbers.Add(j);
                                }
                            }
                        }
                    }
                }

                //add rest above
                Int32 numRemElementsToAdd =
                    1500
                    - availableStartChannelNumbers.Count;
                // The list is topped up to 1500 entries in total. If the gaps already gave 1500 or
                // more, the count is zero or negative and the loop below adds nothing.
                Int32 addStartAt = 1;
                if (pos > 0)
                {
                    // When other panels exist, the top-up starts at
                    // ChannelInfo.GetLastChannelNumber() plus 2. With none it starts at 1, so an
                    // empty table yields 1 to 1500.
                    addStartAt = ChannelInfo.GetLastChannelNumber() + 2;
                }
                // Adds consecutive numbers from addStartAt. For example, 10 gap entries and
                // addStartAt 100 add 100 through 1589, bringing the total to 1500.
                for (Int32 j = addStartAt; j < numRemElementsToAdd + addStartAt; j++)
                {
                    availableStartChannelNumbers.Add(j);
                }


                // Entries keep the order they were added in: the leading gap, the gaps between
                // panels, then the top-up range.
                return availableStartChannelNumbers;
            }
            catch (Exception)
            {
                // Any exception reaches the caller unchanged, with its original stack trace,
                // because throw is used without an argument.
                throw;
            }
        }
        
    }
}
