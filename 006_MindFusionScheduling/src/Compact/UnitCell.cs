/*
 * Represents one calendar cell covering a single time unit, from a second to a year, optionally
 * tied to a resource. The constructor snaps the given date to the start of its unit and computes
 * an exclusive end; header text, hit testing, selection checks and style lookup all work from
 * these two times. UpdateBounds splits the client bounds into header and contents rectangles, and
 * Draw, HitTest and GetElementRectangle read those rectangles. GetStyle merges the calendar's cell
 * style with matching date and day-of-week styles, an overlay and the selection style, and reports
 * whether the cell is selectable.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
    internal class UnitCell : Cell
    {
        public UnitCell(Calendar calendar, ICell parent, Rectangle bounds, 
            DateTime date, Resource reference, TimeUnit type)
            : base(calendar, parent)
        {
            _type = type;

            // Each case truncates date to the start of its unit and sets _endTime to the start of
            // the next unit, giving a half-open range; unit types without a case leave both times
            // at their default value.
            switch (_type)
            {
                case TimeUnit.Second:
                    // Subtracting the remainder of the ticks truncates, e.g. 10:15:42.7 becomes
                    // 10:15:42.0 with an end of 10:15:43.0.
                    _startTime = new DateTime(date.Ticks - date.Ticks % TimeSpan.TicksPerSecond);
                    _endTime = _startTime + TimeSpans.Second;
                    break;

                case TimeUnit.Minute:
                    _startTime = new DateTime(date.Ticks - date.Ticks % TimeSpan.TicksPerMinute);
                    _endTime = _startTime + TimeSpans.Minute;
                    break;

                case TimeUnit.Hour:
                    _startTime = new DateTime(date.Ticks - date.Ticks % TimeSpan.TicksPerHour);
                    _endTime = _startTime + TimeSpans.Hour;
                    break;

                case TimeUnit.Day:
                    _startTime = date.Date;
                    _endTime = _startTime + TimeSpans.Day;
                    break;

                case TimeUnit.Week:
                    _startTime = date.Date;
                    // Steps back one day at a time until the culture's first day of the week, at
                    // most six steps; a Wednesday with Monday first goes back two days, and the
                    // end is the following Monday.
                    while (_startTime.DayOfWeek != Calendar.GetFormatInfo().FirstDayOfWeek)
                        _startTime -= TimeSpans.Day;
                    _endTime = _startTime + TimeSpans.FromDays(7);
                    break;

                case TimeUnit.Month:
                    _startTime = new DateTime(date.Date.Year, date.Date.Month, 1);
                    _endTime = _startTime;
                    // Adds the month's length in days, e.g. 28 or 29 for February, so the end is
                    // the first of the next month.
                    _endTime += TimeSpans.FromDays(DateTime.DaysInMonth(_endTime.Year, _endTime.Month));
                    break;

                case TimeUnit.Year:
                    _startTime = new DateTime(date.Date.Year, 1, 1);
                    _endTime = new DateTime(_startTime.Year + 1, _startTime.Month, _startTime.Day);
                    break;

                default:
                    break;
            }

            // The resource may be null, as padding cells pass; it is used only to check whether
            // the cell's resource is selected.
            _reference = reference;
            Bounds = bounds;
        }

        /// <summary>
        /// Day cells on the first of a month get their own format, with January 1 using the year
        /// format instead; every other cell uses the general format, and the result is formatted
        /// with the calendar's culture info and trimmed.
        /// </summary>
        protected virtual string FormatHeader(DateTime cellTime, CellSettings settings)
        {
            if (_type == TimeUnit.Day &&
                cellTime.Day == 1)
            {
                if (cellTime.Month == 1)
                {
                    return cellTime.ToString(
                        settings.FirstDayOfYearFormat,
                        Calendar.GetFormatInfo()).Trim();
                }
                else
                {
                    return cellTime.ToString(
                        settings.FirstDayOfMonthFormat,
                        Calendar.GetFormatInfo()).Trim();
                }
            }

            return cellTime.ToString(
                settings.GeneralFormat,
                Calendar.GetFormatInfo()).Trim();
        }

        /// <summary>
        /// Draws the unit cell.
        /// </summary>
        /// <param name="context">The drawing context.</param>
        public override void Draw(DrawContext context)
        {
            // Paints in layers: background and border, then header background, today mark and
            // text, then the contents image, then the selection frame, with base drawing last so
            // anything it paints lands on top.
            CellSettings settings = Calendar.CellSettings;
            Rectangle rc = ClientBounds;

            bool enabled = true;
            // enabled comes back false when the highest-priority matching style forbids selection,
            // which suppresses both the selection style and the focus frame.
            Style style = GetStyle(ref enabled);
            bool selected = Calendar.Selection.ContainsAny(_startTime, _endTime) &&
                Calendar.IsResourceSelected(_reference);

            Painter painter = new Painter(context.Target, Calendar.ImageList, Calendar.ColorKey);
            
            // The overlay brush is null when the context was built with the one-argument
            // constructor.
            painter.FillBackground(rc, style, context.OverlayBrush);
            painter.DrawBorder(rc, style);

            // header
            if ((_headerBounds.Width > 0) &&
                (_headerBounds.Height > 0) &&
                (settings.HeaderPosition != Position.Hidden))
            {
                // Reached only when UpdateBounds gave the header a nonzero size and the header
                // position is not Hidden.
                painter.FillHeaderBackground(_headerBounds, style);
                painter.DrawHeaderBorder(_headerBounds, style);

                // today's mark
                if (_startTime == DateTime.Today &&
                    settings.ShowToday == State.Enabled)
                {
                    // The today mark is a one-pixel line along the header edge that faces the
                    // contents, e.g. the right edge for a left header; the -1 offsets keep it
                    // inside the rectangle because Right and Bottom lie one pixel past its last
                    // pixel.
                    Point pt1 = Point.Empty;
                    Point pt2 = Point.Empty;

                    switch (settings.HeaderPosition)
                    {
                        case Position.Left:
                            pt1 = new Point(_headerBounds.Right - 1, _headerBounds.Top);
                            pt2 = new Point(_headerBounds.Right - 1, _headerBounds.Bottom - 1);
                            break;

                        case Position.Top:
                            pt1 = new Point(_headerBounds.Left, _headerBounds.Bottom - 1);
                            pt2 = new Point(_headerBounds.Right - 1, _headerBounds.Bottom - 1);
                            break;

                        case Position.Right:
                            pt1 = new Point(_headerBounds.Left, _headerBounds.Top);
                            pt2 = new Point(_headerBounds.Left, _headerBounds.Bottom - 1);
                            break;

                        case Position.Bottom:
                            pt1 = new Point(_headerBounds.Left, _headerBounds.Top);
                            pt2 = new Point(_headerBounds.Right - 1, _headerBounds.Top);
                            break;
                    }

                    Pen pen = new Pen(settings.TodayColor);
                    painter.Target.DrawLine(pen, pt1, pt2);
                    pen.Dispose();
                }

                // text
                string text = FormatHeader(_startTime, settings);
                Rectangle rcText = _headerBounds;
                // The text rectangle is inset by the header border widths so the text does not
                // overlap the border.
                rcText = Utilities.InflateRectangleMaxHalf(
                    rcText,
                    -style.HeaderBorderLeftWidth,
                    -style.HeaderBorderTopWidth,
                    -style.HeaderBorderRightWidth,
                    -style.HeaderBorderBottomWidth);
                painter.DrawHeaderText(text, rcText, style);

                if (Calendar.ShouldRaiseDraw())
                {
                    // The cell's position among its parent's children is passed to custom draw
                    // handlers as the element index.
                    int index = Parent.Children.IndexOf(this);
                    Calendar.RaiseDraw(
                        CustomDrawElements.CellHeader,
                        style,
                        _headerBounds,
                        text,
                        context.Target,
                        index,
                        _startTime,
                        TimeSpan.Zero,
                        TimeSpan.Zero);
                }
            }

            // contents
            rc = Utilities.InflateRectangleMaxHalf(rc,
                -style.BorderLeftWidth - 1,
                -style.BorderTopWidth - 1,
                -style.BorderRightWidth - 1,
                -style.BorderBottomWidth - 1);
            // The image goes into the client rectangle inset by each border plus one pixel, while
            // the contents draw event below receives _contentsBounds and empty text.
            painter.DrawImage(rc, style);

            if (Calendar.ShouldRaiseDraw())
            {
                int index = Parent.Children.IndexOf(this);
                Calendar.RaiseDraw(
                    CustomDrawElements.CellContents,
                    style,
                    _contentsBounds,
                    "",
                    context.Target,
                    index,
                    _startTime,
                    TimeSpan.Zero,
                    TimeSpan.Zero);
            }

            // selection
			if (selected)
			{
				if (enabled)
				{
					// Only the FocusFrame style draws here; the frame loses one pixel of width and
					// height because DrawRectangle outlines one pixel beyond the given size.
					Selection selection = Calendar.Selection;
					switch (selection.Style)
					{
						case SelectionStyle.FocusFrame:
							Pen p = selection.Pen;
							Rectangle rectFrame = _contentsBounds;
							rectFrame.Width -= 1;
							rectFrame.Height -= 1;
							context.Target.DrawRectangle(p, rectFrame);
							break;
					}
				}
            }

            base.Draw(context);
        }

        /// <summary>
        /// Gets a bounding rectangle of the specified element.
        /// </summary>
        /// <param name="element">The identifier of the element.</param>
        /// <param name="index">The index of the element.</param>
        /// <returns>The bounding rectangle of the element.</returns>
        public override Rectangle GetElementRectangle(CalendarElement element, int index)
        {
            // Answers only for Cell elements whose index equals this cell's position among its
            // siblings, returning the header and contents together in global coordinates; other
            // requests go to the base.
            if (element == CalendarElement.Cell &&
                Parent.Children.IndexOf(this) == index)
            {
                Rectangle rc = Rectangle.Union(_headerBounds, _contentsBounds);
                return ToGlobal(this, rc);
            }
            else
                return base.GetElementRectangle(element, index);
        }

        /// <summary>
        /// Defines whether the specified point is inside the cell.
        /// </summary>
        /// <param name="point">The point to check.</param>
        /// <param name="info">The information regarding the result of the operation.</param>
        public override void HitTest(Point point, HitTestInfo info)
        {
            // Contains is false for a rectangle of zero width or height, so the divisions below
            // never see a zero size.
            if (ClientBounds.Contains(point.X, point.Y))
            {
                info.Result |= HitTestResults.Date;
                info.Date = _startTime;
                info.EndDate = _endTime;
                info.Index = Parent.Children.IndexOf(this);
                info.Bounds = ToGlobal(this, ClientBounds);
                info.ShouldStop = true;
                info.Text = _startTime.ToString();

                Rectangle rc = ClientBounds;

                // ExactDate interpolates linearly across the cell: along X in Finite orientation,
                // measured from the right edge when right-to-left, otherwise along Y. A point 25
                // pixels into a 100-pixel day cell gives 0.25 of 24 hours, i.e. 06:00 that day.
                if (Orientation == Orientation.Finite)
                {
                    double pos = 0;
                    
                    if( Calendar.IsRightToLeft )
                        pos = (double) (rc.Right - point.X) / (double) rc.Width;
                    else
                        pos = (double) (point.X - rc.Left) / (double) rc.Width;
                    
                    TimeSpan range = _endTime - _startTime;
                    TimeSpan exact = new TimeSpan((long) (range.Ticks * pos));

                    info.ExactDate = info.Date + exact;
                }
                else
                {
                    double pos = (double) (point.Y - rc.Top) / (double) rc.Height;
                    TimeSpan range = _endTime - _startTime;
                    TimeSpan exact = new TimeSpan((long) (range.Ticks * pos));

                    info.ExactDate = info.Date + exact;
                }
            }
        }

        public override void Accept(ICellVisitor visitor)
        {
            visitor.VisitUnitCell(this);
        }

        public override void UpdateBounds()
        {
            Rectangle rect = ClientBounds;
            CellSettings settings = Calendar.CellSettings;

            // A cell with no size gets empty header and contents rectangles, and no style is
            // looked up.
            if (rect.Width == 0 && rect.Height == 0)
            {
                _headerBounds = Rectangle.Empty;
                _contentsBounds = Rectangle.Empty;
                return;
            }

            bool enabled = true;
            Style style = GetStyle(ref enabled);

            // Borders come off first, then the margin on all four sides, before the header is
            // carved out.
            rect = Utilities.InflateRectangleMaxHalf(rect,
                -style.BorderLeftWidth,
                -style.BorderTopWidth,
                -style.BorderRightWidth,
                -style.BorderBottomWidth);
            rect.Inflate(-settings.Margin, -settings.Margin);

            int headerSize = settings.HeaderSize;
            // A header size of zero makes the header take the full width for side headers or the
            // full height for top and bottom ones, leaving the contents empty.
            if (headerSize == 0)
            {
                if (settings.HeaderPosition == Position.Left ||
                    settings.HeaderPosition == Position.Right)
                {
                    headerSize = rect.Width;
                }
                else
                {
                    headerSize = rect.Height;
                }
            }

            // Each case clamps the header to the available extent, takes it from the matching side
            // and shrinks the contents; Top with 40 pixels of height and size 15 leaves contents
            // 25 tall, starting 15 lower. Positions without a case leave _headerBounds as it was
            // and give contents the whole rectangle.
            switch (settings.HeaderPosition)
            {
                case Position.Left:
                    if (headerSize > rect.Width)
                        headerSize = rect.Width;

                    _headerBounds = new Rectangle(rect.X, rect.Y, headerSize, rect.Height);
                    rect.X += headerSize;
                    rect.Width -= headerSize;
                    break;

                case Position.Top:
                    if (headerSize > rect.Height)
                        headerSize = rect.Height;

                    _headerBounds = new Rectangle(rect.X, rect.Y, rect.Width, headerSize);
                    rect.Y += headerSize;
                    rect.Height -= headerSize;
                    break;

                case Position.Right:
                    if (headerSize > rect.Width)
                        headerSize = rect.Width;

                    _headerBounds = new Rectangle(rect.Right - headerSize, rect.Y, headerSize, rect.Height);
                    rect.Width -= headerSize;
                    break;

                case Position.Bottom:
                    if (headerSize > rect.Height)
                        headerSize = rect.Height;

                    _headerBounds = new Rectangle(rect.X, rect.Bottom - headerSize, rect.Width, headerSize);
                    rect.Height -= headerSize;
                    break;
            }

            _contentsBounds = rect;
        }

        #region privates
        /// <summary>
        /// Every date style whose From..To range holds _startTime, inclusive, and every day-of-week
        /// style for its weekday are keyed by priority in a SortedList, so a later match with equal
        /// priority replaces an earlier one and day-of-week styles win ties with date styles.
        /// </summary>
        private Style GetStyle(ref bool enabled)
        {
            Style baseStyle = Calendar.CellSettings.Style;
            SortedList styles = new SortedList();
            int lastPriority = int.MinValue;

            foreach (DateStyle ds in Calendar.DayStyles)
            {
                if (ds.From <= _startTime && _startTime <= ds.To)
                {
                    // enabled follows only a strictly higher priority, so among equal priorities
                    // the first match sets it while the last one supplies the style; with no match
                    // it keeps the caller's true.
                    if (ds.Priority > lastPriority)
                    {
                        enabled = ds.AllowSelect;
                        lastPriority = ds.Priority;
                    }

                    styles[ds.Priority] = ds.Style;
                }
            }

            foreach (DayOfWeekStyle dows in Calendar.DayOfWeekStyles)
            {
                if (_startTime.DayOfWeek == dows.DayOfWeek)
                {
                    if (dows.Priority > lastPriority)
                    {
                        enabled = dows.AllowSelect;
                        lastPriority = dows.Priority;
                    }

                    styles[dows.Priority] = dows.Style;
                }
            }

            // SortedList yields ascending priority, so each step wraps the result so far with the
            // next higher-priority style and the highest is applied last.
            foreach (Style st in styles.Values)
            {
                baseStyle = new Style(st, baseStyle);
            }

            // The overlay, null unless a subclass overrides OverlayStyle, is added after all day
            // styles.
            if (OverlayStyle != null)
                baseStyle = new Style(OverlayStyle, baseStyle);

            // A cell that is not selectable never gets the selection style, even when the
            // selection covers it.
            if (!enabled)
                return baseStyle;

            Selection selection = Calendar.Selection;
            if (selection.ContainsAny(_startTime, _endTime) &&
                Calendar.IsResourceSelected(_reference))
            {
                baseStyle = new Style(selection.SelectedElementsStyle, baseStyle);
            }

            return baseStyle;
        }


        private TimeUnit _type;
        /// <summary>
        /// The end equals the start of the next unit, so the range is half-open.
        /// </summary>
        private DateTime _startTime;
        private DateTime _endTime;
        private Rectangle _contentsBounds;
        private Rectangle _headerBounds;
        private Resource _reference;
        #endregion

        #region Properties
        public override Rectangle HeaderBounds
        {
            get { return _headerBounds; }
        }

        public override Rectangle ContentsBounds
        {
            get { return _contentsBounds; }
        }

        public override DateTime GetFirstDate()
        {
            return _startTime;
        }

        /// <summary>
        /// The last dates are the exclusive end, e.g. midnight of the next day for a day cell.
        /// </summary>
        public override DateTime GetLastDate()
        {
            return _endTime;
        }

        public override DateTime GetFirstVisibleDate()
        {
            return _startTime;
        }

        public override DateTime GetLastVisibleDate()
        {
            return _endTime;
        }

        /// <summary>
        /// The base getter returns null and the setter discards the value; PaddingDayCell overrides
        /// this with a stored field.
        /// </summary>
        public virtual Style OverlayStyle
        {
            get       { return null;  }
            set       {  } 
        }

        /// <summary>
        /// Taken from the parent when one exists; HitTest uses it to pick the axis for ExactDate,
        /// and a cell without a parent falls back to the base value.
        /// </summary>
        public override Orientation Orientation
        {
            get
            {
                if (Parent == null)
                    return base.Orientation;
                else
                    return Parent.Orientation;
            }
        }
        #endregion
    }
}
