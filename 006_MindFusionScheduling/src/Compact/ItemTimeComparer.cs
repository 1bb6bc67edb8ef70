/*
 * Orders schedule items by start time ascending, then higher priority first, then later end first,
 * then id, occurrence index and finally hash code, so occurrences of the same item still get
 * distinct positions.
 */
using System;
using System.Collections;
using MindFusion.Scheduling;

namespace MindFusion.Scheduling.Compact
{
	/// <summary> Compares to schedule items </summary>
	internal class ItemTimeComparer : IComparer
	{
		/// <summary> Create a comparer </summary>
		public ItemTimeComparer()
		{
		}

		/// <summary> Compare the items </summary>
		public virtual int Compare(object x, object y)
		{
			Item i1 = x as Item, i2 = y as Item;

			DateTime st1 = i1.StartTime, st2 = i2.StartTime;
			if (st1 > st2)
				return 1;
			else if (st2 > st1)
				return -1;

			int p1 = i1.Priority, p2 = i2.Priority;
			if (p1 != p2)
				return -p1.CompareTo(p2);

			DateTime et1 = i1.EndTime, et2 = i2.EndTime;
			// With equal starts, the longer item comes first.
			if (et1 > et2)
				return -1;
			else if (et2 > et1)
				return 1;

			int id = i1.Id.CompareTo(i2.Id);
			if (id != 0)
				return id;

			int ox1 = i1.OccurrenceIndex.CompareTo(i2.OccurrenceIndex);
			if (ox1 != 0)
				return ox1;

			int h1 = i1.GetHashCode();
			int h2 = i2.GetHashCode();
			return h1.CompareTo(h2);
		}
	}
}
