/*
 * Stores one date entry of a schedule calendar and returns it as an object. Create sends a
 * parameterized INSERT into CalendarDates to DBMgr.ExecNonQuery, passing parameter names and
 * values as two parallel lists. It then copies the same inputs into a new CalendarDate, which does
 * not keep the calendar id.
 */
using System.Collections.Generic;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
	/// <summary>
    /// Calendar dates class used for schedule devices.
	/// </summary>
	public class CalendarDate
	{
		/// <summary>
		/// Saved in the EmbeddedDBEntryNumber column, not in a column named EntryNumber.
		/// </summary>
		public byte EntryNumber { get; set; }
		public byte? EffectiveStartMonth { get; set; }
		public byte? EffectiveStartDay { get; set; }
		public short? EffectiveStartYear { get; set; }
		public byte? EffectiveStopMonth { get; set; }
		public byte? EffectiveStopDay { get; set; }
		public short? EffectiveStopYear { get; set; }
		/// <summary>
		/// Create always supplies this value, but it stays nullable like the three representation
		/// fields after it.
		/// </summary>
		public byte? DateRepresentationType { get; set; }
		public byte? WeekOrDayRepresentation { get; set; }
		public byte? DayOfWeekRepresentation { get; set; }
		public byte? MonthOrYearRepresentation { get; set; }

		/// <summary>
		///  Creates a new calendar dates object.
		/// </summary>
		/// <returns>New calendar dates object.</returns>
		public static CalendarDate Create(byte calendarId, byte entryNumber,
			HDUDateStruct startDate, HDUDateStruct endDate, byte dateRepresentationType,
			byte? weekOrDay,byte? dayOfWeek, byte? monthOrYear)
		{
			string query = "INSERT INTO CalendarDates (CalendarId, EmbeddedDBEntryNumber, EffectiveStartMonth, EffectiveStartDay, \r\n" +
						   "                                                  EffectiveStartYear, EffectiveStopMonth, EffectiveStopDay, EffectiveStopYear,\r\n" +
						   "                                                  DateRepresentationType, WeekOrDayRepresentation, DayOfWeekRepresentation,\r\n" +
						   "                                                  MonthOrYearRepresentation) \r\n" +
						   "                           VALUES (@calendarId, @EmbeddedDBEntryNumber, @effectiveStartMonth, @effectiveStartDay, \r\n" +
						   "                                   @effectiveStartYear, @effectiveStopMonth, @effectiveStopDay, @effectiveStopYear,\r\n" +
						   "                                   @dateRepresentationType, @weekOrDayRepresentation, @dayOfWeekRepresentation, \r\n" +
						   "                                   @monthOrYearRepresentation)";

			// These names pair with the values list by position, so the first name binds the first
			// value and so on. A new column must be added at the same index in the query, in this
			// list and in the values list.
			List<string> parms = new List<string>
			{
				"@calendarId",
				"@EmbeddedDBEntryNumber",
				"@effectiveStartMonth",
				"@effectiveStartDay",
				"@effectiveStartYear",
				"@effectiveStopMonth",
				"@effectiveStopDay",
				"@effectiveStopYear",
				"@dateRepresentationType",
				"@weekOrDayRepresentation",
				"@dayOfWeekRepresentation",
				"@monthOrYearRepresentation"
			};

			// Any of the last three values may be null and is passed to the insert as given.
			List<object> values = new List<object>
			{
				calendarId,
				entryNumber,
				startDate.Month,
				startDate.Day,
				startDate.Year,
				endDate.Month,
				endDate.Day,
				endDate.Year,
				dateRepresentationType,
				weekOrDay,
				dayOfWeek,
				monthOrYear
			};
			// The insert runs before the object is built, so if it throws, Create returns nothing.
			DBMgr.ExecNonQuery(query, parms, values);

			// The returned object mirrors the stored row, except for calendarId.
			return new CalendarDate
			{
				EntryNumber = entryNumber,
				EffectiveStartMonth = startDate.Month,
				EffectiveStartDay = startDate.Day,
				EffectiveStartYear = startDate.Year,
				EffectiveStopMonth = endDate.Month,
				EffectiveStopDay = endDate.Day,
				EffectiveStopYear = endDate.Year,
				DateRepresentationType = dateRepresentationType,
				WeekOrDayRepresentation = weekOrDay,
				DayOfWeekRepresentation = dayOfWeek,
				MonthOrYearRepresentation = monthOrYear
			};
		}
	}
}
