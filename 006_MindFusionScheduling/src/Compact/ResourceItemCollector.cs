using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Used to collect items that are visible in a resource view.
	/// Processes resource lanes sequentially and collects items as it goes.
	/// </summary>
	internal abstract class ResourceItemProcessor
	{

		#region Private members

		/// <summary>
		/// ItemInfo used to pass additional parameters (like font size, index and related) to ProcessItem.
		/// </summary>
		private class ItemInfo
		{
			private Item _item;
			private Rectangle _itemRect;
			private int _lengthInPixels;
			private int _lane;

			public ItemInfo(Item item, Rectangle itemRect, int lengthInPixels, int lane)
			{
				_item = item;
				_itemRect = itemRect;
				_lengthInPixels = lengthInPixels;
				_lane = lane;
			}

			public Item Item
			{
				get { return _item; }
			}

			public Rectangle ItemRect
			{
				get { return _itemRect; }
				set { _itemRect = value; }
			}

			public int LengthInPixels
			{
				get { return _lengthInPixels; }
			}

			public int Lane
			{
				get
				{
					return _lane;
				}
			}
		}

		/// <summary>
		/// Comparer which puts selected items either before or after the non-selected ones.
		/// </summary>
		private class SelectedItemComparer : IComparer
		{
			private Calendar _calendar;
			private bool _last;

			public SelectedItemComparer(Calendar calendar, bool last)
			{
				_calendar = calendar;
				_last = last;
			}

			public int Compare(object x, object y)
			{
				Item xItem = (x as ItemInfo).Item;
				Item yItem = (y as ItemInfo).Item;

				bool xSelected = _calendar.ItemSelection.Contains(xItem);
				bool ySelected = _calendar.ItemSelection.Contains(yItem);

				if (xSelected && !ySelected)
				{
					if (!_last)
						return -1;
					else
						return 1;
				}
				else if (!xSelected && ySelected)
				{
					if (!_last)
						return 1;
					else
						return -1;
				}

				return 0;
			}
		}

		/// <summary>
		/// Owner calendar object.
		/// </summary>
		private Calendar _calendar;

		/// <summary>
		/// Sorted list of items.
		/// </summary>
		private SortedList _items;

		#endregion

		#region Abstract members

		/// <summary>
		/// Sequentially processes items.
		/// </summary>
		protected abstract bool ProcessItem(Item item, Rectangle itemRect,
			int lengthInPixels, int pass, int lane);

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new ResourceItemProcessor.
		/// </summary>
		protected ResourceItemProcessor(Calendar calendar, SortedList items)
		{
			_calendar = calendar;
			_items = items;
		}

		#endregion

		#region Viewing

		/// <summary>
		/// Collects visible items within the specified date range.
		/// </summary>
		public virtual void Process(DateTime firstDate, DateTime lastDate, int firstLane, int lastLane,
			int laneCount, ArrayList laneBounds, bool grouped)
		{
			ResourceViewSettings settings = Calendar.ResourceViewSettings;
			TimelineSettings unitSettings = settings.BottomTimelineSettings;
			ItemSettings itemSettings = Calendar.ItemSettings;

			bool lanes = settings.ViewStyle == ResourceViewStyle.Lanes;

			// deflate all lanes by padding and spacing
			ArrayList deflatedLaneBounds = new ArrayList();
			// Padding less 2 is taken off both the top and the bottom of each lane, so a padding
			// of 5 makes a 40-pixel lane 34 pixels high. Rectangle is a struct, so Inflate changes
			// only the loop copy that is then stored.
			int inflation = itemSettings.Padding - 2;
			foreach (Rectangle laneRect in laneBounds)
			{
				laneRect.Inflate(0, -inflation);
				deflatedLaneBounds.Add(laneRect);
			}

			// ==================================================================================			
			// obtain visible items
			// ==================================================================================

			if (itemSettings.ItemsVisible == State.Enabled)
			{
				Hashtable visibleItemEnds = new Hashtable();
				Hashtable visibleItemLanes = new Hashtable();

				// precalculate a lot of stuff
				bool[] busyLane = new bool[laneCount];
				ArrayList busylanes = new ArrayList();
				float cellSize = ResourceViewHelper.GetCellSize(Calendar);
				DateTime currDate = firstDate;
				DateTime nextStep = ResourceViewHelper.GetNextDate(currDate, unitSettings.Unit, unitSettings.UnitCount);
				// Ticks in one bottom-timeline step; later a span in ticks times cellSize divided
				// by this gives pixels.
				long timeSpan = nextStep.Ticks - currDate.Ticks;

				GraphicsEx gx = new GraphicsEx(Calendar.CreateGraphics());

				// find the lane with the maximum number of items:
				int maxLane = 1;
				ArrayList visibleItems = new ArrayList();

				foreach (Item item in _items.Keys)
				{
					if (!item.Visible)
						continue;

					int currLane = 0;

					// calculate item rectangle
					DateTime start = item.StartTime;
					// The end can fall later than EndTime, so it is used for overlap tracking,
					// while the clipped end is used only for drawing.
					DateTime end = ResourceViewHelper.CalculateEndDate(item, Calendar, gx, cellSize, timeSpan);
					DateTime realEnd = end;
					if (end > lastDate)
						end = lastDate;

					bool expand = false;
					if (Calendar.CheckItemToolAction(settings.ExpandActiveItemOn) &&
						Calendar.ItemSelection.Contains(item) &&
						!lanes)
						expand = true;

					if (!grouped && !expand)
					{
						// The first ungrouped item always takes row 0.
						if (visibleItemEnds.Count == 0)
						{
							visibleItemEnds.Add(item, realEnd);
							visibleItemLanes.Add(item, 0);
							currLane = 0;
						}
						else
						{
							DateTime newStart = item.StartTime;
							ArrayList deleteItems = new ArrayList();

							// Items that end at or before this start no longer overlap, so their
							// rows are freed. This relies on the items being taken in start order
							// from the sorted list.
							foreach (Item visibleItem in visibleItemEnds.Keys)
							{
								DateTime visibleEnd = (DateTime)visibleItemEnds[visibleItem];
								if (visibleEnd <= newStart)
									deleteItems.Add(visibleItem);
							}

							foreach (Item deleteItem in deleteItems)
							{
								visibleItemEnds.Remove(deleteItem);
								visibleItemLanes.Remove(deleteItem);
							}

							if (lanes)
							{
								for (int freeLane = 0; freeLane < laneCount; freeLane++)
									busyLane[freeLane] = false;
							}
							else
								busylanes.Clear();

							foreach (Item key in visibleItemLanes.Keys)
							{
								int thisLane = (int)visibleItemLanes[key];

								if (lanes)
									busyLane[thisLane] = true;
								else
								{
									// The list grows with false entries until the index is valid,
									// so row numbers may skip values and still work.
									for (; busylanes.Count <= thisLane; busylanes.Add(false))
										;
									busylanes[thisLane] = true;
								}
							}

							// maxLane counts the rows seen so far, and it later sets the row
							// height in the stacked view.
							maxLane = Math.Max(maxLane, busylanes.Count);

							if (lanes)
							{
								// find free lane
								currLane = 0;
								// The lowest free lane is taken first. If every lane is busy, the
								// loop leaves currLane at Length.
								for (; currLane < busyLane.Length; currLane++)
								{
									if (!busyLane[currLane])
										break;
								}
							}
							else
							{
								// find free lane
								currLane = 0;
								for (; currLane < busylanes.Count; currLane++)
								{
									if (!((bool)busylanes[currLane]))
										break;
								}
							}


							if (lanes)
							{
								// When every lane is taken, the item shares the last lane rather
								// than going past the array.
								if (currLane == busyLane.Length)
									currLane = busyLane.Length - 1;
							}
							else if (currLane == busylanes.Count)
								maxLane = Math.Max(maxLane, busylanes.Count + 1);

							visibleItemEnds.Add(item, realEnd);
							visibleItemLanes.Add(item, currLane);
						}
					}

					// only collect items that are in the visible lane range
					if (currLane >= firstLane && currLane <= lastLane || !lanes)
					{
						Rectangle laneRect = Rectangle.Empty;
						if (lanes)
							laneRect = (Rectangle)deflatedLaneBounds[currLane - firstLane];
						else
							laneRect = (Rectangle)deflatedLaneBounds[0];

						// does item fall inside visible range
						if (start >= firstDate && start <= lastDate ||
							end >= firstDate && end <= lastDate ||
							start < firstDate && end > lastDate)
						{
							// compute item dimensions
							int startX = laneRect.Left + (int)(ResourceViewHelper.CalculateTimeSpan(firstDate,
								start, Calendar.ResourceViewSettings) * cellSize / timeSpan);

							if (startX < laneRect.Left)
								startX = laneRect.Left;
							
							int topY = laneRect.Top;
							int bottomY = laneRect.Bottom - 1;

							int endX = laneRect.Left + (int)(ResourceViewHelper.CalculateTimeSpan(firstDate,
								end, Calendar.ResourceViewSettings) * cellSize / timeSpan);

							// Each item is drawn at least 3 pixels wide, even when it is very
							// short.
							if (endX - startX < 3)
								endX = startX + 3;

							if (endX > laneRect.Right)
								endX = laneRect.Right;

							// LengthInPixels is measured from EndTime, not from the computed end,
							// and is at least 3.
							DateTime fake_end = item.EndTime;
							if (fake_end > lastDate)
								fake_end = lastDate;

							int fake_endX = laneRect.Left + (int)(ResourceViewHelper.CalculateTimeSpan(firstDate,
								fake_end, Calendar.ResourceViewSettings) * cellSize / timeSpan);

							if (fake_endX > laneRect.Right)
								fake_endX = laneRect.Right;

							int lengthInPixels = fake_endX - startX;
							if (lengthInPixels < 3)
								lengthInPixels = 3;

							Rectangle itemRect =
								Rectangle.FromLTRB(startX, topY, endX, bottomY);

							if (Calendar.ItemSelection.Contains(item))
							{
								// A selected item grows by one resize band on the left and one on
								// the right, so it gets wider by twice ResizeBandSize.
								itemRect.X -= itemSettings.ResizeBandSize;
								itemRect.Width += itemSettings.ResizeBandSize;
								itemRect.Width += itemSettings.ResizeBandSize;
							}

							visibleItems.Add(new ItemInfo(item, itemRect, lengthInPixels, currLane));
						}
					}
				}

				// put selected items first or last
				visibleItems.Sort(new SelectedItemComparer(_calendar, ProcessSelectedLast));

				// resize items
				if (!lanes)
				{
					Rectangle laneRect = (Rectangle)deflatedLaneBounds[0];

					// Each row gets an equal share of the lane, so a height of 60 with 4 rows
					// gives 15 pixels per row.
					float itemHeight = (float)laneRect.Height / (float)maxLane;

					foreach (ItemInfo info in visibleItems)
					{
						Rectangle itemRect = info.ItemRect;
						int currLane = info.Lane;

						// do not do this for selected items
						bool expand = false;
						if (Calendar.CheckItemToolAction(settings.ExpandActiveItemOn) &&
							Calendar.ItemSelection.Contains(info.Item) &&
							!lanes)
							expand = true;

						if (!expand)
						{
							// Y is counted from laneRect.Top. The height is taken
							// from rounded edges less the spacing, so the rows do not drift apart.
							itemRect.Y = laneRect.Top + (int)(currLane * itemHeight);
							itemRect.Height = laneRect.Top + (int)((currLane + 1) * itemHeight) - itemRect.Y - itemSettings.Spacing;

							info.ItemRect = itemRect;
						}
					}
				}

				// Once the rectangles are laid out, the graphics object is no longer needed.
				gx.Dispose();

				// now that we know where each item should go, loop in passes
				for (int pass = 0; pass < Passes; pass++)
				{
					foreach (ItemInfo info in visibleItems)
					{
						// Items with no width are skipped unless WorksWithZeroRects is overridden
						// to return true.
						if (((info.ItemRect.Width > 0) || WorksWithZeroRects) &&
							!ProcessItem(info.Item, info.ItemRect, info.LengthInPixels, pass, info.Lane))
							break;
					}
				}
			}
		}

		#endregion

		#region Properties

		protected Calendar Calendar
		{
			get { return _calendar; }
		}

		/// <summary>
		/// Gets the number of times items will be processed.
		/// </summary>
		protected virtual int Passes
		{
			get { return 1; }
		}

		/// <summary>
		/// Defines whether selected items appear last or first in the result.
		/// </summary>		
		protected virtual bool ProcessSelectedLast
		{
			get { return true; }
		}

		/// <summary>
		/// By default, ProcessItem is not called for items
		/// with width less than 1 pixel.
		/// </summary>
		protected virtual bool WorksWithZeroRects
		{
			get { return false; }
		}

		#endregion

	}

	/// <summary>
	/// Adds every visible item to the result collection in processing order, with selected items
	/// last.
	/// </summary>
	internal class ResourceItemCollector : ResourceItemProcessor
	{

		#region Private members

		/// <summary>
		/// Used to store the resulting item collection.
		/// </summary>
		private ItemCollection _result;

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new ResourceItemCollector.
		/// </summary>
		public ResourceItemCollector(Calendar calendar, SortedList items, ItemCollection result) :
			base(calendar, items)
		{
			_result = result;
		}

		#endregion

		#region Overrides

		/// <summary>
		/// This always returns true, so every visible item is collected.
		/// </summary>
		protected override bool ProcessItem(Item item, Rectangle itemRect,
			int lengthInPixels, int pass, int lane)
		{
			_result.Add(item);
			return true;
		}

		#endregion

	}

}
