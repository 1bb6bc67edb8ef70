/*
 * Builds, lays out, paints and hit-tests one calendar month as a grid of day cells, or as a single
 * strip in the linear layout. Rebuild creates the child day cells in order: leading padding days,
 * the days of the month, then trailing padding days. It records where the real days start and end
 * in that list. UpdateBounds cuts the main header, week-number header, day-of-week sub-header and
 * contents rectangles out of the client area, then UpdateChildren places each day and records, in
 * _rows, which run of real days sits on each visual row. Draw, HitTest, GetVisibleItems and
 * GetItemRectangle all walk _rows the same way, handing per-row day rectangles to a painter,
 * tester, collector or bounds retriever.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Resources;
using System.Globalization;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// A month cell whose children are day cells; padding days outside the month use the month's
	/// padding-day style.
	/// </summary>
	internal class MonthCell : Cell
	{
		/// <summary>
		/// Each Unspecified state makes the matching Real* property fall back to MonthSettings, and
		/// linear layout can still override it.
		/// </summary>
		public MonthCell(
			Calendar calendar,
			ICell parent,
			Rectangle bounds, 
			DateTime date)
			: this(	calendar, parent, bounds, 
					date,
					State.Unspecified,
					State.Unspecified,
					State.Unspecified)
		{
		}

		public MonthCell(
			Calendar calendar,
			ICell parent,
			Rectangle bounds, 
			DateTime date,
			State showLeadingDays,
			State showTrailingDays,
			State showSubHeader)
			: base(calendar, parent)
		{
			// Only the calendar day is kept, so GetStyle's From/To range checks and header
			// formatting ignore any time of day.
			_date = date.Date;

			_drawPass = 0;

			_showLeadingDays = showLeadingDays;
			_showTrailingDays = showTrailingDays;
			_showSubHeader = showSubHeader;

			_dateYear = _date.Year;
			_dateMonth = _date.Month;
			// _lastDate is an exclusive end: for a 30-day month, day 1 plus 30 days gives the
			// first day of the following month.
			_daysInMonth = System.DateTime.DaysInMonth(_dateYear, _dateMonth);
			_firstDate = new DateTime(_dateYear, _dateMonth, 1);
			_lastDate = _firstDate + TimeSpans.FromDays(_daysInMonth);

			// Rebuild reads _firstDate and _daysInMonth, so these fields must be set before it
			// runs; bounds are assigned only after the children exist.
			Rebuild();
			Bounds = bounds;
		}

		#region Drawing

		/// <summary>
		/// Paints the background, border and image, then the three header areas, then the day
		/// children in three passes, and finally the items laid over each row of real days.
		/// </summary>
		public override void Draw(DrawContext context)
		{
			#region Draw header and sub-header

			MonthSettings settings = Calendar.MonthSettings;
			DateTimeFormatInfo formatInfo = Calendar.GetFormatInfo();
			Rectangle clientBounds = ClientBounds;

			Style style = GetStyle();
			Font font = style.Font;
			Font headerFont = style.HeaderFont;

			Painter painter = new Painter(
				context.Target, Calendar.ImageList, Calendar.ColorKey);

			// fill background
			painter.FillBackground(clientBounds, style);

			// draw border
			painter.DrawBorder(clientBounds, style);

			// draw contents image
			painter.DrawImage(_contentsBounds, style);

			// draw header
			if (_mainHeaderBounds.Width > 0 && _mainHeaderBounds.Height > 0)
			{
				// The main header is only painted when UpdateBounds gave it a non-empty size,
				// which it does not do for a zero-size cell or when no header style or font
				// applies.
				painter.FillHeaderBackground(_mainHeaderBounds, style);
				painter.DrawHeaderBorder(_mainHeaderBounds, style);

				string header = "";

				// build header if style is not empty
				if ((settings.HeaderStyle & MonthHeaderStyles.Title) > 0)
				{
					header = _date.ToString(settings.TitleFormat, formatInfo).Trim();
				}

				// draw header text
				Rectangle textBounds = _mainHeaderBounds;

				// Each enabled button shifts the title's left edge by one button cell and shrinks
				// its width by two. For example, ButtonSize 0, ButtonOffset 2 and a 20-pixel
				// header give size 16, cellSize 20, X plus 20 and width minus 40. The previous
				// button is skipped in day view and in linear layout.
				if ((Calendar.MonthSettings.HeaderStyle & MonthHeaderStyles.PreviousButton) > 0 &&
					Calendar.CurrentView != ViewType.Day &&
					Calendar.MonthSettings.CellLayout != MonthCellLayout.Linear)
				{
					int offset = Calendar.ButtonOffset;
					int size = Calendar.ButtonSize;
					// A ButtonSize of 0 means the button fills the header height minus the
					// offsets, and a larger size is clamped to that same limit.
					if (size == 0)
						size = _mainHeaderBounds.Height - 2 * offset;

					if (size > _mainHeaderBounds.Height - 2 * offset)
						size = _mainHeaderBounds.Height - 2 * offset;

					int cellSize = size + 2 * offset;
					textBounds.X += cellSize;
					textBounds.Width -= 2 * cellSize;
				}

				// Unlike the previous button, this reservation does not depend on the linear cell
				// layout.
				if ((Calendar.MonthSettings.HeaderStyle & MonthHeaderStyles.NextButton) > 0 &&
					Calendar.CurrentView != ViewType.Day)
				{
					int offset = Calendar.ButtonOffset;
					int size = Calendar.ButtonSize;
					if (size == 0)
						size = _mainHeaderBounds.Height - 2 * offset;

					if (size > _mainHeaderBounds.Height - 2 * offset)
						size = _mainHeaderBounds.Height - 2 * offset;

					int cellSize = size + 2 * offset;
					textBounds.X += cellSize;
					textBounds.Width -= 2 * cellSize;
				}

				// The text area is shrunk by the header border widths so the text does not overlap
				// the border lines.
				textBounds = Utilities.InflateRectangleMaxHalf(textBounds,
					-style.HeaderBorderLeftWidth,
					-style.HeaderBorderTopWidth,
					-style.HeaderBorderRightWidth,
					-style.HeaderBorderBottomWidth);

				painter.DrawHeaderText(header, textBounds, style);

				// Custom drawing gets the full header rectangle, not the narrowed text rectangle.
				if (Calendar.ShouldRaiseDraw())
				{
					Calendar.RaiseDraw(CustomDrawElements.MonthMainHeader, style,
						_mainHeaderBounds, header, context.Target);
				}
			}

			// draw week headers
			if (_weekHeaderBounds.Width > 0 && _weekHeaderBounds.Height > 0)
			{
				// Without SubheaderPerDay the whole strip is filled and bordered once here; with
				// it, each row cell is filled separately in the loop below.
				if ((settings.HeaderStyle & MonthHeaderStyles.SubheaderPerDay) == 0)
				{
					// A fill colour with a non-zero alpha is painted as a plain rectangle; a fully
					// transparent fill falls back to the header background.
					if (style.FillColor.A != 0)
						painter.FillRectangle(_weekHeaderBounds, style);
					else
						painter.FillHeaderBackground(_weekHeaderBounds, style);

					painter.DrawHeaderBorder(_weekHeaderBounds, style);
				}

				int subHeaderHeight = _subHeaderBounds.Height;
				// Row height excludes the sub-header and both contents margins, plus 1 for the
				// bottom border. For example, a 140-pixel strip with a 20-pixel sub-header and a
				// margin of 2 gives (140 - 20 - 4 - 1) / 6 ≈ 19.17 per row.
				float height = (_weekHeaderBounds.Height
					- subHeaderHeight - 2 * settings.ContentsMargin - 1f)
					/ RowCount;

				int verticalStart = _weekHeaderBounds.Y + subHeaderHeight;

				for (int i = 0; i < RowCount; i++)
				{
					// The week shown on row i is found by stepping back from day 1 plus i weeks to
					// the culture's first day of week.
					DateTime weekStart = _firstDate + TimeSpans.FromDays(i * 7);
					while (weekStart.DayOfWeek != formatInfo.FirstDayOfWeek)
						weekStart -= TimeSpans.Day;

					int weekNumber = Calendar.GetWeekOfYear(weekStart);

					Rectangle weekBounds = Rectangle.Empty;
					weekBounds.X = _weekHeaderBounds.Left;
					// Both edges are rounded from float positions, so neighbouring rows share a
					// pixel edge. The extra 1 in height makes each row overlap the next row's top
					// line.
					weekBounds.Y = (int)Math.Round(_weekHeaderBounds.Top + subHeaderHeight + settings.ContentsMargin + i * height);
					weekBounds.Width = _weekHeaderBounds.Width;
					weekBounds.Height = (int)Math.Round( verticalStart + settings.ContentsMargin + (i + 1) * height) - weekBounds.Y + 1;

					if (i > 0)
					{
						// Rows after the first move down one pixel so the shared edge is not
						// covered twice.
						weekBounds.Y += 1;
						weekBounds.Height -= 1;
					}

					if ((settings.HeaderStyle & MonthHeaderStyles.SubheaderPerDay) != 0)
					{
						if (style.FillColor.A != 0)
							painter.FillRectangle(weekBounds, style);
						else
							painter.FillHeaderBackground(weekBounds, style);

						painter.DrawHeaderBorder(weekBounds, style);
					}

					// The row is shrunk to fit the text inside the borders, then grown back below
					// so the custom-draw event receives the full row.
					weekBounds = Utilities.InflateRectangleMaxHalf(weekBounds,
						-style.HeaderBorderLeftWidth,
						-style.HeaderBorderTopWidth,
						-style.HeaderBorderRightWidth,
						-style.HeaderBorderBottomWidth);

					// The formatted label gets both the week number and the first and last day of
					// that week (start plus 6 days).
					string weekText = Calendar.FormatWeekHeader(settings.WeekHeaderFormat,
						weekNumber, weekStart, weekStart + TimeSpans.FromDays(6));
					painter.DrawContentsText(weekText, weekBounds, style);

					weekBounds = Utilities.InflateRectangleMaxHalf(weekBounds,
						style.HeaderBorderLeftWidth,
						style.HeaderBorderTopWidth,
						style.HeaderBorderRightWidth,
						style.HeaderBorderBottomWidth);

					if (Calendar.ShouldRaiseDraw())
					{
						Calendar.RaiseDraw(CustomDrawElements.MonthWeekNumbersHeaderCell, style,
							weekBounds, weekText, context.Target, i, weekStart);
					}
				}

				if (Calendar.ShouldRaiseDraw())
				{
					Calendar.RaiseDraw(CustomDrawElements.MonthWeekNumbersHeader, style,
						_weekHeaderBounds, "", context.Target);
				}
			}

			// draw sub-header
			if (_subHeaderBounds.Width > 0 && _subHeaderBounds.Height > 0)
			{
				if ((settings.HeaderStyle & MonthHeaderStyles.SubheaderPerDay) == 0)
				{
					if (style.FillColor.A != 0)
						painter.FillRectangle(_subHeaderBounds, style);
					else
						painter.FillHeaderBackground(_subHeaderBounds, style);

					painter.DrawHeaderBorder(_subHeaderBounds, style);
				}

				// Column width uses the same margin and border allowance as the row height,
				// applied horizontally.
				float width = (_subHeaderBounds.Width
					- 2 * settings.ContentsMargin - 1f)
					/ ColumnCount;

				for (int i = 0; i < ColumnCount; i++)
				{
					// Maps day-of-week index i (0 = Sunday) to its column for the culture's first
					// day of week, repeating for every block of 7 in linear layout. For example,
					// with Monday first, i = 0 (Sunday) goes to column 6 and i = 1 goes to column
					// 0.
					int column = (i + 7 - (int)formatInfo.FirstDayOfWeek) % 7 + i / 7 * 7;

					Rectangle dayBounds = Rectangle.Empty;
					dayBounds.X = (int)Math.Round(_subHeaderBounds.Left + settings.ContentsMargin + column * width);
					dayBounds.Y = _subHeaderBounds.Top;
					dayBounds.Width = (int)Math.Round(_subHeaderBounds.Left + settings.ContentsMargin + (column + 1) * width) - dayBounds.X + 1;
					dayBounds.Height = _subHeaderBounds.Height;

					// Columns after the first move right one pixel so shared vertical edges are
					// not painted twice.
					if (column > 0)
					{
						dayBounds.X += 1;
						dayBounds.Width -= 1;
					}

					if ((settings.HeaderStyle & MonthHeaderStyles.SubheaderPerDay) != 0)
					{
						if (style.FillColor.A != 0)
							painter.FillRectangle(dayBounds, style);
						else
							painter.FillHeaderBackground(dayBounds, style);

						painter.DrawHeaderBorder(dayBounds, style);
					}

					dayBounds = Utilities.InflateRectangleMaxHalf(dayBounds,
						-style.HeaderBorderLeftWidth,
						-style.HeaderBorderTopWidth,
						-style.HeaderBorderRightWidth,
						-style.HeaderBorderBottomWidth);

					string dayName = GetDayName(i);
					painter.DrawContentsText(dayName, dayBounds, style);

					if (Calendar.ShouldRaiseDraw())
					{
						// Grows the label rectangle back to the full day cell before raising the
						// custom-draw event.
						dayBounds = Utilities.InflateRectangleMaxHalf(dayBounds,
							style.HeaderBorderLeftWidth,
							style.HeaderBorderTopWidth,
							style.HeaderBorderRightWidth,
							style.HeaderBorderBottomWidth);

						Calendar.RaiseDraw(CustomDrawElements.MonthSubHeaderCell, style,
							dayBounds, dayName, context.Target, column);
					}
				}

				if (Calendar.ShouldRaiseDraw())
				{
					Calendar.RaiseDraw(CustomDrawElements.MonthSubHeader, style,
						_subHeaderBounds, "", context.Target);
				}
			}
			#endregion

			// draw children
			// 1st pass - draw padding days
			// 2st pass - draw unselected days
			// 3rd pass - draw selected days
			for (int i = 1; i <= 3; i++)
			{
				// IsVisible reads _drawPass, so each base.Draw call paints only one group: padding
				// days first, then unselected days, then selected days on top.
				_drawPass = i;
				base.Draw (context);
			}

			// Resetting the pass makes IsVisible report every child outside Draw.
			_drawPass = 0;

			if (Calendar.ShouldRaiseDraw())
			{
				Calendar.RaiseDraw(CustomDrawElements.MonthContents, 
					style, _contentsBounds, "", context.Target, 0, _date);
			}

			#region Draw month items

			// Items are queried only for the month's own date range, so padding days get no items.
			DateTime firstVisibleDate = GetFirstVisibleDate();
			DateTime lastVisibleDate = GetLastVisibleDate();

			SortedList itemAndTimeSpan = Calendar.GetAllItems(
				firstVisibleDate, lastVisibleDate, null, new ItemTimeComparer() );

			ItemPainter itemPainter = new ItemPainter(
				context.Target, Calendar, itemAndTimeSpan, painter, Orientation, TimeUnit.Day);

			// Each entry in _rows is one visual row of real days. Its day rectangles are converted
			// from child-relative contents bounds to this cell's coordinates by offsetting them
			// with the child's location.
			foreach (Point cellRow in _rows)
			{
				ArrayList rects = new ArrayList();

				for (int i = cellRow.X; i <= cellRow.Y; i++)
				{
					Rectangle cellRect = _days[i].ContentsBounds;
					Rectangle cellLoc = _days[i].Bounds;
					cellRect.Offset(cellLoc.X, cellLoc.Y);
							
					rects.Add(cellRect);
				}
						
				// Each row is processed starting from the date of its first day.
				DateTime startTime = _days[cellRow.X].GetFirstDate().Date;
				DateTime endTime = startTime + TimeSpans.Day;
				itemPainter.Process(rects, startTime, endTime, null);
			}
			#endregion
		}

		#endregion // Drawing

		#region Hit testing

		/// <summary>
		/// For MonthWeek, index -1 returns the whole week-number strip, and any other index returns
		/// that row computed with the same geometry as Draw. All other elements, or a week strip
		/// with no area, go to the base class.
		/// </summary>
		public override Rectangle GetElementRectangle(CalendarElement element, int index)
		{
			if (element == CalendarElement.MonthWeek && _weekHeaderBounds.Width > 0 && _weekHeaderBounds.Height > 0)
			{
				// return bounds of whole month week header
				if (index == -1)
				{
					return ToGlobal(this, _weekHeaderBounds);
				}

				// return bounds of sub-cell at specified index
				else
				{
					MonthSettings settings = Calendar.MonthSettings;

					int subHeaderHeight = _subHeaderBounds.Height;
					float height = (_weekHeaderBounds.Height
						- subHeaderHeight - 2 * settings.ContentsMargin - 1f)
						/ RowCount;

					int verticalStart = _weekHeaderBounds.Y + subHeaderHeight;

					Rectangle r = Rectangle.Empty;
					r.X = _weekHeaderBounds.Left;
					r.Y = (int)Math.Round(_weekHeaderBounds.Top + subHeaderHeight + settings.ContentsMargin + index * height);
					r.Width = _weekHeaderBounds.Width;
					r.Height = (int)Math.Round( verticalStart + settings.ContentsMargin + (index + 1) * height) - r.Y + 1;

					if (index > 0)
					{
						r.Y += 1;
						r.Height -= 1;
					}

					return ToGlobal(this, r);
				}
			}

			return base.GetElementRectangle (element, index);
		}

		/// <summary>
		/// The day index is reduced modulo 7 and used as a DayOfWeek position in the culture's name
		/// tables, where 0 is Sunday. SingleLetter takes the first character of the full name.
		/// </summary>
		string GetDayName(int day)
		{
			MonthSettings settings = Calendar.MonthSettings;
			DateTimeFormatInfo formatInfo = Calendar.GetFormatInfo();
			int index = day % 7;

			switch (settings.DayOfWeekFormat)
			{
				case DayOfWeekFormat.SingleLetter:
					return formatInfo.DayNames[index][0].ToString();
				case DayOfWeekFormat.Abbreviated:
					return formatInfo.AbbreviatedDayNames[index];
				case DayOfWeekFormat.Full:
					return formatInfo.DayNames[index];
			}

			// A DayOfWeekFormat value not handled above yields an empty label.
			return "";
		}

		/// <summary>
		/// Padding days are the children whose index lies outside _firstDayIndex through
		/// _lastDayIndex. Passes 2 and 3 split the real days by whether the calendar selection
		/// contains their date. IndexOf searches the list for every child on every pass.
		/// </summary>
		public override bool IsVisible(ICell child)
		{
			// 1st pass - draw padding days
			switch (_drawPass)
			{
				case 1:
					int index = _days.IndexOf(child);
					return index < _firstDayIndex || index > _lastDayIndex;
				// 2nd pass - draw unselected days
				case 2:
					int index2 = _days.IndexOf(child);
					return (index2 >= _firstDayIndex && index2 <= _lastDayIndex) &&
						!Calendar.Selection.ContainsDay(child.GetFirstDate());

				// 3nd pass - draw selected days
				case 3:
					int index3 = _days.IndexOf(child);
					return (index3 >= _firstDayIndex && index3 <= _lastDayIndex) &&
						Calendar.Selection.ContainsDay(child.GetFirstDate());
				default:
					return true;
			}
		}

		/// <summary>
		/// Padding days are drawn with the month's padding-day style, while every other child uses
		/// the context the base class builds.
		/// </summary>
		protected override DrawContext BuildContext(ICell child, DrawContext context)
		{
			if (child is PaddingDayCell)
				return new DrawContext(context.Target, Calendar.MonthSettings.PaddingDaysStyle, null);
			else
				return base.BuildContext (child, context);
		}

		/// <summary>
		/// Tests in order: the main header, the week-number strip, items when requested, the base
		/// class, then the contents area. The first area that sets ShouldStop ends the search.
		/// </summary>
		public override void HitTest(Point point, HitTestInfo info)
		{
			// test month header
			if (_mainHeaderBounds.Contains(point.X, point.Y))
			{
				// The reported header bounds leave out the button cells, using the same arithmetic
				// as Draw. A point over a button still counts as a month-header hit here.
				Rectangle bounds = _mainHeaderBounds;

				if ((Calendar.MonthSettings.HeaderStyle & MonthHeaderStyles.PreviousButton) > 0 &&
					Calendar.CurrentView != ViewType.Day &&
					Calendar.MonthSettings.CellLayout != MonthCellLayout.Linear)
				{
					int offset = Calendar.ButtonOffset;
					int size = Calendar.ButtonSize;
					if (size == 0)
						size = _mainHeaderBounds.Height - 2 * offset;

					if (size > _mainHeaderBounds.Height - 2 * offset)
						size = _mainHeaderBounds.Height - 2 * offset;

					int cellSize = size + 2 * offset;
					bounds.X += cellSize;
					bounds.Width -= 2 * cellSize;
				}

				if ((Calendar.MonthSettings.HeaderStyle & MonthHeaderStyles.NextButton) > 0 &&
					Calendar.CurrentView != ViewType.Day)
				{
					int offset = Calendar.ButtonOffset;
					int size = Calendar.ButtonSize;
					if (size == 0)
						size = _mainHeaderBounds.Height - 2 * offset;

					if (size > _mainHeaderBounds.Height - 2 * offset)
						size = _mainHeaderBounds.Height - 2 * offset;

					int cellSize = size + 2 * offset;
					bounds.X += cellSize;
					bounds.Width -= 2 * cellSize;
				}

				bounds = ToGlobal(this, bounds);

				info.Result |= HitTestResults.MonthHeader;
				info.Bounds = bounds;
				info.Date = _date;
				info.ShouldStop = true;
				return;
			}
			// month week header
			else if (_weekHeaderBounds.Contains(point.X, point.Y))
			{
				// The whole-strip result is set first with the first day of the month, then
				// refined to a single row if the point falls inside one. Either way the method
				// returns without testing items or contents.
				info.Result |= HitTestResults.MonthWeekHeader;
				info.Bounds = ToGlobal(this, _weekHeaderBounds);
				info.Date = new DateTime(_date.Year, _date.Month, 1);
				info.ShouldStop = true;

				MonthSettings monthSettings = Calendar.MonthSettings;
				DateTimeFormatInfo formatInfo = Calendar.GetFormatInfo();
				int subHeaderHeight = _subHeaderBounds.Height;
				float height = (_weekHeaderBounds.Height
					- subHeaderHeight - 2 * monthSettings.ContentsMargin - 1f)
					/ RowCount;

				int verticalStart = _weekHeaderBounds.Y + subHeaderHeight;

				for (int i = 0; i < RowCount; i++)
				{
					DateTime date = _firstDate + TimeSpans.FromDays(i * 7);
					while (date.DayOfWeek != formatInfo.FirstDayOfWeek)
						date -= TimeSpans.Day;

					Rectangle r = Rectangle.Empty;
					r.X = _weekHeaderBounds.Left;
					r.Y = (int)Math.Round(_weekHeaderBounds.Top + subHeaderHeight + monthSettings.ContentsMargin + i * height);
					r.Width = _weekHeaderBounds.Width;
					r.Height = (int)Math.Round( verticalStart + monthSettings.ContentsMargin + (i + 1) * height) - r.Y + 1;

					if (i > 0)
					{
						r.Y += 1;
						r.Height -= 1;
					}

					if (r.Contains(point.X, point.Y))
					{
						info.Result |= HitTestResults.MonthWeekHeaderCell;
						info.Bounds = ToGlobal(this, r);
						info.Date = date;
						info.Index = i;
						return;
					}
				}
				return;
			}

			// Rows are tested one by one, and the loop stops as soon as an item is found or a
			// tester asks to stop.
			if (info.TestItems)
			{
				DateTime firstVisibleDate = GetFirstVisibleDate();
				DateTime lastVisibleDate = GetLastVisibleDate();

				SortedList itemAndTimeSpan = Calendar.GetAllItems(
					firstVisibleDate, lastVisibleDate, null, new ItemTimeComparer() );

				ItemTester itemTester = new ItemTester(Calendar, 
					itemAndTimeSpan, Orientation, point, info, TimeUnit.Day);

				foreach (Point cellRow in _rows)
				{
					ArrayList rects = new ArrayList();

					for (int i = cellRow.X; i <= cellRow.Y; i++)
					{
						Rectangle cellRect = _days[i].ContentsBounds;
						Rectangle cellLoc = _days[i].Bounds;
						cellRect.Offset(cellLoc.X, cellLoc.Y);
							
						rects.Add(cellRect);
					}
						
					DateTime startTime = _days[cellRow.X].GetFirstDate().Date;
					DateTime endTime = startTime + TimeSpans.Day;
					itemTester.Process(rects, startTime, endTime, null);

					if (info.Item != null || info.ShouldStop)
						break;
				
				}
			}

			// give base class a chance to test item bounds
			if (!info.ShouldStop)
				base.HitTest (point, info);

			// test cell contents
			if (!info.ShouldStop && _contentsBounds.Contains(point.X, point.Y))
			{
				info.Result |= HitTestResults.MonthCell;
				info.Date = GetFirstDate();
				info.EndDate = GetLastDate();
				// Index is this month's position among its parent's children, or 0 when it has no
				// parent.
				info.Index = Parent == null ? 0 : Parent.Children.IndexOf(this);
				info.Bounds = ToGlobal(this, ClientBounds);
				info.ShouldStop = true;
			}
		}

		/// <summary>
		/// Collects items laid out on the rows of real days, then lets the base class add its own.
		/// </summary>
		public override void GetVisibleItems(ItemCollection result)
		{
			// build sorted items
			DateTime firstVisibleDate = GetFirstVisibleDate();
			DateTime lastVisibleDate = GetLastVisibleDate();

			SortedList itemAndTimeSpan = Calendar.GetAllItems(
				firstVisibleDate, lastVisibleDate, null, new ItemTimeComparer() );

			ItemCollector collector = new ItemCollector
				(Calendar, itemAndTimeSpan, Orientation, result, TimeUnit.Day);
						
			// pass to native
			foreach (Point cellRow in _rows)
			{
				ArrayList rects = new ArrayList();

				for (int i = cellRow.X; i <= cellRow.Y; i++)
				{
					Rectangle cellRect = _days[i].ContentsBounds;
					Point cellLoc = _days[i].Bounds.Location;
					cellRect.Offset(cellLoc);
							
					rects.Add(cellRect);
				}
						
				DateTime startTime = _days[cellRow.X].GetFirstDate().Date;
				DateTime endTime = startTime + TimeSpans.Day;
				collector.Process(rects, startTime, endTime, null);
			}

			base.GetVisibleItems (result);
		}

		/// <summary>
		/// Walks the rows until the retriever finds the item, then converts its rectangle to global
		/// coordinates. If the item is not found, the base result is returned.
		/// </summary>
		public override Rectangle GetItemRectangle(Item item)
		{
			// this check is made to see if item is one 'row' into this month view item
			// if it has not been rebuild to yet, we just return the bounds of the month view item
			//	caused this item rect lookup
			if (_rows == null)
			{
				return base.GetItemRectangle(item);
			}

			// build sorted items
			DateTime firstVisibleDate = GetFirstVisibleDate();
			DateTime lastVisibleDate = GetLastVisibleDate();

			SortedList itemAndTimeSpan = Calendar.GetAllItems(
				firstVisibleDate, lastVisibleDate, null, new ItemTimeComparer() );

			ItemBoundsRetriever retriever = new ItemBoundsRetriever
				(Calendar, itemAndTimeSpan, Orientation, item, TimeUnit.Day);
						
			// pass to native
			foreach (Point cellRow in _rows)
			{
				ArrayList rects = new ArrayList();

				for (int i = cellRow.X; i <= cellRow.Y; i++)
				{
					Rectangle cellRect = _days[i].ContentsBounds;
					Rectangle cellLoc = _days[i].Bounds;
					cellRect.Offset(cellLoc.X, cellLoc.Y);
							
					rects.Add(cellRect);
				}
						
				DateTime startTime = _days[cellRow.X].GetFirstDate().Date;
				DateTime endTime = startTime + TimeSpans.Day;
				retriever.Process(rects, startTime, endTime, null);

				if (retriever.Found)
					break;
			}

			if (retriever.Found)
				return ToGlobal(this, retriever.Bounds);
			else
				return base.GetItemRectangle (item);
		}

		#endregion // Hit testing

		public override void Accept(ICellVisitor visitor)
		{
			visitor.VisitMonthCell(this);
		}

		#region Bounds & layout

		/// <summary>
		/// Carves the client area in order: border, margin, main header, week-number strip,
		/// sub-header, and finally the contents with its margin. Ends by laying out the children.
		/// </summary>
		public override void UpdateBounds()
		{
			Rectangle bounds = ClientBounds;
			MonthSettings settings = Calendar.MonthSettings;

			// do not update children bounds if this is a 0-size cell in 
			// a scrolling calendar
			if (bounds.Width == 0 && bounds.Height == 0)
			{
				// A zero-size cell keeps every rectangle empty and skips child layout.
				_mainHeaderBounds = Rectangle.Empty;
				_subHeaderBounds = Rectangle.Empty;
				_weekHeaderBounds = Rectangle.Empty;
				_contentsBounds = Rectangle.Empty;
				return;
			}

			// The graphics object is only used for font and text measurement, and it is disposed
			// before the children are updated.
			GraphicsEx graphics = new GraphicsEx(Calendar.CreateGraphics());
			Style style = GetStyle();

			Font font = style.Font;
			Font headerFont = style.HeaderFont;

			// subtract borders
			bounds = Utilities.InflateRectangleMaxHalf(bounds,
				-style.BorderLeftWidth, 
				-style.BorderTopWidth,
				-style.BorderRightWidth,
				-style.BorderBottomWidth);

			// subtract inner space
			bounds.Inflate(-settings.Margin, -settings.Margin);

			// calc header bounds
			_mainHeaderBounds = Rectangle.Empty;
			_subHeaderBounds = Rectangle.Empty;
			_weekHeaderBounds = Rectangle.Empty;

			// A header style of exactly SubheaderPerDay, with no other flag, does not create a
			// main header.
			if (settings.HeaderStyle != MonthHeaderStyles.None 
				&& settings.HeaderStyle != MonthHeaderStyles.SubheaderPerDay && headerFont != null)
			{
				if (settings.CellLayout == MonthCellLayout.Grid)
				{
					// calc header height
					int height = settings.MainHeaderHeight;
					// A MainHeaderHeight of 0 means the header font height plus 4 pixels, clamped
					// to the space that remains.
					if (height == 0)
						height = graphics.GetFontHeight(headerFont) + 4;
					if (height > bounds.Height)
						height = bounds.Height;

					// calc header bounds, update main bounds
					_mainHeaderBounds = new Rectangle(bounds.X, bounds.Y, 
						bounds.Width, height);

					int extraSpace = settings.HeaderSpacing;
					// The spacing below the header is dropped when there is no sub-header to
					// separate it from.
					if (RealShowSubHeader == false || font == null)
						extraSpace = 0;

					bounds.Y += height + extraSpace;
					bounds.Height -= height + extraSpace;
				}
				else if (settings.CellLayout == MonthCellLayout.Linear)
				{
					// calc header height
					int width = settings.MainHeaderHeight;
					if (width > bounds.Width)
						width = bounds.Width;

					if (width > 0)
					{
						// calc header bounds, update main bounds
						_mainHeaderBounds = new Rectangle(bounds.X, bounds.Y, 
							width, bounds.Height);

						bounds.X += width;
						bounds.Width -= width;
					}
				}
			}

			// Week numbers are never shown in linear layout.
			if (settings.WeekHeaderStyle != MonthWeekHeaderStyle.None && font != null &&
				settings.CellLayout != MonthCellLayout.Linear)
			{
				// calc week header width
				int width = settings.WeekNumbersHeaderWidth;
				if (width == 0)
					width = graphics.MeasureString("AA", font).Width + 1;
				if (width > bounds.Width)
					width = bounds.Width;

				// calc header bounds
				if (settings.WeekHeaderStyle == MonthWeekHeaderStyle.Left)
					_weekHeaderBounds = new Rectangle(bounds.X, bounds.Y, width, bounds.Height);
				else
					_weekHeaderBounds = new Rectangle(bounds.Right - width, bounds.Y,
						width, bounds.Height);

				// update main bounds
				if (settings.WeekHeaderStyle == MonthWeekHeaderStyle.Left)
				{
					bounds.X += width;
					bounds.Width -= width;
				}
				else
				{
					bounds.Width -= width;
				}

				// A strip wider than the remaining space could drive the width negative, so it is
				// clamped to 0.
				if (bounds.Width < 0)
					bounds.Width = 0;
			}
			
			if (RealShowSubHeader && font != null)
			{
				// calc header height
				int height = settings.SubHeaderHeight;
				// A SubHeaderHeight of 0 means the contents font height plus 4, clamped to the
				// remaining height.
				if (height == 0)
					height = graphics.GetFontHeight(font) + 4;
				if (height > bounds.Height)
					height = bounds.Height;

				// calc header bounds, update main bounds
				_subHeaderBounds = new Rectangle(bounds.X, bounds.Y, 
					bounds.Width, height);
				bounds.Y += height;
				bounds.Height -= height;
				if (bounds.Height < 0)
					bounds.Height = 0;

				// main header should now have same height as sub-header,
				// because of minor problem when scrolling
				if (settings.CellLayout == MonthCellLayout.Linear && _mainHeaderBounds.Height > 0)
				{
					// In linear layout the sub-header spans the days, so the main-header strip is
					// pushed down by the same height to start level with the day row.
					_mainHeaderBounds.Y += height;
					_mainHeaderBounds.Height -= height;
					if (_mainHeaderBounds.Height < 0)
						_mainHeaderBounds.Height = 0;
				}
			}

			// subtract contents margin and border for day cells
			bounds.Inflate(-settings.ContentsMargin, -settings.ContentsMargin);
			// One pixel is kept back on the right and bottom because each day cell is one pixel
			// larger than its share so it can draw its far border.
			bounds.Width -= 1;
			bounds.Height -= 1;

			// if valid, save contents bounds
			if (bounds.Width > 0 && bounds.Height > 0)
				_contentsBounds = bounds;
			else
				_contentsBounds = Rectangle.Empty;

			graphics.Dispose();
			UpdateChildren();
		}

		/// <summary>
		/// Places each child in its slot by order and records the runs of real days per row in
		/// _rows. Requires Rebuild to have filled _days and UpdateBounds to have set
		/// _contentsBounds.
		/// </summary>
		protected override void UpdateChildren(bool fromScroll)
		{
			MonthSettings settings = Calendar.MonthSettings;
			DateTimeFormatInfo formatInfo = Calendar.GetFormatInfo();

			Rectangle bounds = _contentsBounds;
			int eachRowFactor = 0;

			// no space for leading days
			if (RealShowLeadingDays == false)
				eachRowFactor = ((int)_firstDate.DayOfWeek - (int)formatInfo.FirstDayOfWeek + 7) % 7;

			float width = (float)bounds.Width / VisibleColumnCount;
			float height = (float)bounds.Height / VisibleRowCount;

			// lastRow holds the index where the current run of real days began, or -1 while
			// outside the month. A run closes at the last column or at the month's last day.
			_rows = new ArrayList();
			int lastRow = -1;

			// row bounds
			int iter = 0;
			foreach (ICell child in _days)
			{
				int row = (eachRowFactor + iter) / ColumnCount;
				int col = (eachRowFactor + iter) % ColumnCount;

				if (col == 0 && lastRow != -1)
					lastRow = iter;
				
				if (iter == _firstDayIndex && lastRow == -1)
					lastRow = iter;

				if (col == ColumnCount - 1 && lastRow != -1)
				{
					_rows.Add(new Point(lastRow, iter));
				}
				if (iter == _lastDayIndex)
				{
					_rows.Add(new Point(lastRow, iter));
					lastRow = -1;
				}

				Rectangle childBounds = Rectangle.Empty;
				int realCol = col;
				// Cell edges are rounded from float positions so neighbours meet exactly, and the
				// extra 1 lets adjacent cells share a border line.
				childBounds.X = (int)Math.Round(bounds.X + realCol * width);
				childBounds.Y = (int)Math.Round(bounds.Y + row * height);
				childBounds.Width = (int)Math.Round(bounds.X + (realCol + 1) * width) - childBounds.X + 1;
				childBounds.Height = (int)Math.Round(bounds.Y + (row + 1) * height) - childBounds.Y + 1;

				// add spacing to kept space away from borders
				int daySpacing = (int)Math.Ceiling(settings.DaySpacing / 2.0);

				childBounds.X += daySpacing;
				childBounds.Y += daySpacing;
				childBounds.Width -= settings.DaySpacing;
				childBounds.Height -= settings.DaySpacing;
				
				child.Bounds = childBounds;

				++iter;
			}

			base.UpdateChildren(fromScroll);
		}

		#endregion // Bounds & layout

		/// <summary>
		/// Recreates all day children, so any previous children and their bounds are discarded;
		/// UpdateBounds must run afterwards to place them.
		/// </summary>
		public override void Rebuild()
		{
			_days = new CellCollection();

			MonthSettings settings = Calendar.MonthSettings;
			DateTimeFormatInfo formatInfo = Calendar.GetFormatInfo();

			DateTime date = _firstDate;
			int partialCount = 0;
			// find first day of week
			while (date.DayOfWeek != formatInfo.FirstDayOfWeek)
			{
				date -= TimeSpans.Day;
				++partialCount;
			}
			// pass back leading weeks
			for (int i = 0; i < RealLeadingWeekCount; ++i)
			{
				partialCount += 7;
				date -= TimeSpans.FromDays(7);
			}

			// create leading days
			if (RealShowLeadingDays)
			{
				// Leading cells start at the stepped-back date and run up to the day before day 1.
				for (int i = 0; i < partialCount; i++)
				{
					PaddingDayCell cell = new PaddingDayCell(
						Calendar, this, Rectangle.Empty, date + TimeSpans.FromDays(i));
					cell.OverlayStyle = settings.PaddingDaysStyle;
					_days.Add(cell);
				}
			}
				
			// create actual days
			_firstDayIndex = _days.Count;
			for (int i = 0; i < _daysInMonth; i++)
			{
				UnitCell cell = new UnitCell(Calendar, this,
					Rectangle.Empty, _firstDate + TimeSpans.FromDays(i), null, TimeUnit.Day);
				_days.Add(cell);
			}
			_lastDayIndex = _days.Count - 1;

			// create trailing days
			if (RealShowTrailingDays)
			{
				// Trailing cells fill the remaining slots up to RowCount × ColumnCount, counting
				// the leading slots even when they were not created. For example, a 31-day month
				// with 2 leading slots in 6 rows of 7 gets slots 33 to 41, which is 9 trailing
				// days.
				for (int i = partialCount + _daysInMonth; i < RowCount * ColumnCount; i++)
				{
					PaddingDayCell cell = new PaddingDayCell(
						Calendar, this, Rectangle.Empty, _firstDate + TimeSpans.FromDays(i - partialCount));
					cell.OverlayStyle = settings.PaddingDaysStyle;
					_days.Add(cell);
				}
			}
		}

		public override DateTime GetFirstDate()
		{
			return _firstDate;
		}

		/// <summary>
		/// Walks forward past leading padding cells and returns the end date of the first real day.
		/// </summary>
		public override DateTime GetFirstEndDate()
		{
			if (_days == null || _days.Count == 0)
				return base.GetFirstEndDate();
			
			int index = 0;
			ICell child = _days[index];
			while (child is PaddingDayCell)
				child = _days[index++];

			return child.GetLastDate();
		}

		/// <summary>
		/// Walks back past trailing padding cells and returns the start date of the last real day.
		/// </summary>
		public override DateTime GetLastStartDate()
		{
			if (_days == null || _days.Count == 0)
				return base.GetLastStartDate();

			int index = _days.Count - 1;
			ICell child = _days[index];
			while (child is PaddingDayCell)
				child = _days[index--];

			return child.GetFirstDate();
		}

		public override DateTime GetLastDate()
		{
			return _lastDate;
		}

		/// <summary>
		/// Visible dates cover only the month itself, without padding days.
		/// </summary>
		public override DateTime GetFirstVisibleDate()
		{
			return _firstDate;
		}

		public override DateTime GetLastVisibleDate()
		{
			return _lastDate;
		}

		/// <summary>
		/// Starts from the month default style and layers on every month style whose range contains
		/// this month's date, in ascending priority. When two styles share a priority, the one
		/// later in MonthStyles replaces the earlier one.
		/// </summary>
		private Style GetStyle()
		{
			Style defaultStyle = Calendar.MonthSettings.Style;
			SortedList styles = new SortedList();
			foreach (DateStyle ds in Calendar.MonthStyles)
			{
				if (ds.From <= _date && _date <= ds.To)
					styles[ds.Priority] = ds.Style;
			}

			foreach (Style style in styles.Values)
				defaultStyle = new Style(style, defaultStyle);

			return defaultStyle;
		}

		#region Properties
		public override Rectangle HeaderBounds
		{
			get { return _mainHeaderBounds; }
		}

		public override Rectangle ContentsBounds
		{
			get { return _contentsBounds; }
		}

		public override IList Children
		{
			get { return _days; }
		}

		public override int RowCount
		{
			get
			{
				if (Calendar.MonthSettings.CellLayout == MonthCellLayout.Linear)
					return 1;

				// Six rows are enough for any month, since 31 days beginning on the last weekday
				// column span six weeks. Extra leading or trailing weeks add rows only when those
				// padding days are shown.
				int defaultRowCount = 6;

				if (RealShowLeadingDays)
					defaultRowCount += Calendar.MonthSettings.LeadingWeekCount;

				if (RealShowTrailingDays)
					defaultRowCount += Calendar.MonthSettings.TrailingWeekCount;

				return defaultRowCount;
			}
		}

		public override int ColumnCount
		{
			get
			{
				// Linear layout uses 37 columns, which is 31 days plus up to 6 offset slots for
				// the weekday of day 1.
				if (Calendar.MonthSettings.CellLayout == MonthCellLayout.Linear)
					return 37;

				return 7;
			}
		}

		public override int VisibleRowCount
		{
			get
			{
				return RowCount;
			}
		}

		public override int VisibleColumnCount
		{
			get
			{
				return ColumnCount;
			}
		}

		private bool RealShowLeadingDays
		{
			get
			{
				// Padding days are never shown in linear layout, and an unspecified state follows
				// the month setting ShowPaddingDays.
				if (Calendar.MonthSettings.CellLayout == MonthCellLayout.Linear)
					return false;

				if (_showLeadingDays == State.Unspecified)
					return Calendar.MonthSettings.ShowPaddingDays == State.Enabled;

				return (_showLeadingDays == State.Enabled);
			}
		}

		private bool RealShowTrailingDays
		{
			get
			{
				if (Calendar.MonthSettings.CellLayout == MonthCellLayout.Linear)
					return false;

				if (_showTrailingDays == State.Unspecified)
					return Calendar.MonthSettings.ShowPaddingDays == State.Enabled;

				return (_showTrailingDays == State.Enabled);
			}
		}

		private bool RealShowSubHeader
		{
			get
			{
				// An unspecified state follows the month setting ShowDayOfWeek.
				if (_showSubHeader == State.Unspecified)
					return Calendar.MonthSettings.ShowDayOfWeek == State.Enabled;

				return (_showSubHeader == State.Enabled);
			}
		}

		/// <summary>
		/// Extra leading weeks count only when leading days are shown, so Rebuild does not step
		/// back further for hidden days.
		/// </summary>
		private int RealLeadingWeekCount
		{
			get
			{
				if (RealShowLeadingDays)
					return Calendar.MonthSettings.LeadingWeekCount;
				else
					return 0;
			}
		}
		#endregion

		#region Fields
		DateTime _firstDate;
		/// <summary>
		/// Exclusive end of the month, the first day of the following month.
		/// </summary>
		DateTime _lastDate;
		DateTime _date;
		int _daysInMonth;
		int _dateYear;
		int _dateMonth;

		/// <summary>
		/// Ordered children: leading padding, real days, then trailing padding.
		/// </summary>
		CellCollection _days;

		Rectangle _contentsBounds;
		Rectangle _mainHeaderBounds;
		Rectangle _subHeaderBounds;
		Rectangle _weekHeaderBounds;

		/// <summary>
		/// Inclusive index range of the real days within _days.
		/// </summary>
		int _firstDayIndex;
		int _lastDayIndex;

		/// <summary>
		/// Points whose X and Y are the first and last _days index of the real days on one visual
		/// row. Null until UpdateChildren first runs.
		/// </summary>
		ArrayList _rows;

		/// <summary>
		/// The current Draw pass, from 1 to 3, or 0 when not drawing.
		/// </summary>
		int _drawPass;

		State _showLeadingDays;
		State _showTrailingDays;
		State _showSubHeader;
		#endregion

	}
}
