// Stands in for the scheduling library's Calendar control. It is a plain WinForms control that
// shows the month of Date as a grid of days with buttons to the previous and next month, marks
// the days of DayStyles (by their header font) and of Selection, and selects the day a click
// falls on before Click is raised. It keeps the settings, item data and helpers that the partial
// copy's cells, painters and tools call; it builds no cell tree and edits no items in place.
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	public class Calendar : Control
	{
		private const int HeaderHeight = 22;
		private const int DayNamesHeight = 18;

		private Schedule _schedule;
		private DateTime _date;
		private DateTime _endDate;
		private CultureInfo _culture = CultureInfo.CurrentCulture;
		private ThemeType _theme = ThemeType.Standard;
		private Selection _selection = new Selection();
		private ItemCollection _itemSelection = new ItemCollection(true);
		private DateStyleCollection _dayStyles = new DateStyleCollection();
		private DateStyleCollection _monthStyles = new DateStyleCollection();
		private DayOfWeekStyleCollection _dayOfWeekStyles = new DayOfWeekStyleCollection();
		private ContactCollection _contacts = new ContactCollection();
		private ResourceCollection _resources = new ResourceCollection();
		private LocationCollection _locations = new LocationCollection();
		private TaskCollection _tasks = new TaskCollection();
		private Hashtable _itemData = new Hashtable();
		private Hashtable _images = new Hashtable();
		private MonthSettings _monthSettings;
		private MonthRangeSettings _monthRangeSettings;
		private ListViewSettings _listViewSettings;
		private TimetableSettings _timetableSettings;
		private ResourceViewSettings _resourceViewSettings;
		private ItemSettings _itemSettings;
		private CellSettings _cellSettings;
		private Button _previous;
		private Button _next;
		private bool _clickedDay;
		private Cell _root;

		internal static readonly Color InternalColorKey = Color.FromArgb(255, 0, 255);

		public Calendar()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
				ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.Selectable, true);
			_schedule = new Schedule();
			_date = DateTime.Today;
			_endDate = DateTime.Today;
			_monthSettings = new MonthSettings(this);
			_monthRangeSettings = new MonthRangeSettings(this);
			_listViewSettings = new ListViewSettings(this);
			_timetableSettings = new TimetableSettings(this);
			_resourceViewSettings = new ResourceViewSettings(this);
			_itemSettings = new ItemSettings(this);
			_cellSettings = new CellSettings(this, CellSettingsType.Calendar);
			_monthSettings.InternalSettingsChanged += delegate { Invalidate(); };
			_selection.Changed += delegate { Invalidate(); };

			_previous = new Button();
			_previous.Text = "<";
			_previous.Click += delegate { MoveMonths(-1); };
			_next = new Button();
			_next.Text = ">";
			_next.Click += delegate { MoveMonths(1); };
			Controls.Add(_previous);
			Controls.Add(_next);
			PlaceButtons();
		}

		#region Properties set by the hosting form

		public bool AllowAutoScroll { get; set; }
		public bool AllowInplaceCreate { get; set; }
		public bool AllowInplaceEdit { get; set; }
		public bool DelayInplaceEdit { get; set; }
		public bool DragItemsOnDisabledAreas { get; set; }
		public bool EnableDragCreate { get; set; }
		public bool EnsureVisibleSelection { get; set; }
		public bool StartEditAfterModify { get; set; }
		public int ButtonOffset { get; set; }
		public int ButtonSize { get; set; }
		public int HScrollerSmallChange { get; set; }
		public int HScrollPos { get; set; }
		public int VScrollerSmallChange { get; set; }
		public int VScrollPos { get; set; }
		public int ItemScroll { get; set; }
		public int MinItemLength { get; set; }
		public string ContactNameFormat { get; set; }
		public Type InteractiveItemType { get; set; }
		public DayOfWeek FirstWeekendDay { get; set; }
		public DayOfWeek SecondWeekendDay { get; set; }

		public Schedule Schedule
		{
			get { return _schedule; }
			set { _schedule = value; Invalidate(); }
		}

		public CultureInfo Culture
		{
			get { return _culture; }
			set { _culture = value; Invalidate(); }
		}

		public ThemeType Theme
		{
			get { return _theme; }
			set
			{
				if (_theme == value)
					return;
				_theme = value;
				if (ThemeChanged != null)
					ThemeChanged(this, EventArgs.Empty);
				Invalidate();
			}
		}

		// The shown month is the month of Date.
		public DateTime Date
		{
			get { return _date; }
			set
			{
				_date = value;
				_root = null;
				Invalidate();
			}
		}

		public DateTime EndDate
		{
			get { return _endDate; }
			set { _endDate = value; }
		}

		public DateStyleCollection DayStyles { get { return _dayStyles; } }
		public DateStyleCollection MonthStyles { get { return _monthStyles; } }
		public DayOfWeekStyleCollection DayOfWeekStyles { get { return _dayOfWeekStyles; } }
		public Selection Selection { get { return _selection; } }
		public ItemCollection ItemSelection { get { return _itemSelection; } }
		public MonthSettings MonthSettings { get { return _monthSettings; } }
		public MonthRangeSettings MonthRangeSettings { get { return _monthRangeSettings; } }
		public ListViewSettings ListViewSettings { get { return _listViewSettings; } }
		public TimetableSettings TimetableSettings { get { return _timetableSettings; } }
		public ResourceViewSettings ResourceViewSettings { get { return _resourceViewSettings; } }
		public ItemSettings ItemSettings { get { return _itemSettings; } }
		public CellSettings CellSettings { get { return _cellSettings; } }
		public ContactCollection Contacts { get { return _contacts; } }
		public ResourceCollection Resources { get { return _resources; } }
		public LocationCollection Locations { get { return _locations; } }
		public TaskCollection Tasks { get { return _tasks; } }
		public ImageList ImageList { get; set; }
		public Color ColorKey { get; set; }
		public GroupType GroupType { get; set; }

		// Images the item viewer draws by name, e.g. "Recurrence".
		internal Hashtable Images { get { return _images; } }

		public event DateChangedEventHandler VisibleDateChanged;
		public event EventHandler ThemeChanged;
		public event EventHandler<CustomDrawArgs> Draw;
		public event ItemEventHandler ItemCreated;
		public event ItemModifiedEventHandler ItemModified;
		public event ItemEventHandler ItemModificationCanceled;
		public event ItemEventHandler ItemListLaneChanged;

		#endregion

		#region Visible month

		private static DateTime FirstOfMonth(DateTime date)
		{
			return new DateTime(date.Year, date.Month, 1);
		}

		private bool ShowsPaddingDays
		{
			get { return _monthSettings.ShowPaddingDays == State.Enabled; }
		}

		// The first day of the six-week grid, on the culture's first day of the week.
		private DateTime GridStart
		{
			get
			{
				DateTime first = FirstOfMonth(_date);
				int offset = ((int)first.DayOfWeek - (int)GetFormatInfo().FirstDayOfWeek + 7) % 7;
				return first.AddDays(-offset);
			}
		}

		public DateTime GetFirstVisibleDate()
		{
			return ShowsPaddingDays ? GridStart : FirstOfMonth(_date);
		}

		// The day after the last shown day.
		public DateTime GetLastVisibleDate()
		{
			return ShowsPaddingDays ? GridStart.AddDays(42) : FirstOfMonth(_date).AddMonths(1);
		}

		// The month buttons move Date and EndDate by whole months and report the move.
		private void MoveMonths(int months)
		{
			DateTime old = _date;
			Date = _date.AddMonths(months);
			EndDate += _date - old;
			RaiseVisibleDateChanged(old, _date);
		}

		internal DateTime GetFirstDate() { return FirstOfMonth(_date); }
		internal DateTime GetLastDate() { return FirstOfMonth(_date).AddMonths(1); }

		internal void RaiseVisibleDateChanged(DateTime oldDate, DateTime newDate)
		{
			if (VisibleDateChanged != null)
				VisibleDateChanged(this, new DateChangedEventArgs(oldDate, newDate));
		}

		// The cell of the shown month, made when first asked for; the stand-in paints without it.
		internal Cell Root
		{
			get
			{
				if (_root == null)
					_root = new MonthCell(this, null, ClientRectangle, FirstOfMonth(_date));
				return _root;
			}
		}

		internal Rectangle GetElementBounds(CalendarElement element, int index)
		{
			return Root.GetElementRectangle(element, index);
		}

		// Only the single-month view is shown: no list or timetable columns.
		internal bool IsVirtualListView
		{
			get { return false; }
		}

		internal int GetTimetableTotalColumns()
		{
			return _timetableSettings.Dates.Count;
		}

		internal int GetTimetableRealVisibleColumns()
		{
			return Math.Min(_timetableSettings.VisibleColumns, _timetableSettings.Dates.Count);
		}

		internal CalendarView CurrentView
		{
			// Always SingleMonth in this stub, unlike the library's Calendar, which can show other
			// views through CurrentView, such as MonthRange, List, Timetable and ResourceView.
			// Only the month grid is laid out here.
			get { return CalendarView.SingleMonth; }
		}

		internal Theme GetTheme()
		{
			return MindFusion.Scheduling.Compact.Theme.FromType(_theme);
		}

		internal DateTimeFormatInfo GetFormatInfo()
		{
			return _culture.DateTimeFormat;
		}

		internal int GetWeekOfYear(DateTime date)
		{
			DateTimeFormatInfo info = GetFormatInfo();
			return info.Calendar.GetWeekOfYear(date, info.CalendarWeekRule, info.FirstDayOfWeek);
		}

		internal int GetMonthsInYear(int year)
		{
			return GetFormatInfo().Calendar.GetMonthsInYear(year);
		}

		internal string FormatWeekHeader(string format, int weekNumber, DateTime weekStart, DateTime weekEnd)
		{
			return string.Format(GetFormatInfo(), format == "" ? "{0}" : format, weekNumber, weekStart, weekEnd);
		}

		internal bool IsRightToLeft
		{
			get { return RightToLeft == System.Windows.Forms.RightToLeft.Yes; }
		}

		#endregion

		#region Drawing and mouse

		private Rectangle DayBounds(int index)
		{
			Rectangle grid = Rectangle.FromLTRB(0, HeaderHeight + DayNamesHeight, ClientSize.Width, ClientSize.Height);
			int column = index % 7, row = index / 7;
			int x0 = grid.Left + grid.Width * column / 7, x1 = grid.Left + grid.Width * (column + 1) / 7;
			int y0 = grid.Top + grid.Height * row / 6, y1 = grid.Top + grid.Height * (row + 1) / 6;
			return Rectangle.FromLTRB(x0, y0, x1, y1);
		}

		private bool IsShown(DateTime day)
		{
			return day >= GetFirstVisibleDate() && day < GetLastVisibleDate();
		}

		// The last added style that covers the day wins.
		private DateStyle StyleOf(DateTime day)
		{
			for (int i = _dayStyles.Count - 1; i >= 0; i--)
				if (_dayStyles[i].From <= day && day <= _dayStyles[i].To)
					return _dayStyles[i];
			return null;
		}

		/// <summary>
		/// Paints only the title, the day names and the day numbers. The library's Calendar also
		/// draws the schedule's items in its cells, but this stub never paints them. It does not
		/// raise Draw while painting either: Draw fires only when RaiseDraw is called.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.Clear(SystemColors.Window);
			DateTimeFormatInfo info = GetFormatInfo();
			StringFormat center = new StringFormat();
			center.Alignment = StringAlignment.Center;
			center.LineAlignment = StringAlignment.Center;

			Rectangle header = new Rectangle(0, 0, ClientSize.Width, HeaderHeight);
			g.FillRectangle(SystemBrushes.Control, header);
			g.DrawString(_date.ToString(_monthSettings.TitleFormat, info), Font, SystemBrushes.ControlText, header, center);

			for (int i = 0; i < 7; i++)
			{
				Rectangle rc = DayBounds(i);
				rc.Y = HeaderHeight;
				rc.Height = DayNamesHeight;
				DayOfWeek dow = (DayOfWeek)(((int)info.FirstDayOfWeek + i) % 7);
				g.DrawString(info.GetAbbreviatedDayName(dow), Font, SystemBrushes.GrayText, rc, center);
			}

			DateTime start = GridStart;
			for (int i = 0; i < 42; i++)
			{
				DateTime day = start.AddDays(i);
				if (!IsShown(day))
					continue;
				Rectangle rc = DayBounds(i);
				bool selected = _selection.ContainsDay(day);
				if (selected)
					g.FillRectangle(SystemBrushes.Highlight, rc);
				DateStyle style = StyleOf(day);
				Font font = style != null && style.Style.HeaderFont != null ? style.Style.HeaderFont : Font;
				System.Drawing.Brush text = selected ? SystemBrushes.HighlightText :
					day.Month == _date.Month ? SystemBrushes.WindowText : SystemBrushes.GrayText;
				g.DrawString(day.Day.ToString(info), font, text, rc, center);
				if (day == DateTime.Today)
					g.DrawRectangle(SystemPens.Highlight, rc.X, rc.Y, rc.Width - 1, rc.Height - 1);
			}
			center.Dispose();
			base.OnPaint(e);
		}

		protected override void OnResize(EventArgs e)
		{
			_root = null;
			PlaceButtons();
			base.OnResize(e);
		}

		private void PlaceButtons()
		{
			if (_previous == null)
				return;
			int size = ButtonSize > 0 ? ButtonSize : HeaderHeight - 2 * ButtonOffset;
			_previous.Bounds = new Rectangle(ButtonOffset, ButtonOffset, size, size);
			_next.Bounds = new Rectangle(ClientSize.Width - ButtonOffset - size, ButtonOffset, size, size);
		}

		// The shown day under a point, or DateTime.MinValue.
		private DateTime DayAt(Point point)
		{
			DateTime start = GridStart;
			for (int i = 0; i < 42; i++)
				if (DayBounds(i).Contains(point) && IsShown(start.AddDays(i)))
					return start.AddDays(i);
			return DateTime.MinValue;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			Focus();
			DateTime day = DayAt(e.Location);
			_clickedDay = day != DateTime.MinValue;
			if (_clickedDay)
				_selection.Set(day);
			base.OnMouseDown(e);
		}

		// Click is raised only for a click on a day, which Selection then holds.
		protected override void OnClick(EventArgs e)
		{
			if (_clickedDay)
				base.OnClick(e);
			_clickedDay = false;
		}

		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData)
			{
				case Keys.Left:
				case Keys.Right:
				case Keys.Up:
				case Keys.Down:
				case Keys.Return:
					return true;
			}
			return base.IsInputKey(keyData);
		}

		internal bool ShouldRaiseDraw()
		{
			return Draw != null;
		}

		internal bool ShouldRaiseDraw(Item item)
		{
			return Draw != null;
		}

		internal void RaiseDraw(CustomDrawElements element, Style style, Rectangle bounds, string text,
			GraphicsEx graphics, int index = 0, DateTime date = default(DateTime), TimeSpan startTime = default(TimeSpan),
			TimeSpan endTime = default(TimeSpan), Item item = null, Resource resource = null)
		{
			if (Draw != null)
				Draw(this, new CustomDrawArgs(element, style, bounds, text, graphics, index, date, startTime, endTime, item, resource));
		}

		#endregion

		#region Items and resources for the cells and tools

		// The schedule's items, occurrences included, between two times that involve reference.
		internal SortedList GetAllItems(DateTime from, DateTime to, Resource reference, IComparer comparer)
		{
			ItemCollection items;
			if (reference is Contact)
				items = _schedule.GetAllItems(from, to, (Contact)reference);
			else if (reference is Location)
				items = _schedule.GetAllItems(from, to, (Location)reference);
			else if (reference is Task)
				items = _schedule.GetAllItems(from, to, (Task)reference);
			else if (reference != null)
				items = _schedule.GetAllItems(from, to, reference);
			else
				items = _schedule.GetAllItems(from, to);
			SortedList result = new SortedList(comparer);
			foreach (Item item in items)
				if (!result.ContainsKey(item))
					result.Add(item, item);
			return result;
		}

		internal ItemAttachedData GetItemData(Item item)
		{
			ItemAttachedData data = _itemData[item] as ItemAttachedData;
			if (data == null)
			{
				data = new ItemAttachedData();
				_itemData[item] = data;
			}
			return data;
		}

		internal int GetItemListLane(Item item)
		{
			return GetItemData(item).ListLane;
		}

		internal int GetMaxListLane(DateTime from, DateTime to)
		{
			int max = 0;
			foreach (Item item in _schedule.GetAllItems(from, to))
				max = Math.Max(max, GetItemData(item).ListLane);
			return max;
		}

		// The lanes the layout gave the items become their own.
		internal void FixateLanePositions()
		{
			foreach (ItemAttachedData data in _itemData.Values)
				data.ListLane = data.ActualListLane;
		}

		internal void ForceTopPriority(Item[] items)
		{
			int top = 0;
			foreach (ItemAttachedData data in _itemData.Values)
				top = Math.Max(top, data.ForcePriority);
			foreach (Item item in items)
				GetItemData(item).ForcePriority = top + 1;
		}

		internal GroupType RealGroupType
		{
			get { return GroupType; }
		}

		internal string GetResourceName(Resource resource)
		{
			return resource == null ? "" : resource.Name;
		}

		internal CustomBrushes GetResourceBrushes(Resource resource)
		{
			return resource == null ? new CustomBrushes() : resource.CustomBrushes;
		}

		// The selection is one set of dates shared by every resource.
		internal bool IsResourceSelected(Resource resource)
		{
			return true;
		}

		internal void SetResourceToHitTestInfo(HitTestInfo info, Resource resource)
		{
			info.Resource = resource;
			info.Contact = resource as Contact;
			info.Location = resource as Location;
			info.Task = resource as Task;
		}

		// The stand-in runs no item tools: no action is in progress and no time is blocked.
		internal bool CheckItemToolAction(ItemToolAction action)
		{
			return false;
		}

		internal bool IsModifyingItem()
		{
			return false;
		}

		internal bool IsZoneDead(DateTime start, DateTime end)
		{
			return false;
		}

		internal bool ConfirmItemModify(Item item, ref DateTime start, ref DateTime end, ref int lane,
			Resource resource, bool resizeStart, bool resizeEnd)
		{
			return true;
		}

		internal void RaiseItemCreated(Item item)
		{
			if (ItemCreated != null)
				ItemCreated(this, new ItemEventArgs(item));
		}

		internal void RaiseItemModified(Item item, DateTime oldStart, DateTime oldEnd, ResourceCollection involved,
			bool resizeStart, bool resizeEnd)
		{
			if (ItemModified != null)
				ItemModified(this, new ItemModifiedEventArgs(item, oldStart, oldEnd));
		}

		internal void RaiseItemModificationCanceled(Item item)
		{
			if (ItemModificationCanceled != null)
				ItemModificationCanceled(this, new ItemEventArgs(item));
		}

		internal void RaiseItemListLaneChanged(Item item)
		{
			if (ItemListLaneChanged != null)
				ItemListLaneChanged(this, new ItemEventArgs(item));
		}

		internal void OnItemStructureChanged()
		{
			Invalidate();
		}

		// The stand-in has no in-place editor.
		internal void StartInplaceEdit(Item item) { }
		internal void StartDelayedInplaceEdit(Point mouse) { }
		internal void AbortDelayedInplaceEdit() { }
		internal void EndInplaceEdit(bool accept) { }

		internal void Update(UpdateType type, CellTypes cells)
		{
			Invalidate();
		}

		internal void UpdateView()
		{
			Invalidate();
		}

		#endregion
	}

	// The selected time as start/end pairs in one flat list; a selected day is [day, day + 1).
	public class Selection
	{
		private ArrayList _ranges = new ArrayList();
		private Style _selectedElementsStyle = new Style();

		internal event EventHandler Changed;

		public ArrayList Ranges
		{
			get { return _ranges; }
		}

		public SelectionStyle Style { get; set; }

		// The pen of the focus frame around selected cells.
		public Pen Pen
		{
			get { return SystemPens.Highlight; }
		}

		public Style SelectedElementsStyle
		{
			get { return _selectedElementsStyle; }
			set { _selectedElementsStyle = value; }
		}

		public void Set(DateTime date)
		{
			_ranges.Clear();
			_ranges.Add(date.Date);
			_ranges.Add(date.Date.AddDays(1));
			OnChanged();
		}

		public void Remove(DateTime date)
		{
			for (int i = 0; i < _ranges.Count; i += 2)
			{
				if ((DateTime)_ranges[i] == date.Date)
				{
					_ranges.RemoveRange(i, 2);
					OnChanged();
					return;
				}
			}
		}

		public bool ContainsAny(DateTime start, DateTime end)
		{
			for (int i = 0; i < _ranges.Count; i += 2)
				if ((DateTime)_ranges[i] < end && start < (DateTime)_ranges[i + 1])
					return true;
			return false;
		}

		public bool ContainsDay(DateTime day)
		{
			return ContainsAny(day.Date, day.Date.AddDays(1));
		}

		private void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}
}
