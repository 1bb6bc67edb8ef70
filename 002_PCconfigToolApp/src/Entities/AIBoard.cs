/*
 * Keeps one analog input board's database row and its LumaCAN metadata in step, and loads the
 * devices wired to its ports. Create, Save, Export and Delete each write metadata properties to
 * the node at the board's subnet and node id, and Create, Save and Delete also change the AIBoard
 * table. The device list properties are read-only and query the database each time they are read.
 * Each query filters by the board's Id, so Id must hold a stored AIBoardId first. The loaded
 * devices take the board's own Subnet and NodeId, not values from their rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.UI.StringResources;
using static PrinoNo.LumaCANTranslate;


namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Board entity whose Id, Subnet, NodeId and Description connect the AIBoard row to the node
    /// that receives its metadata writes.
    /// </summary>
    public class AIBoard : ILumaCanDevice
    {
        #region - Fields -
        /// <summary>
        /// Static, so one lock is shared by every AIBoard and only one Create call runs at a time
        /// in the process.
        /// </summary>
        private static object syncLock = new object(); //TFS[16167]

        /// <summary>
        /// Each of these fields is replaced by a new list whenever its matching property is read.
        /// </summary>
        private List<OccSensor> occSensors;
        private List<Photocell> photocells;
        private List<SwitchButton> switchButtons;
        private List<LoadShedTrigger> loadShedTriggers;

        #endregion


        #region - Properties -

        public int Id { get; set; }

        public string Description { get; set; }

        public byte Subnet { get; set; }

        public byte NodeId { get; set; }

        /// <summary>
        /// Set only by GetAllAIBoards, from a SQL expression that joins subnet and node id.
        /// </summary>
        public string LumaCANAddress { get; set; }

        /// <summary>
        /// GetAllAIBoards sets this to the fixed text "AI".
        /// </summary>
        public string TypeDescription { get; set; }

        /// <summary>
        /// Create and GetAllAIBoards set this, and Save does not write it back.
        /// </summary>
        public int Size { get; set; }

        /// <summary>
        /// Runs a new query and returns a new list on every read, so a caller that needs the
        /// triggers more than once should keep the result.
        /// </summary>
        public List<LoadShedTrigger> LoadShedTriggers
        {
            get
            {
                loadShedTriggers = new List<LoadShedTrigger>();

                // Load the Load Shed Triggers for the current project
                string query = @"SELECT LoadShedTriggerId, UserDefinedId, AIPort, 
                                          LoadShedDescription as Description, StrategyNumber
                                     FROM LoadShedTrigger 
                                    WHERE AIBoardId = @aiBoardId
                                    ORDER BY AIPort";

                // Id must already be the stored key, or the query finds no rows and an empty list
                // is returned.
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@aiBoardId", Id) };

                // Id and AIPort are cast directly and must not be null, while UserDefinedId and
                // StrategyNumber use "as", which turns DBNull into null.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
                    while (reader.Read())
                        loadShedTriggers.Add(new LoadShedTrigger()
                        {
                            Id = (Int16)reader["LoadShedTriggerId"],
                            Subnet = this.Subnet,
                            NodeId = this.NodeId,
                            Port = (byte)reader["AIPort"],
                            UserDefinedId = reader["UserDefinedId"] as Int16?, // TFS 2178
                            Description = (reader["Description"] == DBNull.Value) ?
                                            string.Empty : ((string)reader["Description"]).Trim(),
                            Type = DeviceType.LoadShedTrigger,
                            TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(DeviceType.LoadShedTrigger),
                            StrategyNumber = reader["StrategyNumber"] as byte? // TFS 4166
                        });

                return loadShedTriggers;
            }
        }

        /// <summary>
        /// Selects two or four level columns depending on whether the current project supports
        /// partial on/off, and reads the rows to match.
        /// </summary>
        public List<OccSensor> OccSensors
        {
            get
            {
                occSensors = new List<OccSensor>();

                // Load the Occupancy Sensors for the current project
                string query = string.Empty;

                // I--15466 Query to get occupancy sensor details
                if (Project.Current.isPartialOnOffAvailable)
                {
                    // Adds PartialOnLevel and PartialOffLevel, which the row branch below reads
                    // only when this query was used.
                    query = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, 
                                    OccupancySensorDescription as Description, 
                                    OccSensorType as DeviceType, OffDelay, InitialOnLevel,
                                    PartialOnLevel, PartialOffLevel
                              FROM  OccupancySensor
                             WHERE  AIBoardId = @aiBoardId
                                    ORDER BY AIPort";
                }
                else
                {
                    query = @"SELECT OccupancySensorId as Id, AIPort, UserDefinedId, 
                                    OccupancySensorDescription as Description, 
                                    OccSensorType as DeviceType, OffDelay, InitialOnLevel
                              FROM  OccupancySensor
                             WHERE  AIBoardId = @aiBoardId
                                    ORDER BY AIPort";
                }

                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@aiBoardId", Id) };

                // The flag is checked again for each row, and it must give the same answer as when
                // the query was built, because the partial level columns exist only in the wider
                // query.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
                    while (reader.Read())
                    {
                        // I--15466 Read partial on/off values if partial on/off capable
                        if (Project.Current.isPartialOnOffAvailable)
                        {
                            // InitialOnLevel and the partial levels are cast straight to byte, so
                            // these columns must not be null, while OffDelay may be null and
                            // becomes a null Delay.
                            occSensors.Add(new OccSensor()
                            {
                                Id = (Int16)reader["Id"],
                                Subnet = Subnet,
                                NodeId = NodeId,
                                Port = (byte)reader["AIPort"],
                                UserDefinedId = reader["UserDefinedId"] as Int16?, // TFS 2178
                                Description = (reader["Description"] == DBNull.Value) ?
                                                            string.Empty : ((string)reader["Description"]).Trim(),
                                Type = (DeviceType)(byte)reader["DeviceType"],
                                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(
                                                            (DeviceType)(byte)reader["DeviceType"]),
                                Delay = reader["OffDelay"] as byte?,
                                InitialLevel = (byte)reader["InitialOnLevel"],
                                PartialOnLevel = (byte)reader["PartialOnLevel"],
                                PartialOffLevel = (byte)reader["PartialOffLevel"]
                            });
                        }
                        else
                        {
                            occSensors.Add(new OccSensor()
                            {
                                Id = (Int16)reader["Id"],
                                Subnet = Subnet,
                                NodeId = NodeId,
                                Port = (byte)reader["AIPort"],
                                UserDefinedId = reader["UserDefinedId"] as Int16?, // TFS 2178
                                Description = (reader["Description"] == DBNull.Value) ?
                                                            string.Empty : ((string)reader["Description"]).Trim(),
                                Type = (DeviceType)(byte)reader["DeviceType"],
                                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(
                                                            (DeviceType)(byte)reader["DeviceType"]),
                                Delay = reader["OffDelay"] as byte?,
                                InitialLevel = (byte)reader["InitialOnLevel"]
                            });
                        }
                    }

                return occSensors;
            }
        }

        /// <summary>
        /// Loads each photocell on this board, sorted by AIPort, as a new list on every read.
        /// </summary>
        public List<Photocell> Photocells
        {
            get
            {
                photocells = new List<Photocell>();

                // Load the Photocells for the current project
                string query = @"SELECT   PhotocellId as Id, AIPort, UserDefinedId, 
        		                            PhotocellDescription, PCType, DaylightHarvestingSpeed,
	                                        GuardBandSize, ClosedLoopTargetLevel, AvoidFlashMode
                                   FROM     Photocell
                                   WHERE    AIBoardId = @aiBoardId
                                   ORDER BY AIPort";


                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@aiBoardId", Id) };

                // The four harvesting settings are read with "as", so a DBNull column becomes null
                // and a stored value from 0 to 255 is kept.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
                    while (reader.Read())
                        photocells.Add(new Photocell()
                        {
                            Id = (Int16)reader["Id"],
                            Subnet = this.Subnet,
                            NodeId = this.NodeId,
                            Port = (byte)reader["AIPort"],
                            UserDefinedId = reader["UserDefinedId"] as Int16?, // TFS 2178
                            Description = (reader["PhotocellDescription"] == DBNull.Value) ?
                                            string.Empty : ((string)reader["PhotocellDescription"]).Trim(),
                            Type = (DeviceType)(byte)reader["PCType"],
                            TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(
                                            (DeviceType)(byte)reader["PCType"]),
                            //TFS 6384 in ETL these are the daylight harvesting novice settings and are mandatory and will never be null
                            //when being used as a photocell in a closed loop,WHERE  the settings can be anything from 0/blank to 255 bytes..
                            DaylightHarvestingSpeed = reader["DaylightHarvestingSpeed"] as byte?,
                            GuardBandSize = reader["GuardBandSize"] as byte?,
                            ClosedLoopTargetLevel = reader["ClosedLoopTargetLevel"] as byte?,
                            AvoidFlashMode = reader["AvoidFlashMode"] as bool?
                        });


                return photocells;
            }
        }

        /// <summary>
        /// Returns one entry per switch button, not per switch, so a switch with several buttons
        /// adds several entries with the same SwitchId and port.
        /// </summary>
        public List<SwitchButton> SwitchButtons
        {
            get
            {
                switchButtons = new List<SwitchButton>();

                // Load the Switch Buttons for the current project
                string query = @"SELECT   LVSwitchButton.LVSwitchButtonId as Id, LVSwitch.LVSwitchId,
                                            AIPort, UserDefinedId, ButtonNumber, LVSwitchButtonDescription, 
                                            LVSwitchType, SwitchOverrideTime, InitialOnLevel, OffDelay
                                   FROM     LVSwitch INNER JOIN
		                                    LVSwitchButton on LVSwitchButton.LVSwitchId = LVSwitch.LVSwitchId
                                   WHERE    AIBoardId = @aiBoardId
                                   ORDER BY AIPort";


                // The join keeps only switches with at least one button, and ordering by AIPort
                // alone leaves the order of buttons on the same port to the database.
                List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@aiBoardId", Id) };

                // OffDelay is widened from byte to int, so a stored 30 becomes Delay 30 and DBNull
                // becomes null; Id is read as int while SwitchId is read as Int16.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
                    while (reader.Read())
                        switchButtons.Add(new SwitchButton()
                        {
                            Id = (int)reader["Id"],
                            SwitchId = (Int16)reader["LVSwitchId"],
                            Subnet = this.Subnet,
                            NodeId = this.NodeId,
                            Port = (byte)reader["AIPort"],
                            Delay = (reader["OffDelay"] as byte?) == null ? null : (int?)((byte)reader["OffDelay"]),
                            UserDefinedId = reader["UserDefinedId"] as Int16?, // TFS 2178
                            Description = (reader["LVSwitchButtonDescription"] == DBNull.Value) ?
                                            string.Empty : ((string)reader["LVSwitchButtonDescription"]).Trim(),
                            Type = (DeviceType)(byte)reader["LVSwitchType"],
                            TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(
                                            (DeviceType)(byte)reader["LVSwitchType"]),
                            Number = reader["ButtonNumber"] as Byte?,
                            SwitchOverrideTime = reader["SwitchOverrideTime"] as Byte?,
                            InitialLevel = (byte)reader["InitialOnLevel"]
                        });
                return switchButtons;
            }
        }

        #endregion - Properties -


        #region - Constructor -
        /// <summary>
        /// Creates an empty board with every field unset; callers fill it with an object
        /// initializer, as Create and GetAllAIBoards do.
        /// </summary>
        public AIBoard()
        {
            // Empty 
        }
        #endregion - Constructor -


        #region - Methods -

        // Creation
        public static AIBoard Create(byte subnet, byte nodeId, byte size, byte firmwareVersionMajor,
                                     byte firmwareVersionMinor, byte firmwareVersionMaint)
        {
            string id;

            // The whole body runs under the lock, including the metadata writes, taking the next
            // key and the insert, so two concurrent calls cannot insert the same AIBoardId.
            lock (syncLock) //TFS[16167]
            {
                // The default description is the InputBoard resource text followed by the LumaCAN
                // address; for subnet 3 and node 12 it ends in "@3:12".
                id = ConfigResources.InputBoard + "@" + subnet + ":" + nodeId;

                // If we are doing an import from Nets then we don't want to write the MD object
                if (!ConfigurationMgr.isImportProcessing)
                {
                    // Writes Description first and then UserConfigured = 1 to object 0 on the
                    // node, and skips both while an import is running.
                    try
                    {
                        // Write metadata object properties (Description and UserConfigured)
                        // Write metadata object property : Description
                        CommunicationMgr.WriteSysConfigMetadataProp(
                                                subnet, nodeId, (byte)0, 100, SystemConfigMetaDBSubProps.metaDBSCProp_Description,
                                                CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(id));

                        // Write metadata object property : UserConfigured
                        CommunicationMgr.WriteSysConfigMetadataProp(subnet, nodeId, (byte)0, 100,
                                                SystemConfigMetaDBSubProps.metaDBSCProp_UserConfigured, new byte[] { 1 });
                    }
                    catch (Exceptions.LumaCANMessageLostException)
                    {
                        // A lost message is ignored only during network inventory processing; in
                        // every other case it is rethrown, and nothing is inserted.
                        if (!ConfigurationMgr.isNetworkInventoryProcessing)
                        {
                            throw;
                        }
                    }
                }

            //Locked to avoid duplicate primary keys TFS[16167]
            int nextKey = DBMgr.GetNextKey(1, @"SELECT AIBoardId FROM AIBoard ORDER BY AIBoardId", new List<SqlCeParameter>());

            // The new row stores the generated default description, not any text supplied by the
            // caller.
            string insertQuery =
                @"INSERT INTO AIBoard (AIBoardId, LumacanSubnet, LumacanNodeId, AIBoardDescription,
                                                    AIBoardSize, FirmwareVersionMajor, FirmwareVersionMinor, FirmwareVersionMaint)
                               VALUES(@aiBoardId, @lumacansubnet, @lumancannodeid, @AIBoardDescription, 
                                      @aiboardsize, @FirmwareVersionMajor, @FirmwareVersionMinor, @FirmwareVersionMaint)";

            List<string> insertParamNames = new List<string>() { "@aiBoardId", "@lumacansubnet",  "@lumancannodeid", "@AIBoardDescription",
                                                                    "@aiboardsize", "@FirmwareVersionMajor", "@FirmwareVersionMinor", "@FirmwareVersionMaint" };
            // The values are matched to the parameter names by position, so both lists must keep
            // the same order.
            List<object> insertParamValues = new List<object>() { nextKey, subnet, nodeId, id, size,
                                                                    firmwareVersionMajor, firmwareVersionMinor, firmwareVersionMaint };

            DBMgr.ExecNonQuery(insertQuery, insertParamNames, insertParamValues);

            // The returned board has Id, address, description and size set, but LumaCANAddress and
            // TypeDescription stay null.
            return new AIBoard()
            {
                Id = nextKey,
                Subnet = subnet,
                NodeId = nodeId,
                Description = id,
                Size = size
            };
            }
        }

        // Methods
        public void Export()
        {
            // Write metadata object property : Description
            CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, (byte)0, 100, SystemConfigMetaDBSubProps.metaDBSCProp_Description,
                                                            CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Description));
            // Write metadata object property : UserConfigured
             CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, (byte)0, 100, SystemConfigMetaDBSubProps.metaDBSCProp_UserConfigured,
                                                    new byte[] { 1 });
        }

        /// <summary>
        /// Loads every AIBoard row, sorted by subnet and then node id, without any of their
        /// devices.
        /// </summary>
        public static List<AIBoard> GetAllAIBoards()
        {
            List<AIBoard> retVal = new List<AIBoard>();

            // Perform query to get all the AI boards in the current project
            string query = @"SELECT   AIBoardId AS Id, AIBoardSize, LumaCANSubnet, LumaCANNodeId,
	                                (CONVERT(NCHAR(3), LumaCANSubnet) + ':' + CONVERT(NCHAR(3), LumaCANNodeId)) AS LumaCAN,
                                    AIBoardDescription AS Description
                           FROM     AIBoard
                           ORDER BY LumaCANSubnet, LumaCANNodeId";

            // The LumaCAN column joins two fixed three-character fields with ':'. Trim removes
            // spaces only at the ends, so padding inside the text stays.
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, new List<SqlCeParameter>()))
                while (reader.Read())
                    retVal.Add(new AIBoard()
                    {
                        Id = (Int16)reader["Id"],
                        Size = (Byte)reader["AIBoardSize"],
                        Subnet = (Byte)reader["LumaCANSubnet"],
                        NodeId = (Byte)reader["LumaCANNodeId"],
                        LumaCANAddress = (reader["LumaCAN"] == DBNull.Value) ?
                                            string.Empty : ((string)reader["LumaCAN"]).Trim(),
                        Description = (reader["Description"] == DBNull.Value) ?
                                        string.Empty : ((string)reader["Description"]).Trim(),
                        TypeDescription = "AI"
                    });

            return retVal;
        }

        /// <summary>
        /// Writes Description to the node unless an import is running, then updates the stored
        /// description, subnet and node id for this Id.
        /// </summary>
        public void Save()
        {
            // If we are doing an import from Nets then we don't want to write the MD object
            if (!ConfigurationMgr.isImportProcessing)
            {
                // Write metadata object property : Description
                CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, (byte)0, 100, SystemConfigMetaDBSubProps.metaDBSCProp_Description,
                                                                CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Description));
            }

            // Update the AI board
            string updateQuery =
                @"UPDATE AIBoard 
                           SET    AIBoardDescription = @AIBoardDescription,
                                  LumaCANSubnet =  @AIBoardSubnet,  
                                  LumaCANNodeId =  @AIBoardNodeId
                           WHERE  AIBoardId = @AIBoardId";

            // Names and values are matched by position.
            List<string> updateParamNames = new List<string>() { "@AIBoardDescription", "@AIBoardId", 
                                                                    "@AIBoardSubnet", "@AIBoardNodeId" };
            List<object> updateParamValues = new List<object>() { Description, Id, Subnet, NodeId };

            DBMgr.ExecNonQuery(updateQuery, updateParamNames, updateParamValues);
        }

        //TFS 9907 Write metadata object properties (UserConfigured = FALSE) to indicate that it has been removed from the DB
        public void Delete()
        {
            // Sets UserConfigured to 0 on the node before the row is deleted; if that write
            // throws, the DELETE is not run and the row stays.
            CommunicationMgr.WriteSysConfigMetadataProp(Subnet, NodeId, (byte)0, 100, SystemConfigMetaDBSubProps.metaDBSCProp_UserConfigured,
                                                     new byte[] { 0 });

            string query = "DELETE AIBoard WHERE AIBoardId = @id";
            DBMgr.ExecNonQuery(query, new List<string>() { "@id" }, new List<object>() { this.Id });
        }

        /// <summary>
        /// Drops the board's references to its last loaded occupancy sensor, photocell and switch
        /// button lists.
        /// </summary>
        public void ResetDevices()
        {
            occSensors = null;
            photocells = null;
            switchButtons = null;
        }
        #endregion
    }
}
