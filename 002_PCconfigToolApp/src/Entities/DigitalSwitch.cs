/*
 * Maps a LumaCAN digital switch between the local SQL Server Compact tables and the device on the
 * bus. Create writes the device's description and adjustment state (unless an import is running),
 * inserts a DigitalSwitch row, then creates its button rows through SwitchButton.
 * GetAllDigitalSwitches and GetDigitalSwitchById build objects from rows, and Buttons loads a
 * switch's buttons lazily and caches them. Save pushes metadata to the device through Export
 * before updating the row, and Delete clears the device's adjustment state before deleting the
 * row.
 */
using System;
using System.Collections.Generic;
using System.Text;
using PCconfigToolApp.DataAccess;
using System.Data.SqlServerCe;
using PCconfigToolApp.UI.StringResources;
using System.Windows.Forms;
using PCconfigToolApp.Exceptions;
using static PrinoNo.LumaCANTranslate;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Digital Switch Object relating to lumacan device
    /// </summary>
    public class DigitalSwitch : ILumaCanDevice
    {
        /// <summary>
        /// Shared by all instances and taken only in Create, so one creation's device writes, key
        /// lookup, insert and button creation never interleave with another's.
        /// </summary>
        private static Object syncLock = new Object();              //syncObject for lock

        /// <summary>
        /// Null means the buttons have not been loaded yet; the Buttons getter fills it on first
        /// read and returns the same list afterwards.
        /// </summary>
        List<SwitchButton> buttons = null;

        /// <summary>
        /// Gets / Sets Id of the database record
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Gets / Sets Description of Digital Switch
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets / Sets User Defined Id of Digital Switch
        /// </summary>
        public Int16? UserDefinedId { get; set; }

        /// <summary>
        /// Gets / Sets Subnet
        /// </summary>
        public byte Subnet { get; set; }

        /// <summary>
        /// Gets / Sets NodeId
        /// </summary>
        public byte NodeId { get; set; }

        /// <summary>
        /// Gets / Sets LumaCAN Address
        /// </summary>
        public string LumaCANAddress { get; set; }

        /// <summary>
        /// Gets / Sets Type Description
        /// </summary>
        public string TypeDescription { get; set; }

        /// <summary>
        /// Gets / Sets Size
        /// </summary>
        public byte Size { get; set; }

        /// <summary>
        /// Returns list of Buttons of Digital Switch from the database
        /// </summary>
        public List<SwitchButton> Buttons
        {
            get
            {
                // Loads at most once per instance: a switch with no button rows caches an empty
                // list, which is not null, so the table is not queried again. Id must already be
                // set, since it is the only filter on the query.
                if (buttons == null)
                {
                    buttons = new List<SwitchButton>();
                    string query = @"SELECT DigitalSwitchButtonId, DigitalSwitchId, DSSwitchButtonType,
                                          DigitalSwitchButtonNumber, OffDelay, DigitalSwitchButtonDescription,
                                          SwitchOverrideTime, InitialOnLevel
                                   FROM   DigitalSwitchButton
                                   WHERE  DigitalSwitchId = @SwitchId";

                    List<SqlCeParameter> paramList = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@SwitchId",Id)
            };
                    // The using block disposes the reader even if a cast inside the loop throws,
                    // leaving buttons as a partly filled list.
                    using (SqlCeDataReader rdr = DBMgr.GetQueryReader(query, paramList))
                    {
                        while (rdr.Read())
                        {
                            // Each button copies Subnet and NodeId from this switch rather than
                            // from its row, and both Number and Port come from
                            // DigitalSwitchButtonNumber. OffDelay and SwitchOverrideTime are read
                            // with as, so DBNull becomes null, while the other columns are cast
                            // directly and must hold non-null values of exactly those types.
                            buttons.Add(new SwitchButton()
                            {
                                Id = (int)rdr["DigitalSwitchButtonId"],
                                SwitchId = (Int16)rdr["DigitalSwitchId"],
                                Type = (DeviceType)(byte)rdr["DSSwitchButtonType"],
                                TypeDescription =
                                ConfigurationMgr.GetDeviceTypeDescription((DeviceType)(byte)rdr["DSSwitchButtonType"]),
                                Delay = rdr["OffDelay"] as int?,
                                Subnet = this.Subnet,
                                NodeId = this.NodeId,
                                Number = (byte)rdr["DigitalSwitchButtonNumber"],
                                Port = (byte)rdr["DigitalSwitchButtonNumber"],
                                Description = rdr["DigitalSwitchButtonDescription"] == DBNull.Value ? String.Empty
                                                : ((String)rdr["DigitalSwitchButtonDescription"]).Trim(),
                                SwitchOverrideTime = rdr["SwitchOverrideTime"] as byte?,
                                InitialLevel = (byte)rdr["InitialOnLevel"]
                            });
                        }
                        rdr.Close();
                    }
                }
                return buttons;
            }

            set
            {
                // Replaces the cached list; assigning null makes the next read query the database
                // again.
                buttons = value;
            }
        }


        /// <summary>
        /// Create Digital Switch and Save it in database. Also creates all buttons of size and save in database
        /// </summary> 
        /// <param name="subnet">Subnet</param>
        /// <param name="nodeId">NodeId</param>
        /// <param name="switchSize">size</param>
        /// <param name="userDefinedId">userDefinedId</param>
        /// <param name="firmwareVersionMajor">Firmware Version Major</param>
        /// <param name="firmwareVersionMinor">Firmware Version Minor</param>
        /// <param name="firmwareVersionMaint">Firmware Version Maint</param>
        /// <returns>DigitalSwtich object</returns>
        public static DigitalSwitch Create(byte subnet, byte nodeId, byte switchSize, Int16? userDefinedId,
                                            byte firmwareVersionMajor, byte firmwareVersionMinor,
                                            byte firmwareVersionMaint)
        {

            lock (syncLock)
            {
                string description = string.Empty;
                // Size 3 marks a key switch, which gets the key-switch text and later a single
                // key-switch button; any other size gets the plain text. For example, subnet 2,
                // node 15 gives the key-switch resource followed by "@2:15", with the numbers not
                // zero-padded.
                if (switchSize == 3)
                {
                    description = ConfigResources.DigitalKeySwitch + "@" + subnet + ":" + nodeId;
                }
                else
                {
                    description = ConfigResources.DigitalSwitch + "@" + subnet + ":" + nodeId;
                }

                // During an import the device is not written at all; only the database rows are
                // created.
                if (!ConfigurationMgr.isImportProcessing)
                {
                    try
                    {
                        // The description goes out as null-terminated big-endian Unicode bytes,
                        // followed by an adjustment state of 1.
                        CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, 0, (byte)100,
                            SystemConfigMetaDBSubProps.DeviceDescription,
                            CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(description));
                        CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, 0, (byte)100,
                            SystemConfigMetaDBSubProps.AdjustmentState,
                            new byte[] { 1 });
                    }
                    catch (LumaCANMessageLostException)
                    {
                        // A lost LumaCAN message is ignored only while a network inventory is
                        // running. Otherwise it is rethrown before any row is inserted, so the
                        // database stays unchanged.
                        if (!ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            throw;
                        }
                    }
                }

                //Get next key
                int digitalSwitchId = DBMgr.GetNextKey(1, "SELECT DigitalSwitchId FROM DigitalSwitch ORDER BY DigitalSwitchId",
                                                  new List<SqlCeParameter>());
                //Insert Statement
                string query = @"INSERT INTO DigitalSwitch (DigitalSwitchId, LumacanSubnet, LumacanNodeId, 
                                                          DigitalSwitchSize, DigitalSwitchDescription, 
                                                          FirmwareVersionMajor, FirmwareVersionMinor, FirmwareVersionMaint)
                               VALUES(@digitalSwitchId, @lumacansubnet, @lumancannodeid, @digitalSwitchSize, 
                                      @digitalSwitchDescription, @FirmwareVersionMajor, @FirmwareVersionMinor, @FirmwareVersionMaint)";

                // Names are paired with paramValue by position, so both lists must keep the same
                // order. UserDefinedId is not stored in this row; it is passed on to each created
                // button instead.
                List<string> paramName = new List<string>() { "@digitalSwitchId", "@lumacansubnet",
                                            "@lumancannodeid", "@digitalSwitchSize",
                                            "@digitalSwitchDescription", "@FirmwareVersionMajor",
                                            "@FirmwareVersionMinor", "@FirmwareVersionMaint" };

                List<object> paramValue = new List<object>() { digitalSwitchId, subnet, nodeId, switchSize,
                                           description,firmwareVersionMajor,firmwareVersionMinor,firmwareVersionMaint };

                //Execute the query
                DBMgr.ExecNonQuery(query, paramName, paramValue);
                //End Insert Statement

                DigitalSwitch digitalSwitch = new DigitalSwitch() { Id = digitalSwitchId, Subnet = subnet, NodeId = nodeId, Description = description };

                // Buttons are created after the insert so they can reference the new switch Id. A
                // key switch always gets one button numbered 1, while size 4 gives momentary
                // buttons 1 to 4, and size 0 runs the loop zero times and creates none.
                if (switchSize == 3)
                {
                    SwitchButton.CreateDSButton(digitalSwitch, DeviceType.KeySwitchButton, 1, userDefinedId);
                }
                else
                {
                    for (int i = 1; i <= switchSize; i++)
                    {
                        SwitchButton.CreateDSButton(digitalSwitch, DeviceType.MomentaryDSButton, (byte)i, userDefinedId);
                    }
                }
                // The returned object has only Id, Subnet, NodeId and Description set; Size,
                // UserDefinedId and LumaCANAddress keep their defaults, and Buttons will be read
                // from the database on first access.
                return digitalSwitch;
            }
        }

        /// <summary>
        /// Gets all digital switches and return List
        /// </summary>
        /// <returns>List of digital switches</returns>
        public static List<DigitalSwitch> GetAllDigitalSwitches()
        {
            // Returns an empty list when the table has no rows. Rows come sorted by subnet, then
            // node, and every entry gets the fixed type text "DS".
            List<DigitalSwitch> digitalSwitches = new List<DigitalSwitch>();

            //Select Statement
            string query = @"SELECT   DigitalSwitchId AS Id, UserDefinedId, LumaCANSubnet, LumaCANNodeId,
	                                (CONVERT(NCHAR(3), LumaCANSubnet) + ':' + CONVERT(NCHAR(3), LumaCANNodeId)) AS LumaCAN,
                                    DigitalSwitchDescription AS Description, DigitalSwitchSize
                           FROM     DigitalSwitch
                           ORDER BY LumaCANSubnet, LumaCANNodeId";
            //End Select Statement

            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(query, new List<SqlCeParameter>()))
            {
                while (rdr.Read())
                {
                    // Id is unboxed as Int16, so DigitalSwitchId must be a smallint column; the
                    // Buttons query reads the same column as Int16 as well.
                    digitalSwitches.Add(new DigitalSwitch()
                    {
                        Id = (Int16)rdr["Id"],
                        UserDefinedId = rdr["UserDefinedId"] as Int16?,
                        Description = rdr["Description"] == DBNull.Value ? String.Empty : ((String)rdr["Description"]).Trim(),
                        Size = (byte)rdr["DigitalSwitchSize"],
                        Subnet = (byte)rdr["LumaCANSubnet"],
                        NodeId = (byte)rdr["LumaCANNodeId"],
                        LumaCANAddress = rdr["LumaCAN"] == DBNull.Value ? String.Empty : ((String)rdr["LumaCAN"]).Trim(),
                        TypeDescription = "DS"
                    });
                }
                rdr.Close();
            }
            return digitalSwitches;
        }

        /// <summary>
        /// Returns digital switch by Id
        /// </summary>
        /// <param name="id">id of digital switch</param>
        /// <returns>Returns digital switch</returns>
        public static DigitalSwitch GetDigitalSwitchById(int id)
        {
            // Stays null and is returned as null when no row matches the id.
            DigitalSwitch digitalSwitch = null;

            //Select Statement
            string query = @"SELECT   DigitalSwitchId AS Id, UserDefinedId, LumaCANSubnet, LumaCANNodeId,
	                                ((CASE WHEN LumaCANSubnet < 10 THEN '00' + Convert(NCHAR, LumaCANSubnet)
			                               WHEN LumaCANSubnet < 100 THEN '0' + Convert(NCHAR, LumaCANSubnet) 
			                               ELSE Convert(NCHAR(3), LumaCANSubnet)
		                             END) + ':' +	 
		                            (CASE WHEN LumaCANNodeId < 10 THEN '00' + Convert(NCHAR, LumaCANNodeId)
			                               WHEN LumaCANNodeId < 100 THEN '0' + Convert(NCHAR, LumaCANNodeId) 
			                               ELSE Convert(NCHAR(3), LumaCANNodeId)
		                             END)) AS LumaCAN,
                                    DigitalSwitchDescription AS Description
                           FROM     DigitalSwitch
                           WHERE    DigitalSwitchId = @id;";
            //End Select Statement
            List<SqlCeParameter> paramList = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@id", id)
            };

            // The query prefixes the subnet and node with zeros: values under 10 get "00", values
            // under 100 get "0", and larger ones are converted as they are, so 5 and 42 take the
            // first two branches. Size is not selected and TypeDescription is not set, so both
            // keep their defaults here.
            using (SqlCeDataReader rdr = DBMgr.GetQueryReader(query, paramList))
            {
                if (rdr.Read())
                {
                    digitalSwitch = new DigitalSwitch()
                    {
                        Id = (Int16)rdr["Id"],
                        UserDefinedId = rdr["UserDefinedId"] as Int16?,
                        Description = rdr["Description"] == DBNull.Value ? String.Empty : ((String)rdr["Description"]).Trim(),
                        Subnet = (byte)rdr["LumaCANSubnet"],
                        NodeId = (byte)rdr["LumaCANNodeId"],
                        LumaCANAddress = rdr["LumaCAN"] == DBNull.Value ? String.Empty : ((String)rdr["LumaCAN"]).Trim()
                    };
                }
                rdr.Close();
            }
            return digitalSwitch;
        }

        /// <summary>
        /// Saves digital switch in database
        /// </summary>
        public void Save()
        {
            // The device is written before the row, so if Export throws, the database is not
            // updated. Export uses the object's current Subnet and NodeId, which are the address
            // being saved.
            if (!ConfigurationMgr.isImportProcessing)
            {
                Export();
            }

            //Update Statement
            string query = @"UPDATE DigitalSwitch
                           SET    DigitalSwitchDescription = @DigitalSwitchDescription,
                                  UserDefinedId = @UserDefinedId,
                                  LumaCANSubnet =  @DigitalSubnet,  
                                  LumaCANNodeId =  @DigitalNodeId
                           WHERE  DigitalSwitchId = @DigitalSwitchId";

            // Only description, user-defined id, subnet and node are updated; size and firmware
            // version stay as Create wrote them. Names pair with paramvalue by position.
            List<string> paramName = new List<string>() { "@DigitalSwitchDescription",
                                                          "@UserDefinedId",
                                                          "@DigitalSubnet", "@DigitalNodeId",
                                                          "@DigitalSwitchId" };

            List<object> paramvalue = new List<object>() { this.Description, this.UserDefinedId,
                                                           this.Subnet, this.NodeId,this.Id };
            //Execut the Query
            DBMgr.ExecNonQuery(query, paramName, paramvalue);
        }

        /// <summary>
        /// Export Digital Switch to Control Panel
        /// </summary>
        public void Export()
        {
            // Each write targets this object's Subnet and NodeId, in order: adjustment state 1,
            // then the description, then the user-defined device number.
            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, 0, 100,
                SystemConfigMetaDBSubProps.AdjustmentState, new byte[] { 1 });

            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, 0, 100,
                     SystemConfigMetaDBSubProps.DeviceDescription,
                     CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(this.Description));

            // A null UserDefinedId is sent as 0. On a little-endian machine BitConverter gives the
            // low byte first, and the swap below sends the high byte first. For example, 258
            // (0x0102) yields {0x02, 0x01} and is sent as {0x01, 0x02}.
            byte[] userDefinedIdBytes = BitConverter.GetBytes(this.UserDefinedId.HasValue ? this.UserDefinedId.Value : (Int16)0);

            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, 0, 100,
                     SystemConfigMetaDBSubProps.UserDefinedDeviceNumber,
                     new byte[] { userDefinedIdBytes[1], userDefinedIdBytes[0] });
        }

        /// <summary>
        /// Deletes Dgital Switch
        /// </summary>
        public void Delete()
        {
            // The device's adjustment state is set to 0 before the row is deleted; if that write
            // throws, the row remains. This method issues no delete for DigitalSwitchButton rows.
            CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, 0, 100, SystemConfigMetaDBSubProps.AdjustmentState,
                new byte[] { 0 });
            //Delete Statement
            string query = "DELETE DigitalSwitch WHERE DigitalSwitchId = @id";

            //And Execute the Query
            DBMgr.ExecNonQuery(query, new List<string>() { "@id" }, new List<object>() { this.Id });
        }
    }
}
