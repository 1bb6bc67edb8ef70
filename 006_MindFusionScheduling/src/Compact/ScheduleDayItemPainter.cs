/*
 * Limits painting in day cells to items that ItemChecker reports as present for the whole day for
 * the given resource under the calendar's grouping. It paints them only when timetable day items
 * are enabled, and caps how many items a cell shows at the given maximum.
 */
using System;
using MindFusion.Drawing;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
	internal class ScheduleDayItemPainter : ItemPainter
	{
		private Resource	_reference;
		private int			_maxItems;

		public ScheduleDayItemPainter(GraphicsEx graphics, Calendar calendar, SortedList items,
			Painter painter, Resource reference, int maxItems, Orientation orientation) : 
			base(graphics, calendar, items, painter, orientation, TimeUnit.Day)
		{
			_reference = reference;
			_maxItems = maxItems;
		}

		protected override bool ShouldProcessItem(Item item, ArrayList dayBounds, DateTime startTime, DateTime endTime)
		{
			ScheduleItemPresence presence = ItemChecker.GetPresence(
				item, this.Calendar.RealGroupType, startTime, endTime, _reference);
			
			return presence == ScheduleItemPresence.WholeDay && this.Calendar.TimetableSettings.EnableDayItems == State.Enabled;
		}

		protected override int RefineVisibleItems(int currentVisualItems)
		{
			// The cap wins over the base rule: 5 items with a maximum of 3 gives 3; otherwise the
			// base class decides.
			if (currentVisualItems > _maxItems)
				return _maxItems;

			return base.RefineVisibleItems(currentVisualItems);
		}
	}
}
