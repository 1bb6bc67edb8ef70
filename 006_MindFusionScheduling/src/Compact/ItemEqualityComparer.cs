/*
 * Compares scheduling items for hashed collections: a non-recurring item equals only itself, while
 * recurring items are equal when they share a master and occurrence index, with an option to keep
 * an occurrence and an exception apart.
 */
using System;
using System.Collections.Generic;

namespace MindFusion.Scheduling.Compact
{
	class ItemEqualityComparer : System.Collections.IEqualityComparer
	{
		/// <summary>
		/// When true, an occurrence never equals an exception even at the same master and index;
		/// the parameterless constructor sets it true.
		/// </summary>
		bool exceptionsAreDifferent;

		public ItemEqualityComparer()
			: this(true)
		{
		}

		public ItemEqualityComparer(bool exceptionsAreDifferent)
		{
			this.exceptionsAreDifferent = exceptionsAreDifferent;
		}

		#region IEqualityComparer Implementation

		public bool Equals(object a, object b)
		{
			Item item0 = a as Item;
			Item item1 = b as Item;

			if (item0 == null && item1 == null)
				return true;

			if (item0 == null || item1 == null)
				return false;

			if (item0.RecurrenceState == RecurrenceState.None)
				return object.ReferenceEquals(item0, item1);

			if (item1.RecurrenceState == RecurrenceState.None)
				return false;

			if (this.exceptionsAreDifferent)
			{
				if (item0.RecurrenceState == RecurrenceState.Occurrence && item1.RecurrenceState == RecurrenceState.Exception ||
					item0.RecurrenceState == RecurrenceState.Exception && item1.RecurrenceState == RecurrenceState.Occurrence)
					return false;
			}

			if (item0.Recurrence.Master != item1.Recurrence.Master)
				return false;

			return item0.OccurrenceIndex == item1.OccurrenceIndex;
		}

		public int GetHashCode(object obj)
		{
			if (obj == null)
				return 0;

			Item item = obj as Item;

			if (item == null)
				return obj.GetHashCode();

			if (item.RecurrenceState == RecurrenceState.None)
				return item.GetHashCode();

			// Recurring items hash by their master, so items that Equals matches by master and
			// index share a hash code.
			return item.Recurrence.Master.GetHashCode();

		}
		#endregion
	}
}
