/*
 * Gathers into a caller-supplied ItemCollection the items that the base ItemProcessor walk visits
 * and that overlap the span being processed, instead of drawing them.
 */
using System;
using System.Collections;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal class ItemCollector : ItemProcessor
	{
		public ItemCollector(
			Calendar calendar,
			SortedList items, 
			Orientation orientation,
			ItemCollection result,
			TimeUnit cellType)
			: base(calendar, items, orientation, cellType)
		{
			_result = result;
		}

		protected override bool ShouldProcessItem(
			Item item,
			ArrayList dayBounds,
			DateTime startTime,
			DateTime endTime)
		{
			// Zero-length items use an inclusive end test, so an item at exactly 10:00 still
			// matches a span starting at 10:00; other items need a strict overlap.
			if (item.StartTime == item.EndTime)
				return (item.StartTime < endTime && 
					startTime <= item.EndTime);
			else
				return (item.StartTime < endTime && 
					startTime < item.EndTime);
		}

		protected override bool ProcessItem(
			Item item,
			Rectangle itemRect, 
			bool startsHere,
			bool endsHere,
			int pass)
		{
			// An item seen more than once is added each time.
			_result.Add(item);
			return true;
		}

		protected override bool ProcessMark(
			DateTime day, 
			Rectangle markRect,
			bool more)
		{
			return false;
		}

		private ItemCollection	_result;
	}
}
