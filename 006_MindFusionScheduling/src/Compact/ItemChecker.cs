using System;
using System.Drawing.Drawing2D;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Implements auxilliary methods for precise calculation of item end dates
	/// and detemination whether the item should be seen in a certain day or block.
	/// </summary>
	internal sealed class ItemChecker
	{
		private ItemChecker()
		{
		}

		/// <summary>
		/// Compares whole days only. Both ends are inclusive, and the item end is the last day it
		/// is shown, taken from GetEndDate.
		/// </summary>
		public static bool IsInDateRange(
			DateTime startDate,
			DateTime endDate,
			Item item)
		{
			DateTime itemStart = item.StartTime.Date;
			DateTime itemEnd = GetEndDate(item);

			return itemStart <= endDate.Date && startDate.Date <= itemEnd;
		}

		public static DateTime GetEndDate(Item item)
		{
			return GetEndDate(item.AllDayEvent, item.StartTime, item.EndTime);
		}

		/// <summary>
		/// Returns the last calendar day on which an item appears. For a timed item ending at 00:00
		/// on Feb 25 that started Feb 24, this is Feb 24. An all-day item ending at 14:30 on Feb 25
		/// is rounded up to Feb 26 00:00 and then yields Feb 25.
		/// </summary>
		public static DateTime GetEndDate(
			bool allDayEvent,
			DateTime startDate,
			DateTime endDate)
		{
			// all-day events end on the day they terminate;
			// we do not display the day after the event ends.
			// e.g. event starts at 12:00 AM Feb.24 and ends at 12:00 AM Feb.25.
			//      we show it on Feb.24 only!!!
			DateTime end = endDate;
			
			if (allDayEvent)
			{
				if ((end.Hour != 0) || (end.Minute != 0))
					end = endDate.Date + TimeSpans.Day;
				else
					end = endDate.Date;
			}

			if ((end.Hour != 0) || (end.Minute != 0))
				return end.Date;

			// An item that starts and ends at midnight on the same day keeps that day instead of
			// moving back to the previous one.
			if (end.Date > startDate.Date)
				return end.Date - TimeSpans.Day;
					
			return end.Date;
		}

		public static ScheduleItemPresence GetPresence(
			Item item,
			GroupType groupType,
			DateTime start,
			DateTime end,
			Resource reference)
		{
			// DateTime.MinValue means that no override is given, so the item's own times are used.
			return GetPresence(
				item,
				DateTime.MinValue,
				DateTime.MinValue,
				groupType,
				start,
				end,
				reference);
		}

		public static ScheduleItemPresence GetPresence(
			Item item,
			DateTime overStartTime,
			DateTime overEndTime,
			GroupType groupType,
			DateTime start,
			DateTime end,
			Resource reference)
		{
			// check if item is visible in the slot
			DateTime startTime = item.StartTime;
			if (overStartTime != DateTime.MinValue)
				startTime = overStartTime;

			DateTime endTime = item.EndTime;
			if (overEndTime != DateTime.MinValue)
				endTime = overEndTime;

			// The slot's end is exclusive. An item ending exactly at the slot start still counts
			// as visible.
			if (endTime < start || end <= startTime)
				return ScheduleItemPresence.NotVisible;
								
			// check reference
			bool checkedOk = true; 
			// With no reference, or a group type not listed here, the item matches any group.
			if (reference != null)
			{
				switch (groupType)
				{
					case GroupType.GroupByContacts:
						checkedOk = item.Contacts.Contains(
							reference as Contact);
						break;
					case GroupType.GroupByResources:
						checkedOk = item.Resources.Contains(
							reference as Resource);
						break;
					case GroupType.GroupByLocations:
						checkedOk = item.Location == reference;
						break;
					case GroupType.GroupByTasks:
						checkedOk = item.Task == reference;						
						break;
				}
			}

			if (!checkedOk)
				return ScheduleItemPresence.NotVisible;
		
			// All-day items and items lasting one day or more are reported as WholeDay. Shorter
			// items are reported as Inside.
			if (item.AllDayEvent)
				return ScheduleItemPresence.WholeDay;

			TimeSpan span = endTime - startTime;
			if (span.TotalDays < 1)
				return ScheduleItemPresence.Inside;
			
			return ScheduleItemPresence.WholeDay;
		}
	}
}
