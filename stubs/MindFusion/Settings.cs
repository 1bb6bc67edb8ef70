// Stands in for the view settings of the scheduling library's Calendar that the partial copy
// reads (month, list, week range, timetable, resource view and its timeline): plain values with
// fixed defaults; the stand-in Calendar draws the single-month view only.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MindFusion.Scheduling.Compact
{
	public enum DayOfWeekFormat { SingleLetter, Abbreviated, Full }

	public sealed class MonthSettings : ViewSettings
	{
		private Style _style = new Style();
		private Style _paddingDaysStyle = new Style();
		private State _showPaddingDays = State.Enabled;

		internal MonthSettings(Calendar calendar) : base(calendar)
		{
			ContentsMargin = 0;
			DaySpacing = 0;
			Margin = 0;
			MainHeaderHeight = 20;
			SubHeaderHeight = 16;
			WeekNumbersHeaderWidth = 0;
			HeaderSpacing = 0;
			HeaderStyle = MonthHeaderStyles.Title | MonthHeaderStyles.PreviousButton | MonthHeaderStyles.NextButton;
			CellLayout = MonthCellLayout.Grid;
			WeekHeaderStyle = MonthWeekHeaderStyle.None;
			WeekHeaderFormat = "";
			TitleFormat = "MMMM yyyy";
			DayOfWeekFormat = DayOfWeekFormat.Abbreviated;
			ShowDayOfWeek = State.Enabled;
		}

		public override Style Style
		{
			get { return _style; }
			set { _style = value; OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All); }
		}

		public Style PaddingDaysStyle
		{
			get { return _paddingDaysStyle; }
			set { _paddingDaysStyle = value; }
		}

		// Whether the days of the previous and next months that fill the first and last weeks show.
		public State ShowPaddingDays
		{
			get { return _showPaddingDays; }
			set
			{
				_showPaddingDays = value;
				OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All);
			}
		}

		public int LeadingWeekCount { get; set; }
		public int TrailingWeekCount { get; set; }
		public State ShowDayOfWeek { get; set; }
		public int ContentsMargin { get; set; }
		public int DaySpacing { get; set; }
		public int Margin { get; set; }
		public int MainHeaderHeight { get; set; }
		public int SubHeaderHeight { get; set; }
		public int WeekNumbersHeaderWidth { get; set; }
		public int HeaderSpacing { get; set; }
		public MonthHeaderStyles HeaderStyle { get; set; }
		public MonthCellLayout CellLayout { get; set; }
		public MonthWeekHeaderStyle WeekHeaderStyle { get; set; }
		public string WeekHeaderFormat { get; set; }
		public string TitleFormat { get; set; }
		public DayOfWeekFormat DayOfWeekFormat { get; set; }

		internal override Orientation Layout
		{
			get { return Orientation.Horizontal; }
		}

		// Not called: the stand-in Calendar leaves the keys to its host.
		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}

	public sealed class ListViewSettings : ViewSettings
	{
		private Style _style = new Style();

		internal ListViewSettings(Calendar calendar) : base(calendar)
		{
			CellSettings = new CellSettings(calendar, CellSettingsType.List);
			GroupHeaderStyle = new Style();
			Orientation = Orientation.Vertical;
			ItemOrientation = Orientation.Horizontal;
			NumberOfCells = 7;
			CellUnits = TimeUnit.Day;
			ScrollStep = 1;
			ShowNavigationButtons = State.Disabled;
			ShowGroupHeader = State.Disabled;
			EnableSnapping = State.Enabled;
			FreeDrag = State.Disabled;
			SnapUnit = TimeUnit.Day;
		}

		public override Style Style
		{
			get { return _style; }
			set { _style = value; }
		}

		public CellSettings CellSettings { get; private set; }
		public Style GroupHeaderStyle { get; set; }
		public Orientation Orientation { get; set; }
		public Orientation ItemOrientation { get; set; }
		public int NumberOfCells { get; set; }
		public TimeUnit CellUnits { get; set; }
		public int CellSpacing { get; set; }
		public int ScrollStep { get; set; }
		public int GroupHeaderSize { get; set; }
		public int TotalLaneCount { get; set; }
		public State ShowNavigationButtons { get; set; }
		public State ShowGroupHeader { get; set; }
		public State EnableSnapping { get; set; }
		public State FreeDrag { get; set; }
		public TimeUnit SnapUnit { get; set; }
		public MindFusion.Drawing.Brush OddWeeksBrush { get; set; }
		public MindFusion.Drawing.Brush EvenWeeksBrush { get; set; }

		public bool IsVertical
		{
			get { return Orientation == Orientation.Vertical; }
		}

		public bool IsHorizontal
		{
			get { return Orientation == Orientation.Horizontal; }
		}

		// All cells are shown at once.
		internal int RealVisibleCells
		{
			get { return NumberOfCells; }
		}

		internal override Orientation Layout
		{
			get { return Orientation; }
		}

		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}

	public sealed class WeekRangeSettings : ViewSettings
	{
		private Style _style = new Style();

		internal WeekRangeSettings(Calendar calendar) : base(calendar)
		{
		}

		public override Style Style
		{
			get { return _style; }
			set { _style = value; }
		}

		internal override Orientation Layout
		{
			get { return Orientation.Horizontal; }
		}

		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}

	public sealed class TimetableSettings : ViewSettings
	{
		private Style _style = new Style();
		private DateCollection _dates = new DateCollection();

		internal TimetableSettings(Calendar calendar) : base(calendar)
		{
			Orientation = Orientation.Vertical;
			CellTime = TimeSpan.FromMinutes(30);
			SnapInterval = TimeSpan.FromMinutes(30);
			ScrollStep = 1;
			MinItemSize = 1;
			MinColumnSize = 20;
			VisibleColumns = 1;
			ColumnBandSize = 3;
			ShowPadding = State.Enabled;
			EnableCollisions = State.Enabled;
			EnableSnapping = State.Enabled;
			EnableDayItems = State.Enabled;
			EnableAutoDayChange = State.Disabled;
			ShowNavigationButtons = State.Disabled;
			ShowItemSpans = State.Disabled;
		}

		public override Style Style
		{
			get { return _style; }
			set { _style = value; }
		}

		public DateCollection Dates
		{
			get { return _dates; }
		}

		public Orientation Orientation { get; set; }
		public TimeSpan CellTime { get; set; }
		public TimeSpan SnapInterval { get; set; }
		// Minutes from midnight to the first shown cell.
		public int StartTime { get; set; }
		public int ScrollStep { get; set; }
		public int MinItemSize { get; set; }
		public int MinColumnSize { get; set; }
		public int VisibleColumns { get; set; }
		public int ColumnBandSize { get; set; }
		public State ShowPadding { get; set; }
		public State EnableCollisions { get; set; }
		public State EnableSnapping { get; set; }
		public State EnableDayItems { get; set; }
		public State EnableAutoDayChange { get; set; }
		public State ShowNavigationButtons { get; set; }
		public State ShowItemSpans { get; set; }
		internal ItemToolAction ExpandActiveItemOn { get; set; }

		public bool IsVertical
		{
			get { return Orientation == Orientation.Vertical; }
		}

		internal override Orientation Layout
		{
			get { return Orientation; }
		}

		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}

	public sealed class TimelineSettings
	{
		public TimelineSettings()
		{
			Unit = TimeUnit.Day;
			UnitCount = 1;
		}

		public TimeUnit Unit { get; set; }
		public int UnitCount { get; set; }
	}

	public sealed class ResourceViewSettings : ViewSettings
	{
		private Style _style = new Style();

		internal ResourceViewSettings(Calendar calendar) : base(calendar)
		{
			BottomTimelineSettings = new TimelineSettings();
			WeekendStyle = new Style();
			ViewStyle = ResourceViewStyle.Lanes;
			CellSize = 40;
			SnapUnitCount = 1;
			ShowResourceDuration = State.Disabled;
			ResourceResizeMethod = ResourceResizeMethod.ItemBounds;
			LaneSize = 20;
			RowHeaderSize = 60;
			SnapUnit = TimeUnit.Day;
			GridStyle = LineStyle.Solid;
			InnerGridStyle = LineStyle.Solid;
			ShowPaddingDates = State.Enabled;
		}

		public override Style Style
		{
			get { return _style; }
			set { _style = value; }
		}

		public TimelineSettings BottomTimelineSettings { get; private set; }
		public Style WeekendStyle { get; set; }
		public ResourceViewStyle ViewStyle { get; set; }
		public int CellSize { get; set; }
		public int SnapUnitCount { get; set; }
		public State ShowResourceDuration { get; set; }
		public ResourceResizeMethod ResourceResizeMethod { get; set; }
		public int LaneSize { get; set; }
		public int RowHeaderSize { get; set; }
		public int CellOffset { get; set; }
		public TimeUnit SnapUnit { get; set; }
		public LineStyle GridStyle { get; set; }
		public LineStyle InnerGridStyle { get; set; }
		public State ShowPaddingDates { get; set; }
		public bool GroupRowHeader { get; set; }
		public bool ExpandableRows { get; set; }
		internal ItemToolAction ExpandActiveItemOn { get; set; }

		// Group rows have headers and expand only in the Group view style.
		internal bool RealGroupRowHeader
		{
			get { return ViewStyle == ResourceViewStyle.Group && GroupRowHeader; }
		}

		internal bool RealExpandableRows
		{
			get { return ViewStyle == ResourceViewStyle.Group && ExpandableRows; }
		}

		internal override Orientation Layout
		{
			get { return Orientation.Horizontal; }
		}

		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}
}
