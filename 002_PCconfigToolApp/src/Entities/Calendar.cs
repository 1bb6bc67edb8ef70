/*
 * Keeps calendars in step between the local SQL Server CE tables Calendar and CalendarDates and
 * the controller reached through CommunicationMgr. Static members list, load and create calendars.
 * Instance members rename, delete, toggle single days and add absolute or relative date ranges.
 * Write paths call the controller first and write the database after it, so a failing controller
 * call leaves the tables untouched. Each date entry has a per-calendar entry number from
 * GetNextCalendarEntryId, and that number names the same slot on the controller and in the
 * database row.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;
using PrinoNo;

namespace PCconfigToolApp.Entities {
    public class Calendar : IEntityListItem {
        #region Statics

        public const int MAX_CALENDARS = 16;
        public const short MONTH_REPRESENTATION = 252;
        public const short YEAR_REPRESENTATION = 253;
        /// <summary>
        /// Sent to the controller in place of a month or day that is missing (null in
        /// HDUDateStruct) and in every field of a slot being cleared.
        /// </summary>
        public const byte MonthDayWildcard = 255;
        /// <summary>
        /// Year counterpart of MonthDayWildcard, used the same way; it is ushort because the
        /// controller call takes years as ushort.
        /// </summary>
        public const ushort YearWildcard = ushort.MaxValue;

        /// <summary>
        /// Returns one Calendar per row, or an empty list when the table is empty. A null name
        /// becomes an empty string and other names are trimmed. The (byte) unboxing only succeeds
        /// if CalendarId is stored as a byte-sized column; any other stored type throws
        /// InvalidCastException.
        /// </summary>
        public static List<Calendar> GetAllCalendars() {
            List<Calendar> calendars = new List<Calendar>();
            
            string query = "SELECT Calendar.CalendarId, Calendar.CalendarName FROM Calendar";

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, new List<SqlCeParameter>())) {
                while (reader.Read()) {
                    // populate the calendars
                    calendars.Add(new Calendar() {
                        Id = (byte)reader["CalendarId"],
                        Description = reader["CalendarName"] == DBNull.Value ? string.Empty : ((string)reader["CalendarName"]).Trim()
                    });
                }
                reader.Close();
            }

            return calendars;
        }

        /// <summary>
        /// When no row matches, the result is still a new Calendar, with Id 0 and a null
        /// Description, not null; callers must check Id to detect a miss.
        /// </summary>
        public static Calendar GetCalendar(int id) {
            Calendar calendar = new Calendar();

            string query = @"SELECT Calendar.CalendarId, Calendar.CalendarName 
                           FROM   Calendar
                           WHERE  CalendarId = @Id";

            List<SqlCeParameter> plist = new List<SqlCeParameter>() {
                new SqlCeParameter("@Id", id)
            };


            using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, plist)) {
                if (reader.Read()) {
                    calendar.Id = (byte)reader["CalendarId"];
                    calendar.Description = reader["CalendarName"] == DBNull.Value ? string.Empty : ((string)reader["CalendarName"]).Trim();
                }

                reader.Close();
            }

            return calendar;
        }

        /// <summary>
        /// The controller gets the calendar before the row is inserted, so an exception in Export
        /// leaves no row behind. The id is an int but is cast to byte for both calls, so only
        /// values up to 255 keep their meaning. The returned object carries the undecorated
        /// description, while later reads return the trimmed name.
        /// </summary>
        public static Calendar Create(string description) {
            // generate the id
            int CalendarId = DBMgr.GetNextKey(1, "SELECT CalendarId FROM Calendar ORDER BY CalendarId", new List<SqlCeParameter>());

            // update the spoon hardware
            Calendar.Export((byte)CalendarId, description);
            // insert the calendar
            Calendar.Import((byte)CalendarId, description);


            return new Calendar() {
                Id = CalendarId,
                Description = description
            };
        }

        /// <summary>
        /// Writes only the database row; the controller is not contacted, so Create pairs it with
        /// Export.
        /// </summary>
        public static void Import(byte calendarId, string description) {
            string query = @"INSERT INTO Calendar (CalendarId, CalendarName) 
                           VALUES (@calId, @calName)";

            List<string> paramNames = new List<string> { "@calId", "@calName" };
            List<object> paramValues = new List<object> { calendarId, description };

            DBMgr.ExecNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// The calendar must exist on the controller before it can be named, hence CreateCalendar
        /// before UpdateCalendarName.
        /// </summary>
        public static void Export(byte calendarId, string description) {
            CommunicationMgr.CreateCalendar(calendarId);
            CommunicationMgr.UpdateCalendarName(calendarId, description);
        }
        #endregion

        /// <summary>
        /// Candidate entry numbers come from this calendar's own CalendarDates rows only, so
        /// numbers repeat across calendars; the result is cast to byte to fit the controller's
        /// entry field.
        /// </summary>
        public byte GetNextCalendarEntryId() {
            string query = @"SELECT   EmbeddedDBEntryNumber 
                           FROM     CalendarDates 
                           WHERE    CalendarId = @calId
                           ORDER BY EmbeddedDBEntryNumber";

            return (byte)(DBMgr.GetNextKey(1, query, new List<SqlCeParameter>() { new SqlCeParameter("@calId", Id) }));

        }

        /// <summary>
        /// Returns the number of rows updated, which is 0 when no row has this Id even though the
        /// controller was already renamed. The Description property is left unchanged.
        /// </summary>
        public int Save(string description) {
            // update spoon hardware
            CommunicationMgr.UpdateCalendarName((byte)Id, description);


            string query = @"UPDATE Calendar
                           SET    CalendarName=@calName
                           WHERE  CalendarId=@calId";

            List<string> paramNames = new List<string> { "@calName", "@calId" };
            List<object> paramValues = new List<object> { description, Id };

            int rowsAffected = DBMgr.ExecNonQuery(query, paramNames, paramValues);

            return rowsAffected;
        }

        /// <summary>
        /// The calendar is removed from the controller first, then its dates and its row.
        /// </summary>
        public int Delete() {
            CommunicationMgr.DeleteCalendar((byte)Id);

            string query = @"DELETE CALENDAR WHERE CalendarId=@calId";

            List<string> paramNames = new List<string> { "@calId" };
            List<object> paramValues = new List<object> { Id };
            // Date rows go before the calendar row, and both statements reuse the same parameter
            // lists. Only the count from the calendar row delete is returned, and the cached
            // CalendarDates list is not cleared.
            DBMgr.ExecNonQuery(@"DELETE CalendarDates WHERE CalendarId=@calId", paramNames, paramValues);

            int rowsAffected = DBMgr.ExecNonQuery(query, paramNames, paramValues);

            return rowsAffected;
        }

        /// <summary>
        /// Toggles the specified calendar date in the calendar.
        /// </summary>
        /// <param name="date">The date to toggle</param>
        /// <returns>Returns true if the date was added, false if the date was removed</returns>
        public bool ToggleCalendarDate(DateTime date) {
            // A single day is stored as a range whose start and stop are the same date, so the
            // lookup matches all six fields against one month, day and year.
            bool newStatus;

            // determine if the calendar date already exists
            string query = @"SELECT EmbeddedDBEntryNumber
                           FROM CalendarDates
                           WHERE CalendarId = @calId AND
                                 CalendarDates.EffectiveStartMonth = @dateMonth AND
                                 CalendarDates.EffectiveStartDay = @dateDay AND
                                 CalendarDates.EffectiveStartYear = @dateYear AND
                                 CalendarDates.EffectiveStopMonth = @dateMonth AND
                                 CalendarDates.EffectiveStopDay = @dateDay AND
                                 CalendarDates.EffectiveStopYear = @dateYear";

            List<string> paramNames = new List<string> { "@calId", "@dateMonth", "@dateDay", "@dateYear" };
            // Month and day go in as byte and year as short, matching the column types used when
            // the rows are written.
            List<object> paramValues = new List<object> { Id, (byte)date.Month, (byte)date.Day, (short)date.Year };

            // An entry number of 0 is read as "no such date", so a stored entry numbered 0 would
            // never be toggled off.
            byte entryNumber = Convert.ToByte(DBMgr.ExecScalar(query, paramNames, paramValues));
            // if we have records, we're toggling off
            if (entryNumber != 0) {
                // update hardware
                CommunicationMgr.UpdateCalendarEntry((byte)Id, entryNumber, MonthDayWildcard, MonthDayWildcard, YearWildcard, MonthDayWildcard, MonthDayWildcard, YearWildcard, LumaCANTranslate.DateRepresentationTypes.Absolute, new byte[] { });

                // delete the record in the database
                query = @"DELETE CalendarDates 
                        WHERE  CalendarId = @calId AND 
                               EmbeddedDBEntryNumber = @entryNumber";

                paramNames = new List<string> { "@calId", "@entryNumber" };
                paramValues = new List<object> { Id, entryNumber };

                DBMgr.ExecNonQuery(query, paramNames, paramValues);

                newStatus = false;
            }
            else {
                // determine the next id for the calendar entry
                entryNumber = GetNextCalendarEntryId();

                // update hardware
                CommunicationMgr.UpdateCalendarEntry((byte)Id, entryNumber, (byte)date.Month, (byte)date.Day, (ushort)date.Year, (byte)date.Month, (byte)date.Day, (ushort)date.Year, LumaCANTranslate.DateRepresentationTypes.Absolute, new byte[] { });

                // otherwise, add a new record
                query = @"INSERT INTO CalendarDates (CalendarId, EmbeddedDBEntryNumber, EffectiveStartMonth, 
                                                   EffectiveStartDay, EffectiveStartYear, EffectiveStopMonth, 
                                                   EffectiveStopDay, EffectiveStopYear, 
                                                   DateRepresentationType)
                        VALUES (@calId, @calDateEntryNumber, @dateMonth, @dateDay, @dateYear, @dateMonth, 
                                @dateDay, @dateYear, 0)";

                paramNames = new List<string> { "@calId", "calDateEntryNumber", "@dateMonth", "@dateDay", "@dateYear" };
                paramValues = new List<object> { Id, entryNumber, (byte)date.Month, (byte)date.Day, (short)date.Year };

                DBMgr.ExecNonQuery(query, paramNames, paramValues);

                newStatus = true;
            }

            return newStatus;
        }

        /// <summary>
        /// Lazy cache of this calendar's date rows, loaded on the first read of CalendarDates and
        /// kept for the life of the instance. ToggleCalendarDate and Delete do not touch it, so
        /// after those calls it can differ from the table until a new Calendar is loaded.
        /// </summary>
        List<CalendarDate> calendarDates;
        public List<CalendarDate> CalendarDates {
            get {
                if (calendarDates == null) {
                    calendarDates = new List<CalendarDate>();

                    string query = @"SELECT EmbeddedDBEntryNumber, CalendarDates.EffectiveStartMonth, 
                                          CalendarDates.EffectiveStartDay, CalendarDates.EffectiveStartYear, 
                                          CalendarDates.EffectiveStopMonth, CalendarDates.EffectiveStopDay, 
                                          CalendarDates.EffectiveStopYear, DateRepresentationType, 
                                          WeekOrDayRepresentation, DayOfWeekRepresentation, MonthOrYearRepresentation
                                   FROM   CalendarDates INNER JOIN
                                          Calendar ON CalendarDates.CalendarId = Calendar.CalendarId
                                   WHERE  (Calendar.CalendarId = @calId)";

                    List<SqlCeParameter> plist = new List<SqlCeParameter>() { new SqlCeParameter("@calId", this.Id) };


                    using (SqlCeDataReader reader = DBMgr.GetQueryReader(query, plist)) {
                        while (reader.Read()) {
                            // Nullable columns are read with "as", so DBNull, or a value of a
                            // different stored type, becomes null rather than throwing;
                            // EntryNumber uses a hard cast and must be present.
                            calendarDates.Add(new CalendarDate() {
                                EntryNumber = (byte)reader["EmbeddedDBEntryNumber"],
                                EffectiveStartMonth = reader["EffectiveStartMonth"] as byte?,
                                EffectiveStartDay = reader["EffectiveStartDay"] as byte?,
                                EffectiveStartYear = reader["EffectiveStartYear"] as short?,
                                EffectiveStopMonth = reader["EffectiveStopMonth"] as byte?,
                                EffectiveStopDay = reader["EffectiveStopDay"] as byte?,
                                EffectiveStopYear = reader["EffectiveStopYear"] as short?,
                                DateRepresentationType = reader["DateRepresentationType"] as byte?,
                                WeekOrDayRepresentation = reader["WeekOrDayRepresentation"] as byte?,
                                DayOfWeekRepresentation = reader["DayOfWeekRepresentation"] as byte?,
                                MonthOrYearRepresentation = reader["MonthOrYearRepresentation"] as byte?
                            });
                        }
                        reader.Close();
                    }
                }

                return calendarDates;
            }
        }

        /// <summary>
        /// Stores an absolute range, where a null month, day or year on either end is sent to the
        /// controller as a wildcard, and the database row records representation type 0 with no
        /// relative fields.
        /// </summary>
        public void AddDateRange(HDUDateStruct startDate, HDUDateStruct endDate) {
            // determine the next id for the calendar date entry
            byte calDateEntryNumber = GetNextCalendarEntryId();

            // update hardware
            CommunicationMgr.UpdateCalendarEntry((byte)this.Id, calDateEntryNumber, startDate.Month ?? MonthDayWildcard, startDate.Day ?? MonthDayWildcard, startDate.Year == null ? YearWildcard : (ushort)(startDate.Year.Value), endDate.Month ?? MonthDayWildcard, endDate.Day ?? MonthDayWildcard, endDate.Year == null ? YearWildcard : (ushort)(endDate.Year.Value), LumaCANTranslate.DateRepresentationTypes.Absolute, new byte[] { });

            // The row is written only after the controller call returns, using the same entry
            // number so both sides name the same slot.
            CalendarDate calDate = CalendarDate.Create((byte)this.Id, calDateEntryNumber, startDate, endDate, 0, null, null, null);

            // Appended only if the cache is already loaded; otherwise the next read of
            // CalendarDates loads the new row from the table.
            if (calendarDates != null) this.calendarDates.Add(calDate);
        }


        /// <summary>
        /// Same flow as AddDateRange, but the entry is marked relative: the controller gets the
        /// extra bytes in the order dayOfWeek, weekOrDay, monthOrYear, which differs from the
        /// parameter order, and the row stores representation type 1 with the three values.
        /// </summary>
        public void AddRelativeDateRange(HDUDateStruct startDate, HDUDateStruct endDate, byte weekOrDay, byte dayOfWeek, byte monthOrYear) {
            // determine the next id for the calendar date entry
            byte calDateEntryNumber = GetNextCalendarEntryId();

            // update hardware
            CommunicationMgr.UpdateCalendarEntry((byte)this.Id, calDateEntryNumber, startDate.Month ?? MonthDayWildcard, startDate.Day ?? MonthDayWildcard, startDate.Year == null ? YearWildcard : (ushort)(startDate.Year.Value), endDate.Month ?? MonthDayWildcard, endDate.Day ?? MonthDayWildcard, endDate.Year == null ? YearWildcard : (ushort)(endDate.Year.Value), LumaCANTranslate.DateRepresentationTypes.Relative, new byte[] {dayOfWeek, weekOrDay, monthOrYear });

            CalendarDate calDate = CalendarDate.Create((byte)this.Id, calDateEntryNumber, startDate, endDate, 1, weekOrDay, dayOfWeek, monthOrYear);

            if (calendarDates != null) this.calendarDates.Add(calDate);
        }
        #region Properties


        public bool IsNew {
            get;
            set;
        }

        /// <summary>
        /// Held as int but cast to byte for every controller call and for entry numbering, so only
        /// 0 to 255 map one to one.
        /// </summary>
        public int Id {
            get;
            set;
        }

        public string Description {
            get;
            set;
        }

        public short AgendaId {
            get;
            set;
        }

        public byte Priority {
            get;
            set;
        }
        #endregion
    }
}
