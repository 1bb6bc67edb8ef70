/*
 * Lays out calendar items in non-overlapping lanes across a row or column of time cells and
 * hit-tests a point against the result. ItemProcessor.Process filters the items, gives each a lane
 * in priority order and builds its rectangle. It then calls the subclass hook ProcessItem for each
 * placed rectangle of positive width, once per pass, and ProcessMark for each "more items" cue; a
 * hook returning false ends that loop. ItemTester and ScheduleDayItemTester implement the hooks by
 * writing resize, move and cue results into a shared HitTestInfo. ScheduleItemTester does the same
 * for items laid out by ScheduleItemProcessor in timetable cells. Process treats the cell bounds
 * as consecutive cells of its TimeUnit, beginning at the first cell's start time.
 */
using System;
using System.Drawing;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Hit-tests one point against timetable items, accumulating the outcome in the HitTestInfo
	/// passed in, which the caller reads afterwards.
	/// </summary>
	internal class ScheduleItemTester : ScheduleItemProcessor
	{
		private Point _point;
		private HitTestInfo _info;

		public ScheduleItemTester(
			Calendar calendar, 
			SortedList items, 
			int segmentHeight, 
			Point point, 
			HitTestInfo info,
			Orientation orientation)
			: base(calendar, items, segmentHeight, orientation)
		{
			_point = point;
			_info = info;
		}

		/// <summary>
		/// On a miss it returns true so the next item is tried; on a hit it fills the info, sets
		/// ShouldStop and returns false, so only the first item it is called for that contains the
		/// point is reported.
		/// </summary>
		protected override bool ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere, int pass)
		{
			TimetableSettings tts = Calendar.TimetableSettings;

			Rectangle exactBounds = itemRect;
			// When padding is not shown, the bounds come from CalculateExactBounds, which also
			// receives whether the item starts and ends in this segment.
			if (tts.ShowPadding == State.Disabled)
				exactBounds = CalculateExactBounds(item, exactBounds, startsHere, endsHere);

			if (exactBounds.Contains(_point.X, _point.Y))
			{
				_info.Item = item;
				_info.ItemBounds = exactBounds;

				// Starts as the hit bounds and is trimmed by the resize band on each edge the item
				// has here and by the move band, leaving the inner area reported as
				// ItemBoundsNoBands.
				Rectangle itemRectNoBands = exactBounds; 

				// The hit band is at least 5 pixels even when ResizeBandSize is smaller, but the
				// no-bands rectangle is trimmed by the configured size itself.
				int rbw = Math.Max(Calendar.ItemSettings.ResizeBandSize, 5); // mouse tolerance

				// determine TimeSpan representation of first cell start time
				TimeSpan span = TimeSpans.FromMinutes(tts.StartTime);

				// startCorrection is how far the start lies into its cell, measured from the
				// timetable's first cell time; endCorrection is how far the end lies before the
				// next cell boundary. Example: 30-minute cells, StartTime 480 (08:00), end 10:40
				// is 160 minutes in, remainder 10, so endCorrection is 20. Remainders keep the
				// dividend's sign, so a time before the first cell gives a negative value.
				TimeSpan start = item.StartTime.TimeOfDay - span;
				TimeSpan end = item.EndTime.TimeOfDay - span;
				long startCorrection = start.Ticks % tts.CellTime.Ticks;
				long endCorrection = end.Ticks % tts.CellTime.Ticks;
				endCorrection = tts.CellTime.Ticks - endCorrection;

				if (Orientation == Orientation.Vertical)
				{
					if (startsHere)
					{
						// A press in the top band of the item's first segment resizes its start;
						// Date is the start moved back to its cell boundary, e.g. 10:10 with
						// 30-minute cells from 08:00 gives 10:00.
						if (exactBounds.Top <= _point.Y && _point.Y <= exactBounds.Top + rbw - 1 && item.AllowChangeStart) 
						{
							_info.Date = item.StartTime - new TimeSpan(startCorrection);
							_info.Result |= HitTestResults.ItemResizeStart;
						}
						itemRectNoBands.Y += Calendar.ItemSettings.ResizeBandSize;
						itemRectNoBands.Height -= Calendar.ItemSettings.ResizeBandSize;
					}

					if (endsHere)
					{
						if (exactBounds.Bottom - (rbw - 1) <= _point.Y 
							&& _point.Y <= exactBounds.Bottom
							&& item.AllowChangeEnd) 
						{
							// Date is EndTime minus its remainder past the cell boundary minus one
							// tick: with the numbers above, 10:40 gives 10:29:59.9999999, and an
							// end exactly on 10:30 gives the same value.
							_info.Date = item.EndTime - new TimeSpan(tts.CellTime.Ticks - endCorrection + 1);
							_info.Result |= HitTestResults.ItemResizeEnd;
						}
						itemRectNoBands.Height -= Calendar.ItemSettings.ResizeBandSize;
					}
				}
				else
				{
					if (startsHere)
					{
						// In horizontal layout the bands are the left and right edges;
						// right-to-left calendars get no resize result here, though the no-bands
						// rectangle is still trimmed.
						if (exactBounds.Left <= _point.X 
							&& _point.X <= exactBounds.Left + rbw - 1 
							&& !Calendar.IsRightToLeft 
							&& item.AllowChangeStart)
						{
							_info.Date = item.StartTime - new TimeSpan(startCorrection);
							_info.Result |= HitTestResults.ItemResizeStart;
						}
						itemRectNoBands.X += Calendar.ItemSettings.ResizeBandSize;
						itemRectNoBands.Width -= Calendar.ItemSettings.ResizeBandSize;
					}

					if (endsHere)
					{
						if (exactBounds.Right - (rbw - 1) <= _point.X 
							&& _point.X <= exactBounds.Right
							&& !Calendar.IsRightToLeft
							&& item.AllowChangeEnd) 
						{
							_info.Date = item.EndTime - new TimeSpan(tts.CellTime.Ticks - endCorrection + 1);
							_info.Result |= HitTestResults.ItemResizeEnd;
						}
						itemRectNoBands.Width -= Calendar.ItemSettings.ResizeBandSize;
					}
				}

				// The move band lies along the left edge in vertical layout and the top edge in
				// horizontal layout, again at least 5 pixels, and is cut from the no-bands
				// rectangle on that side only.
				int mbw = Math.Max(Calendar.ItemSettings.MoveBandSize, 5);	// mouse tolerance
				
				if (Orientation == Orientation.Vertical)
				{
					itemRectNoBands.X += mbw; 
					itemRectNoBands.Width -= mbw; 
				}
				else
				{
					itemRectNoBands.Y += mbw;
					itemRectNoBands.Height -= mbw;
				}

				// Move results are set only when the point is in neither resize band; the
				// inclusive comparison makes the move band mbw + 1 pixels wide, a press there
				// gives ItemMoveOnly and elsewhere ItemMove.
				if ((_info.Result & HitTestResults.ItemResizeStart) == 0 
					&& (_info.Result & HitTestResults.ItemResizeEnd) == 0) 
				{
					if (item.AllowMove)
					{
						if (Orientation == Orientation.Vertical) 
						{
							if (exactBounds.Left <= _point.X 
								&& _point.X <= exactBounds.Left + mbw)
							{
								_info.Result |= HitTestResults.ItemMoveOnly;
							}
							else 
							{
								_info.Result |= HitTestResults.ItemMove;
							}
						}
						else
						{
							if (exactBounds.Top <= _point.Y 
								&& _point.Y <= exactBounds.Top + mbw)
							{
								_info.Result |= HitTestResults.ItemMoveOnly;
							}
							else 
							{
								_info.Result |= HitTestResults.ItemMove;
							}
						}
						
					}
					else 
					{
						_info.Result |= HitTestResults.ItemNoMove;
					}
				}

				itemRectNoBands.Width += 1;
				itemRectNoBands.Height += 1;

				_info.ItemBoundsNoBands = itemRectNoBands;

				_info.ShouldStop = true;
				return false;
			}

			return true;
		}

		protected override bool ProcessSelectedLast
		{
			get
			{
				return false;
			}
		}

		protected override bool ReverseItemsOrder
		{
			get
			{
				return true;
			}
		}
	}

	/// <summary>
	/// Shared layout engine: subclasses choose which items take part (ShouldProcessItem), handle
	/// each placed rectangle (ProcessItem) and each cue (ProcessMark), and may cap the lane count
	/// (RefineVisibleItems) or repeat the item loop (Passes).
	/// </summary>
	internal abstract class ItemProcessor
	{
		private Calendar _calendar;
		private SortedList _items;
		private Orientation _orientation;
		private TimeUnit _cellUnit;
		
		// The following images are loaded in the ctor so that 
		// we don't need to load them in every paint iteration
		private Bitmap _moreDown;
		private Bitmap _moreRight;
		private Bitmap _moreLeft;
		private Bitmap _moreUp;
		
		/// <summary>
		/// The four cue images are fetched once here and reused by every Process call; an entry
		/// that is missing or not a Bitmap is stored as null.
		/// </summary>
		protected ItemProcessor(Calendar calendar, SortedList items, Orientation orientation, TimeUnit cellUnit)
		{
			_calendar = calendar;
			_items = items;
			_orientation = orientation;
			_cellUnit = cellUnit;

			_moreDown = _calendar.Images["MoreDown"] as Bitmap;
			_moreRight = _calendar.Images["MoreRight"] as Bitmap;

			_moreLeft = _calendar.Images["MoreLeft"] as Bitmap;
			_moreUp = _calendar.Images["MoreUp"] as Bitmap;
		}

		#region Abstact methods

		protected abstract bool ShouldProcessItem(Item item, ArrayList cellBounds, DateTime startTime, DateTime endTime);
		protected abstract bool ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere, int pass);
		protected abstract bool ProcessMark(DateTime day, Rectangle markRect, bool more);

		#endregion

		/// <summary>
		/// cellBounds are the cell rectangles in time order, firstCellStartTime and
		/// firstCellEndTime bound the first cell (the end is used only for a cell's length when
		/// snapping is off), and reference is the grouped resource or null.
		/// </summary>
		public void Process(ArrayList cellBounds, DateTime firstCellStartTime, DateTime firstCellEndTime, Resource reference)
		{
			ItemSettings itemSettings = _calendar.ItemSettings;

			int itemSize = itemSettings.Size;
			int itemSpacing = itemSettings.Spacing;
			int itemPadding = itemSettings.Padding;
			
			// Cells are shrunk by the padding on each side, so a 100x40 cell with padding 2
			// becomes 96x36 shifted by 2; all layout below uses these inner rectangles.
			ArrayList cellBoundsNoPadding = new ArrayList();

			// draw items only over these bounds
			foreach (Rectangle r in cellBounds)
			{
				Rectangle bounds = r;
				bounds.Inflate(-itemPadding, -itemPadding);
				cellBoundsNoPadding.Add(bounds);
			}
			
			// Nothing is laid out when items are hidden, the orientation is unspecified, the item
			// size is not positive or there are no cells.
			if (itemSettings.ItemsVisible != State.Enabled) 
				return;

			if (Orientation == Orientation.Unspecified) 
				return;

			if (itemSize <= 0) 
				return;

			if (cellBoundsNoPadding.Count == 0) 
				return;

			// The visible range ends at the first cell's start advanced by the number of cells in
			// units of _cellUnit.
			DateTime lastCellEndTime = Utilities.Advance(firstCellStartTime, cellBoundsNoPadding.Count, _cellUnit);

			// Create a sub-list of items to draw on this screen. Can be smaller
			// because of the FilterItems and ChangeContext event.
			ArrayList visibleItems = new ArrayList();
			// Items are the list's keys; each must be visible, belong to the grouped resource when
			// reference is given and pass the calendar's filter before ShouldProcessItem decides.
			foreach (Item item in _items.Keys)
			{
				if (!item.Visible)
					continue;

				// items must belong to the referenced resource when grouping
				if (reference != null)
				{
					switch (Calendar.RealGroupType)
					{
						case GroupType.GroupByContacts:
							if (!item.Contacts.Contains(reference as Contact))
								continue;
							break;

						case GroupType.GroupByResources:
							if (!item.Resources.Contains(reference))
								continue;
							break;

						case GroupType.GroupByLocations:
							// Location and task are compared by reference through the object
							// casts, so any overloaded equality operator is bypassed.
							if ((object)item.Location != (object)(reference as Location))
								continue;
							break;

						case GroupType.GroupByTasks:
							if ((object)item.Task != (object)(reference as Task))
								continue;
							break;
					}
				}

				// items must match the calendar's filter
				switch (Calendar.RealGroupType)
				{
					// Contact and resource filters keep an item when at least one of its contacts
					// or resources is in the calendar's collection; an item with none is dropped.
					case GroupType.FilterByContacts:
						bool contactFound = false;
						foreach (Contact contact in item.Contacts)
						{
							if (Calendar.Contacts.Contains(contact))
							{
								contactFound = true;
								break;
							}
						}
						if (!contactFound)
							continue;
						break;

					case GroupType.FilterByLocations:
						if (!Calendar.Locations.Contains(item.Location))
							continue;
						break;

					case GroupType.FilterByTasks:
						if (!Calendar.Tasks.Contains(item.Task))
							continue;
						break;

					case GroupType.FilterByResources:
						bool resourceFound = false;
						foreach (Resource resource in item.Resources)
						{
							if (Calendar.Resources.Contains(resource))
							{
								resourceFound = true;
								break;
							}
						}
						if (!resourceFound)
							continue;
						break;
				}

				if (ShouldProcessItem(item, cellBoundsNoPadding, firstCellStartTime, lastCellEndTime)) 
					visibleItems.Add(item);
			}

			if (visibleItems.Count == 0)
				return;

			// calculate the positions of the first and last item bounds
			int firstItemPosition = 0;
			int lastItemPosition = 0;

			// Our items will be inserted only into observable area. 
			if (Orientation == Orientation.Vertical)
			{
				int top = int.MaxValue;
				int bottom = int.MinValue;

				foreach(Rectangle bounds in cellBoundsNoPadding)
				{
					top = Math.Min(top, bounds.Top);
					bottom = Math.Max(bottom, bounds.Bottom);
				}

				firstItemPosition = top;
				lastItemPosition = bottom;
			}
			else
			{
				int left = int.MaxValue;
				int right = int.MinValue;

				foreach(Rectangle bounds in cellBoundsNoPadding)
				{
					left = Math.Min(left, bounds.Left);
					right = Math.Max(right, bounds.Right);
				}

				firstItemPosition = left;
				lastItemPosition = right;
			}

			int itemScrollIndex = _calendar.ItemScroll;

			// calculate visible lanes
			// take care not to add empty space to lane index
			int vl = (lastItemPosition - firstItemPosition + itemSpacing) / (itemSize + itemSpacing);
			vl = RefineVisibleItems(vl) + itemScrollIndex;

			bool[] showMarkDown = new bool[cellBoundsNoPadding.Count];
			bool[] showMarkUp = new bool[cellBoundsNoPadding.Count];

			// used for separating item lanes
			ArrayList itemRanges = new ArrayList();

			for (int l = 0; l < vl; l++)
				itemRanges.Add(new TimeRanges());

			// indicates which times are free for item drawing
			ArrayList freeSpace = new ArrayList();

			for (int l = 0; l < vl; l++)
				freeSpace.Add(new TimeRanges());

			DateTime cellStartTime = firstCellStartTime;

			for (int i = 0; i < cellBoundsNoPadding.Count; i++)
			{
				// Within this loop cellEndTime holds the current cell's start and cellStartTime,
				// after Advance, its end.
				DateTime cellEndTime = cellStartTime;
				cellStartTime = Utilities.Advance(cellStartTime, 1, _cellUnit);

				Rectangle cellRect = (Rectangle)cellBoundsNoPadding[i];

				int itemBoundSize = 0;

				if (Orientation == Orientation.Vertical) 
					itemBoundSize = cellRect.Top - firstItemPosition;
				else 
					itemBoundSize = cellRect.Left - firstItemPosition;

				if (itemBoundSize > 0)
				{
					// Counts lanes lying wholly before a cell that starts after the lane area: a
					// gap of 45 with size 20 and spacing 5 gives 50 / 25 = 2, blocking lanes 0 and
					// 1 for this cell's time.
					int l = (int)((float)(itemBoundSize + itemSpacing) / (float)(itemSize + itemSpacing));

					for (int k = 0; k < l; k++)
					{
						if (k >= itemRanges.Count)
							break;

						((TimeRanges)freeSpace[k]).Add(cellEndTime, cellStartTime);
					}
				}

				itemBoundSize = 0;

				if (Orientation == Orientation.Vertical) 
					itemBoundSize = lastItemPosition - cellRect.Bottom; 
				else 
					itemBoundSize = lastItemPosition - cellRect.Right; 

				if (itemBoundSize > 0)
				{
					// holds length (not index) of the free space
					itemBoundSize -= (lastItemPosition - firstItemPosition + itemSpacing) % (itemSize + itemSpacing);
					// The spare strip past the last whole lane is removed first, then lanes are
					// counted from the end rounding up, so a partly cut lane is blocked too.
					// Example: area 0 to 110, size 20, spacing 5 leaves 15 spare; a cell ending at
					// 80 has a gap of 30, reduced to 15, and ceiling(20 / 25) = 1 blocks lane 3
					// (75 to 95) when nothing is scrolled.
					int l = (int)Math.Ceiling((float)(itemBoundSize + itemSpacing) / (float)(itemSize + itemSpacing));

					for (int k = vl - l; k < vl; k++)
					{
						if (k < 0 || k >= vl)
							continue;

						((TimeRanges)freeSpace[k]).Add(cellEndTime, cellStartTime);
					}
				}
			}

			// Sort items by their priority.
			ArrayList sortedVisibleItems = new ArrayList(visibleItems);
			// Items are placed in ItemPriorityComparer order, so earlier items get the lower free
			// lanes.
			sortedVisibleItems.Sort(new ItemPriorityComparer(Calendar, visibleItems));

			ArrayList itemRects = new ArrayList();

			foreach (Item item in sortedVisibleItems)
			{
				int firstSpannedCell = 0;
				int lastSpannedCell = cellBoundsNoPadding.Count - 1; 

				DateTime startTime = item.StartTime;
				DateTime endTime = item.EndTime;

				// find cells touched by the item
				cellStartTime = firstCellStartTime;

				// The spanned cells default to the whole row, covering items that start before the
				// first cell or end after the last. A cell [s, e) holds the start; the end belongs
				// to the cell with s < end <= e, or for a zero-length item to the cell starting at
				// that instant. Example: day cells from Monday, item Tuesday 10:00 to Wednesday
				// 00:00 gives first = last = 1.
				for (int cell = 0; cell < cellBoundsNoPadding.Count; cell++)
				{
					DateTime cellEndTime = cellStartTime;
					cellStartTime = Utilities.Advance(cellStartTime, 1, _cellUnit);

					if (cellEndTime <= startTime && startTime < cellStartTime) 
						firstSpannedCell = cell;

					if (cellEndTime < endTime && endTime <= cellStartTime || cellEndTime == endTime && startTime == endTime) 
						lastSpannedCell = cell;
				}

				// Some lanes balancing: Take the correct lane for each type of item.
				int lane = 0;
				// In list view with free dragging the lane search starts at the item's stored lane
				// instead of lane 0.
				if (_calendar.CurrentView == CalendarView.List && _calendar.ListViewSettings.FreeDrag == State.Enabled)
				{					
					lane = Calendar.GetItemData(item).ListLane;
					if (lane == -1)
						// Might happen if the item is dropped and moved too fast over the list view and the re-drawing hasn't happened yet. 
						lane = 0; 
				}

				int actualLane = -1;

				// Items not affected by layout keep the starting lane even if it overlaps; others
				// take the first lane from there whose reserved time does not intersect theirs.
				if (!item.IsAffectedByLayout)
					actualLane = lane;
				else
				{
					bool found = false;

					for (int k = lane; k < itemRanges.Count; k++)
					{
						if (((TimeRanges)itemRanges[k]).Intersects(startTime, endTime) == false)
						{
							found = true;
							actualLane = k;
							break;
						}
					}

					// When no lane is free, lanes are appended until the index reaches the
					// starting lane, at least one; each new lane's freeSpace covers all time, so
					// the item lands at or past vl and is counted as hidden.
					if (!found)
					{
						while(actualLane < lane)
						{
							itemRanges.Add(new TimeRanges());
							actualLane = itemRanges.Count - 1;

							TimeRanges newRange = new TimeRanges();
							newRange.Add(DateTime.MinValue, DateTime.MaxValue);
							freeSpace.Add(newRange);
						}
					}
				}

				// Hidden items flag a cue in each cell they span: past the visible lanes sets
				// showMarkDown, scrolled above sets showMarkUp.
				if (actualLane == -1 || actualLane >= vl)
				{
					for (int i = firstSpannedCell; i <= lastSpannedCell; i++)
						showMarkDown[i] = true;
				}
				else if (actualLane < itemScrollIndex)
				{
					for (int i = firstSpannedCell; i <= lastSpannedCell; i++)
						showMarkUp[i] = true;
				}

				if (actualLane != -1)
				{
					bool additionalSubCell = false;

					// If the lane does not reach every spanned cell, the last spanned cell gets a
					// "more" cue and is dropped from the rectangle, and the item no longer counts
					// as ending here.
					if (item.IsAffectedByLayout && ((TimeRanges)freeSpace[actualLane]).Intersects(startTime, endTime))
					{
						showMarkDown[lastSpannedCell] = true;
						lastSpannedCell--;
						additionalSubCell = true;
					}

					bool enableSnapping = true;
					// In the list view this flag follows the EnableSnapping setting.
					if (_calendar.CurrentView == CalendarView.List)
						 enableSnapping = (_calendar.ListViewSettings.EnableSnapping == State.Enabled);

					// With snapping the lane is reserved for whole cells, widened to the item's
					// own times where these lie outside, so with hourly cells a 10:15 to 10:45
					// item blocks 10:00 to 11:00 for later items; without snapping only the exact
					// times are reserved.
					if (item.AffectsLayout)
					{
						// take the number of cells occupied by the item and compute range,
						if (enableSnapping)
						{
							DateTime firstCellStart = Utilities.Advance(firstCellStartTime, firstSpannedCell, _cellUnit);
							if (firstCellStart > startTime) 
								firstCellStart = startTime;

							DateTime lastCellEnd = Utilities.Advance(firstCellStartTime, lastSpannedCell + 1, _cellUnit);
							if (lastCellEnd < endTime)
								lastCellEnd = endTime;

							((TimeRanges)itemRanges[actualLane]).Add(firstCellStart, lastCellEnd);
						}
						else
						{
							((TimeRanges)itemRanges[actualLane]).Add(startTime, endTime);
						}
					}


					// ActualListLane is set for each placed item; the stored ListLane and the
					// change event follow only while no item is being modified.
					ItemAttachedData data = _calendar.GetItemData(item);
					data.ActualListLane = actualLane;

					if (!_calendar.IsModifyingItem() && data.ListLane != actualLane)
					{
						data.ListLane = actualLane;
						_calendar.RaiseItemListLaneChanged(item);
					}

					// A rectangle is built only if a cell remains after truncation and the lane is
					// not past the visible ones; startsHere and endsHere tell ProcessItem whether
					// the start and end fall inside the visible range.
					if (lastSpannedCell >= firstSpannedCell && actualLane < vl)
					{
						bool startsHere = firstCellStartTime <= item.StartTime;
						bool endsHere = !additionalSubCell && item.EndTime <= lastCellEndTime;

						Rectangle firstCell = (Rectangle) cellBoundsNoPadding[firstSpannedCell];
						Rectangle lastCell = (Rectangle) cellBoundsNoPadding[lastSpannedCell];
						Rectangle itemRect = Rectangle.Empty;

						Rectangle approxBounds = Rectangle.Union(firstCell, lastCell);
						// Otherwise out of bounds
						int lane2 = actualLane - itemScrollIndex;
						if (lane2 >= 0)
						{
							if (Orientation == Orientation.Vertical)
							{		
								// In vertical layout lanes stack downwards and the item stretches
								// sideways from its first to its last cell; lane2 = 2 with size 20
								// and spacing 5 places it 50 to 70 pixels below the lane area's
								// start.
								itemRect = Rectangle.FromLTRB(
									approxBounds.Left, 
									firstItemPosition + lane2 * (itemSize + itemSpacing),
									approxBounds.Right, 
									firstItemPosition + lane2 * (itemSize + itemSpacing) + itemSize);

								// snap correction
								if (!enableSnapping)
								{
									// start snap
									if (startsHere)
									{
										DateTime firstCellStart = Utilities.Advance(firstCellStartTime, firstSpannedCell, _cellUnit);

										TimeSpan span = firstCellEndTime - firstCellStartTime;
										TimeSpan diff = item.StartTime - firstCellStart;

										// Without snapping the rectangle is trimmed in proportion
										// to time, using the first cell's length for every cell: a
										// 100-pixel day cell and a 06:00 start give 6 h / 24 h *
										// 100 = 25 pixels. In vertical layout the trim is applied
										// only left-to-right.
										int offset = (int)(diff.Ticks * firstCell.Width / span.Ticks);
										
										if (!_calendar.IsRightToLeft)
										{
											itemRect.X += offset;
											itemRect.Width -= offset;
										}
									}
	
									// end snap
									if (endsHere)
									{
										DateTime lastCellEnd = Utilities.Advance(firstCellStartTime, lastSpannedCell + 1, _cellUnit);						

										TimeSpan span = firstCellEndTime - firstCellStartTime;
										TimeSpan diff = lastCellEnd - item.EndTime;

										int offset = (int)(diff.Ticks * lastCell.Width / span.Ticks);
										if (!_calendar.IsRightToLeft)
										{
											itemRect.Width -= offset;
										}
									}
								}
							}
							else
							{
								// Horizontal layout builds the rectangle only for left-to-right
								// calendars; otherwise it stays empty and its zero width makes the
								// item loop skip it.
								if (!_calendar.IsRightToLeft)
								{
									itemRect = Rectangle.FromLTRB(
										firstItemPosition + lane2 * (itemSize + itemSpacing),
										approxBounds.Top,
										firstItemPosition + lane2 * (itemSize + itemSpacing) + itemSize,
										approxBounds.Bottom); 
								}

								// snap correction
								if (!enableSnapping)
								{
									// start snap
									if (startsHere)
									{
										DateTime firstCellStart = Utilities.Advance(firstCellStartTime, firstSpannedCell, _cellUnit);

										TimeSpan span = firstCellEndTime - firstCellStartTime;
										TimeSpan diff = item.StartTime - firstCellStart;

										int offset = (int)(diff.Ticks * firstCell.Height / span.Ticks);
										itemRect.Y += offset;
										itemRect.Height -= offset;
									}
	
									// end snap
									if (endsHere)
									{
										DateTime lastCellEnd = Utilities.Advance(firstCellStartTime, lastSpannedCell + 1, _cellUnit);						

										TimeSpan span = firstCellEndTime - firstCellStartTime;
										TimeSpan diff = lastCellEnd - item.EndTime;

										int offset = (int)(diff.Ticks * lastCell.Height / span.Ticks);
										itemRect.Height -= offset;
									}
								}
							}
						
							itemRects.Add(new ItemInfo(item, itemRect, startsHere, endsHere));
						}
					}
				}
			}

			// Each pass offers every rectangle of positive width; a false return ends only the
			// current pass.
			for (int i = 0; i < Passes; i++)
			{
				foreach (ItemInfo item in itemRects)
				{
					if (item.ItemRect.Width <= 0)
						continue;

					if (!ProcessItem(item.Item, item.ItemRect, item.StartsHere, item.EndsHere, i))
						break;
				}
			}

			// A cue is offered only when the whole image fits in the cell, at its bottom-right
			// corner for "more" and top-left for the upward cue; the date passed is i days after
			// the first cell's start whatever the cell unit, and a false return stops the
			// remaining cues of that kind.
			if (itemSettings.ShowMoreItemsCue == State.Enabled)
			{
				for (int i = 0; i < cellBoundsNoPadding.Count; i++)
				{
					if (!showMarkDown[i]) 
						continue;

					Rectangle cellRect = (Rectangle) cellBoundsNoPadding[i];

					Bitmap image = null;

					if (Orientation == Orientation.Vertical) 
						image = _moreDown;
					else if (_calendar.IsRightToLeft) 
						image = _moreLeft;
					else 
						image = _moreRight;

					Rectangle r = Rectangle.Empty;
					if (!_calendar.IsRightToLeft)
					{
						r = new Rectangle(
							cellRect.Right - image.Width, 
							cellRect.Bottom - image.Height,
							image.Width, image.Height
							);
					}

					if (cellRect.Contains(r))
					{
						if (!ProcessMark(firstCellStartTime + TimeSpans.FromDays(i), r, true))
							break;
					}
				}

				for (int i = 0; i < cellBoundsNoPadding.Count; i++)
				{
					if (!showMarkUp[i]) 
						continue;

					Rectangle cellRect = (Rectangle) cellBoundsNoPadding[i];

					Bitmap image = null;

					if (Orientation == Orientation.Vertical) 
						image = _moreUp;
					else if (_calendar.IsRightToLeft) 
						image = _moreRight;
					else 
						image = _moreLeft;

					Rectangle r = Rectangle.Empty;
					if (!_calendar.IsRightToLeft)
					{
						r = new Rectangle(
							cellRect.Left, 
							cellRect.Top,
							image.Width, image.Height);
					}

					if (cellRect.Contains(r))
					{
						if (!ProcessMark(firstCellStartTime + TimeSpans.FromDays(i), r, false)) 
							break;
					}
				}
			}
		}

		#region Overidables

		/// <summary>
		/// Hook for capping the visible lane count; the default keeps it.
		/// </summary>
		protected virtual int RefineVisibleItems(int currentVisualItems)
		{
			return currentVisualItems;
		}

		#endregion

		#region Protected properties

		protected Calendar Calendar
		{
			get
			{
				return _calendar;
			}
		}

		protected Orientation Orientation
		{
			get
			{
				return _orientation;
			}
		}

		protected Bitmap MoreDown
		{
			get
			{
				return _moreDown;
			}
		}

		protected Bitmap MoreRight
		{
			get
			{
				return _moreRight;
			}
		}

		protected Bitmap MoreLeft
		{
			get
			{
				return _moreLeft;
			}
		}

		protected Bitmap MoreUp
		{
			get
			{
				return _moreUp;
			}
		}

		/// <summary>
		/// Number of times the item loop runs; each ProcessItem call receives the pass index.
		/// </summary>
		protected virtual int Passes
		{
			get
			{
				return 1;
			}
		}

		#endregion

	}

	/// <summary>
	/// Hit-tests a point against the rectangles laid out by Process, writing results into the
	/// shared HitTestInfo.
	/// </summary>
	internal class ItemTester : ItemProcessor
	{
		private Point _point;
		private HitTestInfo _info;

		public ItemTester(
			Calendar calendar, 
			SortedList items, 
			Orientation orientation,
			Point point, 
			HitTestInfo info,
			TimeUnit cellUnit)
			: base(calendar, items, orientation, cellUnit)
		{
			_point = point;
			_info = info;
		}

		#region Overrides

		/// <summary>
		/// Keeps items overlapping [startTime, endTime): with a range starting Monday 00:00 an item
		/// ending exactly then is left out, but a zero-length item at that instant is kept.
		/// </summary>
		protected override bool ShouldProcessItem(Item item, ArrayList dayBounds, DateTime startTime, DateTime endTime) 
		{ 
			if (item.StartTime == item.EndTime)
				return item.StartTime < endTime && startTime <= item.EndTime; 

			return item.StartTime < endTime && startTime < item.EndTime; 
		}

		protected override bool ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere, int pass)
		{
			if (itemRect.Contains(_point.X, _point.Y))
			{
				_info.Item = item;
				_info.ItemBounds = itemRect;
				_info.ItemBoundsNoBands = itemRect;

				// The band is twice the configured size, at least 10 pixels, but no more than a
				// quarter of the item's length: ResizeBandSize 3 on a 24-pixel item gives 10,
				// capped to 6.
				int mbw = 2 * Math.Max(Calendar.ItemSettings.ResizeBandSize, 5); // mouse tolerance

				if (Orientation == Orientation.Vertical)
				{
					if (mbw > itemRect.Width / 4) 
						mbw = itemRect.Width / 4;
				}
				else
				{
					if (mbw > itemRect.Height / 4) 
						mbw = itemRect.Height / 4;
				}

				// Vertical layout resizes at the left and right edges, left-to-right only;
				// horizontal layout at the top and bottom.
				if (startsHere)
				{
					if (Orientation == Orientation.Vertical)
					{
						if (itemRect.Left <= _point.X && _point.X <= itemRect.Left + mbw && !Calendar.IsRightToLeft && item.AllowChangeStart) 
							_info.Result |= HitTestResults.ItemResizeStart;
					}
					else
					{
						if (itemRect.Top <= _point.Y && _point.Y <= itemRect.Top + mbw && item.AllowChangeStart) 
							_info.Result |= HitTestResults.ItemResizeStart;
					}
				}

				if (endsHere)
				{
					if (Orientation == Orientation.Vertical)
					{
						if (itemRect.Right - mbw <= _point.X && _point.X <= itemRect.Right && !Calendar.IsRightToLeft && item.AllowChangeEnd) 
						{
							_info.Result |= HitTestResults.ItemResizeEnd;
						}
					}
					else
					{
						if (itemRect.Bottom - mbw <= _point.Y && _point.Y <= itemRect.Bottom && item.AllowChangeEnd) 
							_info.Result |= HitTestResults.ItemResizeEnd;
					}
				}

				// Move or no-move is reported only when neither resize flag is set in Result.
				if ((_info.Result & HitTestResults.ItemResizeStart) == 0 && (_info.Result & HitTestResults.ItemResizeEnd) == 0) 
				{
					if (item.AllowMove) 
						_info.Result |= HitTestResults.ItemMove;
					else 
						_info.Result |= HitTestResults.ItemNoMove;
				}

				// Returns true on a hit as well, so later rectangles containing the point replace
				// Item and the bounds and add their flags to Result.
				return true;
			}

			return true;
		}

		/// <summary>
		/// The first cue containing the point sets ShouldStop and returns false, ending the cue
		/// loop.
		/// </summary>
		protected override bool ProcessMark(DateTime day, Rectangle markRect, bool more)
		{													  
			if (markRect.Contains(_point.X, _point.Y))
			{
				if (more) 
					_info.Result |= HitTestResults.MoreIcon; 
				else 
					_info.Result |= HitTestResults.LessIcon; 
				
				_info.Date = day;
				_info.Bounds = markRect;
				_info.ShouldStop = true;

				return false;
			}

			return true;
		}

		#endregion Overrides
	}

	/// <summary>
	/// Tests items in day cells, limited to whole-day items for the given resource and to at most
	/// _maxItems lanes.
	/// </summary>
	internal class ScheduleDayItemTester : ItemTester
	{
		private Resource _reference;
		private int _maxItems;

		public ScheduleDayItemTester(
			Calendar calendar, 
			SortedList items, 
			Point point, 
			HitTestInfo info,
			Resource reference,
			int maxItems,
			Orientation orientation)
			: base(calendar, items, orientation, point, info, TimeUnit.Day)
		{
			_reference = reference;
			_maxItems = maxItems;
		}

		#region Overrides

		/// <summary>
		/// An item qualifies only when ItemChecker reports it as whole-day for the range and
		/// resource and day items are enabled in the timetable settings.
		/// </summary>
		protected override bool ShouldProcessItem(Item item, ArrayList dayBounds, DateTime startTime, DateTime endTime) 
		{ 
			ScheduleItemPresence itemPresence = ItemChecker.GetPresence(
				item, 
				Calendar.RealGroupType, 
				startTime, 
				endTime,
				_reference);

			return itemPresence == ScheduleItemPresence.WholeDay && Calendar.TimetableSettings.EnableDayItems == State.Enabled;
		}

		/// <summary>
		/// If 6 lanes fit but _maxItems is 3, only 3 are kept; Process adds ItemScroll to the
		/// capped value afterwards.
		/// </summary>
		protected override int RefineVisibleItems(int currentVisualItems) 
		{ 
			if (currentVisualItems > _maxItems) 
				return _maxItems;

			return base.RefineVisibleItems (currentVisualItems);
		}

		#endregion Overrides
	}
}
