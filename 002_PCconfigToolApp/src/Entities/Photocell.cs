using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Linq;
using System.Text;
using PrinoNo;
using SystemConfigDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;
using SystemConfigMetaDBSubProps = PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps;

namespace PCconfigToolApp.Entities
{
	#region Photocell

	public class Photocell : Device
	{
        /// <summary>
        /// One demand-response strategy number and the target level used for it.
        /// </summary>
        public struct LoadShedStrategy
        {
            public byte strategyNumber;
            public byte targetLevel;
        }

        #region Private Members
        
        private SortedList<int, PhotocellZone> zones;
		private SortedList<string, Relay> relays;
		private SortedList<string, DRCRelay> drcRelays;
		private SortedList<string, Group> groups;

        private byte? demandResponsePhotoTargetStrategy1;
        private byte? demandResponsePhotoTargetStrategy2;
        private byte? demandResponsePhotoTargetStrategy3;
        #endregion Properties

        #region Public Properties

		public override int Id
		{
			get;

			set;
		}

		public override short? UserDefinedId
		{
			get;

			set;
		}

		public override string Description
		{
			get;

			set;
		}

		public byte OffDelay
		{
			get;

			set;
		}

		public override byte Subnet
		{
			get;

			set;
		}

		public override byte NodeId
		{
			get;

			set;
		}

		public override byte Port
		{
			get;

			set;
		}

		public override DeviceType Type
		{
			get;

			set;
		}

		public override string TypeDescription
		{
			get;

			set;
		}

		public byte EntryNumber
		{
			get;

			set;
		}

        public bool? AvoidFlashMode
        {
            get;

            set;
        }

        public bool IsModified
        {
            get;

            set;
        }

        public byte? DaylightHarvestingSpeed
        {
            get;

            set;
        }

        public byte? GuardBandSize
        {
            get;

            set;
        }

        public byte? ClosedLoopTargetLevel
        {
            get;

            set;
        }

        public byte? DemandResponsePhotoTargetStrategy1
        {
            get
            {
                return demandResponsePhotoTargetStrategy1;
            }
            
            set
            {
                demandResponsePhotoTargetStrategy1 = value;
            }
        }

        public byte? DemandResponsePhotoTargetStrategy2
        {
            get
            {
                return demandResponsePhotoTargetStrategy2;
            }

            set
            {
                demandResponsePhotoTargetStrategy2 = value;
            }
        }

        public byte? DemandResponsePhotoTargetStrategy3
        {
            get
            {
                return demandResponsePhotoTargetStrategy3;
            }

            set
            {
                demandResponsePhotoTargetStrategy3 = value;
            }
        }

        public bool? useLocalSettings { get; set; }



		/// <summary>
		/// Returns a sorted list, sorted by zone number.
		/// </summary>
		public SortedList<int, PhotocellZone> Zones
		{
			get 
			{ 
				// Zones are loaded once and cached. Later reads return the same list until the
				// setter replaces it.
				if(zones == null)
				{
					string query = "SELECT PhotocellId, PhotocellZoneDescription, ZoneNumber, \r\n" +
								   "                              ZoneValueOne, ZoneValueTwo\r\n" +
								   "                       FROM   PhotocellZone \r\n" +
								   "                       WHERE  PhotocellId = @PhotocellId\r\n" +
								   "                       ORDER BY ZoneNumber";
					
                    List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                    {
                        new SqlCeParameter("@PhotocellId", Id)
                    };
					
                    List<PhotocellZone> photocellZones = new List<PhotocellZone>();
					using(SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
					{
						while(reader.Read())
						{
							PhotocellZone zn = new PhotocellZone
							{
								Id = (short)reader["PhotocellId"],
								Description = reader["PhotocellZoneDescription"] == DBNull.Value ? string.Empty : ((string)reader["PhotocellZoneDescription"]).Trim(),
								Number = (byte)reader["ZoneNumber"],
								ZoneValueOne = (byte)reader["ZoneValueOne"],
								ZoneValueTwo = (byte)reader["ZoneValueTwo"],
								Subnet = this.Subnet,
								NodeId = this.NodeId,
								Port = this.Port,
								PhotocellParent = this,
								Type = this.Type
							};

							photocellZones.Add(zn);
						}

						reader.Close();
					}

					zones = new SortedList<int, PhotocellZone>();
					
                    foreach(PhotocellZone z in photocellZones)
					{
						// Zones are keyed by zone number, so a duplicate ZoneNumber row would make
						// Add throw.
						zones.Add((int)z.Number, z);
					}
				}

				return zones;
			}

			set
			{
				zones = value;
			}
		}

		public override SortedList<string, Relay> Relays
		{
			get 
			{
   				// Unlike Zones and Groups, this query runs on every get and returns a newly built
   				// list each time.
   				string query = "SELECT Relay.RelayId, RelayPortNumber, RelayChannel, RelayDescription, \r\n" +
							   "                              RelayType, RelayPanel.RelayPanelId, RelayPanelDescription, \r\n" +
							   "                              LumacanSubnet, LumacanNodeId,\r\n" +
							   "                              BlinkWarnEnabled, BlinkOvrd, BlinkTime, Emergency, BlinkDelay,\r\n" +
							   "                              IsPulse, OffRelay, IsNormal, OnRelay, OffPulseTime, OnPulseTime\r\n" +
							   "                       FROM   Relay INNER JOIN \r\n" +
							   "                              RelayPanel ON RelayPanel.RelayPanelId = Relay.RelayPanelId INNER JOIN\r\n" +
							   "                              PhotocellRelays ON Relay.RelayId = PhotocellRelays.RelayId\r\n" +
							   "                       WHERE  PhotocellRelays.PhotocellId = @PhotocellId";
					
                    List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                    {
                        new SqlCeParameter("@PhotocellId", Id)
                    };

					List<Relay> databaseRelays = new List<Relay>();
					
                    using(SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
					{
						while(reader.Read())
						{
							Relay r = new Relay
							{
								Id = (int)reader["RelayId"],
								PortNumber = (byte)reader["RelayPortNumber"],
								Channel = (int)reader["RelayChannel"],
								Description = reader["RelayDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayDescription"]).Trim(),
								Type = (byte)reader["RelayType"],
								TypeDescription = ConfigurationMgr.GetRelayTypeDescription((byte)reader["RelayType"]),
								RelayPanelId = (short)reader["RelayPanelId"],
								RelayPanelDescription = reader["RelayPanelDescription"] == DBNull.Value ? string.Empty : ((string)reader["RelayPanelDescription"]).Trim(),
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
                                IsPulse = reader["IsPulse"] != DBNull.Value && (bool)reader["IsPulse"],
                                IsNormal = reader["IsNormal"] != DBNull.Value && (bool)reader["IsNormal"]
							};
							
                            databaseRelays.Add(r);
						}

						reader.Close();
					}

					relays = new SortedList<string, Relay>();

					foreach(Relay r in databaseRelays)
					{
						// The key is the description followed by the id, for example "Hall" and 12
						// give "Hall12". A duplicate key makes Add throw.
						relays.Add(r.Description + r.Id, r);
					}

				return relays;
			}
		}

		public override SortedList<string, DRCRelay> DRCRelays
		{
			get
			{
                // This query runs on every get and rebuilds the list each time.
                string query = "SELECT   DRCRelay.DRCRelayId, DRCRelayChannel, DRCRelayDescription, \r\n" +
                               "                            DRCSmartPack.DRCSmartPackId, DRCSmartPackDescription, DRCSubnet, DRCNodeId,\r\n" + 
                               "                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, BlinkDelay,\r\n" + 
                               "                            AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff,\r\n" + 
                               "                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults\r\n" +
                               "                   FROM   DRCRelay INNER JOIN \r\n" +
                               "                          DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId INNER JOIN\r\n" +
                               "                          PhotocellDRCRelays ON DRCRelay.DRCRelayId = PhotocellDRCRelays.DRCRelayId\r\n" +
                               "                   WHERE  PhotocellDRCRelays.PhotocellId = @PhotocellId";

				List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                { 
                    new SqlCeParameter("@PhotocellId", Id) 
                };

				List <DRCRelay> databaseRelays = new List<DRCRelay>();

				using(SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
				{
					while(reader != null && reader.Read())
					{
						DRCRelay r = new DRCRelay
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
						};

						databaseRelays.Add(r);
					}

					if(reader != null)
                    {
						reader.Close();
                    }
				}

				drcRelays = new SortedList<string, DRCRelay>();

				foreach(DRCRelay r in databaseRelays)
				{
					drcRelays.Add(r.Description + r.Id, r);
				}

				return drcRelays;
			}
		}

		public override SortedList<string, Group> Groups
		{
			get 
			{
				// Groups are cached after the first read, so AssignGroupLocal and
				// UnassignGroupLocal have to keep this list in step with the table.
				if(groups == null)
				{
					string query = "SELECT Groups.GroupId, GroupDescription, IsDimmingGroup\r\n" +
								   "                       FROM   Groups INNER JOIN \r\n" +
								   "                              PhotocellGroups ON Groups.GroupId = PhotocellGroups.GroupId\r\n" +
								   "                       WHERE  PhotocellGroups.PhotocellId = @PhotocellId";
					
                    List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                    {
                        new SqlCeParameter("@PhotocellId", Id)
                    };
					
                    List<Group> photocellGroups = new List<Group>();
					using(SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
					{
						while(reader.Read())
						{
							Group g = new Group
							{
								Id = (short)reader["GroupId"],
								Description = reader["GroupDescription"] == DBNull.Value ? string.Empty : ((string)reader["GroupDescription"]).Trim(),
								IsDimmingGroup = (bool)reader["IsDimmingGroup"]
							};

							photocellGroups.Add(g);
						}

						reader.Close();
					}

					groups = new SortedList<string, Group>();
					
                    foreach(Group g in photocellGroups)
					{
						groups.Add(g.Description + g.Id, g);
					}
				}

				return groups;
			}
		}

#endregion Public Properties
		
		#region Public Methods

        /// <summary>
        /// This method returns true if the device type given is of a photocell type.
        /// </summary>
        /// <param name="type">The device type to check</param>
        /// <returns>true if the device type passed in is of photocell type.  false, otherwise</returns>
        public static bool IsPhotocellType(DeviceType type)
        {
            if (type == DeviceType.ClosedLoopPhotocell || type == DeviceType.OpenLoopPhotocell || type == DeviceType.TriggerPointPhotocell)
                return true;

            return false;
        }

        /// <summary>
        /// This method returns a string of all photocell types joined by a comma.
        /// </summary>
        /// <returns>A string of all photocell types</returns>
        public static string GetPhotocellTypesString()
        {
            // The codes are numeric enum values. They are placed straight into the SQL IN list in
            // GetAvailablePhotocells, with no parameters.
            return (byte)DeviceType.ClosedLoopPhotocell + "," 
                + (byte)DeviceType.OpenLoopPhotocell + "," 
                + (byte)DeviceType.TriggerPointPhotocell;
        }

        /// <summary>
        /// This method returns a list of photocells that are in the database that are not
        /// assigned to any area.
        /// </summary>
        /// <returns>A list of available photocells</returns>
        public static List<Photocell> GetAvailablePhotocells()
        {
            List<Photocell> availablePhotocells = new List<Photocell>();

            string query = "SELECT PhotocellId, UserDefinedId, PhotocellDescription,\r\n" +
                           "                       LumaCANSubnet, LumaCANNodeId, AIPort, OffDelay, PCType\r\n" +
                           "                FROM   Photocell INNER JOIN \r\n" +
                           "                       AIBoard ON Photocell.AIBoardId = AIBoard.AIBoardId\r\n" +
                           "                WHERE  PhotocellId NOT IN(SELECT DeviceId \r\n" +
                           "\t\t\t\t\t                      FROM   AreaDevices\r\n" +
                           "\t\t\t\t\t                      WHERE  DeviceType IN(" + GetPhotocellTypesString() + "))";


            using (SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, new List<SqlCeParameter>()))
            {
                while (reader.Read())
                {
                    Photocell p = new Photocell
                    {
                        Id = (short)reader["PhotocellId"],
                        UserDefinedId = reader["UserDefinedId"] as short?,
                        Description = reader["PhotocellDescription"] == DBNull.Value ? string.Empty : ((string)reader["PhotocellDescription"]).Trim(),
                        Subnet = (byte)reader["LumaCANSubnet"],
                        NodeId = (byte)reader["LumaCANNodeId"],
                        Port = (byte)reader["AIPort"],
                        OffDelay = (byte)reader["OffDelay"],
                        Type = (DeviceType)(byte)reader["PCType"],
                        TypeDescription = ConfigurationMgr.GetDeviceTypeDescription((DeviceType)(byte)reader["PCType"])
                    };

                    // if the area's photocell's doesn't automatically include this photocell at this moment,
                    // then add it.  This is a situation where the user imports a photocell not assigned and then
                    // is opening the "add photocell" dialog.  Without this check, the photocell that was just
                    // imported in the area would also show up in this list.
                    if (!ConfigurationMgr.CurrentArea.Photocells.ContainsKey(p.UserDefinedId + p.Description + p.Id))
                    {
                        availablePhotocells.Add(p);
                    }
                }

                reader.Close();
            }

            return availablePhotocells;
        }

        /// <summary>
        /// This method gets the photocell information for the photocell with the passed in photocell Id.
        /// </summary>
        /// <param name="photocellId">The photocell id</param>
        /// <returns>The loaded photocell object or null if the photocell doesn't exist</returns>
        public static Photocell GetPhotocell(short photocellId)
        {
            Photocell p = null;

            string query = "SELECT PhotocellId as Id, AIPort, UserDefinedId, PhotocellDescription, \r\n" +
                           "                  PCType, OffDelay, LumaCANSubnet, LumaCANNodeId\r\n" +
                           "           FROM   Photocell INNER JOIN\t\r\n" +
	                       "                  AIBoard ON AIBoard.AIBoardId = Photocell.AIBoardId\r\n" +
                           "           WHERE  PhotocellId = @photocellId";

            List <SqlCeParameter> parameters = new List<SqlCeParameter>
            {
            	new SqlCeParameter("@PhotocellId", photocellId)
            };

            using (SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
            {
                if(reader.Read())
                {
                    p = new Photocell
                    {
                        Id = photocellId,
                        Subnet = (byte)reader["LumaCANSubnet"],
                        NodeId = (byte)reader["LumaCANNodeId"],
                        Port = (byte)reader["AIPort"],
                        UserDefinedId = reader["UserDefinedId"] as short?,
                        Description = ((string)reader["PhotocellDescription"]).Trim(),
                        Type = (DeviceType)(byte)reader["PCType"],
                        TypeDescription = ConfigurationMgr.GetDeviceTypeDescription((DeviceType)(byte)reader["PCType"]),
                        OffDelay = (byte)reader["OffDelay"]
                    };
                }

                reader.Close();
            }

            return p;
        }

        /// <summary>
        /// This method gets the photocell object for the photocell that is on the passed
        /// in alarm input board and port (AI Subnet and AI Node Id).
        /// </summary>
        /// <param name="AISubnet">AI subnet of the photocell</param>
        /// <param name="AINodeId">AI node Id of the photocell</param>
        /// <param name="AIPort">The port of the alarm input board</param>
        /// <returns>Null if there is no photocell on the given alarm input board.  Returns the photocell otherwise.</returns>
        public static Photocell GetPhotocell(byte AISubnet, byte AINodeId, byte AIPort)
        {
            Photocell p = null;
            
            string query = "SELECT PhotocellId as Id, AIPort, UserDefinedId, PhotocellDescription, \r\n" +
                           "                  PCType, OffDelay, LumaCANSubnet, LumaCANNodeId\r\n" +
                           "           FROM   Photocell INNER JOIN\t\r\n" +
                           "                  AIBoard ON AIBoard.AIBoardId = Photocell.AIBoardId\r\n" +
                           "           WHERE  LumaCANSubnet = @subnet AND\r\n" +
                           "                  LumaCANNodeId = @nodeId AND\r\n" +
                           "                  AIPort = @port";

            List<SqlCeParameter> parameters = new List<SqlCeParameter>
            {
                new SqlCeParameter("@subnet", AISubnet),
                new SqlCeParameter("@nodeId", AINodeId),
                new SqlCeParameter("@port", AIPort)
            };

            using (SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
            {
                if (reader.Read())
                {
                    p = new Photocell
                    {
                        Id = (short)reader["Id"],
                        Subnet = (byte)reader["LumaCANSubnet"],
                        NodeId = (byte)reader["LumaCANNodeId"],
                        Port = (byte)reader["AIPort"],
                        UserDefinedId = reader["UserDefinedId"] as short?,
                        Description = ((string)reader["PhotocellDescription"]).Trim(),
                        Type = (DeviceType)(byte)reader["PCType"],
                        TypeDescription = ConfigurationMgr.GetDeviceTypeDescription((DeviceType)(byte)reader["PCType"]),
                        OffDelay = (byte)reader["OffDelay"]
                    };
                }

                reader.Close();
            }

            return p;
        }

        /// <summary>
        /// This static method creates a photocell in the area that is passed in, with the data passed in.
        /// It returns the photocell object for the photocell that was created.
        /// </summary>
        /// <param name="aiBoard">The AI board object that this photocell's inputs relate to</param>
        /// <param name="port">The port to add</param>
        /// <param name="description">The description of the photocell</param>
        /// <param name="delay">The delay used on power loss</param>
        /// <param name="userDefinedId">The user defined Id that can be set by the user that maps to an entity the user knows (like a link or a link station)</param>
        /// <param name="pcType">The photocell type</param>
        /// <param name="dlHarvestSpeed">The amount the device will change the dimming percentage per test</param>
        /// <param name="guardBandSize">Not configurable (not used) at this time</param>
        /// <param name="noBlink">If set, the device will not blink</param>
        /// <param name="closedLoopTarget">The target of the true photocell in foot candles</param>
        /// <returns>The photocell that was created and added to the database</returns>
        public static Photocell Create(AIBoard aiBoard, byte port, string description, byte delay, short? userDefinedId, DeviceType pcType, byte? dlHarvestSpeed, byte? guardBandSize, bool? noBlink, byte? closedLoopTarget)
		{
			int nextId = DataAccess.DBMgr.GetNextKey(1, "SELECT PhotocellId FROM Photocell ORDER BY PhotocellId", new List<SqlCeParameter>());
			Photocell p = new Photocell { Id = nextId, Subnet = aiBoard.Subnet, NodeId = aiBoard.NodeId, Description = description, Port = port, UserDefinedId = userDefinedId, 
                                          OffDelay = delay, Type = pcType, TypeDescription = ConfigurationMgr.GetDeviceTypeDescription(pcType), DaylightHarvestingSpeed = dlHarvestSpeed,
                                          GuardBandSize = guardBandSize, AvoidFlashMode = noBlink, ClosedLoopTargetLevel = closedLoopTarget };

            // During import the device is not written to. Otherwise the settings are sent before
            // the row is inserted.
            if (!ConfigurationMgr.isImportProcessing)
            {
                Photocell.Export(p);
            }
			
            string cmd = "INSERT INTO Photocell (PhotocellId, AIBoardId, AIPort, PhotocellDescription, \r\n" +
						 "                                  UserDefinedId, OffDelay, PCType, DaylightHarvestingSpeed,\r\n" +
						 "\t                              GuardBandSize, ClosedLoopTargetLevel, AvoidFlashMode)\r\n" + 
						 "               VALUES (@PhotocellId, @AIBoardId, @AIPort, @PhotocellDescription, @UserDefinedId,\r\n" +
						 "                       @OffDelay, @PCType, @DaylightHarvestingSpeed, @GuardBandSize, " +
                         "                       @ClosedLoopTargetLevel, @AvoidFlashMode)";
			
			List<string> paramNames = new List<string> 
                {
					    "@PhotocellId",
						"@AIBoardId",
						"@AIPort",
						"@PhotocellDescription",
						"@UserDefinedId",
						"@OffDelay",
                        "@PCType",
                        "@DaylightHarvestingSpeed",
                        "@GuardBandSize",
                        "@ClosedLoopTargetLevel",
                        "@AvoidFlashMode"
					};
			
            List<object> paramValues = new List<object> 
                {
						p.Id,
						aiBoard.Id,
						port,
						description,
						userDefinedId,
						delay,
                        pcType,
                        dlHarvestSpeed,
                        guardBandSize,
                        closedLoopTarget,
                        noBlink
					};

			DataAccess.DBMgr.ExecNonQuery(cmd, paramNames, paramValues);

			return p;
		}
        public static void Export(Photocell pc)
        {
            byte[] dbAddress;

            // output device type - photocell type
            dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.PhyDevType };
            CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { (byte)SpecificDeviceTypes.ALARMINPUT_PHOTOCELL });

            // output enable/disable
            dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.PhotocellEnable };
            // Trigger-point photocells are written with PhotocellEnable 0, and all other types
            // with 1.
            CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.Type == DeviceType.TriggerPointPhotocell ? (byte)0 : (byte)1 });

            // output trigger point specific settings
            if (pc.Type == DeviceType.TriggerPointPhotocell)
            {
                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.PhotocellTriggerPointOnDelay };
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.OffDelay });

                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.PhotocellTriggerPointOffDelay };
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.OffDelay });
            }
            else  // assume all other photocells then are a closed or open loop photocell & their specific settings
            {
                // output the closed loop setting
                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigPhotocellConfigDBSubProps.ClosedLoop };
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.Type == DeviceType.ClosedLoopPhotocell ? (byte)1 : (byte)0 });

                // output the Daylight Harvesting Speed
                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigPhotocellConfigDBSubProps.DaylightHarvestingSpeed};
                // A null speed is sent as 0.
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.DaylightHarvestingSpeed ?? 0 });

                // output the Guard Band Size
                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigPhotocellConfigDBSubProps.GuardBandSize };
                // A null guard band is sent as 5.
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.GuardBandSize ?? 5 });

                if (pc.Type == DeviceType.ClosedLoopPhotocell)
                {
                    // output the target level
                    dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigPhotocellConfigDBSubProps.TargetLevel};
                    // A null target level is sent as 0.
                    CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { pc.ClosedLoopTargetLevel ?? 0 });

                    pc.ExportUseLocalSettingsProperty();

                    dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.DemandResponse, (byte)DBSubTimerDRProps.Setting };

                    // When no per-photocell strategy rows exist, the three project-wide targets
                    // are sent, led by a count byte of 3, so the payload always has four bytes.
                    if (pc.globalPhotoTargetSettingsAreBeingUsed())
                    {
                        // send 3 as the number of DR signals being used.
                        CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { 3, Project.Current.DemandResponsePhotoTargetStrategy1, 
                                                                                         Project.Current.DemandResponsePhotoTargetStrategy2,
                                                                                         Project.Current.DemandResponsePhotoTargetStrategy3 });
                    }
                    else
                    {
                        List<Photocell.LoadShedStrategy> loadShedSettings = pc.LoadShedSettings;
                        // The payload is one count byte followed by one target level per stored
                        // strategy. For example, three rows with targets 70, 60 and 50 give {3,
                        // 70, 60, 50}. With no rows it would be the single byte {0}, but that case
                        // takes the global branch above.
                        byte[] photoTargetLevels = new byte[loadShedSettings.Count + 1];
                        photoTargetLevels[0] = (byte)loadShedSettings.Count;
                        int i = 0;
                        foreach (Photocell.LoadShedStrategy loadShedSetting in loadShedSettings)
                        {
                            ++i;

                            photoTargetLevels[i] = loadShedSetting.targetLevel;
                        }

                        CommunicationMgr.WriteDeviceConfigValue(dbAddress, photoTargetLevels);
                    }
                }

                // output the avoid flash mode
                byte avoidFlashModeByteValue;
                dbAddress = new byte[] { pc.Subnet, pc.NodeId, 0, pc.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigPhotocellConfigDBSubProps.NoBlinkMode };
                // Both null and false are sent as 0, and only true is sent as 1.
                avoidFlashModeByteValue = !pc.AvoidFlashMode.HasValue ? (byte)0 : (pc.AvoidFlashMode.Value ? (byte)1 : (byte)0);
                CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { avoidFlashModeByteValue });
            }

            // save metadata
            CommunicationMgr.WriteDeviceConfigValue(pc.Subnet, pc.NodeId, 0, pc.Port, SystemConfigDBSubProps.CommandStatus, new byte[] { 1 });
            CommunicationMgr.WriteDeviceConfigValue(pc.Subnet, pc.NodeId, 0, pc.Port, SystemConfigDBSubProps.RealTimeClockBcast, CommunicationMgr.GetTimeBytes());

            // BitConverter returns the short in the machine's byte order (little-endian on x86),
            // and the next line swaps the two bytes to send it high byte first. For example, 258
            // becomes {0x02, 0x01} here and is sent as {0x01, 0x02}. A null UserDefinedId is sent
            // as 1.
            byte[] userDefinedIdBytes = BitConverter.GetBytes(pc.UserDefinedId != null ? (short)pc.UserDefinedId : (short)1);
            CommunicationMgr.WriteSysConfigMetadataProp(pc.Subnet, pc.NodeId, 0, pc.Port, SystemConfigMetaDBSubProps.LogId, new byte[] { userDefinedIdBytes[1], userDefinedIdBytes[0] });
            CommunicationMgr.WriteSysConfigMetadataProp(pc.Subnet, pc.NodeId, 0, pc.Port, SystemConfigMetaDBSubProps.Name, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(pc.Description));
            CommunicationMgr.WriteSysConfigMetadataProp(pc.Subnet, pc.NodeId, 0, pc.Port, SystemConfigMetaDBSubProps.UnicodeValidFields, new byte[] { 1 });
        }

		/// <summary>
		/// This method returns the photocells load shed settings (if any).
		/// If there are no settings, an empty list object is returned.
		/// </summary>
		/// <returns>A list of LoadShedSettings for a closed loop photocell.</returns>
		public List<LoadShedStrategy> LoadShedSettings
		{
			get 
			{
				List<LoadShedStrategy> loadShedSettings = new List<LoadShedStrategy>();
				
                string query = "SELECT PhotocellId, StrategyNumber, TargetLevel\r\n" +
			         		   "                 FROM PhotocellLoadShedStrategy\r\n" +
					           "                WHERE PhotocellId = @PhotocellId\r\n" +
					           "                ORDER BY StrategyNumber";
				
                List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                {
                    new SqlCeParameter("@PhotocellId", Id)
                };

                using (SqlCeDataReader reader = DataAccess.DBMgr.GetQueryReader(query, parameters))
				{
				    while (reader.Read())
				    {
                        LoadShedStrategy localSetting = new Photocell.LoadShedStrategy();
                        localSetting.strategyNumber = (byte)reader["StrategyNumber"];
                        localSetting.targetLevel = (byte)reader["TargetLevel"];
                        
                        loadShedSettings.Add(localSetting);
				    }
				}

				return loadShedSettings;
			}
		}

		/// <summary>
		/// This method runs a count operation on the load shed settings for this
		/// photocell.  If a count of 0 happens, then this photocell resides at 
		/// the global demand response setting from the project table.
		/// </summary>
		/// <returns>The number of target levels configured for this photocell (this defaults to 0)</returns>
		public short LoadShedSettingsCount
		{ 
			get
			{
				string query = "SELECT COUNT(*) FROM PhotocellLoadShedStrategy WHERE PhotocellId = @PhotocellId";

				int? count = DataAccess.DBMgr.ExecScalar(query, new List<string> { "@PhotocellId" }, new List<object> { Id }) as int?;

                // A null scalar, or one that is not an int, counts as 0, which means the global
                // targets are in use.
                return (short)(count ?? 0);
			}
		}

        /// <summary>
        /// This method saves the photocell information passed in to the database.
        /// </summary>
        public void Save()
        {
            if(Project.currentProject.isDemandResponseAvailable && Type == DeviceType.ClosedLoopPhotocell)
            {
                // delete any DR load shed settings this photocell may have.
                string cmd = "DELETE FROM PhotocellLoadShedStrategy \r\n" +
                             "              WHERE PhotocellId = @PhotocellId";
                
                List<string> names = new List<string> 
                {
                    "@PhotocellId"					
                };

                List<object> values = new List<object> 
                { 
	                Id
                };

	            DataAccess.DBMgr.ExecNonQuery(cmd, names, values);

                // if using local settings, save the settings to the database
                if(useLocalSettings != null && (bool)useLocalSettings)
                {
                    byte demandResponseLevelToSave = 0;
                    // Strategies 1 to 3 are always written as a full set. A strategy left null
                    // here takes the project's value for that number, so a partial local edit
                    // still stores three rows.
                    for (int strategyNumber = 1; strategyNumber < 4; ++strategyNumber)
                    {
                        if (strategyNumber == 1)
                            demandResponseLevelToSave = DemandResponsePhotoTargetStrategy1 ?? Project.Current.DemandResponsePhotoTargetStrategy1;
                        else if (strategyNumber == 2)
                            demandResponseLevelToSave = DemandResponsePhotoTargetStrategy2 ?? Project.Current.DemandResponsePhotoTargetStrategy2;
                        else if(strategyNumber == 3)
                            demandResponseLevelToSave = DemandResponsePhotoTargetStrategy3 ?? Project.Current.DemandResponsePhotoTargetStrategy3;

                        SaveLoadShedStrategy(demandResponseLevelToSave, strategyNumber);
                    }
                }
            }

            // Export has to run after the strategy rows are deleted and rewritten. It reads
            // PhotocellLoadShedStrategy to choose between global and local demand-response
            // targets, so exporting first would send the previous choice.
            Export(this);
				
			string query = "UPDATE Photocell\r\n" +
						   "                SET    UserDefinedId = @UserDefinedId, \r\n" +
                           "                       PhotocellDescription = @PhotocellDescription, \r\n" +
                           "                       OffDelay = @offDelay,\r\n" +
						   "\t                   DaylightHarvestingSpeed = @dhSpeed,\r\n" +
						   "\t                   GuardBandSize = @guardBandSize,\r\n" +
						   "\t                   ClosedLoopTargetLevel = @targetLevel,\r\n" +
						   "\t                   AvoidFlashMode = @avoidFlashMode\r\n" +
						   "                WHERE  PhotocellId = @PhotocellId";

			List<string> paramNames = new List<string> 
                {
					"@UserDefinedId",
					"@PhotocellDescription",
                    "@offDelay",
                    "@dhSpeed",
                    "@guardBandSize",
                    "@targetLevel",
                    "@avoidFlashMode",
                    "@PhotocellId"
				};
			
            List<object> paramValues = new List<object> 
                {
					UserDefinedId,
					Description,
					OffDelay,
                    DaylightHarvestingSpeed,
                    GuardBandSize,
                    ClosedLoopTargetLevel,
                    AvoidFlashMode,
					Id
				};			
			
			DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);					
        }
		
		public void SaveLoadShedStrategy(byte LoadShedTargetLevel, int strategyNumber)
		{
			string cmd = "INSERT into PhotocellLoadShedStrategy \r\n" +
						 "                       (PhotocellId, StrategyNumber, TargetLevel)\r\n" +
						 "                VALUES (@PhotocellId, @StrategyNumber, @TargetLevel)";
					
			List<string> paramNames = new List<string> 
                {
					"@PhotocellId",
					"@StrategyNumber",
					"@TargetLevel"
				};
			
            List<object> paramValues = new List<object> 
			    {
					Id,
					strategyNumber,
					LoadShedTargetLevel
				};
			
			DataAccess.DBMgr.ExecNonQuery(cmd, paramNames, paramValues);						
		}

        /// <summary>
        /// This method will delete the photocell.
        /// </summary>
        public void Delete()
        {
			// The device entry is removed over the network before the database row is deleted.
			CommunicationMgr.DeleteDevice(this.Subnet, this.NodeId, this.Port);
			
            string query = "DELETE Photocell\r\n" +
						   "              WHERE  PhotocellId = @PhotocellId";

            List<string> paramNames = new List<string> 
                {
					"@PhotocellId"
				};
			
            List<object> paramValues = new List<object> 
                {
					Id
				};			
			
			DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);            
        }

        /// <summary>
        /// This method assigns this photocell to the Area passed in.
        /// </summary>
        /// <param name="areaToAssignTo">The area to assign this photocell to.</param>
        public void AssignToArea(Area areaToAssignTo)
        {
			string query = "SELECT EmbeddedDBEntryNumber \r\n" +
						   "                       FROM   AreaDevices \r\n" +
						   "                       WHERE  AreaId = @AreaId\r\n" +
						   "                       ORDER BY EmbeddedDBEntryNumber";
			
			List<SqlCeParameter> parameters = new List<SqlCeParameter> 
                {
					new SqlCeParameter("@AreaId", areaToAssignTo.Id)
				};
			
            // The entry number is cast to byte, so it must stay within 0 to 255.
            byte embeddedEntryNumber = (byte)DataAccess.DBMgr.GetNextKey(1, query, parameters);

            EntryNumber = embeddedEntryNumber;

            // update area to add device - zone number 1
			CommunicationMgr.UpdateAreaDevice((short)areaToAssignTo.Id, embeddedEntryNumber, this.Subnet, this.NodeId, this.Port, this.Type);

            List<byte> assignedScheduleIds = new List<byte>();
            
            foreach(Schedule s in areaToAssignTo.Schedules.Values)
            {
                assignedScheduleIds.Add((byte)s.Id);
            }

            // write schedules to photocell
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.ScheduleAssignmentBitMask, assignedScheduleIds.Count > 0 ? assignedScheduleIds.ToArray() : new byte[] { 0 });
            
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.RealTimeClockBcast, CommunicationMgr.GetTimeBytes());

            // The device is updated first, and the AreaDevices row and the in-memory collection
            // are added after.
            ImportIntoArea(areaToAssignTo, embeddedEntryNumber);
        }

        /// <summary>
        /// This method imports only information needed to treat this photocell as being
        /// assigned to the passed in area.
        /// </summary>
        /// <param name="areaToAssignTo">The area to import this object into</param>
        /// <param name="embeddedEntryNumber">The embedded db entry number</param>
        public void ImportIntoArea(Area areaToAssignTo, byte embeddedEntryNumber)
        {
			string query = "INSERT INTO AreaDevices (AreaId, DeviceId, DeviceType, EmbeddedDBEntryNumber)\r\n" +
						   "                VALUES (@AreaId, @DeviceId, @DeviceType, @EmbeddedDBEntryNumber)";

			List<string> paramNames = new List<string> 
                {
					"@AreaId",
					"@DeviceId",
					"@DeviceType",
					"@EmbeddedDBEntryNumber"
				};
			
            List<object> paramValues = new List<object> 
                {
					(short)areaToAssignTo.Id,
					(short)Id,
					(byte)Type,
					embeddedEntryNumber
				};
			
			DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);

            // The key is built from UserDefinedId, then Description, then Id, and a null
            // UserDefinedId adds nothing to it. It has to match the keys used in
            // GetAvailablePhotocells and UnassignFromArea, or lookups and removals will miss.
            string key = UserDefinedId + Description + Id;

            // The check prevents a second Add of the same key, for example after an import has
            // already put this photocell into the area's collection.
            if (!areaToAssignTo.Photocells.ContainsKey(key))
            {
                areaToAssignTo.Photocells.Add(key, this);
            }
        }

        /// <summary>
        /// This method will unassign the photocell from its current area.
        /// </summary>
        public void UnassignFromArea()
        {
            Area area = Area.GetAreaDeviceAssignedTo(this);

            if (area == null) return;

            EntryNumber = area.EntryNumber;

            this.UnassignFromArea(area);
        }

        /// <summary>
        /// This method will unassign the photocell from the Area given.
        /// </summary>
        /// <param name="areaToUnassignFrom">The area to unassign the photocell from.</param>
        public void UnassignFromArea(Area areaToUnassignFrom)
        {
            // update the area 32 byte table with info on this photocell
			CommunicationMgr.UpdateAreaDevice((short)areaToUnassignFrom.Id, EntryNumber, 0, 0, 0, DeviceType.Undefined);

            // clear the schedule assignments on the device
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.ScheduleAssignmentBitMask, new byte[] { 0 });

			string query = "DELETE AreaDevices \r\n" +
						   "                WHERE  DeviceId = @photocellId AND\r\n" +
						   "                       AreaId = @areaId AND\r\n" +
						   "                       DeviceType = @deviceType";

            List<string> paramNames = new List<string> 
                {
					"@photocellId",
					"@areaId",
					"@deviceType"
				};
			
            List<object> paramValues = new List<object> 
                {
					Id,
					areaToUnassignFrom.Id,
					(byte)Type
				};
			
			DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);

            // update the area's dictionary to reflect that one of the photocells has been removed.
            areaToUnassignFrom.Photocells.Remove(UserDefinedId + Description + Id);

            // Relays, DRC relays, groups and load shed rows are removed only for closed loop
            // photocells. The other types release their zones instead.
            if (Type == DeviceType.ClosedLoopPhotocell)
            {
                paramNames = new List<string> 
                {
					"@PhotocellId"
				};
			
                paramValues = new List<object> 
                {
					Id
				};

				query = "DELETE PhotocellRelays WHERE PhotocellId = @PhotocellId";
				DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);
				
                query = "DELETE PhotocellDRCRelays WHERE PhotocellId = @PhotocellId";
				DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);
				
                query = "DELETE PhotocellGroups WHERE PhotocellId = @PhotocellId";
				DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);

                if (Project.currentProject.isDemandResponseAvailable)
                {
                    query = "DELETE PhotocellLoadShedStrategy WHERE PhotocellId = @PhotocellId";
                    DataAccess.DBMgr.ExecNonQuery(query, paramNames, paramValues);
                }
            }
            else
            {
                // Zones is read again on every pass, and the loop ends only once the collection is
                // empty.
                while(Zones.Values.Count > 0)
                {
                	Zones.Values[0].Delete();                                       
                } 				
            }

            // At some point, device changes were being saved because scheduled alarms were set.
            // Just to be safe from now on if device exists in the area, force a dcb index time update to the device
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.RealTimeClockBcast, CommunicationMgr.GetTimeBytes());
        }
		
		/// <summary>
		/// This method assigns the photocell to the schedules passed in.  This method
		/// doesn't touch the database, but assigns the schedules to the device directly
		/// using the lumacan subnet, nodeid, and port.  It also updates time on
		/// that device too.
		/// </summary>
		/// <param name="schedules">A list of schedules to assign to the relay.</param>
        public void AssignSchedules(IList<Schedule> schedules)
        {
            List<byte> assignedScheduleIds = new List<byte>();

            foreach (Schedule s in schedules)
            {
                assignedScheduleIds.Add((byte)s.Id);
            }

            // An empty schedule list is sent as the single byte 0, never as an empty array.
            if (assignedScheduleIds.Count == 0) assignedScheduleIds.Add((byte)0);

            // write schedules to photocell
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.ScheduleAssignmentBitMask, assignedScheduleIds.ToArray());
            
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, SystemConfigDBSubProps.RealTimeClockBcast, CommunicationMgr.GetTimeBytes());
        }
		
        /// <summary>
		/// This method assigns a relay to a photocell in the database (LOCAL operation only - not on device itself).
		/// </summary>
		/// <param name="relayToAssign">The relay object to assign to this photocell.</param>
		public override void AssignRelayLocal(Relay relayToAssign)
		{
			string query = "INSERT INTO PhotocellRelays (PhotocellId, RelayId) \r\n" +
						   "                VALUES (@PhotocellId, @relayid)";

			List<string> names = new List<string> 
                {
					"@PhotocellId",
					"@relayid"
				};
			
            List<object> paramValues = new List<object> 
                { 
                    Id,
                    relayToAssign.Id
                };

			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);
		}

        /// <summary>
        /// This method unassigns a relay from a photocell in the database (LOCAL operation only - not on the device itself).
        /// </summary>
        /// <param name="relayToUnassign">The relay to unassign from this photocell.</param>
        public override void UnassignRelayLocal(Relay relayToUnassign)
        {
			string query = "DELETE PhotocellRelays\r\n" +
						   "                WHERE  PhotocellId = @PhotocellId AND \r\n" +
						   "                       RelayId = @relayId";

			List<string> names = new List<string> 
                {
					"@PhotocellId",
                    "@relayId"
				};

            List<object> paramValues = new List<object> 
                { 
                    Id,
                    relayToUnassign.Id
                };

			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);

            // update the photocell to reflect the relay no longer being assigned
            Relays.Remove(relayToUnassign.Description + relayToUnassign.Id);
        }
		
        /// <summary>
		/// This method assigns a DRC relay to a photocell in the database (LOCAL operation only - not on device itself).
		/// </summary>
		/// <param name="drcRelayToAssign">The DRC relay object to assign to this photocell.</param>
		public override void AssignDRCRelayLocal(DRCRelay drcRelayToAssign)
		{
			string query = "INSERT INTO PhotocellDRCRelays (PhotocellId, DRCRelayId) \r\n" +
						   "                VALUES (@PhotocellId, @relayid)";
			
			List<string> names = new List<string> 
                {
					"@PhotocellId",
					"@relayid"
				};
			
            List<object> paramValues = new List<object> 
                { 
                    Id,
                    drcRelayToAssign.Id
                };

			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);
		}

		/// <summary>
		/// This method unassigns a DRC relay from a photocell in the database (LOCAL operation only - not on the device itself).
		/// </summary>
		/// <param name="drcRelayToUnassign">The DRC relay to unassign from this photocell.</param>
		public override void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign)
		{
			string query = "DELETE PhotocellDRCRelays\r\n" +
						   "                WHERE  PhotocellId = @PhotocellId AND \r\n" +
						   "                       DRCRelayId = @relayId";

			List<string> names = new List<string> 
                {
					"@PhotocellId",
					"@relayId"
				};

            List<object> paramValues = new List<object> 
                { 
                    Id,
                    drcRelayToUnassign.Id
                };

			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);
			
            // update the photocell to reflect the relay no longer being assigned
            DRCRelays.Remove(drcRelayToUnassign.Description + drcRelayToUnassign.Id);
		}

        /// <summary>
        /// This method assigns a group to a photocell in the database (LOCAL operation only - not on the device itself).
        /// </summary>
        /// <param name="groupToAssign">The group object to assign to this photocell.</param>
        public override void AssignGroupLocal(Group groupToAssign)
        {
            // cause the photocell to read the groups off the device if not all read already
            SortedList<string, Group> dbGroups = this.Groups;

            string query = "INSERT INTO PhotocellGroups (PhotocellId, GroupId) \r\n" +
						   "                VALUES (@PhotocellId, @groupid)";

            List<string> names = new List<string> 
                {
					"@PhotocellId",
					"@groupid"					
				};
			
            List<object> paramValues = new List<object> 
                { 
                    Id,
                    groupToAssign.Id
                };
            
			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);

            // update the dictionary of groups
            Groups.Add(groupToAssign.Description + groupToAssign.Id, groupToAssign);
        }

        /// <summary>
        /// This method unassigns a group from a photocell in the database (LOCAL operation only - not on the device itself).
        /// </summary>
        /// <param name="groupToUnassign">The group to unassign from this photocell.</param>
        public override void UnassignGroupLocal(Group groupToUnassign)
        {
			string query = "DELETE PhotocellGroups\r\n" +
						   "                WHERE  PhotocellId = @PhotocellId AND \r\n" +
						   "                       GroupId = @groupid";

			List<string> names = new List<string> 
                {
					"@PhotocellId",
					"@groupid"					
				};
			
            List<object> paramValues = new List<object> 
                { 
                    Id,
                    groupToUnassign.Id
                };

			DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);
			
            // update the dictionary of groups
            Groups.Remove(groupToUnassign.Description + groupToUnassign.Id);
        }

        /// <summary>
        /// This method will compact the zones of the photocell to fill in any gap
        /// left by a zone deletion.
        /// </summary>
        public void CompactZones()
        {
            if (Zones.Count == 0) return;

            // Zones is sorted by number, so the last value holds the highest zone number before
            // compaction. That slot is cleared on the device at the end.
            int maxNumberBeforeCompacting = Zones.Values[Zones.Count - 1].Number.Value;

            // find the first zone number
            int newMax = -1;
            // This finds the lowest missing number in 1..Count. Zones 1, 2 and 4 (Count 3) give 3.
            // When 1..Count are all present, there is no gap and nothing changes.
            for (int zoneNumberToFind = 1; zoneNumberToFind <= Zones.Count; ++zoneNumberToFind)
            {
                if (!Zones.ContainsKey(zoneNumberToFind))
                {
                    newMax = zoneNumberToFind;
                    break;
                }
            }

            if (newMax == -1) return;

            // The zones to move are copied into a separate list, because Zones is re-keyed inside
            // the loop and enumerating a SortedList while changing it throws.
            List<PhotocellZone> zonesToCompact = new List<PhotocellZone>();
            foreach (PhotocellZone pz in Zones.Values)
            {
                // Each zone above the gap moves down by exactly one. With 1, 2 and 4, zone 4
                // becomes 3. The copy is in ascending order, so each new number is free before the
                // zone takes it.
                if (pz.Number > newMax)
                {
                    zonesToCompact.Add(pz);
                }
            }

            string query;
            foreach (PhotocellZone pz in zonesToCompact)
            {
                query = "UPDATE PhotocellZone\r\n" +
                        "                SET    ZoneNumber = @DecrementedZoneNumber\r\n" +
                        "                WHERE  PhotocellId = @PhotocellId AND\r\n" +
                        "                       ZoneNumber = @ZoneNumber";

			    List<string> names = new List<string> 
                {
					"@DecrementedZoneNumber",
                    "@PhotocellId",
					"@ZoneNumber"
				};
			
                List<object> paramValues = new List<object> 
                { 
                    pz.Number - 1,
                    pz.PhotocellParent.Id,
                    pz.Number
                };

			    DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);

                query = "UPDATE PhotocellRelays\r\n" +
                        "                SET    ZoneNumber = @DecrementedZoneNumber\r\n" +
                        "                WHERE  PhotocellId = @PhotocellId AND\r\n" +
                        "                       ZoneNumber = @ZoneNumber";

                DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);

                query = "UPDATE PhotocellGroups\r\n" +
                        "                SET    ZoneNumber = @DecrementedZoneNumber\r\n" +
                        "                WHERE  PhotocellId = @PhotocellId AND\r\n" +
                        "                       ZoneNumber = @ZoneNumber";
                
                DataAccess.DBMgr.ExecNonQuery(query, names, paramValues);

                // update local data member of photocell
                Zones.Remove((int)pz.Number);
                pz.Number = (byte)(pz.Number - 1);
                Zones.Add((int)pz.Number, pz);

                // The moved zone is written to the device under its new number, together with its
                // relays and groups.
                pz.Export();
                pz.ExportRelaysAndGroups();
            }

            byte[] dbAddress;
            // Trigger-point and loop photocells keep zone settings under different address
            // layouts. Either way, the zone that used to be the highest is cleared by writing 0.
            if (Type == DeviceType.TriggerPointPhotocell)
                dbAddress = new byte[]{this.Subnet, this.NodeId, 0, this.Port, (byte)SystemConfigDBSubProps.PhotocellTriggerPointZoneSingle, (byte)maxNumberBeforeCompacting, (byte)SystemConfigTimerPhotocellTriggerPointDBSubProps.ZoneValueOne};
            else
                dbAddress = new byte[]{this.Subnet, this.NodeId, 0, this.Port, (byte)SystemConfigDBSubProps.Timer, (byte)SystemConfigTimerDBSubProps.PhotoZoneSingle, (byte)maxNumberBeforeCompacting, (byte)SystemConfigTimerPhotoZoneSingleDBSubProps.ZoneOne};
			CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] {0});
        }

        /// <summary>
        /// This method is meant for save operations determining whether to save the photocell's
        /// demand response information or the local settings.
        /// 
        /// Returns true when no photocell load shed settings were stored.
        /// </summary>
        /// <returns>True if the photocell load shed settings count is 0, false otherwise.</returns>
        public bool globalPhotoTargetSettingsAreBeingUsed()
        {
            // The result depends only on whether strategy rows exist in the database, not on the
            // useLocalSettings flag.
            if (LoadShedSettingsCount > 0)
                return false;
            else
                return true;
        }

        /// <summary>
        /// This method exports the photocell's useLocalSettings property to the photocell.
        /// </summary>
        public void ExportUseLocalSettingsProperty()
        {
            byte[] dbAddress;
            dbAddress = new byte[] { Subnet, NodeId, 0, Port, (byte)SystemConfigDBSubProps.DemandResponse, (byte)DBSubTimerDRProps.DemandResponseConfig };
            // The byte is 1 when local strategy rows exist and 0 when the global targets apply.
            CommunicationMgr.WriteDeviceConfigValue(dbAddress, new byte[] { Convert.ToByte(!globalPhotoTargetSettingsAreBeingUsed()) });
        }
        #endregion Public Methods
    }

	#endregion Photocell
}
