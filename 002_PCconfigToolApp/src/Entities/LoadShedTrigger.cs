using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using PCconfigToolApp.DataAccess;
using System.Data.SqlServerCe;
using static PrinoNo.LumaCANTranslate;

namespace PCconfigToolApp.Entities
{
	/// <summary>
    /// The Load Shed Trigger device entity class. This class contains all the properties and methods
    /// associated with the Load Shed Trigger device.
	/// </summary>
	public class LoadShedTrigger : Device
	{
		public override int Id { get; set; }
		public override short? UserDefinedId { get; set; }
        public override string Description { get; set; }
		public override byte Subnet { get; set; }
		public override byte NodeId { get; set; }
		public override byte Port { get; set; }
        public byte EntryNumber { get; set; }
        public byte? StrategyNumber { get; set; }
        public bool IsModified { get; set; }
        public static bool IsLoadShedTrigger(DeviceType type)
		{
			return type == DeviceType.LoadShedTrigger;
		}

		/// <summary>
		/// A trigger owns no groups, relays or DRC relays. These collections are null rather than
		/// empty, and the assign and unassign overrides below do nothing.
		/// </summary>
		public override SortedList<string, Group> Groups { get { return null; } }
		public override SortedList<string, Relay> Relays { get { return null; } }
		public override SortedList<string, DRCRelay> DRCRelays { get { return null; } }
		public override void UnassignRelayLocal(Relay relayToUnassign) { }
        public override void AssignRelayLocal(Relay relayToAssign) { }
		public override void AssignGroupLocal(Group groupToAssign) { }
		public override void AssignDRCRelayLocal(DRCRelay drcRelayToAssign) { }
		public override void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign) { }
		public override void UnassignGroupLocal(Group groupToUnassign) { }

        /// <summary>
        /// Gets all the available Load Shed Triggers in the database.
        /// </summary>
        /// <returns>Returns a list of available Load Shed Triggers.</returns>
        public static List<LoadShedTrigger> GetAvailableLoadShedTriggers()
        {
            List<LoadShedTrigger> availableLoadShedTriggerList = new List<LoadShedTrigger>();

            // Returns only triggers that no area holds. DeviceId in AreaDevices is shared by all
            // device types, so the DeviceType filter is needed to keep an id of another device
            // type from hiding a trigger.
            string query = "SELECT LoadShedTriggerId, UserDefinedId, LoadShedDescription,\r\n" +
                           "                                  LumaCANSubnet, LumaCANNodeId, AIPort\r\n" +
                           "                           FROM   LoadShedTrigger INNER JOIN \r\n" +
                           "                                  AIBoard ON LoadShedTrigger.AIBoardId = AIBoard.AIBoardId\r\n" +
                           "                           WHERE  LoadShedTriggerId NOT IN" +
                           "(SELECT DeviceId \r\n\t\t\t\t\t                                 FROM   AreaDevices\r\n" +
                           "\t\t\t\t\t                                 WHERE  DeviceType = @DeviceType )";
            // The enum is passed as the parameter value, so the comparison against
            // AreaDevices.DeviceType depends on how SqlCeParameter maps that value.
            List<SqlCeParameter> parms = new List<SqlCeParameter>
			{
				new SqlCeParameter("@DeviceType", DeviceType.LoadShedTrigger)
			};

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
            {
                while (reader.Read())
                {
                    LoadShedTrigger loadShedTrigger = new LoadShedTrigger
					{
						Id = (short) reader["LoadShedTriggerId"],
						UserDefinedId = reader["UserDefinedId"] as short?,
						Description = reader["LoadShedDescription"] == System.DBNull.Value ? 
                        string.Empty : ((string) reader["LoadShedDescription"]).Trim(),
						Subnet = (byte) reader["LumaCANSubnet"],
						NodeId = (byte) reader["LumaCANNodeId"],
						Port = (byte) reader["AIPort"],
						Type = DeviceType.LoadShedTrigger,
						TypeDescription = 
                        ConfigurationMgr.GetDeviceTypeDescription(DeviceType.LoadShedTrigger)
					};

                    availableLoadShedTriggerList.Add(loadShedTrigger);
                }
                reader.Close();
            }

            return availableLoadShedTriggerList;
        }

        /// <summary>
        /// Creates a Load Shed Trigger entity and returns.
        /// </summary>
        /// <param name="aiBoard">AI Board that this Load Shed Trigger is a member of.</param>
        /// <param name="port">Port that this Load Shed Trigger is wired too. 1 - 8</param>
        /// <param name="description">Description for this Load Shed Trigger.</param>
        /// <param name="strategyNumber">Initial strategy number to be assigned to this trigger. 
        /// If no strategy number should be assigned, then pass null.
        /// </param>
        /// <param name="userDefinedId">The user defined Id for this Load Shed Trigger.</param>
        /// <returns>Returns a new Load Shed Trigger entity.</returns>
        public static LoadShedTrigger Create(AIBoard aiBoard, byte port, string description, 
            byte? strategyNumber, short? userDefinedId)
        {
            // Get the database generated ID.
            int id = DBMgr.GetNextKey(1, "SELECT LoadShedTriggerId FROM LoadShedTrigger ORDER BY" + 
                " LoadShedTriggerId", new List<SqlCeParameter>());

            LoadShedTrigger loadShedTrigger = new LoadShedTrigger
			{
                Id = id,
                Subnet = aiBoard.Subnet,
                NodeId = aiBoard.NodeId,
                Description = description,
                Port = port,
                UserDefinedId = userDefinedId,
                StrategyNumber = strategyNumber,
                Type = DeviceType.LoadShedTrigger,
                TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(DeviceType.LoadShedTrigger)
            };

            // During an import only the database row is written and nothing is sent over the CAN
            // bus.
            if (!ConfigurationMgr.isImportProcessing)
            {
                // The device is written before the row is inserted, so an exception thrown while
                // writing leaves no database row for the new trigger.
                Export(loadShedTrigger);
            }

            string query = "INSERT INTO LoadShedTrigger (LoadShedTriggerId, UserDefinedId, AIBoardId, AIPort,\r\n" +
                              "                              LoadShedDescription, StrategyNumber)\r\n" +
                           "                           VALUES (@TriggerId, @UserDefinedId, @AIBoardId, @AIPort, @LoadShedDescription, \r\n" +
                           "                                   @StrategyNumber)";

            List<string> parms = new List<string>
			{
				"@TriggerId",
				"@UserDefinedId",
				"@AIBoardId",
				"@AIPort",
				"@LoadShedDescription",
				"@StrategyNumber"
			};

            List<object> args = new List<object>
			{
				id,
				userDefinedId,
				aiBoard.Id,
				port,
				description,
				strategyNumber
			};

            DBMgr.ExecNonQuery(query, parms, args);

            return loadShedTrigger;
        }

        /// <summary>
        /// Exports a Load Shed Trigger out to the LumaCAN network.
        /// </summary>
        /// <param name="trigger">Load Shed Trigger entity to export.</param>
        public static void Export(LoadShedTrigger trigger)
        {
            byte[] description, userDefinedId;

            // Makes the device active.
            byte[] activeAddress = new byte[] { trigger.Subnet, trigger.NodeId, 0, trigger.Port, 
                (byte)SystemConfigMetaDBSubProps.IsActive };
            CommunicationMgr.WriteDeviceConfigValue(activeAddress, new byte[] { 0x04 });

            // Writes the Strategy Number.
            if (trigger.StrategyNumber != null)
            {
                CommunicationMgr.WriteDeviceConfigValue(trigger.Subnet, trigger.NodeId, 0, trigger.Port, 
                SystemConfigDBSubProps.Reserved0, new byte[] { (byte)trigger.StrategyNumber });
            }

            // Writes the Load Shed Device settings.
            CommunicationMgr.WriteDeviceConfigValue(trigger.Subnet, trigger.NodeId, 0, trigger.Port, 
                SystemConfigDBSubProps.LoopRate, new byte[] { 0x01 } );

            // Increse the time stamp after a configuration value has changed.
            CommunicationMgr.WriteDeviceConfigValue(trigger.Subnet, trigger.NodeId, 0, trigger.Port, 
                SystemConfigDBSubProps.SoftwareRev, CommunicationMgr.GetTimeBytes());

            // Write the device metadata.
            userDefinedId = BitConverter.GetBytes((short)(trigger.UserDefinedId == null ? 1 : trigger.UserDefinedId));
            // The device expects the user defined id high byte first, while BitConverter returns
            // the host order, which on the x86 Windows hosts this targets is low byte first. For
            // example, 258 gives {0x02, 0x01} and is sent as {0x01, 0x02}. A null id is sent as 1.
            CommunicationMgr.WriteSysConfigMetadataProp(trigger.Subnet, trigger.NodeId, 0, trigger.Port, SystemConfigMetaDBSubProps.Recordspecificity,
                new byte[] { userDefinedId[1], userDefinedId[0] });
            // The label goes out as null-terminated big-endian Unicode, so the byte count is twice
            // the character count plus the terminator.
            description = CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(trigger.Description);
            CommunicationMgr.WriteSysConfigMetadataProp(trigger.Subnet, trigger.NodeId, 0, trigger.Port, SystemConfigMetaDBSubProps.Label,
                description);
            // Every export marks the record as new, including exports made from Save on a trigger
            // that already exists.
            CommunicationMgr.WriteSysConfigMetadataProp(trigger.Subnet, trigger.NodeId, 0, trigger.Port, SystemConfigMetaDBSubProps.FlashProgramCount,
                new byte[] { (byte)ChangeState.NewRecord });
        }

        /// <summary>
        /// Gets a specific Load Shed Trigger.
        /// </summary>
        /// <param name="AISubnet">The AI Board's Subnet that the Load Shed Trigger is for.</param>
        /// <param name="AINodeId">The AI Board's Node that the Load Shed Trigger is for.</param>
        /// <param name="AIPort">The AI ports number that the Load Shed Trigger is bound to.</param>
        /// <returns>The specific Load Shed Trigger.</returns>
        public static LoadShedTrigger GetLoadShedTrigger(byte AISubnet, byte AINodeId, byte AIPort)
        {
            LoadShedTrigger loadShedTrigger = null;
            string query = "SELECT LoadShedTriggerId, UserDefinedId, \r\n" +
                           "                                   LoadShedDescription, StrategyNumber, LoadShedDescription\r\n" +
                           "                              FROM loadshedtrigger INNER JOIN\r\n" +
                           "                                   AIBoard ON AIBoard.AIBoardId = Loadshedtrigger.AIBoardId\r\n" +
                           "                             WHERE LumaCANSubnet = @subnet AND\r\n" +
                           "\t                               LumaCANNodeId = @nodeId AND\r\n" +
                           "\t                               AIPort = @port";

            List<SqlCeParameter> parms = new List<SqlCeParameter>
			{
				new SqlCeParameter("@subnet", AISubnet),
				new SqlCeParameter("@nodeId", AINodeId),
				new SqlCeParameter("@port", AIPort)
			};

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, parms))
            {
                // Only the first matching row is read. Null is returned when no trigger is bound
                // to that board and port.
                if (reader.Read())
                {
                    loadShedTrigger = new LoadShedTrigger
					{
						Id = (short)reader["LoadShedTriggerId"],
						Subnet = AISubnet,
						NodeId = AINodeId,
						Port = AIPort,
						UserDefinedId = reader["UserDefinedId"] as short?,
						Description = reader["LoadShedDescription"] == System.DBNull.Value ?
                        string.Empty : ((string)reader["LoadShedDescription"]).Trim(),
						StrategyNumber = reader["StrategyNumber"] as byte?,
						Type = DeviceType.LoadShedTrigger
					};
                }
                reader.Close();
            }
            
            return loadShedTrigger;
        }

        public void Save()
        {
            // The device is written before the database, so an exception thrown during the write
            // leaves the stored row unchanged.
            Export(this);
            string query = "UPDATE LoadShedTrigger\r\n" +
                            "                            SET UserDefinedId = @UserDefinedId,\r\n" +
                            "                                LoadShedDescription = @Description, \r\n" +
                            "                                StrategyNumber = @StrategyNumber\r\n" +
                            "                            WHERE LoadShedTriggerId = @TriggerId";

            List<string> parms = new List<string>
			{
				"@UserDefinedId",
				"@Description",
				"@StrategyNumber",
				"@TriggerId"
			};

            List<object> values = new List<object>
			{
				UserDefinedId,
				Description,
				StrategyNumber,
				Id
			};

            DBMgr.ExecNonQuery(query, parms, values);
        }

        public void Delete()
        {
            // The device is removed from the network before its row is deleted. AreaDevices rows
            // that point at this trigger are not touched here.
            CommunicationMgr.DeleteDevice(Subnet, NodeId, Port);
            string query = "DELETE LoadShedTrigger\r\n" +
                           "                           WHERE  LoadShedTriggerId = @TriggerId";

            List<string> parms = new List<string>
			{
				"@TriggerId"
			};

            List<object> values = new List<object>
			{
				Id
			};

            DBMgr.ExecNonQuery(query, parms, values);
        }

        /// <summary>
        /// Assigns a Load Shed Trigger device to an area.
        /// </summary>
        /// <param name="areaToAssignTo">The area to assign the device to.</param>
        public void AssignToArea(Area areaToAssignTo)
        {
            //Get the embedded entry number.
            string query = "SELECT EmbeddedDBEntryNumber \r\n" +
                           "                           FROM   AreaDevices \r\n" +
                           "                           WHERE  AreaId = @AreaId\r\n" +
                           "                           ORDER BY EmbeddedDBEntryNumber";

            var parms = new List<SqlCeParameter>
			{
				new SqlCeParameter("@AreaId", areaToAssignTo.Id)
			};

            // Entry numbers belong to one area, so only that area's AreaDevices rows are passed
            // in. The value is cast to byte, as the device map slot is one byte.
            byte entryNumber = (byte)DBMgr.GetNextKey(1, query, parms);
            EntryNumber = entryNumber;

            // The device map is updated first, then the time stamp, and only then the database
            // row, so the local table reflects what was sent.
            CommunicationMgr.UpdateAreaDevice((short)areaToAssignTo.Id, entryNumber,
				Subnet, NodeId, Port, Type);

            // Increse the time stamp after the embedded map has changed.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, 
                SystemConfigDBSubProps.SoftwareRev, CommunicationMgr.GetTimeBytes());

			ImportIntoArea(areaToAssignTo, entryNumber);
        }

        /// <summary>
        /// Writes the area link only to the database and the in-memory area, with no CAN traffic.
        /// Import calls it directly with an entry number already known.
        /// </summary>
        public void ImportIntoArea(Area areaToAssignTo, byte embeddedEntryNumber)
        {
            string query = "INSERT INTO AreaDevices (AreaId, DeviceId, DeviceType, EmbeddedDBEntryNumber)\r\n" +
                           "                           VALUES (@AreaId, @DeviceId, @DeviceType, @EmbeddedDBEntryNumber)";

            List<string> parms = new List<string>
			{
				"@AreaId",
				"@DeviceId",
				"@DeviceType",
				"@EmbeddedDBEntryNumber"
			};

            List<object> values = new List<object>
			{
				(short)areaToAssignTo.Id,
				(short)Id,
				(byte)Type,
				embeddedEntryNumber
			};

            DBMgr.ExecNonQuery(query, parms, values);
            // Keeps the in-memory area in step with the inserted row.
            areaToAssignTo.LoadShedTriggers.Add(this);
		}


		/// <summary>
        /// Unassign a Load Shed Trigger device from an area.
        /// </summary>
        public void UnassignFromArea()
        {
            Area areaToUnassignFrom = Area.GetAreaDeviceAssignedTo(this);

            // A trigger that belongs to no area is left untouched.
            if (areaToUnassignFrom == null)
            {
                return;
            }
            else
            {
                EntryNumber = areaToUnassignFrom.EntryNumber;
                UnAssignFromArea(areaToUnassignFrom);
            }
        }



		public void UnAssignFromArea(Area areaToUnassignFrom)
		{
			// Purges the map.
			CommunicationMgr.UpdateAreaDevice((short)areaToUnassignFrom.Id, EntryNumber, 0, 0, 0, DeviceType.Undefined);
			string query = "DELETE AreaDevices \r\n" +
						   "                           WHERE  DeviceId = @loadShedTriggerId AND\r\n" +
						   "                                  AreaId = @areaId AND\r\n" +
						   "                                  DeviceType = @deviceType";

			var parms = new List<string>
			{
				"@loadShedTriggerId",
				"@areaId",
				"@deviceType"
			};

			var values = new List<object>
			{
				Id,
				areaToUnassignFrom.Id,
				(byte)Type
			};

			// Deletes it from the DB AreaDevices table.
			DBMgr.ExecNonQuery(query, parms, values);
			// Removal depends on this instance being the one held in the area's list, or one that
			// compares equal to it.
			areaToUnassignFrom.LoadShedTriggers.Remove(this);

			// Resets the Load Shed Trigger AI board's strategy configure for it.
			CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, 
				SystemConfigDBSubProps.Reserved0, new byte[1]);

			// The property is cleared first so that the update below stores null.
			StrategyNumber = null;
			query = "UPDATE LoadShedTrigger\r\n" +
					"                            SET StrategyNumber = @StrategyNumber\r\n" +
					"                            WHERE LoadShedTriggerId = @TriggerId";

			parms = new List<string>
			{
				"@StrategyNumber",
				"@TriggerId"
			};
			values = new List<object>
			{
				StrategyNumber,
				Id
			};
			DBMgr.ExecNonQuery(query, parms, values);

			// Increse the time stamp after an embedded mapping/config has changed.
			CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, 
				SystemConfigDBSubProps.SoftwareRev, CommunicationMgr.GetTimeBytes());
		}
	}
}
