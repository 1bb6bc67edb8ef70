namespace MindFusion.Scheduling.Compact
{
	using System;

	/// <summary>
	/// Since modified exceptions and modified occurrences are represented
	/// as two different items, they should be identified with the same wrapper
	/// </summary>
	internal sealed class UniqueItem
	{
		Item _item;

		Item _trueItem;

		int _index;

		public UniqueItem(Item item)
		{
			_trueItem = item;
			if (item.RecurrenceState == RecurrenceState.NoRecurrence)
			{
				_item = item;
				_index = -1;
			}
			else
			{
				// Keying on the master plus the occurrence index lets an exception and its plain
				// occurrence compare equal.
				_item = item.Recurrence.Master;
				_index = item.OccurrenceIndex;
			}
		}

		public bool Represents(Item item)
		{
			return this.Represents(item, true);
		}

		public bool Represents(Item item, bool exceptionIsDifferent)
		{
			// A non-recurring item matches only itself by reference; an occurrence never matches
			// it because _item is then a master, and a non-recurring wrapper's index -1 never
			// equals an occurrence index.
			if (item.RecurrenceState == RecurrenceState.NoRecurrence)
				return (object)_item == (object)item;

			// both were calendar scheduling view items, but they had different start/end,
			// thus we consider them different, even if in fact the exception and occurrence may refer to the same day
			if (exceptionIsDifferent)
			{
				// Only an occurrence paired with an exception is split; two occurrences or two
				// exceptions still fall through to the master-and-index test.
				if (_trueItem.RecurrenceState == RecurrenceState.Occurrence &&
					item.RecurrenceState == RecurrenceState.Exception ||
					item.RecurrenceState == RecurrenceState.Occurrence &&
					_trueItem.RecurrenceState == RecurrenceState.Exception)
				{
					return false;
				}
			}

			return (object)item.Recurrence.Master == (object)_item &&
						 item.OccurrenceIndex == _index;
		}

		public Item Item
		{
			get { return _item; }
		}

		public Item TrueItem
		{
			get { return _trueItem; }
		}

		public int RecurrenceIndex
		{
			get { return _index; }
		}
	}
}
