/*
 * Orders items so those marked AlwaysOnTop sort after the rest. Among items with equal
 * AlwaysOnTop, selected ones go last when _last is set or first otherwise. Remaining ties fall
 * back to the base time comparison.
 */
using System;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal class SelectedItemComparer : ItemTimeComparer
	{
		private Calendar _calendar;
		private bool _last;
		private bool _reverse;

		public SelectedItemComparer(Calendar calendar, bool last, bool reverse)
		{
			_calendar = calendar;
			_last = last;
			_reverse = reverse;
		}

		public override int Compare(object x, object y)
		{
			Item item1 = x as Item;
			Item item2 = y as Item;

			if (item1.AlwaysOnTop && !item2.AlwaysOnTop)
				return +1;

			if (!item1.AlwaysOnTop && item2.AlwaysOnTop)
				return -1;

			bool firstSelected = _calendar.ItemSelection.Contains(item1);
			bool secondSelected = _calendar.ItemSelection.Contains(item2);

			if (firstSelected && !secondSelected)
				return _last ? 1 : -1;

			if (!firstSelected && secondSelected)
				return _last ? -1 : 1;

			// _reverse flips only this time comparison, never the AlwaysOnTop or selection
			// ordering above.
			return base.Compare(x, y) * (_reverse ? -1 : 1);
		}
	}
}
