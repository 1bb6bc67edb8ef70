/*
 * Lays out calendar items as pixel rectangles inside a content area for one time range, then hands
 * each rectangle to a subclass through ProcessItem. Process filters the items by visibility, by
 * the calendar's grouping filter and by presence in the range. It then splits them into lane-laid
 * items and full-breadth independent ones, converts times to cell indices and assigns lanes when
 * collisions are enabled. Finally it adjusts each rectangle for padding, spacing, selection bands
 * and clipping before running Passes rounds of ProcessItem over the results. Subclasses tune the
 * order through ProcessSelectedLast and ReverseItemsOrder, and can use CalculateExactBounds to
 * trim a cell-aligned rectangle to exact times.
 */
using System;
using System.Drawing;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Item processor for vertical & horizontal orientation.
	/// </summary>
	internal abstract class ScheduleItemProcessor
	{
		/// <summary>
		/// segmentSize is the pixel length of one cell along the time axis; every cell offset is
		/// multiplied by it. The keys of items are the Item objects laid out.
		/// </summary>
		protected ScheduleItemProcessor(
			Calendar calendar, SortedList items, 
			int segmentSize, Orientation orientation)
		{
			_calendar = calendar;
			_items = items;
			_segmentSize = segmentSize;
			_orientation = orientation;
		}

		/// <summary>
		/// startTime and endTime are the absolute range used for presence checks and for cell
		/// offsets of items. start and end pick the window of cells that is drawn. dayStart and
		/// dayEnd set how many cells the lane grid spans.
		/// </summary>
		public virtual void Process(
			DateTime startTime, DateTime endTime,
			Rectangle contentsBounds,
			TimeSpan start, TimeSpan end,
			TimeSpan dayStart, TimeSpan dayEnd,
			Resource reference)
		{
			TimetableSettings settings =
				_calendar.TimetableSettings;
			ItemSettings itemSettings = 
				_calendar.ItemSettings;

			// Nothing is laid out when items are hidden or the requested span is empty or
			// inverted.
			if (itemSettings.ItemsVisible != 
				State.Enabled)
				return;

			if (start >= end)
				return;

			// visible holds items that take part in lane layout; independent holds items drawn
			// across the whole content breadth.
			ArrayList visible = new ArrayList();
			ArrayList scheduleAll = new ArrayList();
			ArrayList independent = new ArrayList();

			foreach (Item item in _items.Keys)
			{
				// filter unwanted items
				if (!item.Visible)
					continue;

				// A continue inside the switch below skips to the next item of the foreach, so a
				// failed filter drops the item.
				ScheduleItemPresence presence = ItemChecker.GetPresence(
					item, this.Calendar.RealGroupType,
					startTime, endTime, reference);
				switch (this.Calendar.RealGroupType)
				{
				// The item is kept only if at least one of its contacts is in the calendar's
				// Contacts, so an item with no contacts is dropped.
				case GroupType.FilterByContacts:
					bool found = false;
					foreach (Contact contact in item.Contacts)
						if (this.Calendar.Contacts.Contains(contact))
						{
							found = true;
							break;
						}
					if (!found)
						continue;
					break;
				case GroupType.FilterByResources:
					found = false;
					foreach (Resource resource in item.Resources)
						if (this.Calendar.Resources.Contains(resource))
						{
							found = true;
							break;
						}
					if (!found)
						continue;
					break;
				case GroupType.FilterByLocations:
					if (!this.Calendar.Locations.Contains(item.Location))
						continue;
					break;
				case GroupType.FilterByTasks:
					if (!this.Calendar.Tasks.Contains(item.Task))
						continue;
					break;
				}

				// Items inside the range are shown. Whole-day items are shown only when day items
				// are disabled; otherwise they count as shaded.
				bool isVisible = false;
				if (presence == ScheduleItemPresence.Inside)
					isVisible = true;
				else if (settings.EnableDayItems == State.Disabled &&
					presence == ScheduleItemPresence.WholeDay)
					isVisible = true;

				bool isShaded = false;
				if (!isVisible && presence == ScheduleItemPresence.WholeDay)
					isShaded = true;

				if (isVisible)
				{
					// Selected items, while the expand tool action applies, and items not affected
					// by layout skip lane assignment and get the full content breadth.
					if (_calendar.CheckItemToolAction(settings.ExpandActiveItemOn) &&
						_calendar.ItemSelection.Contains(item))
						independent.Add(item);
					else
						if (!item.IsAffectedByLayout)
						independent.Add(item);
					else
						visible.Add(item);
				}
				else if (isShaded)
				{
					scheduleAll.Add(item);
				}
			}

			// Returning here avoids the cell math when there is nothing to place.
			if (visible.Count + independent.Count == 0)
				return;

			// calculate range of items as number of cells
			TimeSpan dayStart1 = TimeSpans.FromMinutes(settings.StartTime);
			TimeSpan period = settings.CellTime;

			// Cells count from the timetable's StartTime in whole CellTime steps, truncated.
			// Example: StartTime 8:00, CellTime 30 min, a span starting at 9:15 gives 75/30 = cell
			// 2.
			int dayStartCell = (int)((dayStart.Ticks - dayStart1.Ticks) / period.Ticks);
			int dayEndCell = (int)((dayEnd.Ticks - dayStart1.Ticks) / period.Ticks);

			int cellStart = (int)((start.Ticks - dayStart1.Ticks) / period.Ticks);
			int cellEnd = (int)((end.Ticks - dayStart1.Ticks) / period.Ticks);

			ArrayList itemsLeft = new ArrayList();
			Hashtable itemsEndTimes = new Hashtable();

			// itemSize is the pixel breadth of one lane. It stays the full width unless collisions
			// are enabled and at least one lane exists.
			float itemSize = (float)contentsBounds.Width;
			int rows = 1;

			bool[,] cells = null;
			Hashtable tempInfos = new Hashtable();

			// With padding off, the first pass below fills itemsEndTimes with a lane per item and
			// counts rows. The second block always runs and builds the cells grid and the per-item
			// cell ranges.
			if (settings.EnableCollisions == State.Enabled)
			{
				// first collision algorithm
				if (settings.ShowPadding == State.Disabled)
				{
					Hashtable endTimes = new Hashtable();
					Hashtable positions = new Hashtable();
					ArrayList usedPositions = new ArrayList();

					foreach (Item item in visible)
					{
						int position;
						// Greedy lane assignment in the current order of visible. Items that have
						// ended by this item's start free their lanes, and the lowest free lane is
						// taken. Example: A 9–10 gets lane 0. B 9:30–11 finds lane 0 busy, takes
						// lane 1 and rows becomes 2. C 10–10:30 sees A ended (10 ≤ 10), so it
						// takes lane 0.
						if (endTimes.Count == 0)
						{
							endTimes.Add(item, item.EndTime);
							positions.Add(item, 0);
							position = 0;
						}
						else
						{
							DateTime startTime1 = item.StartTime;
							ArrayList forDeletion = new ArrayList();
							foreach (Item item1 in endTimes.Keys)
							{
								DateTime endTime1 = (DateTime)endTimes[item1];
								if (endTime1 <= startTime1)
									forDeletion.Add(item1);
							}
							foreach (Item item1 in forDeletion)
							{
								endTimes.Remove(item1);
								positions.Remove(item1);
							}

							usedPositions.Clear();
							foreach (Item item1 in positions.Keys)
							{
								int pos = (int)positions[item1];

								while (pos >= usedPositions.Count)
									usedPositions.Add(false);

								usedPositions[pos] = true;
							}

							rows = Math.Max(rows, usedPositions.Count);

							position = 0;
							for (; position < usedPositions.Count; position++)
								if ((bool)usedPositions[position] == false)
								break;

							if (position == usedPositions.Count)
								rows = Math.Max(rows, usedPositions.Count + 1);

							endTimes.Add(item, item.EndTime);
							positions.Add(item, position);
						}

						// itemsEndTimes maps each item to its lane index, and that index is what
						// the rectangle code reads.
						itemsEndTimes[item] = position;
					}
				}

				{
					// second collision algorithm
					int maxRows = 0;

					// Builds a sweep list of start and end events for items that affect layout, to
					// find the peak number of overlapping items (maxRows).
					ArrayList cellsToOrganize = new ArrayList();
					foreach (Item item in visible)
						if (item.AffectsLayout)
					{
						int to = 0;
						// Items that began before startTime start at cell 0.
						if (item.StartTime >= startTime)
						{
							TimeSpan time = item.StartTime - startTime;
							to = (int)(time.Ticks / period.Ticks);
						}
						cellsToOrganize.Add(new DirectedCell(to, true));
					}

					foreach (Item item in visible)
						if (item.AffectsLayout)
					{
						int groupEnd;
						if (item.EndTime <= endTime)
						{
							TimeSpan time = item.EndTime - startTime;
							// Subtracting one tick keeps an item that ends exactly on a boundary
							// out of the next cell. Example: with 30-minute cells, an end 60
							// minutes after startTime gives cell 1, not 2. Zero-length items are
							// widened to their start cell, and items running past endTime extend
							// to the last grid cell.
							groupEnd = (int)((time.Ticks - 1) / period.Ticks);

							int groupStart = 0;
							if (item.StartTime >= startTime)
							{
								TimeSpan time1 = item.StartTime - startTime;
								groupStart = (int)(time1.Ticks / period.Ticks);
							}
							if (groupEnd < groupStart)
								groupEnd = groupStart;
						}
						else
							groupEnd = dayEndCell - dayStartCell;

						// Binary search for the first entry whose cell is greater than groupEnd in
						// a cell-ordered list. An end event therefore goes after start events in
						// the same cell, so an item ending in the cell where another starts counts
						// as overlapping it.
						int l = 0, r = cellsToOrganize.Count;
						while (l < r)
						{
							int m = (l + r) / 2;

							int midCell = (cellsToOrganize[m] as DirectedCell).Cell;

							if (midCell <= groupEnd)
								l = m + 1;
							else
								r = m;
						}

						cellsToOrganize.Insert(l, new DirectedCell(groupEnd, false));
					}

					// The running count rises on each start and falls on each end; its peak is the
					// lane count.
					int currSeg = 0;
					foreach (DirectedCell dc in cellsToOrganize)
					{
						if (dc.Start)
							currSeg++;
						else
							currSeg--;

						maxRows = Math.Max(maxRows, currSeg);
					}

					// The grid has one row per cell of the day and one column per lane; true marks
					// an occupied lane in that cell.
					cells = new bool[dayEndCell - dayStartCell + 1, maxRows];

					if (maxRows > 0)
					{
						foreach (Item item in visible)
						{
							// Each item takes the lowest lane free at its first cell. Only items
							// that affect layout mark their cells, so others never block a lane.
							bool startsHere = item.StartTime >= startTime;
							bool endsHere = item.EndTime <= endTime;

							int from = 0;
							int to = dayEndCell - dayStartCell;

							if (startsHere)
							{
								TimeSpan time = item.StartTime - startTime;
								from = (int)(time.Ticks / period.Ticks);
							}
							if (endsHere)
							{
								TimeSpan time = item.EndTime - startTime;
								to = (int)((time.Ticks - 1) / period.Ticks);
								if (to < from)
									to = from;
							}

							int position = -1;
							if (item.IsAffectedByLayout)
							{
								for (int k = 0; k < maxRows; k++)
									if (!cells[from, k])
								{
									position = k;
									break;
								}
							}
							else
								position = 0;

							// No free lane at the item's first cell raises an exception and aborts
							// the whole layout.
							if (position == -1)
							{
								throw new Exception("Failure in ScheduleItemProcessor!");
							}

							if (item.AffectsLayout)
								for (int k = from; k <= to; k++)
									cells[k, position] = true;

							tempInfos[item] = new ItemTempInfo(
								from, to, position, startsHere, endsHere);
						}

						// Lane breadth is the content breadth across lanes divided by the lane
						// count: rows when padding is off, maxRows otherwise. Example: width 200
						// and 4 lanes gives 50, raised to MinItemSize if smaller.
						if (settings.ShowPadding == State.Disabled)
						{
							if (this.Orientation == Orientation.Vertical)
								itemSize = (float)contentsBounds.Width / rows;
							else
								itemSize = (float)contentsBounds.Height / rows;
						}
						else if (this.Orientation == Orientation.Vertical)
							itemSize = (float)contentsBounds.Width / maxRows;
						else
							itemSize = (float)contentsBounds.Height / maxRows;

						if (itemSize < settings.MinItemSize)
							itemSize = settings.MinItemSize;
					}
				}
			}
			else
			{
				// Without collisions every item sits in lane 0 with the default breadth.
				foreach (Item item in visible)
				{
					bool startsHere = item.StartTime >= startTime;
					bool endsHere = item.EndTime <= endTime;

					int from = 0;
					int to = dayEndCell - dayStartCell;

					if (startsHere)
					{
						TimeSpan time = item.StartTime - startTime;
						from = (int)(time.Ticks / period.Ticks);
					}
					if (endsHere)
					{
						TimeSpan time = item.EndTime - startTime;
						to = (int)((time.Ticks - 1) / period.Ticks);
						if (to < from)
							to = from;
					}

					tempInfos[item] = new ItemTempInfo(
						from, to, 0, startsHere, endsHere);
				}
			}

			// The comparer sets the order in which rectangles reach ProcessItem, driven by
			// ProcessSelectedLast and ReverseItemsOrder.
			visible.Sort(new SelectedItemComparer(
				_calendar, ProcessSelectedLast, ReverseItemsOrder));

			// Without collisions, a layout item is dropped when its time range is already
			// contained in ranges of items walked earlier. The walk starts from the end of the
			// sorted list unless reversed, and items not affecting layout are always kept at the
			// front. Kept items keep their sorted order.
			if (settings.EnableCollisions == State.Disabled)
			{
				TimeRanges ranges = new TimeRanges();
				ArrayList newVisible = new ArrayList();

				if (ReverseItemsOrder)
					for (int i = 0; i <= visible.Count - 1; i++)
				{
					Item item = visible[i] as Item;
					if (!item.AffectsLayout)
						newVisible.Insert(0, item);
					else
					{
						if (!ranges.Contains(item.StartTime, item.EndTime))
							newVisible.Add(item);

						ranges.Add(item.StartTime, item.EndTime);
					}
				}
				else
					for (int i = visible.Count - 1; i >= 0; i--)
				{
					Item item = visible[i] as Item;
					if (!item.AffectsLayout)
						newVisible.Insert(0, item);
					else
					{
						if (!ranges.Contains(item.StartTime, item.EndTime))
							newVisible.Insert(0, item);

						ranges.Add(item.StartTime, item.EndTime);
					}
				}

				visible = newVisible;
			}

			ArrayList itemInfos = new ArrayList();

			// Items outside the drawn window are skipped. The rest are clipped to it and made
			// relative to cellStart; cellEnd is exclusive. Example: cellStart 2, cellEnd 6, item
			// cells 1..7 gives cells 0..3 with both flags cleared.
			foreach (Item item in visible)
			{
				ItemTempInfo info = tempInfos[item] as ItemTempInfo;
				if (info.EndCell < cellStart || info.StartCell > cellEnd)
					continue;

				int startCell = info.StartCell;
				bool startsHere = info.StartsHere;
				if (startCell < cellStart)
				{
					startsHere = false;
					startCell = cellStart;
				}
				startCell -= cellStart;

				int endCell = info.EndCell;
				bool endsHere = info.EndsHere;
				if (endCell >= cellEnd)
				{
					endsHere = false;
					endCell = cellEnd - 1;
				}
				endCell -= cellStart;

				// With padding on, an item widens into following lanes while each lane is free
				// over its whole cell range. Example: lane 1 of 4 with lane 2 free and lane 3 busy
				// gives rowSpan 2.
				int rowSpan = 1;
				if (settings.EnableCollisions == State.Enabled &&
                    item.IsAffectedByLayout &&
                    settings.ShowPadding == State.Enabled)
					for (int i = info.Position + 1; i < cells.GetLength(1); i++)
				{
					bool free = true;
					for (int j = info.StartCell; j <= info.EndCell; j++)
						if (cells[j, i])
					{
						free = false;
						break;
					}
					if (!free)
						break;
					rowSpan++;
				}

				Rectangle itemRect = Rectangle.Empty;
				// Vertical layout runs time down the Y axis and lanes across X; horizontal swaps
				// the axes.
				if (this.Orientation == Orientation.Vertical)
				{
					int cell = info.Position;
					if (settings.EnableCollisions == State.Enabled && settings.ShowPadding == State.Disabled)
						cell = (int)itemsEndTimes[item];

					itemRect.Y = contentsBounds.Top + startCell * _segmentSize;
					itemRect.Height = (endCell - startCell + 1) * _segmentSize;
					itemRect.X = contentsBounds.Left + (int)(cell * itemSize);
					itemRect.Width = (int)(rowSpan * itemSize);
				}
				else
				{
					int cell = info.Position;
					if (settings.EnableCollisions == State.Enabled && settings.ShowPadding == State.Disabled)
						cell = (int)itemsEndTimes[item];

					itemRect.X = contentsBounds.Left + startCell * _segmentSize;
					itemRect.Width = (endCell - startCell + 1) * _segmentSize;
					itemRect.Y = contentsBounds.Top + (int)(cell * itemSize);
					itemRect.Height = (int)(rowSpan * itemSize);
				}

				// An item reaching the last lane is stretched to the content edge, absorbing the
				// truncation in cell * itemSize.
				if (settings.EnableCollisions == State.Enabled &&
                    settings.ShowPadding == State.Enabled &&
					info.Position + rowSpan == cells.GetLength(1))
				{
					if (this.Orientation == Orientation.Vertical)
						itemRect.Width =  contentsBounds.Right - itemRect.X;
					else
						itemRect.Height = contentsBounds.Bottom - itemRect.Y;
				}

				// Width loses one pixel and height loses Padding - 1. On the lane axis the item is
				// shifted back one pixel with its breadth restored, and Spacing then leaves a gap
				// between neighbouring lanes.
				itemRect.Width -= 1;
				itemRect.Height -= itemSettings.Padding - 1;

				if (this.Orientation == Orientation.Vertical)
				{
					itemRect.X -= 1;
					itemRect.Width += 1;
				}
				else
				{
					itemRect.Y -= 1;
					itemRect.Height += 1;
				}

				if (this.Orientation == Orientation.Vertical)
					itemRect.Width -= itemSettings.Spacing;
				else
					itemRect.Height -= itemSettings.Spacing;

				// Selected items grow by ResizeBandSize before their start and after their end,
				// only at ends that lie inside the drawn window.
				if (_calendar.ItemSelection.Contains(item))
				{
					if (this.Orientation == Orientation.Vertical)
					{
						if (startsHere)
						{
							itemRect.Y -= itemSettings.ResizeBandSize;
							itemRect.Height += itemSettings.ResizeBandSize;
						}
						if (endsHere)
							itemRect.Height += itemSettings.ResizeBandSize;
					}
					else
					{
						bool startsHere1 = startsHere,
							endsHere1 = endsHere;
						if (startsHere1)
						{
							itemRect.X -= itemSettings.ResizeBandSize;
							itemRect.Width += itemSettings.ResizeBandSize;
						}
						if (endsHere1)
							itemRect.Width += itemSettings.ResizeBandSize;
					}
				}

				// clip to content region
				if (this.Orientation == Orientation.Vertical)
				{
					if (itemRect.Right >= contentsBounds.Right)
						itemRect.Width = contentsBounds.Right - itemRect.Left;
				}
				else
				{
					if (itemRect.Bottom >= contentsBounds.Bottom)
						itemRect.Height = contentsBounds.Bottom - itemRect.Top;
				}

				if (this.Orientation == Orientation.Vertical)
				{
					if (itemRect.Left >= 
						contentsBounds.Right - settings.MinItemSize)
						continue;
				}
				else
				{
					if (itemRect.Top >= 
						contentsBounds.Bottom - settings.MinItemSize)
						continue;
				}

				itemInfos.Add(new ItemInfo(item, itemRect,
					startsHere, endsHere));
			}

			// Independent items repeat the cell math from their own times and use the full content
			// breadth with no lanes.
			foreach (Item item in independent)
			{
				bool startsHere = item.StartTime >= startTime;
				bool endsHere = item.EndTime <= endTime;

				int from = 0;
				int to = dayEndCell - dayStartCell;
				if (startsHere)
				{
					TimeSpan time = item.StartTime - startTime;
					from = (int)(time.Ticks / period.Ticks);
				}
				if (endsHere)
				{
					TimeSpan time = item.EndTime - startTime;
					to = (int)((time.Ticks - 1) / period.Ticks);
					if (to < from)
						to = from;
				}

				if (to < cellStart || from > cellEnd)
					continue;

				int startCell = from;
				if (startCell < cellStart)
				{
					startsHere = false;
					startCell = cellStart;
				}
				startCell -= cellStart;

				int endCell = to;
				// Here the end is clipped against cellEnd, as for the collision-laid items
				// above.
				if (endCell >= cellEnd)
				{
					endsHere = false;
					endCell = cellEnd - 1;
				}
				endCell -= cellStart;

				Rectangle itemRect = Rectangle.Empty;
				if (this.Orientation == Orientation.Vertical)
				{
					itemRect.Y = contentsBounds.Top + startCell * _segmentSize;
					itemRect.Height = (endCell - startCell + 1) * _segmentSize;
					itemRect.X = contentsBounds.Left;
					itemRect.Width = contentsBounds.Width;
				}
				else
				{
					itemRect.X = contentsBounds.Left + startCell * _segmentSize;
					itemRect.Width = (endCell - startCell + 1) * _segmentSize;
					itemRect.Y = contentsBounds.Top;
					itemRect.Height = contentsBounds.Height;
				}
				// Unlike lane-laid items, the full Padding is subtracted here.
				itemRect.Width -= 1;
				itemRect.Height -= itemSettings.Padding;

				if (this.Orientation == Orientation.Vertical)
				{
					itemRect.X -= 1;
					itemRect.Width += 1;
				}
				else
				{
					itemRect.Y -= 1;
					itemRect.Height += 1;
				}

				if (this.Orientation == Orientation.Vertical)
					itemRect.Width -= itemSettings.Spacing;
				else
					itemRect.Height -= itemSettings.Spacing;


				if (_calendar.ItemSelection.Contains(item))
				{
					if (this.Orientation == Orientation.Vertical)
					{
						if (startsHere)
						{
							itemRect.Y -= itemSettings.ResizeBandSize;
							itemRect.Height += itemSettings.ResizeBandSize;
						}
						if (endsHere)
							itemRect.Height += itemSettings.ResizeBandSize;
					}
					else
					{
						bool startsHere1 = startsHere,
							endsHere1 = endsHere;
						if (startsHere1)
						{
							itemRect.X -= itemSettings.ResizeBandSize;
							itemRect.Width += itemSettings.ResizeBandSize;
						}
						if (endsHere1)
							itemRect.Width += itemSettings.ResizeBandSize;
					}
				}

				// clip to content region
				if (this.Orientation == Orientation.Vertical)
				{
					if (itemRect.Right >= contentsBounds.Right)
						itemRect.Width = contentsBounds.Right - itemRect.Left;
				}
				else
				{
					if (itemRect.Bottom >= contentsBounds.Bottom)
						itemRect.Height = contentsBounds.Bottom - itemRect.Top;
				}

				if (this.Orientation == Orientation.Vertical)
				{
					if (itemRect.Left >= contentsBounds.Right - settings.MinItemSize)
						continue;
				}
				else
				{
					if (itemRect.Top >= contentsBounds.Bottom - settings.MinItemSize)
						continue;
				}

				itemInfos.Add(new ItemInfo(item, itemRect,
					startsHere, endsHere));
			}
            

			// Each pass walks every rectangle in order. A false from ProcessItem ends the rest of
			// that pass only, and the next pass starts again from the first rectangle. Rectangles
			// with no width are skipped.
			for (int pass = 0; pass < this.Passes; pass++)
				foreach (ItemInfo itemInfo in itemInfos)
			{
				if (itemInfo.ItemRect.Width <= 0)
					continue;

				if (!ProcessItem(itemInfo.Item, itemInfo.ItemRect, 
					itemInfo.StartsHere, itemInfo.EndsHere, pass))
					break;
			}
		}

		/// <summary>
		/// The base version returns false, and Process never calls it.
		/// </summary>
		protected virtual bool ProcessWholeItem(
			Item item, Rectangle itemRect,
			bool startsHere, bool endsHere,
			int pass)
		{
			return false;
		}

		/// <summary>
		/// Subclasses draw or hit-test here; pass runs from 0 to Passes - 1, and returning false
		/// stops the current pass.
		/// </summary>
		protected abstract bool ProcessItem(
			Item item, Rectangle itemRect,
			bool startsHere, bool endsHere,
			int pass);

		/// <summary>
		/// Trims a cell-aligned rectangle to the item's exact start and end within its first and
		/// last cells. Only ends flagged as inside the window are trimmed. Example: StartTime 8:00,
		/// 30-minute cells, SegmentSize 20, item 9:10–9:40. The start is 10 minutes into its cell,
		/// giving 20*10/30 = 6 px. The end leaves 20 minutes of its cell, giving 13 px. Y moves by
		/// 6 and the length shrinks by 18.
		/// </summary>
		protected Rectangle CalculateExactBounds(Item item, Rectangle bounds, 
			bool startsHere, bool endsHere)
		{
			TimetableSettings timetableSettings =
				this.Calendar.TimetableSettings;
			TimeSpan period = timetableSettings.CellTime;
			TimeSpan startTime = TimeSpans.FromMinutes(timetableSettings.StartTime);

			long startCell = 0, endCell = 0;

			if (!startsHere)
				startCell = 0;
			else
			{
				// Times of day earlier than StartTime are moved a day forward so the offset from
				// StartTime is never negative.
				TimeSpan toc = item.StartTime.TimeOfDay;
				while (toc.Ticks < startTime.Ticks)
					toc += TimeSpans.Day;

				startCell = (toc.Ticks - startTime.Ticks) %
					period.Ticks;
			}

			if (!endsHere)
				endCell = 0;
			else
			{
				// When start and end agree to the second, the two trims add up to one whole cell,
				// so a one-cell rectangle shrinks to about a pixel at the start offset.
				if (item.StartTime.Date == item.EndTime.Date
					&& item.StartTime.Hour == item.EndTime.Hour
					&& item.StartTime.Minute == item.EndTime.Minute
					&& item.StartTime.Second == item.EndTime.Second)
					endCell =
						timetableSettings.CellTime.Ticks
						- startCell;
				else
				{
					TimeSpan eoc = item.EndTime.TimeOfDay;
					while (eoc.Ticks < startTime.Ticks)
						eoc += TimeSpans.Day;

					endCell =
						(eoc.Ticks - startTime.Ticks)
						% period.Ticks;

					// An end exactly on a cell boundary needs no trim; otherwise the trim is the
					// rest of that cell.
					if (endCell != 0)
						endCell = period.Ticks - endCell;
				}
			}

			// Multiplying before dividing keeps precision in whole ticks before converting to
			// pixels.
			startCell = this.SegmentSize *
				startCell / period.Ticks;

			endCell = this.SegmentSize *
				endCell / period.Ticks;

			Rectangle exactBounds = bounds;
			if (this.Orientation == Orientation.Vertical)
			{
				// The one pixel added back keeps the rectangle's end inclusive.
				exactBounds.Y += (int)startCell;
				exactBounds.Height -= (int)(startCell +
					endCell - 1);
			}
			else
			{
				exactBounds.X += (int)startCell;
				exactBounds.Width -= (int)(startCell +
					endCell - 1);
			}

			return exactBounds;
		}

		protected Calendar Calendar
		{
			get { return _calendar; }
		}

		protected int SegmentSize
		{
			get { return _segmentSize; }
		}

		/// <summary>
		/// How many times ProcessItem will be called for each item.
		/// </summary> 
		protected virtual int Passes
		{
			// One pass by default.
			get { return 1; }
		}

		/// <summary>
		/// Should selected items be processed last?
		/// </summary> 
		protected virtual bool ProcessSelectedLast
		{
			get { return true; }
		}

		/// <summary>
		/// Should items be processed in reverse order?
		/// </summary> 
		protected virtual bool ReverseItemsOrder
		{
			get { return false; }
		}

		/// <summary>
		/// Adapts the item drawer to orientation.
		/// </summary> 
		protected Orientation Orientation
		{
			get { return _orientation; }
		}

		/// <summary>
		/// One sweep event: the cell and whether it opens (true) or closes (false) an item's span.
		/// </summary>
		class DirectedCell
		{
			private int _cell;
			private bool _start;

			public DirectedCell(int cell, bool start)
			{
				_cell = cell;
				_start = start;
			}

			public int Cell { get { return _cell; } }
			public bool Start { get { return _start; } }
		}

		/// <summary>
		/// An item's cell range relative to startTime, its lane, and whether it starts and ends
		/// inside the range, all before clipping to the drawn window.
		/// </summary>
		class ItemTempInfo
		{
			private int _startCell;
			private int _endCell;
			private int _position;
			private bool _startsHere;
			private bool _endsHere;

			public ItemTempInfo(int startCell, int endCell, int position,
				bool startsHere, bool endsHere)
			{
				_startCell = startCell;
				_endCell = endCell;
				_position = position;
				_startsHere = startsHere;
				_endsHere = endsHere;
			}

			public int StartCell { get { return _startCell; } }
			public int EndCell { get { return _endCell; } }
			public int Position { get { return _position; } }
			public bool StartsHere { get { return _startsHere; } }
			public bool EndsHere { get { return _endsHere; } }

		}


		private Calendar _calendar;
		private int _segmentSize;
		private SortedList _items;
		private Orientation _orientation;
	}
}
