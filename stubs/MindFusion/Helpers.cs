// Stands in for helpers of the scheduling library's Compact views: timeline arithmetic of the
// resource view, the item bounds and lane retrievers that run the item processors for one item,
// and the date ordering of DateCollection.
using System;
using System.Collections;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal static class ResourceViewHelper
	{
		public static TimeSpan GetTimeSpan(TimeUnit unit, int count)
		{
			DateTime origin = DateTime.MinValue.AddYears(1);
			return Utilities.Advance(origin, count, unit) - origin;
		}

		public static DateTime GetNextDate(DateTime date, TimeUnit unit, int count)
		{
			return Utilities.Advance(date, count, unit);
		}

		public static DateTime GetPreviousDate(DateTime date, TimeUnit unit, int count)
		{
			return Utilities.Advance(date, -count, unit);
		}

		// The first unit boundary (counted in whole units from midnight of the date) after date.
		public static DateTime GetFirstDateAfter(DateTime date, TimeUnit unit, int count)
		{
			DateTime tick = unit >= TimeUnit.Month ? new DateTime(date.Year, unit == TimeUnit.Year ? 1 : date.Month, 1) : date.Date;
			while (tick <= date)
				tick = Utilities.Advance(tick, count, unit);
			return tick;
		}

		// The settings hide no time, so every date is shown as it is.
		public static DateTime GetNextDateNH(DateTime date, ResourceViewSettings settings, TimeUnit unit, int count)
		{
			return date;
		}

		public static DateTime GetPreviousDateNH(DateTime date, ResourceViewSettings settings, TimeUnit unit, int count)
		{
			return date;
		}

		// Shown time between two dates, in ticks.
		public static long CalculateTimeSpan(DateTime from, DateTime to, ResourceViewSettings settings)
		{
			return to.Ticks - from.Ticks;
		}

		// Width in pixels of one bottom timeline unit.
		public static float GetCellSize(Calendar calendar)
		{
			return calendar.ResourceViewSettings.CellSize;
		}

		// An item reaches at least as far as its header text, which takes unitTicks per cellSize pixels.
		public static DateTime CalculateEndDate(Item item, Calendar calendar, GraphicsEx graphics, float cellSize, long unitTicks)
		{
			Font font = item.Style.HeaderFont != null ? item.Style.HeaderFont : calendar.Font;
			int width = graphics.MeasureString(item.HeaderText, font).Width;
			DateTime textEnd = item.StartTime.AddTicks((long)(width * unitTicks / cellSize));
			return textEnd > item.EndTime ? textEnd : item.EndTime;
		}
	}

	// Runs the item layout of a cell and keeps the rectangle that the given item gets.
	internal class ItemBoundsRetriever : ItemProcessor
	{
		private Item _item;
		private bool _found;
		private Rectangle _bounds = Rectangle.Empty;

		public ItemBoundsRetriever(Calendar calendar, SortedList items, Orientation orientation, Item item, TimeUnit cellType)
			: base(calendar, items, orientation, cellType)
		{
			_item = item;
		}

		public bool Found { get { return _found; } }
		public Rectangle Bounds { get { return _bounds; } }

		// The same items as the painter lays out, so the item gets the place it is drawn at.
		protected override bool ShouldProcessItem(Item item, ArrayList cellBounds, DateTime startTime, DateTime endTime)
		{
			if (item.StartTime == item.EndTime)
				return item.StartTime < endTime && startTime <= item.EndTime;
			return item.StartTime < endTime && startTime < item.EndTime;
		}

		protected override bool ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere, int pass)
		{
			if (item != _item)
				return true;
			_bounds = _found ? Rectangle.Union(_bounds, itemRect) : itemRect;
			_found = true;
			return true;
		}

		protected override bool ProcessMark(DateTime day, Rectangle markRect, bool more)
		{
			return true;
		}
	}

	// Runs the lane layout of a resource row and keeps the lane that the given item gets.
	internal class ResourceItemLaneRetriever : ResourceItemProcessor
	{
		private Item _item;
		private bool _found;
		private int _lane = -1;

		public ResourceItemLaneRetriever(Calendar calendar, SortedList items, Item item)
			: base(calendar, items)
		{
			_item = item;
		}

		public bool Found { get { return _found; } }
		public int Lane { get { return _lane; } }

		protected override bool WorksWithZeroRects
		{
			get { return true; }
		}

		protected override bool ProcessItem(Item item, Rectangle itemRect, int lengthInPixels, int pass, int lane)
		{
			if (item != _item)
				return true;
			_found = true;
			_lane = lane;
			return false;
		}
	}

	internal class DateComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			return ((DateTime)x).CompareTo((DateTime)y);
		}
	}
}
