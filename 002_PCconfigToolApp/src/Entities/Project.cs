/*
 * Keeps the open project's settings in memory and in its SQL Server Compact database file, and
 * moves configuration between that database and the panels. GetProjects finds project files by
 * their names. LoadProject first brings the database up to date through EnsureProjectDBUpToDate,
 * then reads the Project row and the demand response strategies into a new instance that becomes
 * Current. The Update methods write through DBMgr, and UpdateProject and UpdateTempDbChangedFlag
 * also write into Current. The Export methods walk the project's entities and send them through
 * CommunicationMgr, while the Import methods query the panels through QueryPanels and create
 * entities, looking up relays, devices and schedules already in the project. Each import and
 * export step reports percentages through its own static progress event.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.IO;
using System.Linq;
using System.Reflection;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.UserControls;
using PacketSniffer;
using PrinoNo;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// A project: one database file named "&lt;id&gt;-&lt;name&gt;.sdf" in the project folder, holding
    /// one row of the Project table and the configuration of its network.
    /// </summary>
    public class Project
    {
        /// <summary>
        /// Flags values combine, so a level of 3 holds both Control and Configure; test a level
        /// with HasFlag or a bitwise AND rather than with equality.
        /// </summary>
        [Flags]
        public enum SecurityLevel
        {
            Control = 1,
            Configure = 2
        }

        /// <summary>
        /// Receives a percentage from 0 to 100, as computed by ReportProgress.
        /// </summary>
        public delegate void ImportProgressChangedHandler(int percentage);

        // Progress of the four import and export steps, in percent.
        public static event ImportProgressChangedHandler SchedulingImportProgressChanged;
        public static event ImportProgressChangedHandler GroupImportProgressChanged;
        public static event ImportProgressChangedHandler NodeConfigImportProgressChanged;
        public static event ImportProgressChangedHandler AreaImportProgressChanged;

        #region Statics

        /// <summary>
        /// The open project; currentProject is the same value under its other name.
        /// </summary>
        public static Project Current { get; set; }

        public static Project currentProject
        {
            get { return Current; }
            set { Current = value; }
        }

        /// <summary>
        /// The LumaCAN generation (2 or 3) of the open project's devices.
        /// </summary>
        public static short LumicanVersion { get; set; }

        /// <summary>
        /// Set while a time master chosen in ChangeTimeMasterForm stands in for the permanent one.
        /// </summary>
        public static bool IsTempPTMSet { get; set; }

        // The system defaults and the time master read from the network during an import.
        public static byte ImportedBlinkWarnEnabledDefault { get; set; }
        public static byte ImportedBlinkOverrideDefault { get; set; }
        public static byte ImportedBlinkTimeDefault { get; set; }
        public static byte ImportedBlinkDelayDefault { get; set; }
        public static byte ImportedEmergencyDefault { get; set; }
        public static RelayPanel ImportedPermanentTimeMaster { get; set; }

        #endregion

        #region Properties

        /// <summary>
        /// Id and Name match the file name that GetProjects parses; CopyOrRename changes the file
        /// and the stored row but not these properties.
        /// </summary>
        public Guid Id { get; set; }
        public string Name { get; set; }
        public string FilePath { get; set; }

        /// <summary>
        /// Salted hashes (ConfigurationMgr.ComputeHash) of the two passwords.
        /// </summary>
        public string ControlPassword { get; set; }
        public string ConfigPassword { get; set; }
        /// <summary>
        /// LoadProject does not set this, so a freshly loaded project starts at the enum's default
        /// of 0.
        /// </summary>
        public SecurityLevel CurrentSecurityLevel { get; set; }

        /// <summary>
        /// LoadProject sets this to the first relay panel flagged IsPermanentTimeMaster, or to null
        /// when no panel is flagged.
        /// </summary>
        public RelayPanel PermanentTimeMaster { get; set; }
        /// <summary>
        /// Mirrors the IsTempDBChanged column; UpdateTempDbChangedFlag keeps the two in step.
        /// </summary>
        public bool IsTempDBChanged { get; set; }

        /// <summary>
        /// Loaded from the Project row; UpdateProjectDefaults writes these columns but leaves these
        /// properties as they are.
        /// </summary>
        public bool BlinkWarnEnabledDefault { get; set; }
        public byte BlinkOvrdDefault { get; set; }
        public byte BlinkTimeDefault { get; set; }
        public byte BlinkDelayDefault { get; set; }
        public byte EmergencyDefault { get; set; }

        // Demand response: the enabled flags of the strategy types and the setting of strategies 1 to 3.
        public bool DemandResponseNonDimmingEnabled { get; set; }
        public bool DemandResponseDimmingEnabled { get; set; }
        /// <summary>
        /// LoadProject fills these by reflection from their names, so a renamed property is
        /// silently no longer loaded.
        /// </summary>
        public byte DemandResponseNonDimmingStrategy1 { get; set; }
        public byte DemandResponseNonDimmingStrategy2 { get; set; }
        public byte DemandResponseNonDimmingStrategy3 { get; set; }
        public byte DemandResponseDimmingStrategy1 { get; set; }
        public byte DemandResponseDimmingStrategy2 { get; set; }
        public byte DemandResponseDimmingStrategy3 { get; set; }
        /// <summary>
        /// The PhotoTarget settings are filled only when the strategy type enum has a member named
        /// PhotoTarget; otherwise they keep their default of 0.
        /// </summary>
        public byte DemandResponsePhotoTargetStrategy1 { get; set; }
        public byte DemandResponsePhotoTargetStrategy2 { get; set; }
        public byte DemandResponsePhotoTargetStrategy3 { get; set; }

        // Features whose data an up-to-date project database holds.
        public bool isDemandResponseAvailable { get; set; }
        public bool isPartialOnOffAvailable { get; set; }
        public bool isExpandedTimeZoneSupportAvailable { get; set; }

        // Clock: a nonzero SelectedCity is a city of the system database, 0 means the latitude and
        // the sunrise and sunset times below.
        public short SelectedCity { get; set; }
        public short Latitude { get; set; }
        /// <summary>
        /// Only the time of day matters to UpdateProject, which rebuilds both values on the date it
        /// is given.
        /// </summary>
        public DateTime sunriseTime { get; set; }
        public DateTime sunsetTime { get; set; }
        public bool Is24HourClockUsed { get; set; }
        public bool IsDSTUsed { get; set; }
        public string TimeZoneStdName { get; set; }

        /// <summary>
        /// The project's time zone, from the system database by its standard name.
        /// </summary>
        public TimeZone TimeZone
        {
            // The zone is looked up again on every read, so a change to TimeZoneStdName shows at
            // once.
            get { return TimeZone.GetTimeZone(TimeZoneStdName); }
            // Only the standard name is kept, and a null value throws NullReferenceException here.
            set { TimeZoneStdName = value.StandardName; }
        }

        #endregion

        #region Project files

        /// <summary>
        /// The projects in a folder, from the names of their files.
        /// </summary>
        public static List<Project> GetProjects(string folder)
        {
            List<Project> projects = new List<Project>();
            // The prefix is the folder text as given, plus a backslash when it has no trailing
            // separator, so FilePath is built from the caller's folder and not from the listed
            // path.
            string prefix = folder.EndsWith("\\") || folder.EndsWith("/") ? folder : folder + "\\";
            // The folder is listed without its closing separator, which Mono's MONO_IOMAP can't list.
            foreach (string file in Directory.GetFiles(folder.TrimEnd('\\'), "*.sdf"))
            {
                string fileName = Path.GetFileNameWithoutExtension(file);
                Guid id;
                // A project file name is a 36-character GUID, a hyphen and a non-empty name, e.g.
                // "<guid>-Office" gives the Name "Office"; files of any other form are left out.
                if (fileName.Length > 37 && fileName[36] == '-' && Guid.TryParse(fileName.Substring(0, 36), out id))
                {
                    projects.Add(new Project() { Id = id, Name = fileName.Substring(37), FilePath = prefix + Path.GetFileName(file) });
                }
            }
            // Sorted by Name with the default string comparison; a folder without matching files
            // gives an empty list, and a missing folder makes Directory.GetFiles throw
            // DirectoryNotFoundException.
            return projects.OrderBy(p => p.Name).ToList();
        }

        /// <summary>
        /// Creates the database of a new project in the project folder (user.Default.ProjectFilePath)
        /// and leaves DBMgr on it.
        /// </summary>
        public static Guid Create(string name, short lumicanVersion)
        {
            // Create does not set Current; LoadProject with the returned id opens the new project.
            Guid id = Guid.NewGuid();
            DBMgr.CreateProjectDatabase(id, name, lumicanVersion);
            return id;
        }

        /// <summary>
        /// Copies the project to a new one (with a new id) or renames it.
        /// </summary>
        public void CopyOrRename(string newName, string action, string folder)
        {
            string prefix = folder.EndsWith("\\") || folder.EndsWith("/") ? folder : folder + "\\";
            // Any action other than "copy" renames the file, keeping the id so that only the name
            // part of the file changes.
            Guid newId = action == "copy" ? Guid.NewGuid() : Id;
            string newPath = prefix + newId + "-" + newName + ".sdf";
            // Renaming to the same name gives the same path, and then nothing is done.
            if (newPath == FilePath)
            {
                return;
            }

            // The connection is closed before the file is copied or moved, so the file is not held
            // open by it.
            DBMgr.closeConnection();
            if (action == "copy")
            {
                // File.Copy and File.Move throw IOException when newPath already exists, and then
                // the database row is not touched.
                File.Copy(FilePath, newPath);
            }
            else
            {
                File.Move(FilePath, newPath);
            }

            // DBMgr points at the new file only for this update, so that the row's ProjectId and
            // ProjectName match the new file name, and is then pointed back at its previous file.
            string connectionString = DBMgr.ConnectionString;
            DBMgr.ConnectionString = "Data Source=" + newPath;
            // For a rename newId equals Id, so only the name changes; for a copy both the id and
            // the name change.
            DBMgr.ExecNonQuery("UPDATE Project SET ProjectId = @newId, ProjectName = @name WHERE ProjectId = @id",
                new List<string>() { "@newId", "@name", "@id" }, new List<object>() { newId, newName, Id });
            DBMgr.closeConnection();
            DBMgr.ConnectionString = connectionString;
        }

        public void Delete()
        {
            // File.Delete does nothing when the file is missing; unlike CopyOrRename, this method
            // does not close DBMgr's connection.
            File.Delete(FilePath);
        }

        /// <summary>
        /// Opens the project with this id from the project folder and makes it the current one.
        /// </summary>
        public static void LoadProject(Guid id)
        {
            // The project is found by scanning the folder's file names, so a file renamed outside
            // the program is found only if its name still starts with the id and a hyphen.
            Project project = GetProjects(user.Default.ProjectFilePath).Find(p => p.Id == id);
            if (project == null)
            {
                throw new ProjectNotFoundException("No project " + id + " in " + user.Default.ProjectFilePath);
            }

            // The connection string is switched before the upgrade, so that
            // EnsureProjectDBUpToDate and the read below both run on this file and the read sees
            // the upgraded schema.
            DBMgr.ConnectionString = "Data Source=" + project.FilePath;
            EnsureProjectDBUpToDate();

            string sql = @"SELECT ProjectName, ControlPassword, ConfigPassword, TimeZoneId, SunRiseTime, SunSetTime, LumicanVersion, IsDstUsed,
                                  SelectedCity, Latitude, Is24HourClockUsed, BlinkWarnEnabledDefault, BlinkOvrdDefault, BlinkTimeDefault,
                                  BlinkDelayDefault, EmergencyDefault, IsTempDBChanged
                           FROM   Project
                           WHERE  ProjectId = @projId";
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>() { new SqlCeParameter("@projId", id) }))
            {
                // The file matched by its name but holds no Project row for this id.
                if (!reader.Read())
                {
                    throw new ProjectNotFoundException("The file " + project.FilePath + " holds no project " + id);
                }
                project.Name = (string)reader["ProjectName"];
                // The password columns are read with as, so a NULL gives a null hash; every other
                // column is cast directly, and a NULL there throws InvalidCastException.
                project.ControlPassword = reader["ControlPassword"] as string;
                project.ConfigPassword = reader["ConfigPassword"] as string;
                project.TimeZoneStdName = (string)reader["TimeZoneId"];
                project.sunriseTime = (DateTime)reader["SunRiseTime"];
                project.sunsetTime = (DateTime)reader["SunSetTime"];
                // LumicanVersion is static, so loading changes it for the whole program even
                // though Current is set only at the end.
                LumicanVersion = (byte)reader["LumicanVersion"];
                project.IsDSTUsed = (bool)reader["IsDstUsed"];
                project.SelectedCity = (short)reader["SelectedCity"];
                project.Latitude = (short)reader["Latitude"];
                project.Is24HourClockUsed = (bool)reader["Is24HourClockUsed"];
                project.BlinkWarnEnabledDefault = (bool)reader["BlinkWarnEnabledDefault"];
                project.BlinkOvrdDefault = (byte)reader["BlinkOvrdDefault"];
                project.BlinkTimeDefault = (byte)reader["BlinkTimeDefault"];
                project.BlinkDelayDefault = (byte)reader["BlinkDelayDefault"];
                project.EmergencyDefault = (byte)reader["EmergencyDefault"];
                project.IsTempDBChanged = (bool)reader["IsTempDBChanged"];
                reader.Close();
            }

            // The three feature flags are set to true on every load, after the upgrade above.
            project.isDemandResponseAvailable = true;
            project.isPartialOnOffAvailable = true;
            project.isExpandedTimeZoneSupportAvailable = true;
            project.PermanentTimeMaster = RelayPanel.GetAllRelayPanels().Find(panel => panel.IsPermanentTimeMaster);

            // Only the NonDimming and Dimming types set an enabled flag; any other type is
            // ignored.
            foreach (LoadShed.LoadShedStrategyType type in LoadShed.GetAllLoadShedStrategyTypes())
            {
                if (type.type == (byte)LoadShed.strategyType.NonDimming)
                    project.DemandResponseNonDimmingEnabled = type.enabled;
                else if (type.type == (byte)LoadShed.strategyType.Dimming)
                    project.DemandResponseDimmingEnabled = type.enabled;
            }
            foreach (LoadShed.ProjectLoadShedStrategy strategy in LoadShed.GetAllProjectLoadShedStrategies())
            {
                // The property name is built from the type's enum name and the strategy number,
                // e.g. type Dimming with number 2 gives DemandResponseDimmingStrategy2. A type
                // value without an enum member formats as its number, so that name, like a number
                // above 3, finds no property and is skipped.
                string property = "DemandResponse" + (LoadShed.strategyType)strategy.type + "Strategy" + strategy.strategyNumber;
                PropertyInfo setting = typeof(Project).GetProperty(property);
                if (setting != null)
                {
                    setting.SetValue(project, strategy.shedSetting, null);
                }
            }

            // Current is replaced only after every read has succeeded, so a failure above leaves
            // the previous project current, although DBMgr already points at the new file.
            Current = project;
        }

        /// <summary>
        /// Brings the database that DBMgr is on to the version of this program. A database with no
        /// version can't be upgraded.
        /// </summary>
        public static void EnsureProjectDBUpToDate()
        {
            Version dbVersion = null;
            string sql = @"SELECT MajorVersionNumber, MinorVersionNumber, BuildVersionNumber, RevisionVersionNumber
                           FROM   DatabaseVersion";
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
            {
                // A null reader and an empty DatabaseVersion table both leave dbVersion null.
                if (reader != null && reader.Read())
                {
                    // The four columns are cast to int, so a column of another type throws
                    // InvalidCastException.
                    dbVersion = new Version((int)reader["MajorVersionNumber"], (int)reader["MinorVersionNumber"],
                                            (int)reader["BuildVersionNumber"], (int)reader["RevisionVersionNumber"]);
                }
            }
            if (dbVersion == null)
            {
                throw new CannotUpgradeDBException();
            }

            Version softwareVersion = Assembly.GetExecutingAssembly().GetName().Version;
            // Only the Revision parts are compared: a database revision of 40 against a program
            // revision of 41 upgrades, while an equal or higher database revision leaves the file
            // unchanged, whatever the other parts are.
            if (dbVersion.Revision < softwareVersion.Revision)
            {
                DBMgr.UpgradeProjectDB(dbVersion, softwareVersion);
            }
        }

        #endregion

        #region Project settings

        /// <summary>
        /// Sends the clock and location settings to the network and stores them.
        /// </summary>
        public static void UpdateProject(short cityId, short latitude, int sunriseHour, int sunriseMinute, int sunsetHour, int sunsetMinute,
            DateTime srssDate, bool adjustTransitionsBasedOnHour, byte[] transitionOffsets, TimeZone timeZone, bool is24HourClockUsed, bool isDSTUsed)
        {
            // The network is updated first, so if CommunicationMgr throws, neither Current nor the
            // database changes; the two flags go out as 1 or 0.
            CommunicationMgr.SetProjectClockInfo(cityId, latitude, (byte)sunriseHour, (byte)sunriseMinute, (byte)sunsetHour, (byte)sunsetMinute,
                srssDate, adjustTransitionsBasedOnHour, transitionOffsets, timeZone, is24HourClockUsed ? (byte)1 : (byte)0, isDSTUsed ? (byte)1 : (byte)0);

            Current.SelectedCity = cityId;
            Current.Latitude = latitude;
            // Both times are rebuilt on srssDate's day, e.g. a sunriseHour of 6 and a
            // sunriseMinute of 45 give that day at 06:45.
            Current.sunriseTime = srssDate.Date.AddHours(sunriseHour).AddMinutes(sunriseMinute);
            Current.sunsetTime = srssDate.Date.AddHours(sunsetHour).AddMinutes(sunsetMinute);
            // Setting TimeZone stores its standard name, which the UPDATE below writes as
            // TimeZoneId.
            Current.TimeZone = timeZone;
            Current.Is24HourClockUsed = is24HourClockUsed;
            Current.IsDSTUsed = isDSTUsed;

            string sql = @"UPDATE Project
                           SET    SelectedCity = @city, Latitude = @latitude, SunRiseTime = @sunrise, SunSetTime = @sunset,
                                  TimeZoneId = @timeZone, Is24HourClockUsed = @is24Hour, IsDstUsed = @isDstUsed
                           WHERE  ProjectId = @projId";
            DBMgr.ExecNonQuery(sql, new List<string>() { "@city", "@latitude", "@sunrise", "@sunset", "@timeZone", "@is24Hour", "@isDstUsed", "@projId" },
                new List<object>() { cityId, latitude, Current.sunriseTime, Current.sunsetTime, Current.TimeZoneStdName, is24HourClockUsed, isDSTUsed, Current.Id });
        }

        /// <summary>
        /// The same for a project without the expanded time zone support: the offset comes from the
        /// time zone, and daylight saving time as the time zone has it.
        /// </summary>
        public static void UpdateProject(short cityId, short latitude, int sunriseHour, int sunriseMinute, int sunsetHour, int sunsetMinute,
            DateTime srssDate, TimeZone timeZone, bool is24HourClockUsed)
        {
            int offsetHours;
            int offsetMinutes;
            // ClockUC turns the zone's Bias into hour and minute values; the byte casts below keep
            // the low eight bits, so a value of -5 is sent as 251.
            ClockUC.GetTimezoneOffsetMPUValues(timeZone.Bias, out offsetHours, out offsetMinutes);
            // Transitions are adjusted by the hour only when a city is selected (cityId is not 0),
            // and daylight saving time follows the zone's IsDSTUsed.
            UpdateProject(cityId, latitude, sunriseHour, sunriseMinute, sunsetHour, sunsetMinute, srssDate, cityId != 0,
                new byte[] { (byte)offsetHours, (byte)offsetMinutes }, timeZone, is24HourClockUsed, timeZone.IsDSTUsed);
        }

        /// <summary>
        /// Stores the settings read from the network into the project that DBMgr is on (an import's
        /// new database).
        /// </summary>
        public static void UpdateProjectInfo(bool blinkWarnEnabled, byte blinkOverride, byte blinkTime, byte emergency, byte blinkDelay,
            short staticPressureAdapter, short staticPressureLimit, bool isSIAEnabled, string timeZoneStdName)
        {
            // With no WHERE clause every Project row is updated, which is the single row of the
            // database DBMgr is on; Current is not touched, and the columns StaticPressureAdapter,
            // StaticPressureLimit and IsSIAEnabled have no Project properties.
            string sql = @"UPDATE Project
                           SET    BlinkWarnEnabledDefault = @blinkWarn, BlinkOvrdDefault = @blinkOvrd, BlinkTimeDefault = @blinkTime,
                                  EmergencyDefault = @emergency, BlinkDelayDefault = @blinkDelay, StaticPressureAdapter = @adapter,
                                  StaticPressureLimit = @limit, IsSIAEnabled = @isSIAEnabled, TimeZoneId = @timeZone";
            DBMgr.ExecNonQuery(sql, new List<string>() { "@blinkWarn", "@blinkOvrd", "@blinkTime", "@emergency", "@blinkDelay", "@adapter", "@limit", "@isSIAEnabled", "@timeZone" },
                new List<object>() { blinkWarnEnabled, blinkOverride, blinkTime, emergency, blinkDelay, staticPressureAdapter, staticPressureLimit, isSIAEnabled, timeZoneStdName });
        }

        /// <summary>
        /// Stores the current project's blink warning and emergency defaults.
        /// </summary>
        public static void UpdateProjectDefaults(bool blinkWarnEnabled, byte blinkOvrd, byte blinkTime, byte emergency, byte blinkDelay)
        {
            // Only the row of Current.Id changes; Current's blink and emergency properties keep
            // their old values until the project is loaded again.
            string sql = @"UPDATE Project
                           SET    BlinkWarnEnabledDefault = @blinkWarn, BlinkOvrdDefault = @blinkOvrd, BlinkTimeDefault = @blinkTime,
                                  EmergencyDefault = @emergency, BlinkDelayDefault = @blinkDelay
                           WHERE  ProjectId = @projId";
            DBMgr.ExecNonQuery(sql, new List<string>() { "@blinkWarn", "@blinkOvrd", "@blinkTime", "@emergency", "@blinkDelay", "@projId" },
                new List<object>() { blinkWarnEnabled, blinkOvrd, blinkTime, emergency, blinkDelay, Current.Id });
        }

        public static void UpdateTempDbChangedFlag(bool isChanged)
        {
            // The database is written before the property, so a failed update leaves both at their
            // old values.
            DBMgr.ExecNonQuery("UPDATE Project SET IsTempDBChanged = @isChanged WHERE ProjectId = @projId",
                new List<string>() { "@isChanged", "@projId" }, new List<object>() { isChanged, Current.Id });
            Current.IsTempDBChanged = isChanged;
        }

        /// <summary>
        /// A project whose relay panels sit on more than one subnet: its network is bridged or routed.
        /// </summary>
        public static bool isBridgingOrRoutingProject()
        {
            // Counts the distinct Subnet values, so no panels, or all panels on one subnet, gives
            // false.
            return RelayPanel.GetAllRelayPanels().Select(panel => panel.Subnet).Distinct().Count() > 1;
        }

        /// <summary>
        /// The project's nodes: relay panels, input boards and digital switches.
        /// </summary>
        public static List<ILumaCanDevice> GetProjectNodes()
        {
            // Panels come first, then input boards, then digital switches; DRC smart packs are not
            // included.
            List<ILumaCanDevice> nodes = new List<ILumaCanDevice>();
            nodes.AddRange(RelayPanel.GetAllRelayPanels().Cast<ILumaCanDevice>());
            nodes.AddRange(AIBoard.GetAllAIBoards().Cast<ILumaCanDevice>());
            nodes.AddRange(DigitalSwitch.GetAllDigitalSwitches().Cast<ILumaCanDevice>());
            return nodes;
        }

        #endregion

        #region Export

        private static void ReportProgress(ImportProgressChangedHandler handler, int done, int steps)
        {
            if (handler != null)
            {
                // The percentage uses integer division, e.g. 3 of 8 steps gives 37; zero steps
                // reports 100, and a null handler means no subscriber, so nothing is reported.
                handler(steps == 0 ? 100 : done * 100 / steps);
            }
        }

        /// <summary>
        /// Sends the calendars with their dates, then each schedule with its agendas, their
        /// transitions and its exception calendars.
        /// </summary>
        public static void ExportSchedulingData()
        {
            List<Calendar> calendars = Calendar.GetAllCalendars();
            List<Schedule> schedules = Schedule.GetAllSchedules();
            // There is one step per calendar and one per schedule; calendars are sent before the
            // schedules that name them as exception calendars.
            int steps = calendars.Count + schedules.Count;
            int done = 0;

            foreach (Calendar calendar in calendars)
            {
                Calendar.Export((byte)calendar.Id, calendar.Description);
                foreach (CalendarDate date in calendar.CalendarDates)
                {
                    // Type 1 is a relative date, whose week, day of week and month go with it.
                    bool relative = date.DateRepresentationType == 1;
                    // A missing month or day is sent as Calendar.MonthDayWildcard and a missing
                    // year as Calendar.YearWildcard, which ToDate turns back into null on import;
                    // a date that is not relative goes with an empty byte array.
                    CommunicationMgr.UpdateCalendarEntry((byte)calendar.Id, date.EntryNumber,
                        date.EffectiveStartMonth ?? Calendar.MonthDayWildcard, date.EffectiveStartDay ?? Calendar.MonthDayWildcard,
                        date.EffectiveStartYear.HasValue ? (ushort)date.EffectiveStartYear.Value : Calendar.YearWildcard,
                        date.EffectiveStopMonth ?? Calendar.MonthDayWildcard, date.EffectiveStopDay ?? Calendar.MonthDayWildcard,
                        date.EffectiveStopYear.HasValue ? (ushort)date.EffectiveStopYear.Value : Calendar.YearWildcard,
                        (LumaCANTranslate.DateRepresentationTypes)(date.DateRepresentationType ?? 0),
                        relative ? new byte[] { date.DayOfWeekRepresentation ?? 0, date.WeekOrDayRepresentation ?? 0, date.MonthOrYearRepresentation ?? 0 } : new byte[] { });
                }
                ReportProgress(SchedulingImportProgressChanged, ++done, steps);
            }

            foreach (Schedule schedule in schedules)
            {
                // Every agenda in Agendas must have an Id, since Id.Value throws
                // InvalidOperationException on null.
                CommunicationMgr.CreateSchedule((byte)schedule.Id);
                foreach (Agenda agenda in schedule.Agendas)
                {
                    CommunicationMgr.CreateAgenda(agenda.Id.Value);
                }
                // Export sends the dates of EffectiveStartDate and EffectiveEndDate, which the list leaves empty.
                schedule.EffectiveStartDate = new HDUDateStruct() { Month = schedule.EffectiveStartMonth, Day = schedule.EffectiveStartDay, Year = schedule.EffectiveStartYear };
                schedule.EffectiveEndDate = new HDUDateStruct() { Month = schedule.EffectiveStopMonth, Day = schedule.EffectiveStopDay, Year = schedule.EffectiveStopYear };
                schedule.Export();
                foreach (Calendar calendar in schedule.Calendars)
                {
                    // The exception calendar is sent with its priority and the agenda it switches
                    // to, and that agenda's transitions follow, looked up by the calendar's
                    // AgendaId.
                    CommunicationMgr.SetScheduleExceptionCalendar((byte)schedule.Id, calendar.Priority, (byte)calendar.Id, calendar.AgendaId);
                    foreach (AgendaTransition transition in Agenda.GetAgenda(calendar.AgendaId).Transitions.Values)
                    {
                        // The six override values go in this order, which is the order
                        // ImportAgenda reads back from TimeOverrideInformation.
                        CommunicationMgr.UpdateAgendaTransition(calendar.AgendaId, (short)transition.Id, transition.StartHour, transition.StartMin,
                            transition.BehaviorId, new int[] { transition.OccSensorDelay, transition.SwitchDelay, transition.BlinkwarnBlink,
                                                               transition.PhotocellDelay, transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration },
                            (byte)transition.TransitionTypeVal, transition.EmbeddedNumber);
                    }
                }
                ReportProgress(SchedulingImportProgressChanged, ++done, steps);
            }
        }

        /// <summary>
        /// Sends each group with its channel ranges, then the number of groups.
        /// </summary>
        public static void ExportProjectGroupData()
        {
            List<Group> groups = Group.GetAllGroups();
            int done = 0;
            foreach (Group group in groups)
            {
                CommunicationMgr.SaveGroup((short)group.Id, group.Description);
                foreach (GroupChannelRange range in group.Ranges.Values)
                {
                    range.Export();
                }
                // Progress counts groups only, so with no groups nothing is reported.
                ReportProgress(GroupImportProgressChanged, ++done, groups.Count);
            }
            // The group count is sent after the groups and comes from Group.GetGroupCount, not
            // from the length of the list.
            CommunicationMgr.UpdateGroupCount(Group.GetGroupCount());
        }

        /// <summary>
        /// Sends the configuration of every node and of the devices and relays on it.
        /// </summary>
        public static void ExportNodeConfigData()
        {
            List<RelayPanel> panels = RelayPanel.GetAllRelayPanels();
            List<DRCSmartPack> smartPacks = DRCSmartPack.GetAllSmartPacks();
            List<AIBoard> boards = AIBoard.GetAllAIBoards();
            List<DigitalSwitch> switches = DigitalSwitch.GetAllDigitalSwitches();
            // There is one step per panel, smart pack, input board and digital switch, sent in
            // that order.
            int steps = panels.Count + smartPacks.Count + boards.Count + switches.Count;
            int done = 0;

            foreach (RelayPanel panel in panels)
            {
                // A panel's own record and network settings go out before its relays.
                panel.Export();
                panel.ExportNetworkSettings();
                foreach (Relay relay in panel.Relays)
                {
                    relay.Export();
                }
                ReportProgress(NodeConfigImportProgressChanged, ++done, steps);
            }
            foreach (DRCSmartPack smartPack in smartPacks)
            {
                // A smart pack sends no record of its own here, only its DRC relays.
                foreach (DRCRelay relay in smartPack.DRCRelays)
                {
                    relay.Export();
                }
                ReportProgress(NodeConfigImportProgressChanged, ++done, steps);
            }
            foreach (AIBoard board in boards)
            {
                board.Export();
                foreach (OccSensor sensor in board.OccSensors)
                {
                    // Each device is sent with the static Export and then its relay and group
                    // links; photocell zones follow their photocell in the same way.
                    OccSensor.Export(sensor);
                    sensor.ExportRelaysAndGroups();
                }
                foreach (Photocell photocell in board.Photocells)
                {
                    Photocell.Export(photocell);
                    photocell.ExportRelaysAndGroups();
                    foreach (PhotocellZone zone in photocell.Zones.Values)
                    {
                        zone.Export();
                        zone.ExportRelaysAndGroups();
                    }
                }
                foreach (SwitchButton button in board.SwitchButtons)
                {
                    SwitchButton.Export(button);
                    button.ExportRelaysAndGroups();
                }
                foreach (LoadShedTrigger trigger in board.LoadShedTriggers)
                {
                    // Load shed triggers are sent without relay or group links.
                    LoadShedTrigger.Export(trigger);
                }
                ReportProgress(NodeConfigImportProgressChanged, ++done, steps);
            }
            foreach (DigitalSwitch digitalSwitch in switches)
            {
                digitalSwitch.Export();
                foreach (SwitchButton button in digitalSwitch.Buttons)
                {
                    SwitchButton.Export(button);
                    button.ExportRelaysAndGroups();
                }
                ReportProgress(NodeConfigImportProgressChanged, ++done, steps);
            }
        }

        /// <summary>
        /// Sends each area with its relays, devices and schedules, then the number of areas.
        /// </summary>
        public static void ExportAreaData()
        {
            List<Area> areas = Area.GetAllAreas();
            int done = 0;
            foreach (Area area in areas)
            {
                // The area id is cast to short once and used in every call below.
                short areaId = (short)area.Id;
                CommunicationMgr.UpdateArea(areaId, area.Description, area.IsLoadShedArea);
                // Relays and DRC relays are sent by EmbeddedNumber, which ImportProjectAreaData
                // sets to the entry the channel was read from.
                foreach (Relay relay in area.Relays.Values)
                {
                    CommunicationMgr.UpdateAreaChannel(areaId, relay.EmbeddedNumber, relay.Channel);
                }
                foreach (DRCRelay relay in area.DRCRelays.Values)
                {
                    CommunicationMgr.UpdateAreaChannel(areaId, relay.EmbeddedNumber, relay.Channel);
                }
                foreach (SwitchButton button in area.SwitchButtons)
                {
                    // Switch buttons, occupancy sensors, photocells and load shed triggers all go
                    // out as device entries, each with its entry number, subnet, node, port and
                    // type.
                    CommunicationMgr.UpdateAreaDevice(areaId, button.EntryNumber, button.Subnet, button.NodeId, button.Port, button.Type);
                }
                foreach (OccSensor sensor in area.OccSensors)
                {
                    CommunicationMgr.UpdateAreaDevice(areaId, sensor.EntryNumber, sensor.Subnet, sensor.NodeId, sensor.Port, sensor.Type);
                }
                foreach (Photocell photocell in area.Photocells.Values)
                {
                    CommunicationMgr.UpdateAreaDevice(areaId, photocell.EntryNumber, photocell.Subnet, photocell.NodeId, photocell.Port, photocell.Type);
                }
                foreach (LoadShedTrigger trigger in area.LoadShedTriggers)
                {
                    CommunicationMgr.UpdateAreaDevice(areaId, trigger.EntryNumber, trigger.Subnet, trigger.NodeId, trigger.Port, trigger.Type);
                }
                foreach (Schedule schedule in area.Schedules.Values)
                {
                    CommunicationMgr.UpdateAreaScheduleEntry(areaId, (byte)schedule.Id, schedule.EntryNumber);
                }
                ReportProgress(AreaImportProgressChanged, ++done, areas.Count);
            }
            // The area count is sent after the areas, as the length of the list cast to short.
            CommunicationMgr.UpdateAreaCount((short)areas.Count);
        }

        #endregion

        #region Import

        /// <summary>
        /// These are database numbers for QueryPanels, which sends each one as two bytes, high byte
        /// first.
        /// </summary>
        private const int ScheduleDB = (int)LumaCANTranslate.ScheduleProperties.SchedulingConfigDB;
        private const int ScheduleMetaDB = (int)LumaCANTranslate.ScheduleProperties.SchedulingMetadataDB;
        private const int AreaDB = (int)LumaCANTranslate.ScheduleProperties.AreaConfigMetaDB;
        private const int CalendarDB = (int)LumaCANTranslate.ScheduleProperties.CalendarConfigDB;
        private const int CalendarMetaDB = (int)LumaCANTranslate.ScheduleProperties.CalendarConfigMetadataDB;
        private const int AgendaDB = (int)LumaCANTranslate.ScheduleProperties.AgendaConfigDB;
        private const int TransitionDB = (int)LumaCANTranslate.ScheduleProperties.TransitionConfigDB;
        private const int GroupDB = (int)LumaCANTranslate.ConfigurationProperties.GroupToChannelDB;
        private const int GroupMetaDB = (int)LumaCANTranslate.ConfigurationProperties.GroupToChannelMetaDB;

        /// <summary>
        /// Reads from the panels a value that CommunicationMgr writes to all of them: the property
        /// of a database at its sub-properties (parts are bytes or byte arrays). Empty when the
        /// panels hold none.
        /// </summary>
        private static byte[] QueryPanels(LumaCanNetwork lumacan, int database, params object[] subProps)
        {
            // The address starts with the database as two bytes, high byte first; each
            // sub-property then adds one byte, or every byte of a byte array.
            List<byte> address = new List<byte>() { (byte)(database >> 8), (byte)database };
            foreach (object part in subProps)
            {
                // Convert.ToByte accepts enum members and ints up to 255 and throws
                // OverflowException above that, so two-byte ids are passed through BigEndian.
                if (part is byte[])
                    address.AddRange((byte[])part);
                else
                    address.Add(Convert.ToByte(part));
            }
            // A length byte goes in front, e.g. database 0x0102 with parts 3 and 5 gives 4, 1, 2,
            // 3, 5.
            address.Insert(0, (byte)address.Count);
            return CommunicationMgr.QueryProp(0, 0, LumaCanPacket.t_cmd.STS_QUERYPROP, address.ToArray(), lumacan);
        }

        private static byte[] BigEndian(int value)
        {
            // Gives the low 16 bits, high byte first, e.g. 258 gives 1, 2; any higher bits are
            // dropped.
            return new byte[] { (byte)(value >> 8), (byte)value };
        }

        private static bool IsSet(byte[] value)
        {
            // Only a first byte of exactly 1 counts, so an empty answer or a first byte of 2 gives
            // false.
            return value.Length > 0 && value[0] == 1;
        }

        // Month, day, year (2 bytes), with Calendar's wildcards for a missing part.
        private static HDUDateStruct ToDate(byte[] value)
        {
            HDUDateStruct date = new HDUDateStruct();
            // Fewer than four bytes leaves all three parts null, like an all-wildcard date; the
            // year is big-endian, e.g. bytes 1 and 2 give 258.
            if (value.Length >= 4)
            {
                int year = value[2] << 8 | value[3];
                date.Month = value[0] == Calendar.MonthDayWildcard ? (byte?)null : value[0];
                date.Day = value[1] == Calendar.MonthDayWildcard ? (byte?)null : value[1];
                date.Year = year == Calendar.YearWildcard ? (short?)null : (short)year;
            }
            return date;
        }

        /// <summary>
        /// Reads the calendars and the schedules, with their agendas and transitions, from the
        /// panels into the project.
        /// </summary>
        public static void ImportProjectSchedulingData(LumaCanNetwork lumacan)
        {
            // Progress runs over every calendar id and every schedule id probed, configured or
            // not; the schedule loop stops at 254, so the last call of the method brings the total
            // to 100.
            int steps = Calendar.MAX_CALENDARS + byte.MaxValue;
            for (int id = 1; id <= Calendar.MAX_CALENDARS; id++)
            {
                // Every calendar id from 1 to MAX_CALENDARS is probed, and only the configured
                // ones are imported.
                if (IsSet(QueryPanels(lumacan, CalendarDB, id, LumaCANTranslate.CalendarConfigSubProps.Configured)))
                {
                    Calendar.Import((byte)id, CommunicationMgr.GetStringFromMPUBytes(
                        QueryPanels(lumacan, CalendarMetaDB, id, LumaCANTranslate.CalendarConfigMetadataSubProps.CalendarDescription)));
                    // Entries are read from 1 up; the first start date shorter than four bytes
                    // ends the list, while a blanked entry is skipped and the scan goes on.
                    for (int entry = 1; entry <= byte.MaxValue; entry++)
                    {
                        byte[] start = QueryPanels(lumacan, CalendarDB, id, LumaCANTranslate.CalendarConfigSubProps.DateEntries, entry, LumaCANTranslate.CalendarConfigSubProps.DateRangeStart);
                        if (start.Length < 4)
                            break;
                        HDUDateStruct startDate = ToDate(start);
                        HDUDateStruct endDate = ToDate(QueryPanels(lumacan, CalendarDB, id, LumaCANTranslate.CalendarConfigSubProps.DateEntries, entry, LumaCANTranslate.CalendarConfigSubProps.DateRangeStop));
                        // A removed date is left on the panels as an entry of wildcards.
                        if (startDate.Month == null && startDate.Day == null && startDate.Year == null && endDate.Month == null && endDate.Day == null && endDate.Year == null)
                            continue;
                        byte[] type = QueryPanels(lumacan, CalendarDB, id, LumaCANTranslate.CalendarConfigSubProps.DateEntries, entry, LumaCANTranslate.CalendarConfigSubProps.DateRepresentationType);
                        byte[] info = QueryPanels(lumacan, CalendarDB, id, LumaCANTranslate.CalendarConfigSubProps.DateEntries, entry, LumaCANTranslate.CalendarConfigSubProps.DateTypeSpecificInformation);
                        // A relative date carries day of week, week or day, month or year.
                        bool relative = type.Length > 0 && type[0] == 1 && info.Length >= 3;
                        // A type-1 date with fewer than three info bytes is stored with null
                        // relative parts, and a missing type byte becomes type 0.
                        CalendarDate.Create((byte)id, (byte)entry, startDate, endDate, type.Length > 0 ? type[0] : (byte)0,
                            relative ? info[1] : (byte?)null, relative ? info[0] : (byte?)null, relative ? info[2] : (byte?)null);
                    }
                }
                ReportProgress(SchedulingImportProgressChanged, id, steps);
            }

            // This list is shared by every schedule in this run, so an agenda used by several days
            // or schedules is imported once, under the first schedule that names it.
            List<short> agendas = new List<short>();
            // Schedule ids 1 to 254 are probed.
            for (int id = 1; id < byte.MaxValue; id++)
            {
                if (IsSet(QueryPanels(lumacan, ScheduleDB, id, LumaCANTranslate.ScheduleSubProps.Configured)))
                {
                    // Schedule.Import creates the schedule with this id; its description and
                    // effective dates are filled below, both in the date structs and in the
                    // separate month, day and year fields.
                    Schedule schedule = Schedule.Import((byte)id);
                    schedule.Description = CommunicationMgr.GetStringFromMPUBytes(
                        QueryPanels(lumacan, ScheduleMetaDB, id, LumaCANTranslate.ScheduleMetadataSubProps.ScheduleDescription));
                    HDUDateStruct start = ToDate(QueryPanels(lumacan, ScheduleDB, id, LumaCANTranslate.ScheduleSubProps.EffectiveDates, LumaCANTranslate.ScheduleSubProps.EffectiveDateStart));
                    HDUDateStruct stop = ToDate(QueryPanels(lumacan, ScheduleDB, id, LumaCANTranslate.ScheduleSubProps.EffectiveDates, LumaCANTranslate.ScheduleSubProps.EffectiveDateStop));
                    schedule.EffectiveStartDate = start;
                    schedule.EffectiveEndDate = stop;
                    schedule.EffectiveStartMonth = start.Month;
                    schedule.EffectiveStartDay = start.Day;
                    schedule.EffectiveStartYear = start.Year;
                    schedule.EffectiveStopMonth = stop.Month;
                    schedule.EffectiveStopDay = stop.Day;
                    schedule.EffectiveStopYear = stop.Year;

                    // Monday to Sunday.
                    Agenda[] days = new Agenda[7];
                    for (int day = 0; day < 7; day++)
                    {
                        // Monday's sub-property plus the day index addresses each weekday. The
                        // agenda id is two bytes, high byte first, e.g. 1, 2 gives 258; 0 or a
                        // short answer means no agenda and is stored as a null Id.
                        byte[] agendaId = QueryPanels(lumacan, ScheduleDB, id, (int)LumaCANTranslate.ScheduleSubProps.MonAgendaId + day);
                        short agenda = agendaId.Length < 2 ? (short)0 : (short)(agendaId[0] << 8 | agendaId[1]);
                        days[day] = new Agenda() { Id = agenda == 0 ? (short?)null : agenda };
                        ImportAgenda(lumacan, (byte)id, agenda, agendas);
                    }
                    schedule.MondayAgenda = days[0];
                    schedule.TuesdayAgenda = days[1];
                    schedule.WednesdayAgenda = days[2];
                    schedule.ThursdayAgenda = days[3];
                    schedule.FridayAgenda = days[4];
                    schedule.SaturdayAgenda = days[5];
                    schedule.SundayAgenda = days[6];
                    // The schedule is saved with its weekday agendas before its exception
                    // calendars are assigned.
                    schedule.Save();

                    // The exception calendars, in the order of their priority.
                    for (int priority = 1; priority <= Calendar.MAX_CALENDARS; priority++)
                    {
                        // Priorities are read from 1 up, and the first missing calendar id or
                        // agenda id ends the list.
                        byte[] calendarId = QueryPanels(lumacan, ScheduleDB, id, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesOuter,
                            LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesInner, priority, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarId);
                        byte[] agendaId = QueryPanels(lumacan, ScheduleDB, id, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesOuter,
                            LumaCANTranslate.ScheduleSubProps.ExceptionCalendarEntriesInner, priority, LumaCANTranslate.ScheduleSubProps.ExceptionCalendarAgendaId);
                        if (calendarId.Length == 0 || agendaId.Length < 2)
                            break;
                        // The calendar is looked up in the project, so it has to have come from
                        // the calendar loop above.
                        Calendar calendar = Calendar.GetCalendar(calendarId[0]);
                        // The calendar object takes the agenda of this schedule's entry, and
                        // ImportAgenda then reads that agenda unless it has already been read.
                        calendar.AgendaId = (short)(agendaId[0] << 8 | agendaId[1]);
                        ImportAgenda(lumacan, (byte)id, calendar.AgendaId, agendas);
                        schedule.AssignCalendar(calendar);
                    }
                }
                // Schedule id n is reported as MAX_CALENDARS + n steps done.
                ReportProgress(SchedulingImportProgressChanged, Calendar.MAX_CALENDARS + id, steps);
            }
            ReportProgress(SchedulingImportProgressChanged, steps, steps);
        }

        // An agenda with the transitions its entries point at, once.
        private static void ImportAgenda(LumaCanNetwork lumacan, byte scheduleId, short agendaId, List<short> imported)
        {
            // Agenda 0 stands for none; an agenda already in the imported list is skipped, so its
            // transitions are not created twice.
            if (agendaId == 0 || imported.Contains(agendaId))
                return;
            imported.Add(agendaId);
            Agenda.Import(scheduleId, agendaId);
            for (int entry = 1; entry <= Agenda.MAX_TRANSITIONS_PER_AGENDA; entry++)
            {
                // The agenda id goes as two bytes; each entry's answer is the transition's
                // address, which the TransitionDB queries below use as it is.
                byte[] transition = QueryPanels(lumacan, AgendaDB, BigEndian(agendaId), LumaCANTranslate.AgendaConfigSubProps.TransitionEntryInfo, entry);
                // Unlike the calendar and area lists, a missing or unconfigured entry is skipped,
                // and the scan goes on up to MAX_TRANSITIONS_PER_AGENDA.
                if (transition.Length < 2 || !IsSet(QueryPanels(lumacan, TransitionDB, transition, LumaCANTranslate.TransitionConfigSubProps.Configured)))
                    continue;
                byte[] time = QueryPanels(lumacan, TransitionDB, transition, LumaCANTranslate.TransitionConfigSubProps.TimeOfTransition);
                byte[] behavior = QueryPanels(lumacan, TransitionDB, transition, LumaCANTranslate.TransitionConfigSubProps.NewBehavior);
                byte[] overrides = QueryPanels(lumacan, TransitionDB, transition, LumaCANTranslate.TransitionConfigSubProps.TimeOverrideInformation);
                byte[] type = QueryPanels(lumacan, TransitionDB, transition, LumaCANTranslate.TransitionConfigSubProps.TransitionType);
                // A transition with any field shorter than expected is left out rather than
                // created with defaults.
                if (time.Length < 2 || behavior.Length < 1 || overrides.Length < 6 || type.Length < 1)
                    continue;
                // The first six override bytes map, in order, to the six values
                // ExportSchedulingData sends, so index 1 is the switch delay.
                int[] values = overrides.Take(6).Select(value => (int)value).ToArray();
                // A switch delay of 0 goes to the panels as 255.
                if (values[1] == 255)
                    values[1] = 0;
                AgendaTransition.Create(agendaId, time[0], time[1], behavior[0], (AgendaTransition.TransitionType)type[0], values);
            }
        }

        /// <summary>
        /// Reads the groups with their channel ranges from the panels into the project. A group
        /// whose channels hold a dimming relay is a dimming group.
        /// </summary>
        public static void ImportProjectGroupData(LumaCanNetwork lumacan)
        {
            byte[] number = QueryPanels(lumacan, GroupMetaDB, LumaCANTranslate.GroupToChannelMetaSubProps.NumberOfGroups);
            // The group count is two bytes, high byte first; a short answer gives 0, and the loop
            // below does not run.
            int count = number.Length < 2 ? 0 : number[0] << 8 | number[1];
            int found = 0;
            // Ids 0 to 255 are probed until the counted number of configured groups has been
            // found; a configured group after that point is not read.
            for (int id = 0; found < count && id <= byte.MaxValue; id++)
            {
                if (!IsSet(QueryPanels(lumacan, GroupMetaDB, LumaCANTranslate.GroupToChannelMetaSubProps.GroupEntries, BigEndian(id), LumaCANTranslate.GroupToChannelMetaSubProps.Configured)))
                    continue;
                found++;
                Group group = Group.Import((short)id, false);
                group.Description = CommunicationMgr.GetStringFromMPUBytes(QueryPanels(lumacan, GroupMetaDB,
                    LumaCANTranslate.GroupToChannelMetaSubProps.GroupEntries, BigEndian(id), LumaCANTranslate.GroupToChannelMetaSubProps.GroupDescription));
                // Range slots run from 0 to MAX_GROUP_CHANNELRANGES inclusive.
                for (int index = 0; index <= Group.MAX_GROUP_CHANNELRANGES; index++)
                {
                    byte[] range = QueryPanels(lumacan, GroupDB, LumaCANTranslate.GroupToChannelSubProps.GroupEntries, BigEndian(id), index);
                    // A slot of four 0xFF bytes is empty; otherwise start and stop are two
                    // big-endian words, e.g. 0, 10, 0, 20 gives channels 10 to 20.
                    if (range.Length < 4 || range.All(value => value == 0xFF))
                        continue;
                    int start = range[0] << 8 | range[1];
                    int stop = range[2] << 8 | range[3];
                    GroupChannelRange.Create(id, start, stop, (byte)index);
                    // The channel walk stops at the first dimming channel: a project relay counts
                    // if its type is a dimming type, and a channel without a relay counts if a DRC
                    // relay has it.
                    for (int channel = start; channel <= stop && !group.IsDimmingGroup; channel++)
                    {
                        Relay relay = Relay.GetRelay(channel);
                        group.IsDimmingGroup = relay != null ? Relay.IsDimmingRelayType(relay) : DRCRelay.GetDRCRelayFromChannel(channel) != null;
                    }
                }
                group.Save();
                ReportProgress(GroupImportProgressChanged, found, count);
            }
            // The last report sets the bar to 100, even when fewer groups than the count were
            // found or the count was 0.
            ReportProgress(GroupImportProgressChanged, 1, 1);
        }

        /// <summary>
        /// Reads each relay's description and the blink warning and emergency settings that the
        /// panels hold for it into the project; a setting they don't hold stays the system default.
        /// </summary>
        public static void ImportProjectNodeConfigData(LumaCanNetwork lumacan)
        {
            // Only relays already in the project are read, so the panels have to be in the project
            // first.
            List<RelayPanel> panels = RelayPanel.GetAllRelayPanels();
            int done = 0;
            foreach (RelayPanel panel in panels)
            {
                foreach (Relay relay in panel.Relays)
                {
                    // setting queries one config database value at this relay's subnet, node and
                    // port, and gives an empty answer when the panel holds none.
                    Func<LumaCANTranslate.SystemConfigDBSubProps, byte[]> setting = subProp =>
                        CommunicationMgr.QueryConfigDatabaseProperty(CommunicationMgr.multicastAddress, relay.Subnet, relay.NodeId, 0, relay.PortNumber, subProp, lumacan);
                    byte[] description = CommunicationMgr.QueryConfigMetaDatabaseProperty(0, relay.Subnet, relay.NodeId, 0, relay.PortNumber,
                        LumaCANTranslate.SystemConfigMetaDBSubProps.UnicodeString, lumacan);
                    // An empty description keeps the relay's current description.
                    if (description.Length > 0)
                        relay.Description = CommunicationMgr.GetStringFromMPUBytes(description);
                    byte[] value = setting(LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnEnabled);
                    // Each setting is null when the panel holds none; blink warning counts as
                    // enabled only for a byte of 1.
                    relay.BlinkWarnEnabled = value.Length > 0 ? value[0] == 1 : (bool?)null;
                    value = setting(LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnOverride);
                    relay.BlinkOverride = value.Length > 0 ? value[0] : (byte?)null;
                    value = setting(LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnTime);
                    relay.BlinkTime = value.Length > 0 ? value[0] : (byte?)null;
                    value = setting(LumaCANTranslate.SystemConfigDBSubProps.RelayPulseBlockRelayBlinkWarnDelay);
                    relay.BlinkDelay = value.Length > 0 ? value[0] : (byte?)null;
                    value = setting(LumaCANTranslate.SystemConfigDBSubProps.RelayPulseEmergencyValue);
                    relay.Emergency = value.Length > 0 ? value[0] : (byte?)null;
                    relay.Save();
                }
                // Progress counts panels, not relays.
                ReportProgress(NodeConfigImportProgressChanged, ++done, panels.Count);
            }
            // The final report brings the bar to 100, also when the project has no panels.
            ReportProgress(NodeConfigImportProgressChanged, 1, 1);
        }

        /// <summary>
        /// Reads the areas with their relays, devices and schedules from the panels into the project.
        /// </summary>
        public static void ImportProjectAreaData(LumaCanNetwork lumacan)
        {
            // The area count sits at area address 0, as two bytes with the high byte first; ids 1
            // to 255 are then probed until that many configured areas have been found.
            byte[] number = QueryPanels(lumacan, AreaDB, BigEndian(0));
            int count = number.Length < 2 ? 0 : number[0] << 8 | number[1];
            int found = 0;
            for (int id = 1; found < count && id <= byte.MaxValue; id++)
            {
                byte[] area = BigEndian(id);
                if (!IsSet(QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Configured)))
                    continue;
                found++;
                Area imported = Area.Import(CommunicationMgr.GetStringFromMPUBytes(QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.AreaDescription)),
                    (short)id, IsSet(QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.IsLoadShedArea)));

                // Channel entries are read from 1 up until a short answer; the entry number
                // becomes the relay's EmbeddedNumber, which ExportAreaData sends back.
                for (int entry = 1; entry <= byte.MaxValue; entry++)
                {
                    byte[] value = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Channels, entry);
                    if (value.Length < 2)
                        break;
                    int channel = value[0] << 8 | value[1];
                    Relay relay = Relay.GetRelay(channel);
                    // A channel is looked for first among relays, then among DRC relays; a channel
                    // that neither holds is dropped.
                    DRCRelay drcRelay = relay == null ? DRCRelay.GetDRCRelayFromChannel(channel) : null;
                    if (relay != null)
                    {
                        relay.EmbeddedNumber = (byte)entry;
                        imported.ImportAssignRelay(relay);
                    }
                    else if (drcRelay != null)
                    {
                        drcRelay.EmbeddedNumber = (byte)entry;
                        imported.ImportAssignDRCRelay(drcRelay);
                    }
                }

                for (int entry = 1; entry <= byte.MaxValue; entry++)
                {
                    byte[] subnet = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Devices, entry, LumaCANTranslate.AreaConfigSubProps.DeviceSubnet);
                    byte[] node = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Devices, entry, LumaCANTranslate.AreaConfigSubProps.DeviceNodeId);
                    byte[] port = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Devices, entry, LumaCANTranslate.AreaConfigSubProps.DevicePort);
                    byte[] type = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.Devices, entry, LumaCANTranslate.AreaConfigSubProps.DeviceType);
                    // All four device fields must answer, or the device list ends.
                    if (subnet.Length == 0 || node.Length == 0 || port.Length == 0 || type.Length == 0)
                        break;
                    // The type decides the kind of device, checked in the order below; any other
                    // type except Undefined is taken as an occupancy sensor, and a device not in
                    // the project is skipped.
                    DeviceType deviceType = (DeviceType)type[0];
                    if (SwitchButton.IsLVSwitchType(deviceType) || SwitchButton.IsDSType(deviceType))
                    {
                        SwitchButton button = SwitchButton.GetSwitchButton(deviceType, subnet[0], node[0], port[0]);
                        if (button != null)
                            button.ImportIntoArea(imported, (byte)entry);
                    }
                    else if (Photocell.IsPhotocellType(deviceType))
                    {
                        Photocell photocell = Photocell.GetPhotocell(subnet[0], node[0], port[0]);
                        if (photocell != null)
                            photocell.ImportIntoArea(imported, (byte)entry);
                    }
                    else if (LoadShedTrigger.IsLoadShedTrigger(deviceType))
                    {
                        LoadShedTrigger trigger = LoadShedTrigger.GetLoadShedTrigger(subnet[0], node[0], port[0]);
                        if (trigger != null)
                            trigger.ImportIntoArea(imported, (byte)entry);
                    }
                    else if (deviceType != DeviceType.Undefined)
                    {
                        OccSensor sensor = OccSensor.GetOccSensor(subnet[0], node[0], port[0]);
                        if (sensor != null)
                            sensor.ImportIntoArea(imported, (byte)entry);
                    }
                }

                for (int entry = 1; entry <= byte.MaxValue; entry++)
                {
                    byte[] scheduleId = QueryPanels(lumacan, AreaDB, area, LumaCANTranslate.AreaConfigSubProps.ScheduleInformation, entry);
                    if (scheduleId.Length == 0)
                        break;
                    // Schedules not in the project are skipped, so the scheduling import has to
                    // run first for them to be assigned.
                    Schedule schedule = Schedule.GetSchedule(scheduleId[0]);
                    if (schedule != null)
                        imported.AssignSchedule(schedule);
                }
                ReportProgress(AreaImportProgressChanged, found, count);
            }
            ReportProgress(AreaImportProgressChanged, 1, 1);
        }

        #endregion
    }
}
