using System;
using System.Text;
using System.Collections;
using System.Xml;
using Globalization = System.Globalization;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Represents the pattern according to which an item occurs repeatedly.
	/// </summary>
	/// <remarks>
	/// <para>Use this class to change the pattern of occurrence of an item.</para>
	/// <para>See Item.Recurrence for how to enable an item to occur repeatedly.</para>
	/// <para>
	/// Recurrence behavior is controlled by the following properties: Pattern, DailyRecurrence, WeeklyRecurrence, MonthlyRecurrence, YearlyRecurrence,
	/// Days, DayOfMonth, Weeks, DaysOfWeek, Months, MonthOfYear, Occurrence and Day.
	/// </para>
	/// <para>
	/// The other properties control other aspects of the behavior:
	/// <list type="bullet">
	///		<item>
	///		<term>StartDate</term>
	///		<description>This property determines the initial valid date for an occurrence of the item.
	///		For example, if <b>DailyRecurrence</b> is set to <b>ByDayInterval</b>, <b>Days</b> is set to <b>2</b> and <b>StartDate</b> is set to <b>3/10/2005</b>,
	///		the item will occur every other day starting with 3/10/2005. StartDate defaults to todays date.</description>
	///		</item>
	///		<item>
	///		<term>RecurrenceEnd</term>
	///		<description>This property determines the reason for termination of the item occurrences.
	///		You can adjust this property to specify whether the recurrence has a limit and what that limit is.
	///		You can use this property at the same time as the StartDate to further customize
	///		an item's recurrence pattern. For example, you could set the start date to <b>2/10/2005</b> and the enddate to <b>3/10/2005</b>
	///		to create daily occurrences for a period of one month.</description>
	///		</item>
	///		<item>
	///		<term>NumOccurrences and EndDate</term>
	///		<description>The task summary can indicate that the task will be repeated after a specified number of occurrences has passed, or when
	///		the specified EndDate is reached. For example, you may want to include an item for two hours every day from September 10, 2005
	///		through October 10, 2005.</description>
	///		</item>
	/// </list>
	/// </para>
	/// <para>
	/// In addition to the properties listed above, the Recurrence class exposes the obtained occurrences of an Item instance
	/// via the GenerateItems and GetOccurrence methods.
	/// </para>
	/// <para>
	/// You can query whether a recurrence is different than another by using the SamePatternAs method.
	/// </para>
	/// <para>
	/// The Recurrence class provides a complete implementation of the Clone method.
	/// To clone a specified Recurrence instance, you should call the Clone method.
	/// To update the recurrence with the recurrence from another one, you should call ApplyPattern with the other recurrence as argument.
	/// </para>
	/// </remarks>
	public class Recurrence : ICloneable
	{
		/// <summary>
		/// Initializes a new instance of the Recurrence class.
		/// </summary>
		public Recurrence()
		{
			this._pattern		= RecurrencePattern.Weekly;
			this._daily			= DailyRecurrence.ByDayInterval;
			this._monthly		= MonthlyRecurrence.ByDayNumber;
			this._yearly		= YearlyRecurrence.SpecificDate;
			this._days			= 1;
			this._dayOfMonth	= 1;
			this._weeks			= 1;
			this._daysOfWeek	= DaysOfWeek.Monday;
			this._months		= 1;
			this._monthOfYear	= 1;
			this._occurrence	= Occurrence.First;
			this._day			= DayOfWeekType.AnyDay;
			this._interval		= TimeSpans.FromHours(1);
			this._startDate		= DateTime.Today;
			this._end			= RecurrenceEnd.Never;
			this._numOccurrences = 1;
			this._endDate		= DateTime.Today;
			this._exceptions	= new Hashtable();
			this._master		= null;
		}

		internal void AssociateWith(Item master)
		{
			// Reassigning the same item keeps its exceptions. Moving to another item detaches the
			// previous one first.
			if (this._master == master)
				return;

			if (this._master != null)
				this._master.Recurrence = null;

			this._master = master;
			OnReset();
		}

		internal event EventHandler Reset;

		private void OnReset()
		{
			// When no exceptions exist, this does nothing and does not raise Reset.
			if (_exceptions.Count == 0)
				return;

			// Any change to the pattern clears the exceptions, because their keys are occurrence
			// indices that a new pattern would make point at different dates.
			_exceptions.Clear();
			if (Reset != null)
				Reset(this, EventArgs.Empty);
		}

		int GetDayOfTheMonth(DateTime date, Occurrence occurrence, DayOfWeekType day)
		{
			int year = date.Year;
			int month = date.Month;
			int daysInMonth = DateTime.DaysInMonth(year, month);

			if (day == DayOfWeekType.AnyDay)			// any day
			{
				if (occurrence == Occurrence.Last)
					return daysInMonth;

				// For "any day", First to Fourth become days 1 to 4 of the month.
				return (int)occurrence + 1;
			}
			
			if (day == DayOfWeekType.Workday)			// weekday
			{
				if (occurrence == Occurrence.Last)
				{
					int lastWeekDay = daysInMonth;
					DayOfWeek dayOfWeek = new DateTime(year, month, lastWeekDay).DayOfWeek;
					while (dayOfWeek == DayOfWeek.Saturday || dayOfWeek == DayOfWeek.Sunday)
					{
						lastWeekDay = lastWeekDay - 1;
						dayOfWeek = new DateTime(year, month, lastWeekDay).DayOfWeek;
					}
					return lastWeekDay;
				}

				int dayOffset = 1;
				// Counts down 1 + occurrence matching days from the 1st. Occurrence.First is 0, so
				// the first weekday found ends the loop.
				int weekDays = 1 + (int)occurrence;

				DayOfWeek start = new DateTime(year, month, 1).DayOfWeek;
				while (true)
				{
					if (start != DayOfWeek.Saturday && start != DayOfWeek.Sunday)
						weekDays--;

					if (weekDays == 0)
						break;
					dayOffset++;

					// Cycles through the DayOfWeek values 0 to 6, wrapping from Saturday back to
					// Sunday.
					start = (DayOfWeek)((int)(start + 1) % 7);
				}

				return dayOffset;
			}

			if (day == DayOfWeekType.Weekend)			// weekend day
			{
				if (occurrence == Occurrence.Last)
				{
					int lastDay = daysInMonth;
					DayOfWeek dayOfWeek = new DateTime(year, month, lastDay).DayOfWeek;
					while ((dayOfWeek != DayOfWeek.Saturday && dayOfWeek != DayOfWeek.Sunday))
					{
						lastDay = lastDay - 1;
						dayOfWeek = new DateTime(year, month, lastDay).DayOfWeek;
					}
					return lastDay;
				}

				int dayOffset = 1;
				int weekendDays = 1 + (int)occurrence;

				DayOfWeek start = new DateTime(year, month, 1).DayOfWeek;
				while (true)
				{
					if (start == DayOfWeek.Saturday || start == DayOfWeek.Sunday)
						weekendDays--;

					if (weekendDays == 0)
						break;
					dayOffset++;

					start = (DayOfWeek)((int)(start + 1) % 7);
				}

				return dayOffset;
			}

			// specific day of the week
			DayOfWeek toFind = (DayOfWeek)((int)day - (int)DayOfWeekType.Sunday);

			if (occurrence == Occurrence.Last)
			{
				int lastDay = daysInMonth;
				DayOfWeek dayOfWeek = new DateTime(year, month, lastDay).DayOfWeek;
				while (dayOfWeek != toFind)
				{
					lastDay = lastDay - 1;
					dayOfWeek = new DateTime(year, month, lastDay).DayOfWeek;
				}
				return lastDay;
			}

			int dayOffset_ = 1;			
			int weekNumber = 1 + (int)occurrence;

			DayOfWeek startDay = new DateTime(year, month, 1).DayOfWeek;
			while (true)
			{
				if (startDay == toFind)
					weekNumber--;

				if (weekNumber == 0)
					break;
				dayOffset_++;

				startDay = (DayOfWeek)((int)(startDay + 1) % 7);
			}

			return dayOffset_;
		}

		// goes to the occurrence returned by the Event Validity Test function and
		// if a valid occurrence is not found returns the next valid ocuurence
		DateTime GotoFirstOccurrence(DateTime date, ref int index)
		{
			index = 0;
			// The start date itself is always the first candidate for the calendar patterns.
			// ByTimeInterval is excluded because its origin is the master's start time, not
			// _startDate.
			if (date == _startDate && _pattern != RecurrencePattern.ByTimeInterval)
				return date;

			switch (_pattern)
			{
			case RecurrencePattern.Daily:
				int diff;
				switch (_daily)
				{
				case DailyRecurrence.ByDayInterval:
					diff = (date - _startDate).Days;
					// Rounds the gap up to the next multiple of _days. For example, with _days = 3
					// and the date 4 days after the start, overDay = (3 - 4 % 3) % 3 = 2, so the
					// result is 6 days after the start and the index is 2.
					int overDay = (_days - diff % _days) % _days;
					// The index counts the whole intervals from the start to the returned date, so
					// it matches the OccurrenceIndex used as the exception key.
					index = (diff + overDay) / _days;
					return date + TimeSpans.FromDays(overDay);

				case DailyRecurrence.EveryWorkday:
					diff = (date - _startDate).Days;
					if (diff >= 7)
					{
						// Snaps back to a whole number of weeks from the start so the per-day scan
						// resumes on the same weekday as the start. For example, a gap of 17 days
						// gives 14 days and an index of 2 * 5 = 10 workdays passed.
						int weeks = diff - diff % 7;
						index = (weeks / 7) * 5;
						return _startDate + TimeSpans.FromDays(weeks);
					}
					break;
				case DailyRecurrence.EveryWeekend:
					diff = (date - _startDate).Days;
					if (diff >= 7)
					{
						// Snaps back the same way as for workdays, but a full week holds 2 weekend
						// days. For example, a gap of 15 days gives 14 days and an index of 4.
						int weeks = diff - diff % 7;
						index = (weeks / 7) * 2;
						return _startDate + TimeSpans.FromDays(weeks);
					}
					break;
				}
				break;

			case RecurrencePattern.Weekly:
				// The cycles are counted from the first occurrence, the first selected day on or
				// after the start (in the next week when the start's week has none left), as the
				// scan counts them. Each cycle from an occurrence holds exactly one of each
				// selected day.
				DateTime firstOccurrence = _startDate;
				if (!GetNextOccurrence(ref firstOccurrence))
				{
					firstOccurrence += TimeSpans.Day;
					GetNextOccurrence(ref firstOccurrence);
				}
				int weeksTopass = (date - firstOccurrence).Days;
				if (weeksTopass >= _weeks * 7)
				{
					// Snaps back to a whole number of repeat cycles. For example, with _weeks = 2
					// and a gap of 30 days from the first occurrence the cycle is 14 days, so 28
					// days remain and the index is 2 times the number of selected weekdays.
					int weeks = weeksTopass - weeksTopass % (_weeks * 7);
					int daysOfWeek = 0;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Monday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Tuesday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Wednesday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Thursday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Friday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Saturday) > 0)
						daysOfWeek++;
					if ((_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Sunday) > 0)
						daysOfWeek++;
					index = (weeks / (_weeks * 7)) * daysOfWeek;
					return firstOccurrence + TimeSpans.FromDays(weeks);
				}
				break;

			case RecurrencePattern.Monthly:
				switch (_monthly)
				{
				case MonthlyRecurrence.ByDayNumber:
					// recurrecne starts at
					int startMonth = _startDate.Month;
					int startYear = _startDate.Year;
					// When the start falls after this month's target day, counting begins with the
					// following month. The target is clamped to the month length, so day 31 in a
					// 30-day month means the 30th.
					if (
						_startDate.Day > Math.Min(_dayOfMonth, DateTime.DaysInMonth(startYear, startMonth))
						)
					{
						startMonth++;
						if (startMonth > 12)
						{
							startMonth = 1;
							startYear++;
						}
					}

					// checks if the date falls before the end_ month
					int endMonth = date.Month;
					int endYear = date.Year;
					// When the requested date falls before this month's target day, the search
					// backs up to the previous month so that an occurrence still pending in that
					// month is not skipped.
					if (
						date.Day < Math.Min(_dayOfMonth, DateTime.DaysInMonth(endYear, endMonth))
						)
					{
						endMonth--;
						if (endMonth < 1)
						{
							endMonth = 12;
							endYear--;
						}
					}

					// difference in months between the two dates
					endMonth += (endYear - startYear) * 12;
					if (endMonth >= startMonth)
					{
						// Rounds the month gap up to the next multiple of _months. For example,
						// with _months = 2, a start in March and an end in June, the gap is 3, the
						// index is 1 + 2 / 2 = 2, and the result lands in July.
						index = 1 + (endMonth - startMonth - 1) / _months;
						endMonth = startMonth + index * _months;
						// Converts the absolute month count back to a year and a month from 1 to
						// 12. For example, a count of 14 gives one year later and month 2.
						endYear = startYear + (endMonth - 1) / 12;
						endMonth = (endMonth - 1) % 12 + 1;
						int day = Math.Min(_dayOfMonth, DateTime.DaysInMonth(endYear, endMonth));
						return new DateTime(endYear, endMonth, day);
					}
					break;

				case MonthlyRecurrence.ByDayType:
					startMonth = _startDate.Month;
					startYear = _startDate.Year;
					int currDayOffset = GetDayOfTheMonth(_startDate, _occurrence, _day);
					if (_startDate.Day > currDayOffset)
					{
						startMonth++;
						if (startMonth > 12)
						{
							startMonth = 1;
							startYear++;
						}
					}

					endMonth = date.Month;
					endYear = date.Year;
					currDayOffset = GetDayOfTheMonth(date, _occurrence, _day);
					if (date.Day < currDayOffset)
					{
						endMonth--;
						if (endMonth < 1)
						{
							endMonth = 12;
							endYear--;
						}
					}

					endMonth += (endYear - startYear) * 12;
					if (endMonth > startMonth)
					{
						index = (endMonth - startMonth - 1) / _months;
						// Unlike ByDayNumber, this branch rounds down, so it returns the occurrence
						// in the month on or before the requested date. Later steps move forward
						// from there to the matching weekday.
						endMonth = startMonth + index * _months;
						endYear = startYear + (endMonth - 1) / 12;
						endMonth = (endMonth - 1) % 12 + 1;
						// The first of the month is passed so that only the year and month affect
						// the nth-day lookup.
						currDayOffset = GetDayOfTheMonth(new DateTime(endYear, endMonth, 1), _occurrence, _day);
						return new DateTime(endYear, endMonth, currDayOffset);
					}
					break;
				}
				break;

			case RecurrencePattern.Yearly:
				switch (_yearly)
				{
				case YearlyRecurrence.SpecificDate:
					int startMonth = _startDate.Month;
					int startYear = _startDate.Year;
					int day = Math.Min(_dayOfMonth, DateTime.DaysInMonth(startYear, startMonth));
					if (startMonth > _monthOfYear || (startMonth == _monthOfYear && day > _startDate.Day))
						startYear++;

					int endMonth = date.Month;
					int endYear = date.Year;
					day = Math.Min(_dayOfMonth, DateTime.DaysInMonth(endYear, endMonth));
					if (endMonth < _monthOfYear || (endMonth == _monthOfYear && day < date.Day))
						endYear--;

					if (endYear >= startYear)
					{
						index = endYear - startYear;
						// Returns the first of the target month. GetNextOccurrence later moves it
						// forward to the specific day or day type.
						return new DateTime(endYear, _monthOfYear, 1);
					}
					break;

				case YearlyRecurrence.ByDayType:
					startMonth = _startDate.Month;
					startYear = _startDate.Year;
					int currDayOffset = GetDayOfTheMonth(_startDate, _occurrence, _day);
					if (startMonth > _monthOfYear || (startMonth == _monthOfYear && currDayOffset > _startDate.Day))
						startYear++;

					endMonth = date.Month;
					endYear = date.Year;
					currDayOffset = GetDayOfTheMonth(date, _occurrence, _day);
					if (endMonth < _monthOfYear || (endMonth == _monthOfYear && currDayOffset < date.Day))
						endYear--;

					if (endYear >= startYear)
					{
						index = endYear - startYear;
						return new DateTime(endYear, _monthOfYear, 1);
					}
					break;
				}
				break;
			case RecurrencePattern.ByTimeInterval:
				if (date < _master.StartTime)
				{
					return _master.StartTime;
				}
				else
				{
					long period = date.Ticks - _master.StartTime.Ticks;
					long inter = _interval.Ticks;

					long times = period / inter;
					// The cast to int limits this to about 2.1 billion intervals.
					index = (int)times;

					// we are in the middle of a period. Start time is inclusive so
					// ommit this as potential start time and return the end of this period.
					if ((times != 0) && (period % times > 0))
						index++;

					return _master.StartTime + new TimeSpan(index * inter);
				}
			}

			return _startDate;
		}

		/// <summary>
		/// Moves the next occurrence of the recurrence to startDate.
		/// </summary>
		/// <param name="startDate">Next calculated occurrence will be copied to this argument.</param>
		/// <returns><b>true</b> if next occurrence is valid otherwise <b>false</b>.</returns>
		bool GetNextOccurrence(ref DateTime startDate)
		{
			DateTime temp = startDate;
			switch (_pattern)
			{
			case RecurrencePattern.Daily:

				switch (_daily)
				{
				case DailyRecurrence.ByDayInterval:
					break;

				case DailyRecurrence.EveryWorkday:	// each weekday
					DayOfWeek dayOfWeek = temp.DayOfWeek;
					if (dayOfWeek == DayOfWeek.Saturday || dayOfWeek == DayOfWeek.Sunday)
					{
						// Saturday (6) gives 2 - 0 = 2 and lands on Monday. Sunday (0) gives 2 - 1
						// = 1 and also lands on Monday.
						int offset = 2 - ((int)dayOfWeek + 1) % 7;
						temp += TimeSpans.FromDays(offset);
					}
					break;

				case DailyRecurrence.EveryWeekend:
					dayOfWeek = temp.DayOfWeek;
					if (dayOfWeek != DayOfWeek.Saturday && dayOfWeek !=  DayOfWeek.Sunday)
					{
						// From a weekday this moves forward to Saturday. For example, Monday (1)
						// gets an offset of 5.
						int offset = (6 - (int)dayOfWeek);
						temp += TimeSpans.FromDays(offset);
					}
					break;
				}
				break;

			case RecurrencePattern.Weekly:

				bool[] day_of_week = new bool[7]
					{
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Sunday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Monday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Tuesday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Wednesday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Thursday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Friday) != 0,
						(this._daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Saturday) != 0
					};

				int i = (int)temp.DayOfWeek;
				// Scans forward only to the end of the current Sunday-to-Saturday week. If no
				// selected day remains, this returns false and the caller advances by weeks.
				while (i < 7)
				{
					if (day_of_week[i])
						break;

					i++;

					// The date is not moved past Saturday, so the caller sees Saturday and can
					// jump to the next week.
					if (i != 7)
						temp += TimeSpans.Day;
				}

				if (i == 7)
				{
					startDate = temp;
					return false;
				}
				break;

			case RecurrencePattern.Monthly:

				switch (_monthly)
				{
				case MonthlyRecurrence.ByDayNumber:
					int day = Math.Min(_dayOfMonth, DateTime.DaysInMonth(temp.Year, temp.Month));
					// This month's target day has already passed. The caller then moves to the
					// next month.
					if (temp.Day > day)
						return false;

					temp = new DateTime(temp.Year, temp.Month, day);
					break;

				case MonthlyRecurrence.ByDayType:
					day = GetDayOfTheMonth(temp, _occurrence, _day);
					if (temp.Day > day)
						return false;

					temp = new DateTime(temp.Year, temp.Month, day);
					break;
				}
				break;

			case RecurrencePattern.Yearly:

				switch (_yearly)
				{
				case YearlyRecurrence.SpecificDate:

					if (temp.Month == _monthOfYear)
					{
						int month_days = DateTime.DaysInMonth(temp.Year, temp.Month);
						int day = Math.Min(_dayOfMonth, month_days);
						if (temp.Day <= day)
						{
							int offset = day - temp.Day;
							temp += TimeSpans.FromDays(offset);
							break;
						}

						// The target day has passed, so the date jumps to the 1st of the following
						// month and the loop below walks around to the target month again.
						int offset_ = month_days - temp.Day + 1;
						temp += TimeSpans.FromDays(offset_);
					}

					// Walks month by month, always landing on the 1st, until the target month is
					// reached.
					while (temp.Month != _monthOfYear)
					{
						int month_days = DateTime.DaysInMonth(temp.Year, temp.Month);
						temp += TimeSpans.FromDays(month_days - temp.Day + 1);
					}

					int monthDays = DateTime.DaysInMonth(temp.Year, temp.Month);
					int dayOfMonth = Math.Min(_dayOfMonth, monthDays);
					// The date is on the 1st at this point, so moving forward by dayOfMonth - 1
					// reaches the clamped target day.
					if (dayOfMonth > 1)
						temp += TimeSpans.FromDays(dayOfMonth - temp.Day);
					break;

				case YearlyRecurrence.ByDayType:
					if (temp.Month == _monthOfYear)
					{
						int day = GetDayOfTheMonth(temp, _occurrence, _day);
						if (temp.Day <= day)
						{
							int offset = day - temp.Day;
							temp += TimeSpans.FromDays(offset);
							break;
						}

						int month_days = DateTime.DaysInMonth(temp.Year, temp.Month);
						int offset_ = month_days - temp.Day + 1;
						temp += TimeSpans.FromDays(offset_);
					}

					while (temp.Month != _monthOfYear)
					{
						int month_days = DateTime.DaysInMonth(temp.Year, temp.Month);
						temp += TimeSpans.FromDays(month_days - temp.Day + 1);
					}

					// The date is on the 1st of the target month here, so moving forward by the
					// computed day minus 1 reaches the nth matching day.
					int day_occurrence = GetDayOfTheMonth(temp, _occurrence, _day);
					if (day_occurrence > 1)
						temp += TimeSpans.FromDays(day_occurrence - 1);
					break;
				}
				break;
			case RecurrencePattern.ByTimeInterval:
				// any time occurence is valid
				break;
			}

			startDate = temp;
			return true;
		}

		Item GetNextOccurrence(Item master, ref DateTime startDate)
		{
			if (!GetNextOccurrence(ref startDate))
				return null;

			Type type = master.GetType();
			// The item type must have a public parameterless constructor. Otherwise GetConstructor
			// returns null and the Invoke call fails.
			Item occurrence = (Item)type.GetConstructor(new Type[0]).Invoke(null);

			if (_pattern != RecurrencePattern.ByTimeInterval)
			{
				int year = startDate.Year;
				int month = startDate.Month;
				int day = startDate.Day;
				// The time of day always comes from the master's StartTime, while the date comes
				// from the pattern.
				int hour = _master.StartTime.Hour;
				int minute = _master.StartTime.Minute;
				int second = _master.StartTime.Second;

				occurrence.StartTime = new DateTime(year, month, day, hour, minute, second);
			}
			else
			{
				occurrence.StartTime = startDate;
			}
			// Each occurrence keeps the master's duration, including durations that cross
			// midnight.
			occurrence.EndTime = occurrence.StartTime + (master.EndTime - master.StartTime);

			return occurrence;
		}

		/// <summary>
		/// Gets the occurrence with the specified index if such exists.
		/// </summary>
		/// <param name="index">Index of the occurrence returned.</param>
		/// <param name="isDeleted"><b>true</b> if the occurrence is marked as deleted; otherwise <b>false</b>.</param>
		/// <returns>The occurrence with the specified index.</returns>
		public Item GetOccurrence(int index, ref bool isDeleted)
		{
			return GetOccurrence(index, ref isDeleted, false);
		}

		/// <summary>
		/// Gets the occurrence with the specified index if such exists.
		/// </summary>
		/// <param name="index">Index of the occurrence returned.</param>
		/// <param name="isDeleted"><b>true</b> if the occurrence is marked as deleted; otherwise <b>false</b>.</param>
		/// <param name="noException">If <b>true</b> the exception (if any) that corresponds to this index will be not returned;
		/// otherwise the returned occurrence may be an exception.</param>
		/// <returns>The occurrence with the specified index.</returns>
		public Item GetOccurrence(int index, ref bool isDeleted, bool noException)
		{
			if (_master == null)
				throw new InvalidOperationException(
					"The recurrence is not associated with an item."
					);
			if (index < 0)
			{
				object[] args = new object[3] { index, "index", 0 };
				throw new ArgumentException(
					Resources.GetString("ExBelowLowBound", args), "index"
					);
			}
			if (_end == RecurrenceEnd.NumOccurrences && index >= _numOccurrences)
				return null;

			DateTime startDate = _startDate;
			DateTime endDate = DateTime.MaxValue;	// no end
			// Both limits are inclusive dates, and EndDate is compared directly against each
			// candidate date.
			if (_end == RecurrenceEnd.EndDate && _endDate < endDate)
				endDate = _endDate;

			int j = 0;
			Item occurrence = null;
			DateTime nextDate = GotoFirstOccurrence(_startDate, ref j);
			while(true)
			{
				// The loop stops at the end date or after the occurrence limit, even before the
				// index is reached, and then returns null.
				if (nextDate > endDate ||
					((_end == RecurrenceEnd.NumOccurrences) && j >= _numOccurrences))
					break;

				Item result = GetNextOccurrence(_master, ref nextDate);
				if (nextDate > endDate)
					break;

				// A null result only means the candidate day did not match. The index j advances
				// only for real occurrences, so it stays dense.
				if (result != null && nextDate >= startDate)
				{
					result.CopyOccurrenceInternal(_master);
					result.SetOccurrence(this, j);

					if (j == index)
					{
						occurrence = result;
						break;
					}
				}
				if (result != null)
					j++;

				switch (_pattern)
				{
				case RecurrencePattern.Daily:
					switch (_daily)
					{
					case DailyRecurrence.ByDayInterval:
						nextDate += TimeSpans.FromDays(_days);
						break;
					case DailyRecurrence.EveryWorkday:
					case DailyRecurrence.EveryWeekend:
						nextDate += TimeSpans.Day;
						break;
					}
					break;

				case RecurrencePattern.Weekly:
					int weeks = _weeks;
					// Before the first occurrence, the scan moves only one week so that selected
					// days early in the first week are not skipped.
					if (j == 0)		//if this is the first occurrence, add only 1 week
						weeks = 1;

					// From Saturday, the scan jumps over the skipped weeks to the next Sunday. A
					// failed match jumps weeks directly. A match moves one day to look for the
					// next selected weekday in the same week.
					if (nextDate.DayOfWeek == DayOfWeek.Saturday)
						nextDate += TimeSpans.FromDays(7 * (weeks - 1) + 1);
					else if (result == null)
						nextDate += TimeSpans.FromDays(7 * (weeks - 1));
					else
						nextDate += TimeSpans.Day;
					break;

				case RecurrencePattern.Monthly:
					// Moves to the 1st of the next month. After a match, it also skips _months - 1
					// more months.
					int daysInMonth = DateTime.DaysInMonth(nextDate.Year, nextDate.Month) - nextDate.Day + 1;
					nextDate += TimeSpans.FromDays(daysInMonth);

					if (result != null)
						for (int k = 0; k < _months - 1; k++)
						{
							daysInMonth = DateTime.DaysInMonth(nextDate.Year, nextDate.Month);
							nextDate += TimeSpans.FromDays(daysInMonth);
						}
					break;

				case RecurrencePattern.Yearly:
					// Yearly patterns move by a single day, and GetNextOccurrence jumps the rest
					// of the way to the target month.
					nextDate += TimeSpans.Day;
					break;

				case RecurrencePattern.ByTimeInterval:
					// We add the interval even if a valid occurrence was generated because
					// two occurrences may occur at the same current time (start and end for example).
					// This may lead to invalid behavior. If the interval is zero ticks we are in
					// an infinite loop but in this case there is an error in user code.
					nextDate += _interval;
					break;
				}
			}

			// searches for exception which overrides the found occurrence
			if (occurrence != null && _exceptions.Contains(index) && !noException)
			{
				RecurrenceException exception = _exceptions[index] as RecurrenceException;
				occurrence = exception.Item;
				isDeleted = exception.IsDeleted;
			}

			return occurrence;
		}

		/// <summary>
		/// Returns the collection of occurrences.
		/// </summary>
		/// <param name="startDate">Generating start date.</param>
		/// <param name="endDate">Generating end date.</param>
		/// <returns>Adds the new occurrences to the collection.</returns>
		public ItemCollection GenerateItems(DateTime startDate, DateTime endDate)
		{
			if (_master == null)
				throw new InvalidOperationException(
					"Cannot generate items for recurrence that is not associated."
					);
			ItemCollection items = new ItemCollection(true);

			Type type = _master.GetType();

			DateTime start = startDate;
			// Calendar patterns search from midnight of the requested day so that an occurrence
			// starting earlier that day is included. Interval patterns keep the exact time.
			if (_pattern != RecurrencePattern.ByTimeInterval)
				start = startDate.Date;
			if (_startDate > start)
				start = _startDate;
			// The end is cut to midnight, so with calendar patterns occurrences on endDate's own
			// day are still included because the candidate dates have no time of day.
			DateTime end = endDate.Date;
			if (_end == RecurrenceEnd.EndDate && _endDate < end)
				end = _endDate;

			int j = 0;
			DateTime nextDate = GotoFirstOccurrence(start, ref j);
			while(true)
			{
				if (nextDate > end ||
					(_end == RecurrenceEnd.NumOccurrences && j >= _numOccurrences))
					break;

				Item result = GetNextOccurrence(_master, ref nextDate);
				if (nextDate > end)
					break;

				if (result != null && nextDate >= start)
				{
					result.CopyOccurrenceInternal(_master);
					result.SetOccurrence(this, j);
					items.Add(result);
				}
				if (result != null)
					j++;

				switch (_pattern)
				{
				case RecurrencePattern.Daily:
					switch (_daily)
					{
					case DailyRecurrence.ByDayInterval:
						nextDate += TimeSpans.FromDays(_days);
						break;
					case DailyRecurrence.EveryWorkday:
					case DailyRecurrence.EveryWeekend:
						nextDate += TimeSpans.Day;
						break;
					}
					break;

				case RecurrencePattern.Weekly:
					int weeks = _weeks;
					if (j == 0)		//if this is the first occurrence, add only 1 week
						weeks = 1;

					if (nextDate.DayOfWeek == DayOfWeek.Saturday)
						nextDate += TimeSpans.FromDays(7 * (weeks - 1) + 1);
					else if (result == null)
						nextDate += TimeSpans.FromDays(7 * (weeks - 1));
					else
						nextDate += TimeSpans.Day;
					break;

				case RecurrencePattern.Monthly:
					int daysInMonth = DateTime.DaysInMonth(nextDate.Year, nextDate.Month) - nextDate.Day + 1;
					nextDate += TimeSpans.FromDays(daysInMonth);

					if (result != null)
						for (int k = 0; k < _months - 1; k++)
						{
							daysInMonth = DateTime.DaysInMonth(nextDate.Year, nextDate.Month);
							nextDate += TimeSpans.FromDays(daysInMonth);
						}
					break;

				case RecurrencePattern.Yearly:
					nextDate += TimeSpans.Day;
					break;

				case RecurrencePattern.ByTimeInterval:
					// step to the next interval
					nextDate += _interval;
					break;
				}
			}

			// Tracks the exceptions that already replaced a generated occurrence so they are not
			// added twice below.
			Hashtable copiedExceptions = new Hashtable();
			int i = 0;
			while (i < items.Count)
			{
				j = items[i].OccurrenceIndex;
				if (_exceptions.Contains(j))
				{
					RecurrenceException exc = _exceptions[j] as RecurrenceException;
					copiedExceptions.Add(exc, exc);
					if (exc.IsDeleted)
					{
						// Deleted occurrences are removed and i is not advanced, because the next
						// item has shifted into this slot.
						items.RemoveAt(i);
						continue;
					}
					else
					{
						items[i] = exc.Item;
					}
				}
				i++;
			}

			// Edited exceptions whose original occurrence fell outside the range are still added,
			// because a moved item may now appear inside it. They are added regardless of the
			// range.
			foreach (RecurrenceException ex in _exceptions.Values)
			{
				if (!copiedExceptions.Contains(ex))
				{
					if (!ex.IsDeleted)
						items.Add(ex.Item);
				}
			}

			return items;
		}

		/// <summary>
		/// Gets or sets the recurrence pattern.
		/// </summary>
		/// <remarks>
		/// Use this property to specify the basic occurrence pattern. This property only specifies how often the item occurs.
		/// Set other properties to specify in more detail when the item occurs. The default is <b>Recurrence.RecurrencePattern.Weekly</b>.
		/// </remarks>
		public RecurrencePattern Pattern
		{
			get { return _pattern; }
			set 
			{ 
				if (_pattern == value)
					return;

				_pattern = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets daily recurrence type.
		/// </summary>
		/// <remarks>
		/// A daily recurrence defines the day such as every three days, and every weekday. 
		/// This property is set only for the RecurrencePattern.Daily pattern. The default is  <b>DailyRecurrence.ByDayInterval</b>.
		/// </remarks>
		public DailyRecurrence DailyRecurrence
		{
			get { return _daily; }
			set 
			{ 
				if (_daily == value)
					return;

				_daily = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the monthly recurrence type.
		/// </summary>
		/// <remarks>
		/// This property defines the  day as displayed in the Appointment dialog (SelectMonthlyDay, SelectMonthlyWeekday).
		/// This property is set only for the Recurrence.RecurrencePattern.Monthly pattern. The default is <b>MonthlyRecurrence.ByDayNumber</b>.
		/// </remarks>
		public MonthlyRecurrence MonthlyRecurrence
		{
			get { return _monthly; }
			set 
			{ 
				if (_monthly == value)
					return;

				_monthly = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the yearly recurrence type.
		/// </summary>
		/// <remarks>
		/// This property defines the day as displayed in the Appointment dialog (SelectYearlyDay, SelectYearlyMonthDay).
		/// This property is set only for the Recurrence.RecurrencePattern.Yearly pattern. The default is <b>YearlyRecurrence.SpecificDate</b>.
		/// </remarks>
		public YearlyRecurrence YearlyRecurrence
		{
			get { return _yearly; }
			set 
			{ 
				if (_yearly == value)
					return;

				_yearly = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets every how many days the item occurs.
		/// </summary>
		/// <remarks>
		/// This property is set only for the <b>Recurrence.RecurrencePattern.Daily</b> pattern. The default is <b>1</b>.
		/// </remarks>
		public int Days
		{
			get { return _days; }
			set 
			{
				if (value <= 0)
				{
					object[] args = new object[3] { value, "Days", 1 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExBelowLowBound", args)
						);
				}

				if (_days == value)
					return;

				_days = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the day number of the month which the item occurs.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to specify the day number of the month that the item occurs. For example, if a meeting 
		/// occurs on the 23rd day of every month, set this property to 23. Apply this property to the <b>ByDayNumber</b> setting of the 
		/// <b>YearlyRecurrence</b> and <b>MonthlyRecurrence</b> properties.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Monthly</b> pattern. The default is <b>1</b>.</para>
		/// </remarks>
		public int DayOfMonth
		{
			get { return _dayOfMonth; }
			set 
			{ 
				if (value <= 0 || value > 31)
				{
					object[] args = new object[4] { value, "DayOfMonth", 1, 31 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExOutOfRange", args)
						);
				}

				if (_dayOfMonth == value)
					return;

				_dayOfMonth = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets every how many weeks the item occurs.
		/// </summary>
		/// <remarks>
		/// <para>You should use this property to specify the number of weeks between each occurrence. For example, if a task occurs every three weeks,
		/// you should adjust this property to 3. Apply this property to the <b>RecurrencePattern.Weekly</b> setting of tha <b>Pattern</b> property.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Weekly</b> pattern. The default is <b>1</b>.</para>
		/// </remarks>
		public int Weeks
		{
			get { return _weeks; }
			set 
			{ 
				if (value <= 0)
				{
					object[] args = new object[3] { value, "Weeks", 1 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExBelowLowBound", args)
						);
				}

				if (_weeks == value)
					return;

				_weeks = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the days of the week that the item occurs.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to specify the day or days of the week that an item occurs. 
		/// Apply this property to the Pattern property.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Weekly</b> pattern. 
		/// The default is <b>DaysOfWeek.Monday</b>.</para>
		/// </remarks>
		public DaysOfWeek DaysOfWeek
		{
			get { return _daysOfWeek; }
			set 
			{ 
				if (_daysOfWeek == value)
					return;

				_daysOfWeek = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets every how many months the item occurs.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to specify the month(s) of the year on which the item occurs. For example, if you want a reminder to occur every
		/// other month instead of every month, specify an interval of 2.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Monthly</b> pattern. The default is <b>1</b>.</para>
		/// </remarks>
		public int Months
		{
			get { return _months; }
			set 
			{ 
				if (value <= 0)
				{
					object[] args = new object[3] { value, "Months", 1 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExBelowLowBound", args)
						);
				}

				if (_months == value)
					return;

				_months = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets in which month the item occurs.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to specify the month that an item occurs. For example, you can apply this property to a task that occurs once in March.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Yearly</b> pattern. The default is <b>1</b>.</para>
		/// </remarks>
		public int MonthOfYear
		{
			get { return _monthOfYear; }
			set 
			{ 
				if (value <= 0 || value > 12)
				{
					object[] args = new object[4] { value, "MonthOfYear", 1, 12 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExOutOfRange", args)
						);
				}

				if (_monthOfYear == value)
					return;

				_monthOfYear = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the number of the week that an item occurs.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to specify the number of the week that an item occurs. For example, if you want a task to occur on the first Monday 
		/// of November, set this property to <b>Occurrence.First</b>. You can apply this property to the ByDayType setting of the 
		/// Recurrence.YearlyRecurrence and Recurrence.MonthlyRecurrence properties.</para>
		/// <para>This property is set only for the Recurrence.RecurrencePattern.Monthly and for the Recurrence.RecurrencePattern.Yearly patterns. The default is Occurrence.First.</para>
		/// </remarks>
		public Occurrence Occurrence
		{
			get { return _occurrence; }
			set 
			{ 
				if (_occurrence == value)
					return;

				_occurrence = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the type of day on which the task occurs.
		/// </summary>
		/// <remarks>
		/// <para>You should use this property to specify the type of day for an annual or monthly recurrence. For example, if 
		/// you want an item that occurs the first Monday of November, set this property to <b>first</b>. Apply this property to the <b>ByDayType</b>
		/// setting of each month <b>YearlyRecurrence</b> and <b>MonthlyRecurrence</b>.</para>
		/// <para>This property is set only for the <b>RecurrencePattern.Monthly</b> and for the <b>RecurrencePattern.Yearly</b> patterns. The default is DayOfWeekType.AnyDay.</para>
		/// </remarks>
		public DayOfWeekType Day
		{
			get { return _day; }
			set 
			{ 
				if (_day == value)
					return;

				_day = value;
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the interval of by time occurrences.
		/// </summary>
		/// <remarks>
		/// This member specifies the interval between the generated occurrences. This property is available when the pattern is set to
		/// RecurrencePattern.ByTimeInterval, otherwise it is ignored. The default is one hour.
		/// </remarks>
		public TimeSpan Interval
		{
			get { return _interval; }
			set
			{
				if (_interval == value)
					return;

				_interval = value;
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the date to start the recurrence.
		/// </summary>
		/// <remarks>
		/// Use this property to change the date at which the Recurrence occurs. This property affects the <b>RecurrenceEnd.NumOccurrences</b> 
		/// and <b>RecurrenceEnd.EndDate</b> recurrence ending. The default is the current day.
		/// </remarks>
		public DateTime StartDate
		{
			get { return _startDate; }
			set 
			{
				// Only the date part is stored, so setting a time on the same day does not reset
				// the exceptions.
				if (_startDate == value.Date)
					return;

				_startDate = value.Date;
				OnReset();
			}
		}
		
		/// <summary>
		/// Gets or sets the recurrence's ending.
		/// </summary>
		///	<remarks>
		///	<para>Use this property to specify when the recurrence ends. You can adjust this property to specify whether 
		///	the recurrence has a limit and what that limit is. You can use this property at the same time as the 
		///	<b>StartDate</b> to further customize an item recurrence pattern. For example, you could set the start date 
		///	to <b>10/10/03</b> and the enddate to <b>10/11/03</b> to create daily occurrences for a period of one month.</para>
		///	<para>The default is <b>RecurrenceEnd.Never</b>.</para>
		///	</remarks>
		///	<seealso cref="MindFusion.Scheduling.Recurrence.StartDate"/>
		public RecurrenceEnd RecurrenceEnd
		{
			get { return _end; }
			set 
			{ 
				if (_end == value)
					return;
				
				_end = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the number of occurrences of the recurrence.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to identify the number of occurrences before the recurrence is complete. For example, if your item occurs 20 days, 
		/// set the value of this property to 20. Set this property when you want to specify the number of times the recurrence 
		/// will occur before it ends, instead of specifying an end date.</para>
		/// <para>Make sure <b>RecurrenceEnd</b> is set to <b>RecurrenceEnd.NumOccurrences</b> in order for the recurrece to stop
		/// after NumOccurrences. The default is <b>1</b>.</para>
		/// </remarks>
		public int NumOccurrences
		{
			get { return _numOccurrences; }
			set 
			{
				if (value <= 0 || value > 999)
				{
					object[] args = new object[4] { value, "NumOccurrences", 1, 999 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExOutOfRange", args)
						);
				}

				if (_numOccurrences == value)
					return;

				_numOccurrences = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets or sets the date to end the recurrence.
		/// </summary>
		/// <remarks>
		/// <para>Use this property to identify the date to end recurrence. For example, you might want an item to occur every five days starting at 
		/// 12/2/2001 until 12/30/2001. Set this property when you want to specify the date the recurrence will end instead of specifying 
		/// end numer of occurrences.</para>
		/// <para>
		/// Make sure <b>RecurrenceEnd</b> is set to <b>RecurrenceEnd.EndDate</b> in order for the recurrece to stop on EndDate. The default
		/// is today.
		/// </para>
		/// </remarks>
		public DateTime EndDate
		{
			get { return _endDate; }
			set 
			{ 
				if (_endDate == value.Date)
					return;

				// The equality test uses value.Date but stores value with its time.
				_endDate = value; 
				OnReset();
			}
		}

		/// <summary>
		/// Gets the exception items.
		/// </summary>
		/// <remarks>
		/// This property cannot be modified.
		/// </remarks>
		public ICollection Exceptions
		{ 
			get { return _exceptions.Values; }
		}

		/// <summary>
		/// Gets the item that owns this recurrence.
		/// </summary>
		/// <remarks>The item is automatically set when you assign a recurrence to the Item.Recurrence property.
		/// This property cannot be modified. </remarks>
		public Item Master
		{
			get { return _master; }
		}

		/// <summary>
		/// Returns a string describing the recurrence in a specified format.
		/// </summary>
		/// <remarks>
		/// <b>ToString</b> returns a text like this one: "Occurs every other week on Monday effective 12/2/2002 until 12/2/2015, from 12:00 AM to 2:00 AM".
		/// </remarks>
		public string ToString(Globalization.DateTimeFormatInfo info)
		{
			StringBuilder res = new StringBuilder();
			string[] months = new string[]{ "first", "second", "third", "fourth", "last" };
            string[] days = new string[] {
											 "day",
											 "weekday",
											 "weekend day",
											 info.DayNames[0],
											 info.DayNames[1],
											 info.DayNames[2],
											 info.DayNames[3],
											 info.DayNames[4],
											 info.DayNames[5],
											 info.DayNames[6]
										 };

			switch(_pattern)
			{
			case RecurrencePattern.Daily:
				res.Append("Occurs every");
				switch (_daily)
				{
				case DailyRecurrence.ByDayInterval:
					if (_days == 1)
						res.Append(" day");
					else
					{
						res.Append(" ");
						res.Append(Convert.FromInt32(_days));
						res.Append(" days");
					}
					break;
				case DailyRecurrence.EveryWorkday:
					res.Append(" weekday");
					break;
				case DailyRecurrence.EveryWeekend:
					res.Append(" weekend day");
					break;
				}
				break;

			case RecurrencePattern.Weekly:
				res.Append("Occurs every");
				if (_weeks > 1)
				{
					res.Append(" ");
					res.Append(Convert.FromInt32(_weeks));
					res.Append(" week(s) on");
				}

				bool[] directions = new bool[7]
				{
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Sunday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Monday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Tuesday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Wednesday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Thursday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Friday) > 0,
					(_daysOfWeek & MindFusion.Scheduling.DaysOfWeek.Saturday) > 0
				};

				int numDirections = 0;
				foreach (bool direction in directions)
				{
					if (direction)
						numDirections++;
				}

				int counter = 0;
				for(int i = 0; i < 7; i++)
				{
					if (directions[i])
					{
						if (counter > 0)
						{
							if (numDirections == 2)
								res.Append(" and");
							else
							{
								if (counter < numDirections - 1)
									res.Append(",");
								else
									res.Append(", and");
							}
						}
						res.Append(" ");
						res.Append(info.DayNames[i]);
						counter++;
					}
				}
				// The day-name clauses are joined as "A and B" for two days and as "A, B, and C"
				// for three or more; the counts come from the same bitmask used to generate
				// occurrences.
				break;

			case RecurrencePattern.Monthly:
				switch (_monthly)
				{
				case MonthlyRecurrence.ByDayNumber:
					res.Append("Occurs day ");
					res.Append(Convert.FromInt32(_dayOfMonth));
					res.Append(" of every ");
					res.Append(Convert.FromInt32(_months));
					res.Append(" month(s)");
					break;
				case MonthlyRecurrence.ByDayType:
					res.Append("Occurs the ");
					res.Append(months[(int)_occurrence]);
					res.Append(" ");
					res.Append(days[(int)_day]);
					res.Append(" of every ");
					res.Append(Convert.FromInt32(_months));
					res.Append(" month(s)");
					break;
				}
				break;

			case RecurrencePattern.Yearly:
				switch (_yearly)
				{
				case YearlyRecurrence.SpecificDate:
					res.Append("Occurs every ");
					res.Append(info.MonthNames[_monthOfYear - 1]);
					res.Append(" ");
					res.Append(Convert.FromInt32(_dayOfMonth));
					break;
				case YearlyRecurrence.ByDayType:
					res.Append("Occurs the ");
					res.Append(months[(int)_occurrence]);
					res.Append(" ");
					res.Append(days[(int)_day]);
					res.Append(" of ");
					res.Append(info.MonthNames[_monthOfYear - 1]);
					break;
				}
				break;
			case RecurrencePattern.ByTimeInterval:
				res.Append("Occurs every ");
				int iDays = _interval.Days;
				// Only the day, hour, minute and second parts are described. Fractions of a second
				// are dropped.
				int iHour = _interval.Hours;
				int iMinute = _interval.Minutes;
				int iSecond = _interval.Seconds;

				if (iDays != 0)
				{
					res.Append(Convert.FromInt32(iDays));
					res.Append(" days");
				}

				if (iHour != 0)
				{
					res.Append(" ");
					res.Append(Convert.FromInt32(iHour));
					res.Append(" hours");
				}

				if (iMinute != 0)
				{
					res.Append(" ");
					res.Append(Convert.FromInt32(iMinute));
					res.Append(" minutes");
				}

				if (iSecond != 0)
				{
					res.Append(" ");
					res.Append(Convert.FromInt32(iSecond));
					res.Append(" seconds");
				}

				break;
			}

			res.Append(" effective ");
			res.Append(_startDate.ToString(info.ShortDatePattern));
			if (_end != RecurrenceEnd.Never)
			{
				res.Append(" until ");
				res.Append(GetEndDate().ToString(info.ShortDatePattern));
			}

			if (_master != null)
			{
				// A time range is added only when both ends fall on midnight or the item is
				// all-day. Otherwise no time is shown.
				if (_master.StartTime.TimeOfDay.Ticks == 0 || _master.AllDayEvent)
				{
					if (_master.EndTime.TimeOfDay.Ticks == 0 || _master.AllDayEvent)
					{
						if (_master.StartTime.TimeOfDay.Ticks != _master.EndTime.TimeOfDay.Ticks)
						{
							res.Append(" from ");
							res.Append(_master.StartTime.ToString(info.ShortTimePattern));
							res.Append(" to ");
							res.Append(_master.EndTime.ToString(info.ShortTimePattern));
						}
						else
						{
							res.Append(" at ");
							res.Append(_master.StartTime.ToString(info.ShortTimePattern));
						}
					}
				}
			}

			return res.ToString();
		}

		/// <summary>
		/// Overrides the ToString method.
		/// </summary>
		/// <remarks>
		/// It uses CultureInfo.CurrentCulture.DateTimeFormat for formatting. 
		/// </remarks>
		public override string ToString()
		{
			return this.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat);
		}

		/// <summary>
		/// Returns the date that the recurrence ends.
		/// </summary>
		/// <remarks>
		/// This methods returns DateTime.MaxValue if the recurrence doesn't have an ending date (RecurrenceEnd.Never).
		/// </remarks>
		public DateTime GetEndDate()
		{
			if (_end == RecurrenceEnd.Never)
				return DateTime.MaxValue;

			if (_end == RecurrenceEnd.EndDate)
				return _endDate;

			DateTime startDate = _startDate;

			int i = 0;
			// Walks the pattern to the last counted occurrence with the same stepping as
			// generation. For example, daily every 2 days with 3 occurrences from the 1st returns
			// the 5th.
			while(i < _numOccurrences)
			{
				bool value = GetNextOccurrence(ref startDate);
				if (value)
				{
					i++;
					if (i >= _numOccurrences)
						break;
				}

				switch (_pattern)
				{
				case RecurrencePattern.Daily:
					switch (_daily)
					{
					case DailyRecurrence.ByDayInterval:
						startDate += TimeSpans.FromDays(_days);
						break;
					case DailyRecurrence.EveryWorkday:
					case DailyRecurrence.EveryWeekend:
						startDate += TimeSpans.Day;
						break;
					}
					break;

				case RecurrencePattern.Weekly:
					int weeks = _weeks;
					if (i == 0)		//if this is the first occurrence, add only 1 week
						weeks = 1;

					if (startDate.DayOfWeek == DayOfWeek.Saturday)
						startDate += TimeSpans.FromDays(7 * (weeks - 1) + 1);
					else if (value == false)
						startDate += TimeSpans.FromDays(7 * (weeks - 1));
					else
						startDate += TimeSpans.Day;
					break;

				case RecurrencePattern.Monthly:
					int daysInMonth = DateTime.DaysInMonth(startDate.Year, startDate.Month) - startDate.Day + 1;
					startDate += TimeSpans.FromDays(daysInMonth);

					if (value)
						for (int k = 0; k < _months - 1; k++)
						{
							daysInMonth = DateTime.DaysInMonth(startDate.Year, startDate.Month);
							startDate += TimeSpans.FromDays(daysInMonth);
						}
					break;

				case RecurrencePattern.Yearly:
					startDate += TimeSpans.Day;
					break;

				case RecurrencePattern.ByTimeInterval:
					startDate += _interval;
					break;
				}

				// this is to catch events from lists
				if (startDate.Year >= 9000)
					break;
			}

			return startDate;
		}

		/// <summary>
		/// Creates a copy of this recurrence.
		/// </summary>
		public object Clone()
		{
			Recurrence result = new Recurrence();
			result.ApplyPattern(this);
			return result;
		}

		/// <summary>
		/// Determines whether any of the properties used for occurence generation is different.
		/// </summary>
		/// <param name="recurrence">The specified recurrence instance for comparison.</param>
		public bool SamePatternAs(Recurrence recurrence)
		{
			if (recurrence == null)
				return false;

			if (this._pattern != recurrence._pattern)
				return false;

			if (this._daily != recurrence._daily)
				return false;

			if (this._monthly != recurrence._monthly)
				return false;

			if (this._yearly != recurrence._yearly)
				return false;

			if (this._days != recurrence._days)
				return false;

			if (this._dayOfMonth != recurrence._dayOfMonth)
				return false;

			if (this._weeks != recurrence._weeks)
				return false;

			if (this._daysOfWeek != recurrence._daysOfWeek)
				return false;

			if (this._months != recurrence._months)
				return false;

			if (this._monthOfYear != recurrence._monthOfYear)
				return false;

			if (this._occurrence != recurrence._occurrence)
				return false;

			if (this._day != recurrence._day)
				return false;

			if (this._interval.Ticks != recurrence._interval.Ticks)
				return false;

			if (this._startDate != recurrence._startDate)
				return false;

			if (this._end != recurrence._end)
				return false;

			if (this._numOccurrences != recurrence._numOccurrences)
				return false;

			if (this._endDate != recurrence._endDate)
				return false;

			return true;
		}

		/// <summary>
		/// Updates any of the invalid stored recurrence properties.
		/// </summary>
		/// <param name="recurrence">Instance of Recurrence type that will be used as source for updating.</param>
		public void ApplyPattern(Recurrence recurrence)
		{
			// Nothing changes when the patterns already match, so the existing exceptions survive.
			if (SamePatternAs(recurrence))
				return;

			this._pattern = recurrence._pattern;
			this._daily = recurrence._daily;
			this._monthly = recurrence._monthly;
			this._yearly = recurrence._yearly;
			this._days = recurrence._days;
			this._dayOfMonth = recurrence._dayOfMonth;
			this._weeks = recurrence._weeks;
			this._daysOfWeek = recurrence._daysOfWeek;
			this._months = recurrence._months;
			this._monthOfYear = recurrence._monthOfYear;
			this._occurrence = recurrence._occurrence;
			this._day = recurrence._day;
			this._interval = recurrence._interval;
			this._startDate = recurrence._startDate;
			this._end = recurrence._end;
			this._numOccurrences = recurrence._numOccurrences;
			this._endDate = recurrence._endDate;

			// Copying the pattern clears this recurrence's exceptions. They are not copied from
			// the source.
			OnReset();
		}

		/// <summary>
		/// Saves the recurrence to a specified xml element.
		/// </summary>
		/// <param name="element">Save target.</param>
		/// <param name="context">Stores information about the context.</param>
		public void SaveTo(XmlElement element, XmlSerializationContext context)
		{
			context.WriteString(_pattern.ToString(), "pattern", element);
			context.WriteString(_daily.ToString(), "daily", element);
			context.WriteString(_monthly.ToString(), "monthly", element);
			context.WriteString(_yearly.ToString(), "yearly", element);
			context.WriteInt(_days, "days", element);
			context.WriteInt(_dayOfMonth, "dayOfMonth", element);
			context.WriteInt(_weeks, "weeks", element);
			context.WriteString(_daysOfWeek.ToString(), "daysOfWeek", element);
			context.WriteInt(_months, "months", element);
			context.WriteInt(_monthOfYear, "monthOfYear", element);
			context.WriteString(_occurrence.ToString(), "occurrence", element);
			context.WriteString(_day.ToString(), "day", element);
			context.WriteLong(_interval.Ticks, "interval", element);
			context.WriteDateTime(_startDate, "startDate", element);
			context.WriteString(_end.ToString(), "end", element);
			context.WriteInt(_numOccurrences, "numOccurrences", element);
			context.WriteDateTime(_endDate, "endDate", element);

            XmlElement exceptions = context.AddChildElement("exceptions", element);

            foreach (int index in _exceptions.Keys)
			{
				RecurrenceException exception = _exceptions[index] as RecurrenceException;

				XmlElement ex = context.AddChildElement("exception", exceptions);
				context.WriteInt(index, "index", ex);
				context.WriteBool(exception.IsDeleted, "deleted", ex);
				context.SaveItem(exception.Item, ex, "");
			}
		}

		/// <summary>
		/// Saves the recurrence to an Xml file.
		/// </summary>
		/// <param name="writer">Save target.</param>
		/// <param name="context">Stores information about the context.</param>
		/// <remarks>
		/// This member is kept for compatibility with previous versions of the class. It doesn't
		/// support the full set of Item and its inheritors's properties.
		/// </remarks>
		[Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
		public void SaveTo(XmlWriter writer, SerializationContext context)
		{
			writer.WriteElementString("pattern", _pattern.ToString());
			writer.WriteElementString("daily", _daily.ToString());
			writer.WriteElementString("monthly", _monthly.ToString());
			writer.WriteElementString("yearly", _yearly.ToString());
			writer.WriteElementString("days", Convert.FromInt32(_days));
			writer.WriteElementString("dayOfMonth", Convert.FromInt32(_dayOfMonth));
			writer.WriteElementString("weeks", Convert.FromInt32(_weeks));
			writer.WriteElementString("daysOfWeek", _daysOfWeek.ToString());
			writer.WriteElementString("months", Convert.FromInt32(_months));
			writer.WriteElementString("monthOfYear", Convert.FromInt32(_monthOfYear));
			writer.WriteElementString("occurrence", _occurrence.ToString());
			writer.WriteElementString("day", _day.ToString());
			writer.WriteElementString("interval", Convert.FromInt64(_interval.Ticks));
			Utilities.SaveDateTimeTo("startDate", _startDate, writer);
			writer.WriteElementString("end", _end.ToString());
			writer.WriteElementString("numOccurrences", Convert.FromInt32(_numOccurrences));
			Utilities.SaveDateTimeTo("endDate", _endDate, writer);

			writer.WriteStartElement("exceptions");
			writer.WriteElementString("count", Convert.FromInt32(_exceptions.Count));
			foreach (int index in _exceptions.Keys)
			{
				RecurrenceException exception = _exceptions[index] as RecurrenceException;
				writer.WriteStartElement("exception");
				writer.WriteElementString("index", Convert.FromInt32(index));
				writer.WriteElementString("deleted", exception.IsDeleted.ToString());

				ClassDescriptor descr = Schedule.TypeTable[exception.Item.GetType()]
					as ClassDescriptor;
				writer.WriteElementString("classid", descr.ClassId);

				exception.Item.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Changes the recurrence to the serialized one from the specified xml element.
		/// </summary>
		/// <param name="element">Load source.</param>
		/// <param name="context">Stores information about the context.</param>
		public void LoadFrom(XmlElement element, XmlSerializationContext context)
		{
			_pattern = (RecurrencePattern)Converter.ToEnum(typeof(RecurrencePattern), 
				context.ReadString("pattern", element));
			_daily = (DailyRecurrence)Converter.ToEnum(typeof(DailyRecurrence), 
				context.ReadString("daily", element));
			_monthly = (MonthlyRecurrence)Converter.ToEnum(typeof(MonthlyRecurrence), 
				context.ReadString("monthly", element));
			_yearly = (YearlyRecurrence)Converter.ToEnum(typeof(YearlyRecurrence), 
				context.ReadString("yearly", element));
			_days = context.ReadInt("days", element);
			_dayOfMonth = context.ReadInt("dayOfMonth", element);
			_weeks = context.ReadInt("weeks", element);
			// Several days are saved as "Monday, Thursday", which Enum.Parse reads.
			_daysOfWeek = (DaysOfWeek)System.Enum.Parse(typeof(DaysOfWeek), 
				context.ReadString("daysOfWeek", element));
			_months = context.ReadInt("months", element);
			_monthOfYear = context.ReadInt("monthOfYear", element);
			_occurrence = (Occurrence)Converter.ToEnum(typeof(Occurrence), 
				context.ReadString("occurrence", element));
			_day = (DayOfWeekType)Converter.ToEnum(typeof(DayOfWeekType), 
				context.ReadString("day", element));
			_interval = new TimeSpan(context.ReadLong("interval", element));
			_startDate = context.ReadDateTime("startDate", element);
			_end = (RecurrenceEnd)Converter.ToEnum(typeof(RecurrenceEnd), 
				context.ReadString("end", element));
			_numOccurrences = context.ReadInt("numOccurrences", element);
			_endDate = context.ReadDateTime("endDate", element);
			// OnReset runs before the exceptions are read, so stale exceptions are cleared and the
			// loaded ones survive.
			OnReset();

			XmlElement exceptions = Utilities.SelectSingleNode(element, "exceptions");
			foreach (XmlElement ex in Utilities.SelectNodes(exceptions, "exception"))
			{
				int index = context.ReadInt("index", ex);
				bool isDeleted = context.ReadBool("deleted", ex);
				Item exceotion = context.LoadItem(ex);

				RecurrenceException recEx = new RecurrenceException(exceotion, this);
				if (isDeleted)
					recEx.SetDeleted();
				exceotion.SetOccurrence(this, index);
				exceotion.SetException();
				_exceptions.Add(index, recEx);
			}
		}

		/// <summary>
		/// Changes the recurrence to the serialized one from the specified xml file.
		/// </summary>
		/// <param name="reader">Load source.</param>
		/// <param name="context">Stores information about the context.</param>
		/// <remarks>
		/// <para>This function is kept for compatibility with files saved in earlier file format versions.</para>
		/// </remarks>
		[Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
		public void LoadFrom(XmlReader reader, SerializationContext context)
		{
			// Files up to version 3 store four time fields that are read and discarded. The time
			// now comes from the item.
			if (context.FileVersion <= 3)
			{
				reader.ReadElementString("startHour");
				reader.ReadElementString("startMinute");
				reader.ReadElementString("endHour");
				reader.ReadElementString("endMinute");
			}

			this._pattern = (RecurrencePattern)Convert.ToEnum(typeof(RecurrencePattern), 
				reader.ReadElementString("pattern"), false);
			this._daily = (DailyRecurrence)Convert.ToEnum(typeof(DailyRecurrence), 
				reader.ReadElementString("daily"), false);
			this._monthly = (MonthlyRecurrence)Convert.ToEnum(typeof(MonthlyRecurrence), 
				reader.ReadElementString("monthly"), false);
			this._yearly = (YearlyRecurrence)Convert.ToEnum(typeof(YearlyRecurrence), 
				reader.ReadElementString("yearly"), false);
			this._days = Convert.ToInt32(reader.ReadElementString("days"));
			this._dayOfMonth = Convert.ToInt32(reader.ReadElementString("dayOfMonth"));
			this._weeks = Convert.ToInt32(reader.ReadElementString("weeks"));
			this._daysOfWeek = (DaysOfWeek)Convert.ToEnum(typeof(DaysOfWeek), 
				reader.ReadElementString("daysOfWeek"), false);
			this._months = Convert.ToInt32(reader.ReadElementString("months"));
			this._monthOfYear = Convert.ToInt32(reader.ReadElementString("monthOfYear"));
			this._occurrence = (Occurrence)Convert.ToEnum(typeof(Occurrence), 
				reader.ReadElementString("occurrence"), false);
			this._day = (DayOfWeekType)Convert.ToEnum(typeof(DayOfWeekType), 
				reader.ReadElementString("day"), false);
			// Files before version 4 have no interval field, so the current _interval is kept.
			if (context.FileVersion >= 4)
			{
				this._interval = new TimeSpan(Convert.ToInt64(reader.ReadElementString("interval")));
			}
			this._startDate = Utilities.LoadDateTimeFrom("startDate", reader);
			this._end = (RecurrenceEnd)Convert.ToEnum(typeof(RecurrenceEnd), 
				reader.ReadElementString("end"), false);
			this._numOccurrences = Convert.ToInt32(reader.ReadElementString("numOccurrences"));
			this._endDate = Utilities.LoadDateTimeFrom("endDate", reader);
			OnReset();

			reader.ReadStartElement("exceptions");
			int count = Convert.ToInt32(reader.ReadElementString("count"));

			for (int i = 0; i < count; i++)
			{
				reader.ReadStartElement("exception");
				int index = Convert.ToInt32(reader.ReadElementString("index"));
				bool isDeleted = bool.Parse(reader.ReadElementString("deleted"));

				string cid = reader.ReadElementString("classid");
				if (!Schedule.ClsidTable.Contains(cid))
					throw new InvalidOperationException(
						"The class "+cid+" is not registered for serialization."
						);

				ClassDescriptor descr = Schedule.ClsidTable[cid] as ClassDescriptor;
				Item exception = (Item)descr.ClassType
					.GetConstructor(new Type[0]).Invoke(null);
				
				exception.LoadFrom(reader, context);
				RecurrenceException recEx = new RecurrenceException(exception, this);
				if (isDeleted)
					recEx.SetDeleted();
				exception.SetOccurrence(this, index);
				exception.SetException();
				_exceptions.Add(index, recEx);

				reader.ReadEndElement();
			}
			reader.ReadEndElement();
		}

		/// <summary>
		/// Removes all occurrences that override the main occurrence of the recurrence.
		/// </summary>
		public void ClearExceptions()
		{
			OnReset();
		}

		/// <summary>
		/// Marks specified item as recurrence's exception.
		/// </summary>
		/// <param name="item">Specified item.</param>
		/// <param name="deleted">A value indicating whether the recurrence exception will be marked as deleted.</param>
		public void MarkException(Item item, bool deleted)
		{
			// Only a plain occurrence can become an exception. An existing exception is accepted
			// again only to mark it deleted.
			if
			(
				item.RecurrenceState != RecurrenceState.Occurrence && 
				(item.RecurrenceState != RecurrenceState.Exception || !deleted)
			)
				return;

			RecurrenceException exception = null;

			int index = item.OccurrenceIndex;
			// Reusing an existing entry lets an edited exception be marked as deleted without
			// creating a duplicate key.
			if (_exceptions.Contains(index))
			{
				exception = _exceptions[index] as RecurrenceException;
			}
			else
			{
				exception = new RecurrenceException(item, this);
				_exceptions.Add(index, exception);
			}
			item.SetException();

			// clon reminder if any
			if (item.Recurrence.Master.Reminder != null)
				item.Reminder = item.Recurrence.Master.Reminder.Clone() as Reminder;

			// clone also modified styles
			item.Style = item.Recurrence.Master.Style.Clone() as Style;
			item.SelectedStyle = item.Recurrence.Master.SelectedStyle.Clone() as Style;

			if (deleted)
				exception.SetDeleted();
		}

		/// <summary>
		/// Removes the exception state of specified item.
		/// </summary>
		/// <param name="item">Exception item.</param>
		internal void RemoveException(Item item)
		{
			// Breaking right after Remove matters, because continuing to enumerate the Keys of a
			// modified Hashtable would throw.
			foreach (int index in _exceptions.Keys)
			{
				if (item.OccurrenceIndex == index)
				{
					item.SetOccurrence(this, index);
					_exceptions.Remove(index);
					break;
				}

			}
		}

		private RecurrencePattern _pattern;
		private DailyRecurrence _daily;
		private MonthlyRecurrence _monthly;
		private YearlyRecurrence _yearly;

		private int _days;
		private int _dayOfMonth;
		private int _weeks;
		private DaysOfWeek _daysOfWeek;
		private int _months;
		private int _monthOfYear;
		private Occurrence _occurrence;
		private DayOfWeekType _day;
		private TimeSpan _interval;

		private DateTime _startDate;
		private RecurrenceEnd _end;
		private int _numOccurrences;
		private DateTime _endDate;
		private Hashtable _exceptions;
		private Item _master;
	}
}
