/*
 * Manages the scrollbars and header arrow buttons that sit as child controls on a Calendar and
 * keeps the calendar's root scroll position in step with them. The constructor creates the
 * controls, all hidden. UpdateScrollBars then works out visibility and ranges from the root cell's
 * row and column counts, or from lane counts in a virtual list view, and calls UpdateLayout to
 * place the controls. UpdateButtons shows and places the arrow pairs inside the root header. The
 * scrollbar values are the shared scroll state: changes flow through SetScrollbarValue or
 * UpdateRootScrollPosition into Root.ScrollPosition, followed by an Invalidate and the Scroll
 * event, while button clicks shift the calendar's dates.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace MindFusion.Scheduling.Compact
{
	internal sealed class CalendarControls
	{
		/// <summary>
		/// Owning calendar; all child controls are added to its Controls collection and all sizes
		/// are taken from its bounds.
		/// </summary>
		private Calendar _calendar;

        private Panel _bottomPanel;
		private Label _dummy; // вместо скроллбара при наличии обоих скроллбаров

		/// <summary>
		/// Added straight to the calendar, while the horizontal bar lives inside _bottomPanel, so
		/// hiding the panel hides the horizontal bar and _dummy together.
		/// </summary>
		private VScrollBar _vscroller;
		/// <summary>
		/// Computed need for the bar (rows overflow), kept apart from the forced state in
		/// _vscrollerForceVisible; IsVScrollerVisible combines the two.
		/// </summary>
		private bool _vscrollerVisible;

        private HScrollBar _hscroller;
        private bool _hscrollerVisible;

		private Button _btnLeft, _btnFastLeft, _btnRight, _btnFastRight;

		/// <summary>
		/// Unspecified lets the computed flag decide visibility; Enabled or Disabled overrides it
		/// (see IsHScrollerVisible and IsVScrollerVisible).
		/// </summary>
		private State _hscrollerForceVisible;
		private State _vscrollerForceVisible;

		/// <summary>
		/// Cached so UpdateScrollBars can reapply it each time it resets the scrollbar ranges.
		/// </summary>
		private int _hscrollerSmallChange;
		private int _vscrollerSmallChange;

		/// <summary>
		/// Builds every control hidden with placeholder sizes and positions; UpdateScrollBars,
		/// UpdateLayout and UpdateButtons set the real ones later.
		/// </summary>
		public CalendarControls(Calendar calendar)
		{
            _calendar = calendar;
			Rectangle clientRect;

			clientRect = _calendar.Bounds;

			// vertical scrollbar
			_vscroller = new VScrollBar();
			_vscroller.Visible = _vscrollerVisible = false;
			_vscroller.ValueChanged += new EventHandler(OnScroll);
			_vscrollerForceVisible = State.Unspecified;
			_vscrollerSmallChange = 1;

			_calendar.Controls.Add( _vscroller );

			// horizontal scrollbar
			_hscroller = new HScrollBar();
			_hscroller.Visible = _hscrollerVisible = false;
			_hscroller.ValueChanged += new EventHandler(OnScroll);
			_hscrollerForceVisible = State.Unspecified;
			_hscrollerSmallChange = 1;

			_dummy = new Label();
			_dummy.Size = new Size(_vscroller.Width, _hscroller.Height);
			_dummy.Visible = false;

			_bottomPanel = new Panel();
			// Only the height matters here; UpdateLayout sets the panel's width and location from
			// the client rectangle.
			_bottomPanel.Size = new Size(_bottomPanel.Width, _hscroller.Height);
			_bottomPanel.Controls.Add(_hscroller);
			_bottomPanel.Controls.Add(_dummy);

			_calendar.Controls.Add( _bottomPanel );

			_btnLeft = new Button();
			_btnLeft.Text = "<";
			_btnLeft.Visible = false;
			_btnLeft.Size = new Size(20, 20);
			_btnLeft.Location = new Point(0, 0);
			_btnLeft.Click += new EventHandler(OnBtnLeft);
			_calendar.Controls.Add( _btnLeft );

            _btnFastLeft = new Button();
            _btnFastLeft.Text = "<<";
            _btnFastLeft.Visible = false;
			_btnFastLeft.Size = new Size(20, 20);
			_btnFastLeft.Location = new Point(0, 0);
			_btnFastLeft.Click += new EventHandler(OnBtnFastLeft);
			_calendar.Controls.Add( _btnFastLeft );

			_btnRight = new Button();
            _btnRight.Text = ">";
            _btnRight.Visible = false;
            _btnRight.Size = new Size(20, 20);
            // Placed two button widths plus a 2-pixel gap from the right edge, e.g. width 200
            // gives X 158, next to the fast-right button at 180.
            _btnRight.Location = new Point(clientRect.Size.Width - 20 - 20 - 2, 0);
            _btnRight.Click += new EventHandler(OnBtnRight);
			_calendar.Controls.Add( _btnRight );

			_btnFastRight = new Button();
			_btnFastRight.Text = ">>";
			_btnFastRight.Visible = false;
			_btnFastRight.Size = new Size(20, 20);
			_btnFastRight.Location = new Point(clientRect.Size.Width - 20 , 0);
			_btnFastRight.Click += new EventHandler(OnBtnFastRight);
			_calendar.Controls.Add( _btnFastRight );
		}

		/// <summary>
		/// Docks the bottom panel to the client bottom edge and sizes both bars so they do not
		/// overlap. For example, with a 300x200 client area and a visible 17-pixel vertical bar,
		/// the horizontal bar is 283 wide. The vertical bar loses the panel height only while the
		/// panel is visible. The horizontal bar's location is not set here, so it stays at the
		/// panel's origin.
		/// </summary>
		public void UpdateLayout()
		{
			Rectangle clientRect;

			clientRect = _calendar.ClientRectangle;

			_bottomPanel.Location = new Point( 0 , clientRect.Bottom - _hscroller.Height );
			_bottomPanel.Size = new Size( clientRect.Width , _hscroller.Height );

			_hscroller.Size = new Size(
				clientRect.Width - ( _vscroller.Visible ? _vscroller.Width : 0 ),
				_hscroller.Height );
			_vscroller.Location = new Point( clientRect.Right - _vscroller.Width , 0 );
			_vscroller.Size = new Size(
				_vscroller.Width,
				clientRect.Height - ( _bottomPanel.Visible ? _bottomPanel.Height : 0 ) );
		}

		/// <summary>
		/// Recomputes whether each bar is needed, resets ranges while keeping the current positions
		/// where still valid, and relayouts. Returns true when the computed need of either bar
		/// changed, so the caller knows the paint area has changed size.
		/// </summary>
		public bool UpdateScrollBars()
		{
			bool vscrollerVisible;
			bool hscrollerVisible;

			CalendarView view = _calendar.CurrentView;

			vscrollerVisible = _vscrollerVisible;
			hscrollerVisible = _hscrollerVisible;

			ICell root = _calendar.Root;
			ListViewSettings settings = _calendar.ListViewSettings;
			ItemSettings itemSettings = _calendar.ItemSettings;

			int visibleColumnCount = root.VisibleColumnCount;
			int columnCount = root.ColumnCount;
			int visibleRowCount = root.VisibleRowCount;
			int rowCount = root.RowCount;

			// A single month view never scrolls, so both bars are hidden (see the else branch).
			if( view != CalendarView.SingleMonth )
			{
				// In a virtual list view the root's row/column counts are replaced by lane counts:
				// lanes that fit in one cell versus total lanes.
				if( _calendar.IsVirtualListView )
				{
					// At least one lane is always assumed visible, and it stays 1 when HeaderSize
					// is negative.
					int laneCount = 1;

					if( settings.CellSettings.HeaderSize >= 0 )
					{
						if( settings.Orientation == Orientation.Horizontal )
						{
							// Measures the cell at the current horizontal scroll index; its height
							// decides how many lanes stack vertically.
							Rectangle rect = _calendar.GetElementBounds(
								CalendarElement.Cell , _hscroller.Value );

							// The header takes height only when it sits above or below the cell; a
							// left or right header leaves the lane height alone.
							if( settings.CellSettings.HeaderPosition == Position.Top ||
								settings.CellSettings.HeaderPosition == Position.Bottom )
							{
								rect.Y += settings.CellSettings.HeaderSize;
								rect.Height -= settings.CellSettings.HeaderSize;
							}

							int padding = itemSettings.Padding;
							rect.Y += padding;
							rect.Height -= padding * 2;

							// The first lane takes Size and each further lane takes Size plus
							// Spacing. Example: height 100 and padding 5 give 90; Size 20 and
							// Spacing 5 leave 70, then 45 (2 lanes), then 20 (3 lanes), then -5
							// stops, so 3 lanes.
							int extent = rect.Height;
							extent -= itemSettings.Size;
							while( extent > 0 )
							{
								extent -= itemSettings.Size + itemSettings.Spacing;
								if( extent <= 0 )
									break;
								++laneCount;
							}
						}
						else
						{
							// Vertical orientation mirrors the branch above on the X axis,
							// measuring the cell at the current vertical scroll index.
							Rectangle rect = _calendar.GetElementBounds(
								CalendarElement.Cell , _vscroller.Value );

							if( settings.CellSettings.HeaderPosition == Position.Left ||
								settings.CellSettings.HeaderPosition == Position.Right )
							{
								rect.X += settings.CellSettings.HeaderSize;
								rect.Width -= settings.CellSettings.HeaderSize;
							}

							int padding = itemSettings.Padding;
							rect.X += padding;
							rect.Width -= padding * 2;

							int extent = rect.Width;
							extent -= itemSettings.Size;
							while( extent > 0 )
							{
								extent -= itemSettings.Size + itemSettings.Spacing;
								if( extent <= 0 )
									break;
								++laneCount;
							}
						}
					}

					// Zero means no fixed total, so it is derived as the highest lane index used
					// between the first and last dates plus one.
					int totalLaneCount = settings.TotalLaneCount;

					if( totalLaneCount == 0 )
					{
						DateTime startDate = _calendar.GetFirstDate();
						DateTime endDate = _calendar.GetLastDate();

						totalLaneCount = _calendar.GetMaxListLane(startDate , endDate) + 1;
					}

					// Horizontal lists stack lanes as rows, driving the vertical bar; vertical
					// lists lay them out as columns, driving the horizontal bar.
					if( settings.Orientation == Orientation.Horizontal )
					{
						visibleRowCount = laneCount;
						rowCount = totalLaneCount;
					}
					else
					{
						visibleColumnCount = laneCount;
						columnCount = totalLaneCount;
					}
				}

				// The bar is needed only when not all rows fit; the effective state, including the
				// forced one, drives _dummy and the panel.
				_vscrollerVisible = visibleRowCount < rowCount;
				_dummy.Visible = IsVScrollerVisible;

				_hscrollerVisible = visibleColumnCount < columnCount;
				_bottomPanel.Visible = IsHScrollerVisible;

				_vscroller.Visible = IsVScrollerVisible;
				_hscroller.Visible = IsHScrollerVisible;

				int tempPos;

				// The old value is kept and clamped to the last valid top index, Maximum -
				// LargeChange + 1. Example: 10 rows with 4 visible give Maximum 9 and LargeChange
				// 4, so the top index is at most 6; an old value of 8 becomes 6.
				tempPos = _vscroller.Value;
				_vscroller.Minimum = 0;
				_vscroller.Maximum = Math.Max(0, rowCount - 1);
				_vscroller.SmallChange = _vscrollerSmallChange;
				_vscroller.LargeChange = visibleRowCount;
				if (tempPos <= _vscroller.Maximum - _vscroller.LargeChange + 1)
					_vscroller.Value = Math.Min(_vscroller.Maximum, tempPos);
				else
				{
					_vscroller.Value = Math.Min(_vscroller.Maximum, _vscroller.Maximum - _vscroller.LargeChange + 1);
					// Root.ScrollPosition is pushed again only in this branch, because here the
					// value was moved by clamping.
					UpdateRootScrollPosition();
				}

				// The same clamping is applied to columns, using the horizontal bar.
				tempPos = _hscroller.Value;
				_hscroller.Minimum = 0;
				_hscroller.Maximum = Math.Max(0, columnCount - 1);
				_hscroller.SmallChange = _hscrollerSmallChange;
				_hscroller.LargeChange = visibleColumnCount;
				if (tempPos <= _hscroller.Maximum - _hscroller.LargeChange + 1)
					_hscroller.Value = Math.Min(_hscroller.Maximum, tempPos);
				else
				{
					_hscroller.Value = Math.Min(_hscroller.Maximum, _hscroller.Maximum - _hscroller.LargeChange + 1);
					UpdateRootScrollPosition();
				}
			}
			else
			{
				_vscrollerVisible = false;
				_dummy.Visible = IsVScrollerVisible;

				_hscrollerVisible = false;
				_bottomPanel.Visible = IsHScrollerVisible;

				_hscroller.Visible = IsHScrollerVisible;
				_vscroller.Visible = IsVScrollerVisible;
			}

			// Compares computed needs rather than forced states, so changing HScrollerVisible or
			// VScrollerVisible alone does not report an update.
			bool updated = vscrollerVisible != _vscrollerVisible ||
						   hscrollerVisible != _hscrollerVisible;

			// Layout always runs, since ranges or the forced visibility may have changed even when
			// the computed flags did not.
			UpdateLayout();

			return updated;
		}

		/// <summary>
		/// Decides from the current view and its settings which arrow pairs to show, then fits them
		/// into the root header in client coordinates. When fast buttons are shown they take the
		/// outer ends and the normal arrows are placed inside them.
		/// </summary>
		public void UpdateButtons()
		{
			CalendarView view = _calendar.CurrentView;

			MonthSettings monthSettings = _calendar.MonthSettings;
			MonthRangeSettings rangeSettings = _calendar.MonthRangeSettings;
			TimetableSettings timetableSettings = _calendar.TimetableSettings;
			ListViewSettings listSettings = _calendar.ListViewSettings;

			bool arrowButtons = false;
			bool fastArrowButtons = false;

			if( view == CalendarView.SingleMonth )
			{
				// Month arrows are shown only with the MonthButtons header flag and a non-linear
				// cell layout; YearButtons alone controls the fast pair.
				if( ( monthSettings.HeaderStyle & MonthHeaderStyles.MonthButtons ) > 0 &&
					monthSettings.CellLayout != MonthCellLayout.Linear )
					arrowButtons = true;

				if( ( monthSettings.HeaderStyle & MonthHeaderStyles.YearButtons ) > 0 )
					fastArrowButtons = true;
			}
			else if( view == CalendarView.MonthRange )
			{
				if( ( rangeSettings.HeaderStyle & MonthRangeHeaderStyles.Buttons ) > 0 )
					fastArrowButtons = true;
			}
			else if( view == CalendarView.Timetable )
			{
				if( timetableSettings.ShowNavigationButtons == State.Enabled )
					arrowButtons = true;
			}
			else if( view == CalendarView.List )
			{
				if( listSettings.ShowNavigationButtons == State.Enabled )
					arrowButtons = true;
			}

			int offset = _calendar.ButtonOffset;

			Rectangle headerRect = _calendar.Root.HeaderBounds;
			Rectangle paintRect = GetPaintBounds();
			// HeaderBounds is relative to the paint area, so it is shifted by the paint bounds
			// origin to get calendar client coordinates.
			headerRect.Offset( paintRect.X , paintRect.Y );

			if( fastArrowButtons )
			{
				int btnSize = _calendar.ButtonSize;
				// A ButtonSize of 0 means fit the header, and larger sizes are capped the same
				// way. Example: header height 24 and offset 2 give 20-pixel buttons.
				if( btnSize == 0 )
					btnSize = headerRect.Height - offset * 2;

				if(btnSize > headerRect.Height - offset*2)
					btnSize = headerRect.Height - offset*2;

                _btnFastLeft.Size = _btnFastRight.Size = new Size(btnSize, btnSize);
                _btnFastLeft.Location = new Point(headerRect.Left + offset, headerRect.Top + offset);
                _btnFastRight.Location = new Point(headerRect.Right - btnSize - offset, headerRect.Top + offset);

                _btnFastLeft.Visible = _btnFastRight.Visible = true;

				// Narrows the header so the normal arrows land just inside the fast ones; the
				// offset gap is not subtracted.
				headerRect.X += _btnFastLeft.Width;
				headerRect.Width -= (
					_btnFastLeft.Width + _btnFastRight.Width );
			}
			else
			{
				_btnFastLeft.Visible = _btnFastRight.Visible = false;
			}

			if( arrowButtons )
			{
				// Arrows sit at the left and right of the header for SingleMonth, a vertical
				// Timetable or a horizontal List; otherwise they are stacked top and bottom.
				bool horzBtns = true;
				if( view == CalendarView.Timetable &&
					timetableSettings.Orientation != Orientation.Vertical )
					horzBtns = false;

				if( view == CalendarView.List && listSettings.Orientation != Orientation.Horizontal )
					horzBtns = false;

				if( horzBtns )
				{
					int btnSize = _calendar.ButtonSize;
					if( btnSize == 0 )
						btnSize = headerRect.Height - offset * 2;

					if(btnSize > headerRect.Height - offset*2)
						btnSize = headerRect.Height - offset*2;

					_btnLeft.Size = _btnRight.Size = new Size(btnSize, btnSize);
                    _btnLeft.Location = new Point(headerRect.Left + offset, headerRect.Top + offset);
                    _btnRight.Location = new Point(headerRect.Right - btnSize - offset, headerRect.Top + offset);
				}
				else
				{
					// Stacked buttons are sized from the header width, because the header is a
					// column here.
					int btnSize = _calendar.ButtonSize;
					if( btnSize == 0 )
						btnSize = headerRect.Width - offset * 2;

					if(btnSize > headerRect.Width - offset*2)
						btnSize = headerRect.Width - offset*2;

					_btnLeft.Size = _btnRight.Size = new Size(btnSize, btnSize);

					_btnLeft.Location = new Point( headerRect.Left + offset , headerRect.Top + offset );
					_btnRight.Location = new Point( headerRect.Left + offset , headerRect.Bottom - btnSize - offset );
				}

				_btnLeft.Visible = _btnRight.Visible = true;
			}
			else
			{
				_btnLeft.Visible = _btnRight.Visible = false;
			}
		}

		/// <summary>
		/// Rejects out-of-range values without clamping; the public setters clamp first. On success
		/// it syncs the root position, repaints and raises Scroll. When called from OnScroll with
		/// the bar's own value, the assignment does not change Value, so ValueChanged is not raised
		/// again.
		/// </summary>
		private void SetScrollbarValue(ScrollBar scrollbar , int value)
		{
			if(value < 0)
				return;
			if(value > (scrollbar.Maximum - scrollbar.LargeChange + 1))
				return;

			scrollbar.Value = value;
			UpdateRootScrollPosition();

			_calendar.Invalidate();

			Scroll?.Invoke( this , EventArgs.Empty );
		}

		/// <summary>
		/// Applies both coordinates only if both are within range; otherwise the whole call does
		/// nothing. Without updateRoot the root position is left to the OnScroll handlers triggered
		/// by the value changes.
		/// </summary>
		public void SetScrollbarsPos( int x , int y , bool updateRoot )
		{
			if(x < 0)
				return;

			if(x > (_hscroller.Maximum - _hscroller.LargeChange + 1))
				return;

			if(y < 0)
				return;

			if(y > (_vscroller.Maximum - _vscroller.LargeChange + 1))
				return;

			ListViewSettings settings = _calendar.ListViewSettings;

			// In a virtual list only the axis that the list orientation scrolls is written: a
			// vertical list keeps the horizontal bar unchanged, and a horizontal list keeps the
			// vertical bar unchanged.
			if( !_calendar.IsVirtualListView ||
				settings.Orientation != Orientation.Vertical )
				_hscroller.Value = x;

			if( !_calendar.IsVirtualListView ||
				settings.Orientation != Orientation.Horizontal )
				_vscroller.Value = y;

			if( updateRoot )
				UpdateRootScrollPosition();

			_calendar.Invalidate();

			Scroll?.Invoke( this , EventArgs.Empty );
		}

		/// <summary>
		/// Copies both bar values into Root.ScrollPosition. In a virtual list the cross axis is
		/// zeroed, e.g. a horizontal list with values h=3 and v=2 gives (3, 0).
		/// </summary>
		private void UpdateRootScrollPosition()
		{
			int x = _hscroller.Value , y = _vscroller.Value;
			if( _calendar.IsVirtualListView )
			{
				if( _calendar.ListViewSettings.Orientation == Orientation.Horizontal )
					y = 0;
				else
					x = 0;
			}

			_calendar.Root.ScrollPosition = new Point( x , y );
		}

		/// <summary>
		/// Scrolls one unit toward any edge whose 20-pixel inner band holds the cursor. Example:
		/// contents spanning X 10..310 give an inner area of 30..290, so X 15 steps left and X 300
		/// steps right. Both axes can step in one call, each only while its bar is visible and not
		/// already at its limit. Returns whether anything moved.
		/// </summary>
		public bool DoAutoscroll(Point cursor)
		{
			Rectangle rectBounds;

			rectBounds = _calendar.Root.ContentsBounds;
			Rectangle paintRect = GetPaintBounds();
			rectBounds.Offset(paintRect.X, paintRect.Y);
			Rectangle inner = rectBounds;
			inner.Inflate(-20, -20);

			bool updated = false;

			bool lowerLine = (rectBounds.Left < cursor.X && cursor.X < inner.Left);
			bool greaterLine = (rectBounds.Right > cursor.X && cursor.X > inner.Right);

			if ( lowerLine &&
				 IsHScrollerVisible &&
				_hscroller.Value > 0)
			{
				SetScrollbarValue(_hscroller, _hscroller.Value -1);
				updated = true;
			}

			if(greaterLine &&
				IsHScrollerVisible &&
				_hscroller.Value < (_hscroller.Maximum - _hscroller.LargeChange + 1))
			{
				SetScrollbarValue(_hscroller, _hscroller.Value +1);
				updated = true;
			}
			
			lowerLine = (rectBounds.Top < cursor.Y && cursor.Y < inner.Top);
			greaterLine = (rectBounds.Bottom > cursor.Y && cursor.Y > inner.Bottom);

			if(lowerLine &&
				IsVScrollerVisible &&
				_vscroller.Value > 0)
			{
				SetScrollbarValue(_vscroller, _vscroller.Value - 1);
				updated = true;
			}

			if(greaterLine &&
				IsVScrollerVisible &&
				_vscroller.Value < (_vscroller.Maximum - _vscroller.LargeChange + 1))
			{
				SetScrollbarValue(_vscroller, _vscroller.Value + 1);
				updated = true;
			}

			return updated;
		}

        /// <summary>
        /// Uses the same 20-pixel edge bands as DoAutoscroll to move a timetable by one day when
        /// auto day change is enabled, and returns true if a day change happened.
        /// </summary>
        public bool DoAutoChangeDay(Point cursor)
        {

            Rectangle rectBounds;

            rectBounds = _calendar.Root.ContentsBounds;
            Rectangle paintRect = GetPaintBounds();
            rectBounds.Offset(paintRect.X, paintRect.Y);
            Rectangle inner = rectBounds;
            inner.Inflate(-20, -20);

            bool lowerLine = (rectBounds.Left < cursor.X && cursor.X < inner.Left);
            bool greaterLine = (rectBounds.Right > cursor.X && cursor.X > inner.Right);

            bool topLine = (rectBounds.Top < cursor.Y && cursor.Y < inner.Top);
            bool bottomLine = (rectBounds.Bottom > cursor.Y && cursor.Y > inner.Bottom);

            if (_calendar.CurrentView == CalendarView.Timetable)
            {
                TimetableSettings timetableSettings = _calendar.TimetableSettings;
                if (timetableSettings.EnableAutoDayChange == State.Enabled)
                {
                    // if this calendar is oriented vertically
                    if (timetableSettings.Orientation == Orientation.Vertical)
                    {

                        // if cursor is inside the top area, move one day back

                        if (topLine)
                        {
                            // When moving back a day, the view is rebuilt first and then scrolled
                            // to its end, so the view continues from the late part of the earlier
                            // day; moving forward scrolls to the start instead. The top band wins
                            // over the bottom band.
                            timetableSettings.Dates.Adjust(TimeSpans.MinusDay);
                            _calendar.Update(UpdateType.ForceRebuild, CellTypes.Schedule);
                            SetScrollbarValue(_vscroller, _vscroller.Maximum - _vscroller.LargeChange + 1);
                            return true;
                        }
                        // if cursor is inside the bottom area, move one day forward
                        else if (bottomLine)
                        {
                            timetableSettings.Dates.Adjust(TimeSpans.Day);
                            _calendar.Update(UpdateType.ForceRebuild, CellTypes.Schedule);
                            SetScrollbarValue(_vscroller, 0);
                            return true;
                        }
                    }
                    else
                    {
                        // A horizontal timetable uses the left and right bands, with the left band
                        // checked first, and scrolls the horizontal bar the same way.
                        bool move = false,
                             moveBack = false;

                        // if cursor is inside the left area, move one day back
                        if (lowerLine)
                        {
                            moveBack = true;
                        }
                        // if cursor is inside the right area, move one day forward
                        else if (greaterLine)
                        {
                            move = true;
                        }

                        if (moveBack)
                        {
                            timetableSettings.Dates.Adjust(TimeSpans.MinusDay);
                            _calendar.Update(UpdateType.ForceRebuild, CellTypes.Schedule);
                            SetScrollbarValue(_hscroller, _hscroller.Maximum - _hscroller.LargeChange + 1);
                            return true;
                        }
                        else if (move)
                        {
                            timetableSettings.Dates.Adjust(TimeSpans.Day);
                            _calendar.Update(UpdateType.ForceRebuild, CellTypes.Schedule);
                            SetScrollbarValue(_hscroller, 0);
                            return true;
                        }
                    }
                }
            }
            return false;
        }

		/// <summary>
		/// Returns the client area minus the visible bars. Example: 300x200 with both bars 17
		/// pixels gives 283x183. In right-to-left mode the width is not reduced for the vertical
		/// bar.
		/// </summary>
		public Rectangle GetPaintBounds()
		{
			Rectangle rect = _calendar.ClientRectangle;

			if( IsVScrollerVisible && !_calendar.IsRightToLeft )
				rect.Width -= _vscroller.Width;

			if( IsHScrollerVisible )
				rect.Height -= _hscroller.Height;

			return rect;
		}

		/// <summary>
		/// Runs on every ValueChanged, including programmatic ones. It ends in-place editing before
		/// the content moves, raises VScroll or HScroll with the calendar as sender, and then syncs
		/// the root through SetScrollbarValue.
		/// </summary>
		private void OnScroll(Object sender, EventArgs e)
		{
			_calendar.AbortDelayedInplaceEdit();
			_calendar.EndInplaceEdit(true);

			if(sender == _vscroller)
				VScroll?.Invoke(_calendar, e);
			else
				HScroll?.Invoke(_calendar, e);
			SetScrollbarValue(sender as ScrollBar, ((ScrollBar)sender).Value);
		}

		/// <summary>
		/// Steps the visible range back by one unit of the current view and raises
		/// RaiseVisibleDateChanged with the old and new start.
		/// </summary>
		private void ProcessPreviousButton()
		{
			CalendarView view = _calendar.CurrentView;
			DateTime oldDate = _calendar.Date;

			if( view == CalendarView.SingleMonth )
			{
				DateTime prev = oldDate;
				oldDate = PreviousMonth( oldDate );
				_calendar.Date = oldDate;
				// EndDate is moved by the same span as Date, so the range length is kept. Example:
				// 31 March to 28 February shifts both by -31 days.
				_calendar.EndDate += oldDate - prev;

				_calendar.RaiseVisibleDateChanged(prev, oldDate);
				return;
			}
			
			if( view == CalendarView.Timetable )
			{
				// New dates are built in a separate collection because settings.Dates is being
				// enumerated while they are computed; each date moves back ScrollStep days.
				DateCollection c = new DateCollection();

				TimetableSettings settings = _calendar.TimetableSettings;

				DateTime oldFirst = DateTime.MinValue;
				if( settings.Dates.Count > 0 )
					oldFirst = settings.Dates[0];

				foreach( DateTime date in settings.Dates )
					c.Add( date - TimeSpans.FromDays( settings.ScrollStep ) );

				// Notify is off for the Clear and the re-adds and back on afterwards, and the view
				// is then refreshed once by UpdateView.
				settings.Dates.Notify = false;
				settings.Dates.Clear();

				foreach( DateTime date in c )
					settings.Dates.Add( date );

				settings.Dates.Notify = true;

				// For an empty collection both old and new first dates are DateTime.MinValue.
				DateTime newFirst = DateTime.MinValue;
				if( settings.Dates.Count > 0 )
					newFirst = settings.Dates[0];

				_calendar.RaiseVisibleDateChanged( oldFirst , newFirst );
				_calendar.UpdateView();
			}

			if( view == CalendarView.List )
			{
				ListViewSettings settings = _calendar.ListViewSettings;

				DateTime prev = oldDate;
				// List views move by ScrollStep in the list's own CellUnits, not by months.
				oldDate = Utilities.Advance( oldDate ,
					-settings.ScrollStep , settings.CellUnits );
				_calendar.Date = oldDate;
				_calendar.EndDate += oldDate - prev;

				_calendar.RaiseVisibleDateChanged( prev , oldDate );
			}
		}

		/// <summary>
		/// SingleMonth moves back one year with the day clamped, e.g. 29 Feb 2024 becomes 28 Feb
		/// 2023; milliseconds are dropped by the constructor used. Every other view moves back
		/// ScrollInterval months.
		/// </summary>
		private void ProcessPreviousFastButton()
		{
			CalendarView view = _calendar.CurrentView;
			DateTime oldDate = _calendar.Date;
			DateTime prev = oldDate;

			if (view == CalendarView.SingleMonth)
			{
				int day = Math.Min(oldDate.Day, DateTime.DaysInMonth(oldDate.Year - 1, oldDate.Month));
				oldDate = new DateTime(oldDate.Year - 1, oldDate.Month, day, oldDate.Hour, oldDate.Minute, oldDate.Second);
			}
			else
			{
				int scrollInterval = _calendar.MonthRangeSettings.ScrollInterval;

				for (int i = 0; i < scrollInterval; i++)
					oldDate = PreviousMonth(oldDate);
			}

			_calendar.Date = oldDate;
			_calendar.EndDate += oldDate - prev;
			_calendar.RaiseVisibleDateChanged(prev, oldDate);
		}

		/// <summary>
		/// Mirrors ProcessPreviousButton going forward: a month, ScrollStep days for every
		/// timetable date, or ScrollStep list units.
		/// </summary>
		private void ProcessNextButton()
		{
			CalendarView view = _calendar.CurrentView;
			DateTime oldDate = _calendar.Date;

			if( view == CalendarView.SingleMonth )
			{
				DateTime prev = oldDate;
				oldDate = NextMonth( oldDate );
				_calendar.Date = oldDate;
				_calendar.EndDate += oldDate - prev;

				_calendar.RaiseVisibleDateChanged( prev , oldDate );
				return;
			}

			if( view == CalendarView.Timetable )
			{
				DateCollection c = new DateCollection();

				TimetableSettings settings = _calendar.TimetableSettings;

				DateTime oldFirst = DateTime.MinValue;
				if( settings.Dates.Count > 0 )
					oldFirst = settings.Dates[0];

				foreach( DateTime date in settings.Dates )
					c.Add( date + TimeSpans.FromDays( settings.ScrollStep ) );

				settings.Dates.Notify = false;
				settings.Dates.Clear();

				foreach( DateTime date in c )
					settings.Dates.Add( date );

				settings.Dates.Notify = true;

				DateTime newFirst = DateTime.MinValue;
				if( settings.Dates.Count > 0 )
					newFirst = settings.Dates[0];

				_calendar.RaiseVisibleDateChanged( oldFirst , newFirst );
				_calendar.UpdateView();
			}

			if( view == CalendarView.List )
			{
				ListViewSettings settings = _calendar.ListViewSettings;

				DateTime prev = oldDate;
				oldDate = Utilities.Advance( oldDate ,
					settings.ScrollStep , settings.CellUnits );
				_calendar.Date = oldDate;
				_calendar.EndDate += oldDate - prev;

				_calendar.RaiseVisibleDateChanged( prev , oldDate );
			}
		}

		/// <summary>
		/// Mirrors ProcessPreviousFastButton going forward: one year for SingleMonth, otherwise
		/// ScrollInterval months forward via NextMonth.
		/// </summary>
		private void ProcessNextFastButton()
		{
			CalendarView view = _calendar.CurrentView;
			DateTime oldDate = _calendar.Date;
			DateTime prev = oldDate;

			if( view == CalendarView.SingleMonth )
			{
				int day = Math.Min( oldDate.Day , DateTime.DaysInMonth( oldDate.Year + 1 , oldDate.Month ) );
				oldDate = new DateTime( oldDate.Year + 1 , oldDate.Month , day ,
					oldDate.Hour , oldDate.Minute , oldDate.Second );
			}
			else
			{
				int scrollInterval = _calendar.MonthRangeSettings.ScrollInterval;

				for( int i = 0 ; i < scrollInterval ; ++i )
					oldDate = NextMonth( oldDate );
			}

			_calendar.Date = oldDate;
			_calendar.EndDate += oldDate - prev;

			_calendar.RaiseVisibleDateChanged(prev, oldDate);
		}

		/// <summary>
		/// All four click handlers do nothing while the calendar is in right-to-left mode.
		/// </summary>
		private void OnBtnLeft(Object sender, EventArgs e)
		{
			if( _calendar.IsRightToLeft )
				return;

			ProcessPreviousButton();
		}

		private void OnBtnFastLeft(Object sender, EventArgs e)
		{
			if( _calendar.IsRightToLeft )
				return;

			ProcessPreviousFastButton();
		}

		private void OnBtnRight(Object sender, EventArgs e)
		{
			if( _calendar.IsRightToLeft )
				return;

			ProcessNextButton();
		}

		private void OnBtnFastRight(Object sender, EventArgs e)
		{
			if( _calendar.IsRightToLeft )
				return;

			ProcessNextFastButton();
		}

		/// <summary>
		/// January wraps to the last month of the previous year, as given by GetMonthsInYear. The
		/// day is clamped and the time of day is kept, e.g. 31 Mar 2023 10:00 gives 28 Feb 2023
		/// 10:00.
		/// </summary>
		private DateTime PreviousMonth(DateTime date)
		{
			int y = date.Year;
			int m = date.Month - 1;
			if (m < 1)
			{
				y--;
				m = _calendar.GetMonthsInYear(y);
			}

			int d = date.Day;
			if (d > DateTime.DaysInMonth(y, m))
				d = DateTime.DaysInMonth(y, m);

			DateTime newDate = new DateTime(y, m, d);
			return newDate + date.TimeOfDay;
		}

		/// <summary>
		/// Wraps to month 1 of the next year once the month passes GetMonthsInYear for the current
		/// year; the day is clamped and the time kept as in PreviousMonth.
		/// </summary>
		private DateTime NextMonth(DateTime date)
		{
			int y = date.Year;
			int m = date.Month + 1;
			if (m > _calendar.GetMonthsInYear(y))
			{
				m = 1;
				y++;
			}

			int d = date.Day;
			if (d > DateTime.DaysInMonth(y, m))
				d = DateTime.DaysInMonth(y, m);

			DateTime newDate = new DateTime(y, m, d);
			return newDate + date.TimeOfDay;
		}

		public Point ScrollPosition
		{
			get
			{
				return _calendar.Root.ScrollPosition;
			}
			// Does nothing if the root is already at the value; otherwise each axis is clamped to
			// 0 and the last valid top index. Assigning the values raises ValueChanged, so
			// OnScroll also runs for each bar that actually moves.
			set
			{
				if(_calendar.Root.ScrollPosition.Equals(value))
					return;

				int x = value.X;
				if(x < 0)
					x = 0;
				if(x > _hscroller.Maximum - _hscroller.LargeChange + 1)
					x = _hscroller.Maximum - _hscroller.LargeChange + 1;
				int y = value.Y;
				if(y < 0)
					y = 0;
				if(y > _vscroller.Maximum - _vscroller.LargeChange + 1)
					y = _vscroller.Maximum - _vscroller.LargeChange + 1;

				_hscroller.Value = x;
				_vscroller.Value = y;

				UpdateRootScrollPosition();
				_calendar.Invalidate();
			}
		}

		public int VScrollPos
		{
			get
			{
				return _vscroller.Value;
			}
			// Clamps, unlike SetScrollbarValue, so any value scrolls as far as possible. Example:
			// Maximum 9 and LargeChange 4 turn 50 into 6 and -3 into 0.
			set
			{
				if(value < 0)
					value = 0;
				if(value > _vscroller.Maximum - _vscroller.LargeChange + 1)
					value = _vscroller.Maximum - _vscroller.LargeChange + 1;

				SetScrollbarValue(_vscroller, value);
			}
		}

		public int VScrollPosNoMove
		{
			get
			{
				return _vscroller.Value;
			}
			// Scrolls only when the row is outside the visible window. Example: Value 5 and
			// LargeChange 4 show rows 5 to 8, so 7 is ignored and 10 becomes the top row, subject
			// to clamping.
			set
			{
				if(value < _vscroller.Value || 
					value > _vscroller.Value + _vscroller.LargeChange - 1)
					VScrollPos = value;
			}
		}

		public int HScrollPos
		{
			get
			{
				return _hscroller.Value;
			}
			set
			{
				if(value < 0)
					value = 0;
				if(value > _hscroller.Maximum - _hscroller.LargeChange + 1)
					value = _hscroller.Maximum - _hscroller.LargeChange + 1;

				SetScrollbarValue(_hscroller, value);
			}
		}

		public int HScrollPosNoMove
		{
			get
			{
				return _hscroller.Value;
			}
			// Same visible-window rule as VScrollPosNoMove, applied to columns.
			set
			{
				if(value < _hscroller.Value || 
					value > _hscroller.Value + _hscroller.LargeChange - 1)
					HScrollPos = value;
			}
		}

		public State HScrollerVisible
		{
			get
			{
				return _hscrollerForceVisible;
			}
			// Changing the forced state alters the paint bounds, so the bars are recomputed and
			// the buttons are repositioned against the shifted header.
			set
			{
				if(_hscrollerForceVisible == value)
					return;

				_hscrollerForceVisible = value;
				UpdateScrollBars();
				UpdateButtons();
			}
		}

		public State VScrollerVisible
		{
			get
			{
				return _vscrollerForceVisible;
			}
			set
			{
				if(_vscrollerForceVisible == value)
					return;

				_vscrollerForceVisible = value;
				UpdateScrollBars();
				UpdateButtons();
			}
		}

		/// <summary>
		/// Enabled and Disabled override the computed need; Unspecified falls back to
		/// _hscrollerVisible.
		/// </summary>
		private bool IsHScrollerVisible
		{
			get
			{
				if( _hscrollerForceVisible == State.Enabled )
					return true;
				if( _hscrollerForceVisible == State.Disabled )
					return false;

				return _hscrollerVisible;
			}
		}

		private bool IsVScrollerVisible
		{
			get
			{
				if( _vscrollerForceVisible == State.Enabled )
					return true;
				if( _vscrollerForceVisible == State.Disabled )
					return false;

				return _vscrollerVisible;
			}
		}

		public int HScrollerSmallChange
		{
			get
			{
				return _hscrollerSmallChange;
			}
			// Applied at once and also kept for UpdateScrollBars, which reassigns SmallChange on
			// each update.
			set
			{
				if(_hscrollerSmallChange == value)
					return;

				_hscrollerSmallChange = value;
				_hscroller.SmallChange = value;
			}
		}

		public int VScrollerSmallChange
		{
			get
			{
				return _vscrollerSmallChange;
			}
			set
			{
				if(_vscrollerSmallChange == value)
					return;

				_vscrollerSmallChange = value;
				_vscroller.SmallChange = value;
			}
		}

		/// <summary>
		/// Raised with this object as sender after every accepted position change, whereas HScroll
		/// and VScroll use the calendar as sender.
		/// </summary>
		public event EventHandler Scroll;

		public event EventHandler HScroll;

		public event EventHandler VScroll;
	}
}
