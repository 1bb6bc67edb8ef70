/*
 * Holds one schedule row and the data linked to it, reading and writing a SQL Server Compact
 * database through DBMgr and passing changes to the hardware through CommunicationMgr. Static
 * loaders build instances from Schedule rows. Areas and Calendars are queried on first read and
 * then cached in private fields, while Agendas and AgendaTransitions are queried afresh on every
 * read. Create allocates an id, tells the hardware when communication is ready, then inserts the
 * row through Import. Save sends to the hardware through Export unless an import is running, then
 * updates the row. Delete removes area links, calendar links, transitions and agendas before the
 * schedule row itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// A schedule names one agenda for each of the seven weekdays, plus an optional effective date
    /// range. Prioritised calendar exceptions are linked through ScheduleCalendars, each with its
    /// own agenda, and areas are linked through ScheduleAreas.
    /// </summary>
    public class Schedule : IEntityListItem
    {
        #region Fields
        public const int MaxSchedules = 24;

        // Lists that are related to this schedule but that we're not 
        // going to bother to keep in memory all the time
        private List<Area> areas;
        /// <summary>
        /// Replaced with a new list on every read of Agendas, so it only ever holds the result of
        /// the most recent query.
        /// </summary>
        private List<Agenda> agendas;
        /// <summary>
        /// Replaced on every read of AgendaTransitions, the same way as agendas.
        /// </summary>
        private List<AgendaTransition> agendaTransitions;
        /// <summary>
        /// Loaded once by the Calendars getter. AssignCalendar and UnassignCalendar then add to and
        /// remove from this cached list directly, so it stays in step with their database writes.
        /// </summary>
        private List<Calendar> calendars;
        #endregion

        #region Properties
        public bool IsNew { get; set; }
        /// <summary>
        /// Held as an int, but the loaders unbox ScheduleId as a Byte, and every hardware call and
        /// Save cast it to byte, so values are expected to fit in 0–255.
        /// </summary>
        public int Id { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Each effective start and stop part is nullable; a null part is written back as DBNull by
        /// Save. GetDateRangeText does not read these fields.
        /// </summary>
        public byte? EffectiveStartMonth { get; set; }
        public byte? EffectiveStartDay { get; set; }
        public short? EffectiveStartYear { get; set; }
        public byte? EffectiveStopMonth { get; set; }
        public byte? EffectiveStopDay { get; set; }
        public short? EffectiveStopYear { get; set; }
        /// <summary>
        /// GetDateRangeText and Export read these two structs rather than the separate month, day
        /// and year properties. The loaders in this class set only the separate properties.
        /// </summary>
        public HDUDateStruct EffectiveStartDate { get; set; }
        public HDUDateStruct EffectiveEndDate { get; set; }
        /// <summary>
        /// The loaders always create an Agenda object for each day, even when the column is null;
        /// that agenda then has a null Id. Export dereferences all seven day agendas without a null
        /// check, so they must be non-null before it runs.
        /// </summary>
        public Agenda MondayAgenda { get; set; }
        public Agenda TuesdayAgenda { get; set; }
        public Agenda WednesdayAgenda { get; set; }
        public Agenda ThursdayAgenda { get; set; }
        public Agenda FridayAgenda { get; set; }
        public Agenda SaturdayAgenda { get; set; }
        public Agenda SundayAgenda { get; set; }
        /// <summary>
        /// Filled only by GetAllSchedules, from the ScheduleAreas row joined to the schedule. It
        /// becomes 0 when there is no such row, and GetSchedule never sets it.
        /// </summary>
        public byte EntryNumber { get; set; }

        // Complex properties - would have an in-memory collection but 
        // we don't want to pull in everything all the time
        public List<AgendaTransition> AgendaTransitions
        {
            get
            {
                agendaTransitions = null; // recalculate each time called
                agendaTransitions = new List<AgendaTransition>();

                // The join reaches every agenda row whose ScheduleId is this schedule, so the
                // result spans the weekday agendas and any calendar exception agendas together.
                // Each AgendaTransition carries only its Id, which is what Delete iterates over.
                string sql = @"SELECT AgendaBehaviors.AgendaBehaviorId 
                             FROM Agenda INNER JOIN
                             AgendaBehaviors ON Agenda.AgendaId = AgendaBehaviors.AgendaId
                             where Agenda.ScheduleId = @scheduleId";
                List<SqlCeParameter> parameters = new List<SqlCeParameter>
                {
                    new SqlCeParameter("@scheduleId", this.Id)
                };
                // The using block disposes the reader even if an unboxing cast throws partway
                // through the loop, so the explicit Close only matters on the normal path.
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
                {
                    while (reader.Read())
                    {
                        // A boxed column value can only be unboxed to its exact type, so
                        // AgendaBehaviorId must come back as a smallint; any other column type
                        // throws InvalidCastException here.
                        agendaTransitions.Add(new AgendaTransition
                        {
                            Id = (Int16)reader["AgendaBehaviorId"]
                        });
                    }
                    reader.Close();
                }

                return agendaTransitions; 
            }
        }

        public List<Agenda> Agendas
        {
            get
            {
                agendas = null; // recalculate each time called
                agendas = new List<Agenda>();

                // Returns Agenda objects carrying only their Id. Callers such as
                // UsesPartialOnOffBehavior and Delete iterate this list, and every read runs the
                // query again.
                string sql = @"SELECT AgendaId 
                           FROM   Agenda 
                           WHERE  ScheduleId = @scheduleId";
                List<SqlCeParameter> parameters = new List<SqlCeParameter>
                {
                    new SqlCeParameter("@scheduleId", this.Id)
                };
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
                {
                    while (reader.Read())
                    {
                        agendas.Add(new Agenda
                        {
                            Id = (Int16)reader["AgendaId"]
                        });
                    }
                    reader.Close();
                }

                return agendas;
            }
        }

        public List<Area> Areas
        {
            get 
            {
                // Lazy cache: only the first read queries the database. Later reads return the
                // same list, which AssignArea and UnassignArea change in place, so rows linked by
                // other code after the first read do not show up on this instance.
                if (areas == null)
                {
                    areas = new List<Area>();

                    // Each ScheduleAreas link for this schedule yields one Area carrying its id,
                    // trimmed description (empty when null) and entry number. The Byte and Int16
                    // unboxing casts require those exact column types.
                    string sql = @"SELECT Area.AreaId, AreaDescription, EmbeddedDBEntryNumber
                                   FROM   ScheduleAreas INNER JOIN
                                          Area ON ScheduleAreas.AreaId = Area.AreaId
                                   WHERE  ScheduleAreas.ScheduleId = @scheduleId";
                    List<SqlCeParameter> parameters = new List<SqlCeParameter>
                    {
                        new SqlCeParameter("@scheduleId", this.Id)
                    };
                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
                    {
                        while (reader.Read())
                        {
                            areas.Add(new Area 
                            {
                                Id = (Int16)reader["AreaId"],
                                Description = reader["AreaDescription"] == DBNull.Value ? 
                                        String.Empty : ((String)reader["AreaDescription"]).Trim(),
                                EntryNumber = (Byte)reader["EmbeddedDBEntryNumber"]
                            });
                        }
                        reader.Close();
                    }
                }
            
                return areas; 
            }
        }

        public List<Calendar> Calendars
        {
            get
            {
                // Cached after the first read, like Areas.
                if (calendars == null)
                {
                    calendars = new List<Calendar>();

                    // Ordering by Priority ascending keeps list order equal to priority order.
                    // AssignCalendar appends with MAX(Priority)+1, so the order still holds after
                    // an append. For example, priorities 1 and 2 followed by an assign give 1, 2,
                    // 3.
                    string sql = @"SELECT   Calendar.CalendarId, Calendar.CalendarName, 
                                            ScheduleCalendars.AgendaId, ScheduleCalendars.Priority
                                   FROM     ScheduleCalendars INNER JOIN
                                            Calendar ON ScheduleCalendars.CalendarId = Calendar.CalendarId
                                   WHERE    ScheduleCalendars.ScheduleId = @ScheduleId
                                   ORDER BY ScheduleCalendars.Priority";
                    List<SqlCeParameter> parameters = new List<SqlCeParameter>
                    {
                        new SqlCeParameter("@ScheduleId", this.Id)
                    };
                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
                    {
                        while (reader.Read())
                        {
                            // CalendarId and Priority are unboxed as Byte and AgendaId as Int16,
                            // so the columns must be tinyint and smallint. A null CalendarName
                            // becomes an empty string.
                            calendars.Add(new Calendar
                            {
                                Id = (Byte)reader["CalendarId"],
                                Description = reader["CalendarName"] == DBNull.Value ? 
                                        String.Empty : ((String)reader["CalendarName"]).Trim(),
                                AgendaId = (Int16)reader["AgendaId"],
                                Priority = (Byte)reader["Priority"]
                            });
                        }
                        reader.Close();
                    }
                }
                
                return calendars;
            }
        }
        #endregion

        #region Methods
        // Get for collection of ...
        public static List<Schedule> GetAllSchedules()
        {
            List<Schedule> schedules = new List<Schedule>();
            // The LEFT JOIN keeps schedules that have no ScheduleAreas row; EmbeddedDBEntryNumber
            // is then null. DISTINCT applies to the whole selected row, because the parentheses
            // only wrap the first column. A schedule linked to areas with different entry numbers
            // therefore yields one instance per distinct number, sorted by name.
            string sql = @"SELECT   DISTINCT(Schedule.ScheduleId), ScheduleName, EffectiveStartMonth, 
                                    EffectiveStartDay, EffectiveStartYear, EffectiveStopMonth, EffectiveStopDay, 
                                    EffectiveStopYear, AgendaIdMon, AgendaIdTue, AgendaIdWed, AgendaIdThu, 
                                    AgendaIdFri, AgendaIdSat, AgendaIdSun, EmbeddedDBEntryNumber
                           FROM     Schedule LEFT JOIN 
                                    ScheduleAreas on Schedule.ScheduleId = ScheduleAreas.ScheduleId
                           ORDER BY ScheduleName";

            // This query takes no parameters, so an empty list is passed.
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
            {
                while (reader.Read())
                {
                    // The `as Byte?` and `as Int16?` forms turn DBNull into null, because DBNull
                    // is not a number. EntryNumber then falls back to 0 through ??. A null weekday
                    // agenda column still yields an Agenda object, with a null Id.
                    schedules.Add(new Schedule
                    {
                        Id = (Byte)reader["ScheduleId"],
                        Description = reader["ScheduleName"] == DBNull.Value
                                        ? String.Empty : ((String)reader["ScheduleName"]).Trim(),
                        EntryNumber = (reader["EmbeddedDBEntryNumber"] as Byte?) ?? 0,
                        EffectiveStartMonth = reader["EffectiveStartMonth"] as Byte?,
                        EffectiveStartDay = reader["EffectiveStartDay"] as Byte?,
                        EffectiveStartYear = reader["EffectiveStartYear"] as Int16?,
                        EffectiveStopMonth = reader["EffectiveStopMonth"] as Byte?,
                        EffectiveStopDay = reader["EffectiveStopDay"] as Byte?,
                        EffectiveStopYear = reader["EffectiveStopYear"] as Int16?,
                        MondayAgenda = new Agenda { Id = reader["AgendaIdMon"] as Int16?},
                        TuesdayAgenda = new Agenda { Id = reader["AgendaIdTue"] as Int16?},
                        WednesdayAgenda = new Agenda { Id = reader["AgendaIdWed"] as Int16?},
                        ThursdayAgenda = new Agenda { Id = reader["AgendaIdThu"] as Int16?},
                        FridayAgenda = new Agenda { Id = reader["AgendaIdFri"] as Int16?},
                        SaturdayAgenda = new Agenda { Id = reader["AgendaIdSat"] as Int16?},
                        SundayAgenda = new Agenda { Id = reader["AgendaIdSun"] as Int16?},
                    });
                }
                reader.Close();
            }

            return schedules;
        }

        // Get for a single schedule
        public static Schedule GetSchedule(int scheduleId)
        {
            // When no row matches scheduleId, this default instance is returned unchanged instead
            // of null. Its Id is 0, and its weekday agendas and effective parts are null.
            Schedule schedule = new Schedule();
            // Unlike GetAllSchedules, this query does not join ScheduleAreas, so EntryNumber stays
            // 0 on the result.
            string sql = @"SELECT ScheduleId, ScheduleName, EffectiveStartMonth, EffectiveStartDay, 
                                  EffectiveStartYear, EffectiveStopMonth, EffectiveStopDay, 
                                  EffectiveStopYear, AgendaIdMon, AgendaIdTue, AgendaIdWed, AgendaIdThu, 
                                  AgendaIdFri, AgendaIdSat, AgendaIdSun
                           FROM   Schedule 
                           WHERE  ScheduleId = @Id";
            List<SqlCeParameter> parameters = new List<SqlCeParameter>
            {
                new SqlCeParameter("@Id", scheduleId)
            };

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
            {
                // ScheduleId is the filter, so at most the first returned row is read.
                if (reader.Read())
                {
                    schedule = new Schedule
                    {
                        Id = (Byte)reader["ScheduleId"],
                        Description = reader["ScheduleName"] == DBNull.Value
                                        ? String.Empty : ((String)reader["ScheduleName"]).Trim(),
                        EffectiveStartMonth = reader["EffectiveStartMonth"] as Byte?,
                        EffectiveStartDay = reader["EffectiveStartDay"] as Byte?,
                        EffectiveStartYear = reader["EffectiveStartYear"] as Int16?,
                        EffectiveStopMonth = reader["EffectiveStopMonth"] as Byte?,
                        EffectiveStopDay = reader["EffectiveStopDay"] as Byte?,
                        EffectiveStopYear = reader["EffectiveStopYear"] as Int16?,
                        MondayAgenda = new Agenda { Id = reader["AgendaIdMon"] as Int16?},
                        TuesdayAgenda = new Agenda { Id = reader["AgendaIdTue"] as Int16?},
                        WednesdayAgenda = new Agenda { Id = reader["AgendaIdWed"] as Int16?},
                        ThursdayAgenda = new Agenda { Id = reader["AgendaIdThu"] as Int16?},
                        FridayAgenda = new Agenda { Id = reader["AgendaIdFri"] as Int16?},
                        SaturdayAgenda = new Agenda { Id = reader["AgendaIdSat"] as Int16?},
                        SundayAgenda = new Agenda { Id = reader["AgendaIdSun"] as Int16?},
                    };
                }
                reader.Close();
            }
            return schedule;
        }

        // Static factory method to create a new Schedule
        public static Schedule Create()
        {
            // nextId comes from DBMgr.GetNextKey over the existing ScheduleIds in ascending order,
            // with 1 as the first argument. It is then narrowed to byte for both the hardware call
            // and the insert.
            int nextId = DBMgr.GetNextKey(1, "SELECT ScheduleId FROM Schedule ORDER BY ScheduleId", 
                                        new List<SqlCeParameter>());

            // Circulate, notify hardware
            if (PCconfigToolBaseForm.CommReady)
            {
                // The hardware is told about the schedule before its database row exists. When
                // communication is not ready, only the database row is created.
                CommunicationMgr.CreateSchedule((byte)nextId);
            }

            // Import does the database insert and builds the returned object. Create passes the
            // same byte id it sent to the hardware, so both sides use one id.
            return Schedule.Import((byte)nextId);
        }

        /// <summary>
        /// Inserts a row holding only the id, so every other column takes the table default. It
        /// does no hardware call: Create makes that call itself before calling here. The returned
        /// object has seven freshly constructed day agendas, so Export can dereference them.
        /// </summary>
        public static Schedule Import(byte scheduleId)
        {
            // Database: Create in database
            string sql = @"INSERT INTO Schedule (ScheduleId) VALUES (@scheduleId)";
            List<string> paramNames = new List<string>() { "@ScheduleId" };
            List<object> values = new List<object>() { scheduleId };
            DBMgr.ExecNonQuery(sql, paramNames, values);

            return new Schedule
            {
                Id = scheduleId,
                SundayAgenda = new Agenda(),
                MondayAgenda = new Agenda(),
                TuesdayAgenda = new Agenda(),
                WednesdayAgenda = new Agenda(),
                ThursdayAgenda = new Agenda(),
                FridayAgenda = new Agenda(),
                SaturdayAgenda = new Agenda()
            };
        }

        /// <summary>
        /// Returns one above the highest calendar priority already used by this schedule. With no
        /// ScheduleCalendars rows, MAX yields NULL, read as DBNull, and the result stays 1. With a
        /// highest priority of 3, the result is 4. In the default unchecked context a highest
        /// priority of 255 wraps the byte sum to 0.
        /// </summary>
        public byte GetNextPriorityNumber()
        {
            string sql = "SELECT MAX(Priority) FROM ScheduleCalendars WHERE ScheduleId = @schedId";
            List<string> paramNames = new List<string>();
            List<object> values = new List<object>();
            paramNames.Add("@schedId");
            values.Add(Id);
            byte result = 1; // Lowest priority is 1
            object o = DBMgr.ExecScalar(sql, paramNames, values);
            // Convert.ToByte throws OverflowException if the stored maximum does not fit in a
            // byte.
            if (o != DBNull.Value)
                result += Convert.ToByte(o);
            
            return result;
        }

        /// <summary>
        /// Computes the next free entry number among all ScheduleAreas rows for the given area;
        /// this schedule's Id plays no part. The key returned by GetNextKey is narrowed to byte.
        /// </summary>
        public byte GetNextAreaScheduleEntryNumber(short areaId)
        {
            return (byte)DBMgr.GetNextKey(1, "SELECT EmbeddedDBEntryNumber FROM ScheduleAreas WHERE AreaId = @areaId ORDER BY EmbeddedDBEntryNumber", 
                new List<SqlCeParameter> { new SqlCeParameter("@areaId", areaId) });
        }

        /// <summary>
        /// Steps run in order: create the exception agenda, compute the priority, inform the
        /// hardware, insert the link row, then add to the cached list. During an import, the agenda
        /// creation and the hardware call are skipped, so the calendar keeps the AgendaId it
        /// arrived with. The priority must be read before the insert, so that the new row gets
        /// MAX+1 and not a value that counts itself.
        /// </summary>
        public void AssignCalendar(Calendar calendarToAssign)
        {
            // Sets the agenda for the exception embedded schedule 
            // (so the area can control them all individually)
            // Create a new exception schedule
            if (!ConfigurationMgr.isImportProcessing)
                calendarToAssign.AgendaId = Agenda.Create((byte)this.Id).Id.Value;

            // Create a schedule for this exception agenda - always place them at the end
            calendarToAssign.Priority = this.GetNextPriorityNumber();

            // Ensure we've got an exception agenda 
            if (!ConfigurationMgr.isImportProcessing)
                CommunicationMgr.SetScheduleExceptionCalendar((byte)this.Id, 
                                                            calendarToAssign.Priority,
                                                            (byte)calendarToAssign.Id,
                                                            calendarToAssign.AgendaId);
 
            // The link row stores the calendar, its exception agenda and its priority.
            // UnassignCalendar reads the agenda and priority back from this row later.
            string sql = @"INSERT INTO ScheduleCalendars (ScheduleId, CalendarId, AgendaId, Priority) 
                           VALUES (@scheduleid, @calendarId, @agendaId, @priority)";
            List<string> parameterNames = new List<string>
            {
                "@scheduleid",
                "@calendarId",
                "@agendaId",
                "@priority"
            };
            List<object> parameterValues = new List<object>
            {
                this.Id,
                calendarToAssign.Id,
                calendarToAssign.AgendaId,
                calendarToAssign.Priority
            };
            // Runs whether or not an import is in progress, so imported calendars are stored with
            // the AgendaId and Priority set above.
            DBMgr.ExecNonQuery(sql, parameterNames, parameterValues);

            // Add to object-size list
            this.Calendars.Add(calendarToAssign);
        }

        /// <summary>
        /// Returns true as soon as any area of this schedule has a relay that
        /// Relay.IsDimmingRelayType accepts, or a DRC relay whose DeviceOperationConfiguration is
        /// true. Each inner break only leaves its own loop; the flag check after both inner loops
        /// ends the area loop. The result is false when there are no areas.
        /// </summary>
        public bool UsedByAreaWithDimmingRelays()
        {
            bool relayFound = false;

            foreach (Area a in Areas)
            {
                // Relays
                foreach (Relay r in a.Relays.Values)
                {
                    if (Relay.IsDimmingRelayType(r))
                    {
                        relayFound = true;
                        break;
                    }
                }

                // DRC relays
                foreach (DRCRelay r in a.DRCRelays.Values)
                {
                    if (r.DeviceOperationConfiguration)//if relay type is dim voltage
                    {
                        relayFound = true;
                        break;
                    }
                }

                // Are we done?
                if (relayFound)
                    break;
            }

            return relayFound;
        }

        /// <summary>
        /// Mirror of UsedByAreaWithDimmingRelays with the tests negated, so a schedule can return
        /// true from both. For example, an area with one dimming and one non-dimming relay makes
        /// each method return true.
        /// </summary>
        public bool UsedByAreaWithNonDimmingRelays()
        {
            bool relayFound = false;

            foreach (Area a in Areas)
            {
                // Relays
                foreach (Relay r in a.Relays.Values)
                {
                    if (!Relay.IsDimmingRelayType(r))
                    {
                        relayFound = true;
                        break;
                    }
                }

                // DRC relays
                foreach (DRCRelay r in a.DRCRelays.Values)
                {
                    if (!r.DeviceOperationConfiguration)//if relay type is  not dim voltage
                    {
                        relayFound = true;
                        break;
                    }
                }

                // Are we done?
                if (relayFound)
                    break;
            }

            return relayFound;
        }

        /// <summary>
        /// Returns true as soon as any area reports non-dimming groups through
        /// areNonDimmingGroupsAssigned, and false for a schedule with no areas. Reading Areas loads
        /// and caches them if not yet loaded.
        /// </summary>
        public bool UsedByAreaWithNonDimmingGroups()
        {            
            bool groupFound = false;

            foreach (Area a in this.Areas)
            {
                if (a.areNonDimmingGroupsAssigned())
                {
                    groupFound = true;
                    break;
                }
               
                // Are we done?
                if (groupFound)
                    break;
            }

            return groupFound;
        }

        /// <summary>
        /// Same scan as UsedByAreaWithNonDimmingGroups, using areDimmingGroupsAssigned.
        /// </summary>
        public bool UsedByAreaWithDimmingGroups()
        {
            bool groupFound = false;

            foreach (Area a in this.Areas)
            {
                if (a.areDimmingGroupsAssigned())
                {
                    groupFound = true;
                    break;
                }

                // Are we done?
                if (groupFound)
                    break;
            }

            return groupFound;
        }

        /// <summary>
        /// Scans every agenda row owned by this schedule, calendar exception agendas included, and
        /// returns true at the first transition whose BehaviorId Behavior.isPartialOnOffBehavior
        /// accepts. Agendas is re-queried on each call, so this reads the current database rows.
        /// </summary>
        public bool UsesPartialOnOffBehavior()
        {
            bool result = false;
            foreach (Agenda agenda in this.Agendas)
            {
                foreach (AgendaTransition transition in agenda.Transitions.Values)
                {
                    if (Behavior.isPartialOnOffBehavior(transition.BehaviorId))
                    {
                        result = true;
                        break;
                    }
                }

                if (result)
                    break;
            }
            return result;
        }

        /// <summary>
        /// Same scan as UsesPartialOnOffBehavior, using Behavior.isStrictNonDimmingBehavior.
        /// </summary>
        public bool UsesStrictNonDimmingBehavior()
        {
            bool result = false;
            foreach (Agenda agenda in this.Agendas)
            {
                foreach (AgendaTransition transition in agenda.Transitions.Values)
                {
                    if (Behavior.isStrictNonDimmingBehavior(transition.BehaviorId))
                    {
                        result = true;
                        break;
                    }
                }

                if (result)
                    break;
            }
            return result;
        }

        
        /// <summary>
        /// The agenda id and priority must be read before the link row is deleted, since that row
        /// is where they are stored. The hardware slot at that priority is then cleared by passing
        /// 0 for both calendar and agenda, and the exception agenda is deleted. Unlike
        /// AssignCalendar, none of these steps is skipped during an import.
        /// </summary>
        public void UnassignCalendar(Calendar calendarToUnassign)
        {
            // These stay 0 when no link row matches, and the later steps then run with priority 0
            // and agenda id 0.
            short agendaId = 0;
            byte priority = 0;

            // Get agenda for priority holiday
            string sql = @"SELECT AgendaId, Priority 
                           FROM   ScheduleCalendars
                           WHERE  CalendarId = @calendarid AND 
                                  ScheduleId = @scheduleid";
            List<SqlCeParameter> parameters = new List<SqlCeParameter>
            {
                new SqlCeParameter("@calendarid", calendarToUnassign.Id),
                new SqlCeParameter("@scheduleid", this.Id)
            };
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parameters))
            {
                // If several link rows match, the last one read wins.
                while (reader.Read())
                {
                    agendaId = (Int16)reader["AgendaId"];
                    priority = (byte)reader["Priority"];
                }
                reader.Close();
            }

            // Database
            sql = @"DELETE ScheduleCalendars
                    WHERE  CalendarId = @calendarid AND 
                           ScheduleId = @scheduleid";
            List<string> parameterNames = new List<string>
            {
                "@calendarid",
                "@scheduleid"
            };
            List<object> parameterValues = new List<object>
            {
                calendarToUnassign.Id,
                this.Id
            };
            // List.Remove, a few lines below, matches by Equals. If no cached entry matches,
            // nothing is removed and no error is raised.
            DBMgr.ExecNonQuery(sql, parameterNames, parameterValues);

            // Change behaviors at hardware
            CommunicationMgr.SetScheduleExceptionCalendar((byte)this.Id, priority, 0, 0);

            // Delete any exception agendas - NOTE:  Agendas delete transitions.
            Agenda.GetAgenda(agendaId).Delete();

            // Memory
            this.Calendars.Remove(calendarToUnassign);
        }

        /// <summary>
        /// Adds the area to the cached Areas list, loading the list first if needed. This class
        /// writes nothing to the database for the link; it passes this schedule to the area's
        /// AssignSchedule.
        /// </summary>
        public void AssignArea(Area areaToAssign)
        {
            // Memory
            this.Areas.Add(areaToAssign);

            // Have the area update itself
            areaToAssign.AssignSchedule(this);
        }

        /// <summary>
        /// Removes the area from the cached list and then calls the area's UnassignSchedule.
        /// Removal matches by Equals and does nothing when there is no match.
        /// </summary>
        public void UnassignArea(Area areaToUnassign)
        {
            // Memory
            this.Areas.Remove(areaToUnassign);

            // Have the area update itself
            areaToUnassign.UnassignSchedule(this);
        }

        /// <summary>
        /// Removal runs from the outside in: area links, calendar links, transitions, agendas, the
        /// hardware entry, and finally the Schedule row. It returns what DBMgr.ExecNonQuery returns
        /// for that last delete.
        /// </summary>
        public int Delete()
        {
            // Unassign from Area
            foreach (Area area in this.Areas)
            {
                area.UnassignSchedule(this);
            }
            
            // Database: Remove any calendar assignments.  
            // This will update the hardware so we won't have to explicitly remove the exception agenda
            string sql = "DELETE ScheduleCalendars WHERE ScheduleId = @Id";
            List<string> parameterNames = new List<string>
            {
                "@Id"
            };
            List<object> parameterValues = new List<object>
            {
                this.Id
            };
            // This removes every calendar link of the schedule in one statement, without the
            // per-calendar hardware clearing that UnassignCalendar does.
            DBMgr.ExecNonQuery(sql, parameterNames, parameterValues);

            // Database: Delete the sub-components
            foreach (AgendaTransition agendaTransition in this.AgendaTransitions)
            {
                // Transitions must be deleted while their agenda rows still exist, because the
                // AgendaTransitions query finds them by joining through Agenda. If agendas were
                // deleted first, this loop would find nothing.
                agendaTransition.Delete();
            }

            foreach (Agenda agenda in this.Agendas)
            {
                // Agendas is queried fresh here, after the transition deletes above.
                agenda.Delete();
            }

            // Database: then actually remove the schedule
            CommunicationMgr.DeleteSchedule((byte)this.Id);
            // The parameter name and value lists built for the calendar delete are reused, since
            // both statements bind only @Id to this.Id.
            sql = "DELETE Schedule WHERE  ScheduleId=@Id";
            return DBMgr.ExecNonQuery(sql, parameterNames, parameterValues);
        }

        public void Save()
        {
            // During an import, the hardware is not updated and only the database row is written.
            if (!ConfigurationMgr.isImportProcessing)
                this.Export();

            // Database
            string sql = @"UPDATE Schedule
                           SET    ScheduleName=@scheduleName,
                                  AgendaIdMon = @agendaMonId, 
                                  AgendaIdTue = @agendaTueId, 
                                  AgendaIdWed = @agendaWedId,
                                  AgendaIdThu = @agendaThuId,
                                  AgendaIdFri = @agendaFriId,
                                  AgendaIdSat = @agendaSatId,
                                  AgendaIdSun = @agendaSunId,
                                  EffectiveStartMonth=@effectiveStartMonth,
                                  EffectiveStartDay=@effectiveStartDay,
                                  EffectiveStartYear=@effectiveStartYear,
                                  EffectiveStopMonth=@effectiveStopMonth,
                                  EffectiveStopDay=@effectiveStopDay,
                                  EffectiveStopYear=@effectiveStopYear
                           WHERE  ScheduleId=@schedId";
            // Names and values are kept in the same order. A new column needs an entry at the same
            // index in both lists.
            List<string> paramNames = new List<string>() 
            {
                "@schedId",
                "@scheduleName",
                "@agendaMonId",
                "@agendaTueId",
                "@agendaWedId",
                "@agendaThuId",
                "@agendaFriId",
                "@agendaSatId",
                "@agendaSunId",
                "@effectiveStartMonth",
                "@effectiveStartDay",
                "@effectiveStartYear",
                "@effectiveStopMonth",
                "@effectiveStopDay",
                "@effectiveStopYear"
            };
            // A null day agenda becomes DBNull. A day agenda with a null Id boxes to a null
            // reference, and the loop below converts it. A null Description is converted the same
            // way.
            List<object> values = new List<object>() 
            {
                (Byte)this.Id,
                this.Description,
                this.MondayAgenda == null ? DBNull.Value : (object)this.MondayAgenda.Id,
                this.TuesdayAgenda == null ? DBNull.Value : (object)this.TuesdayAgenda.Id,
                this.WednesdayAgenda == null ? DBNull.Value : (object)this.WednesdayAgenda.Id,
                this.ThursdayAgenda == null ? DBNull.Value : (object)this.ThursdayAgenda.Id,
                this.FridayAgenda == null ? DBNull.Value : (object)this.FridayAgenda.Id,
                this.SaturdayAgenda == null ? DBNull.Value : (object)this.SaturdayAgenda.Id,
                this.SundayAgenda == null ? DBNull.Value : (object)this.SundayAgenda.Id,
                this.EffectiveStartMonth,
                this.EffectiveStartDay,
                this.EffectiveStartYear,
                this.EffectiveStopMonth,
                this.EffectiveStopDay,
                this.EffectiveStopYear
            };

            // For some reason the optional parameters don't work with SQL CE, need to 
            // bump them up to DBNull at least
            List<object> expandedValues = new List<object>();
            // Every null becomes DBNull.Value, because a null parameter value is not sent as a
            // database NULL. For example, an EffectiveStartYear of null ends up as DBNull here.
            foreach (object o in values)
            {
                if (o == null)
                    expandedValues.Add(DBNull.Value);
                else
                    expandedValues.Add(o);
            }

            DBMgr.ExecNonQuery(sql, paramNames, expandedValues);
        }

        /// <summary>
        /// All seven day agendas must be non-null. A day whose agenda has no Id is sent as agenda
        /// 0. Id.Value is read only inside the transition loops, so a day with no transitions does
        /// not need an agenda Id even during export.
        /// </summary>
        public void Export()
        {
            // Circulate
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Monday, MondayAgenda.Id.HasValue ? MondayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Tuesday, TuesdayAgenda.Id.HasValue ? TuesdayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Wednesday, WednesdayAgenda.Id.HasValue ? WednesdayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Thursday, ThursdayAgenda.Id.HasValue ? ThursdayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Friday, FridayAgenda.Id.HasValue? FridayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Saturday, SaturdayAgenda.Id.HasValue? SaturdayAgenda.Id.Value : (short)0);
            CommunicationMgr.UpdateScheduleAgenda((byte)this.Id, DayOfWeek.Sunday, SundayAgenda.Id.HasValue ? SundayAgenda.Id.Value : (short)0);

            // Only during an export are the transitions of each day agenda also sent. An agenda
            // assigned to several days is sent once per day.
            if (ConfigurationMgr.isExportProcessing)
            {
                foreach (AgendaTransition transition in MondayAgenda.Transitions.Values)
                {
                    // The six per-transition settings are passed as one array in this fixed order,
                    // for all seven days.
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(MondayAgenda.Id.Value,
                                                            (short)transition.Id, transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }

                foreach (AgendaTransition transition in TuesdayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(TuesdayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }

                foreach (AgendaTransition transition in WednesdayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(WednesdayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }

                foreach (AgendaTransition transition in ThursdayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(ThursdayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }

                foreach (AgendaTransition transition in FridayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(FridayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }
                foreach (AgendaTransition transition in SaturdayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(SaturdayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }
                foreach (AgendaTransition transition in SundayAgenda.Transitions.Values)
                {
                    int[] parameters = new int[] { transition.OccSensorDelay, transition.SwitchDelay, 
                                                   transition.BlinkwarnBlink, transition.PhotocellDelay, 
                                                   transition.BlinkwarnOffOverride, transition.BlinkwarnOffDuration };
                    CommunicationMgr.UpdateAgendaTransition(SundayAgenda.Id.Value, (short)transition.Id,
                                                            transition.StartHour, transition.StartMin,
                                                            transition.BehaviorId, parameters, (byte)transition.TransitionTypeVal,
                                                            transition.EmbeddedNumber);
                }
            }

            // Sends the name and the two HDUDateStruct date properties, not the separate month,
            // day and year fields.
            CommunicationMgr.UpdateSchedule((byte)this.Id, this.Description,
                                            this.EffectiveStartDate, this.EffectiveEndDate);


        }

        /// <summary>
        /// Returns the weekdays, Monday first, whose agenda Id equals agendaId. With agenda 5 on
        /// Monday and Friday, the result is Monday and Friday. A null day agenda or a null Id never
        /// matches.
        /// </summary>
        public List<DayOfWeek> GetAgendaDaysForSchedule(int agendaId)
        {
            List<DayOfWeek> result = new List<DayOfWeek>();
            if (MondayAgenda != null && MondayAgenda.Id == agendaId && MondayAgenda.Id != null)
                result.Add(DayOfWeek.Monday);
            if (TuesdayAgenda != null && TuesdayAgenda.Id == agendaId && TuesdayAgenda.Id != null)
                result.Add(DayOfWeek.Tuesday);
            if (WednesdayAgenda != null && WednesdayAgenda.Id == agendaId && WednesdayAgenda.Id != null)
                result.Add(DayOfWeek.Wednesday);
            if (ThursdayAgenda != null && ThursdayAgenda.Id == agendaId && ThursdayAgenda.Id != null)
                result.Add(DayOfWeek.Thursday);
            if (FridayAgenda != null && FridayAgenda.Id == agendaId && FridayAgenda.Id != null)
                result.Add(DayOfWeek.Friday);
            if (SaturdayAgenda != null && SaturdayAgenda.Id == agendaId && SaturdayAgenda.Id != null)
                result.Add(DayOfWeek.Saturday);
            if (SundayAgenda != null && SundayAgenda.Id == agendaId && SundayAgenda.Id != null)
                result.Add(DayOfWeek.Sunday);

            return result;
        }

        /// <summary>
        /// Builds a fixed seven-character mask from Monday to Sunday, with a letter for each day
        /// that uses the agenda and a dash otherwise. Agenda 5 on Monday and Saturday gives
        /// "M----S-". Tuesday and Thursday share T, and Saturday and Sunday share S, so only the
        /// position tells them apart.
        /// </summary>
        public string GetAgendaButtonText(int agendaId)
        {
            List<DayOfWeek> days = GetAgendaDaysForSchedule(agendaId);
            StringBuilder result = new StringBuilder();

            if (days.Contains(DayOfWeek.Monday))
                result.Append("M");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Tuesday))
                result.Append("T");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Wednesday))
                result.Append("W");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Thursday))
                result.Append("T");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Friday))
                result.Append("F");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Saturday))
                result.Append("S");
            else
                result.Append("-");

            if (days.Contains(DayOfWeek.Sunday))
                result.Append("S");
            else
                result.Append("-");

            return result.ToString();
        }

        /// <summary>
        /// Formats the effective range from the two HDUDateStruct values. There are three accepted
        /// shapes: all six parts set; month and day on both ends with no years; or month and year
        /// on both ends with no days. Any other mix of set and unset parts, including a range with
        /// only one end filled, falls through to ControlResources.Always.
        /// </summary>
        public string GetDateRangeText()
        {
            string result;

            // Complete start and complete end
            if (EffectiveStartDate.Month != null &&
                EffectiveStartDate.Day != null &&
                EffectiveStartDate.Year != null &&
                EffectiveEndDate.Month != null &&
                EffectiveEndDate.Day != null &&
                EffectiveEndDate.Year != null)
                result = EffectiveStartDate.Month + "/" + EffectiveStartDate.Day + "/" + EffectiveStartDate.Year 
                       + " - " + EffectiveEndDate.Month + "/" + EffectiveEndDate.Day + "/" + EffectiveEndDate.Year;
            // Month and day start and month and day end
            else if (EffectiveStartDate.Month != null && EffectiveStartDate.Day != null && EffectiveStartDate.Year == null &&
                     EffectiveEndDate.Month != null && EffectiveEndDate.Day != null && EffectiveEndDate.Year == null)
                result = EffectiveStartDate.Month + "/" + EffectiveStartDate.Day 
                       + " - " + EffectiveEndDate.Month + "/" + EffectiveEndDate.Day;
            // Month start and month/year end
            else if (EffectiveStartDate.Month != null && EffectiveStartDate.Day == null && EffectiveStartDate.Year != null &&
                     EffectiveEndDate.Month != null && EffectiveEndDate.Day == null && EffectiveEndDate.Year != null)
            {
                // The month and year shape covers whole months: the start is day 1 of its month,
                // and the end is the last day of the end month, computed below.
                int dayOfMonth = 0;

                // An end month outside 1–12 matches no case and leaves dayOfMonth 0, so month 13
                // would print as 13/0 followed by the year.
                switch (EffectiveEndDate.Month.Value)
                {
                    case 1: // Jan	31	31
                        dayOfMonth = 31;
                        break;                            
                    case 2: // Feb	28	29
                        // DateTime.IsLeapYear throws ArgumentOutOfRangeException for years below 1
                        // or above 9999. In a leap year, February ends on 29, otherwise on 28.
                        if (DateTime.IsLeapYear(EffectiveEndDate.Year.Value))
                            dayOfMonth = 29;
                        else
                            dayOfMonth = 28;
                        break;
                    case 3: // Mar	31	31
                        dayOfMonth = 31;
                        break;
                    case 4: // Apr	30	30
                        dayOfMonth = 30;
                        break;
                    case 5: // May	31	31
                        dayOfMonth = 31;
                        break;
                    case 6: // Jun	30	30
                        dayOfMonth = 30;
                        break;
                    case 7: // Jul	31	31
                        dayOfMonth = 31;
                        break;
                    case 8: // Aug	31	31
                        dayOfMonth = 31;
                        break;
                    case 9: // Sep	30	30
                        dayOfMonth = 30;
                        break;
                    case 10: // Oct	31	31
                        dayOfMonth = 31;
                        break;
                    case 11: // Nov	30	30
                        dayOfMonth = 30;
                        break;
                    case 12: // Dec	31	31
                        dayOfMonth = 31;
                        break;
                }

                
                // For example, a start month of 3 and an end month of 4 give 3/1/ and 4/30/ before
                // their years.
                result = EffectiveStartDate.Month + "/1/" + EffectiveStartDate.Year
                       + " - " + EffectiveEndDate.Month + "/" + dayOfMonth + "/" + EffectiveEndDate.Year;
            }
            // No date range
            else
                result = ControlResources.Always;
            
            return result;
        }
        #endregion
    }
}
