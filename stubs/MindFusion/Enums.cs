// Stands in for the enumerations of the scheduling control library that the partial copy in
// 006_MindFusionScheduling uses but does not hold; members are the ones its files name.
using System;

namespace MindFusion.Drawing
{
	public enum TextAlignment { Unspecified = -1, TopLeft, MiddleCenter }

	public enum ImageAlignment { Unspecified = -1, None, Left, Top, Center }
}

namespace MindFusion.Scheduling
{
	public enum ShadowStyle { Unspecified = -1, None, Solid }

	public enum RecurrenceState { None, NoRecurrence = None, NotOccurrence = None, Master, Occurrence, Exception }

	public enum RecurrencePattern { Daily, Weekly, Monthly, Yearly, ByTimeInterval }

	public enum RecurrenceEnd { Never, NumOccurrences, EndDate }

	public enum DailyRecurrence { ByDayInterval, EveryWorkday, EveryWeekend }

	public enum MonthlyRecurrence { ByDayNumber, ByDayType }

	public enum YearlyRecurrence { SpecificDate, ByDayType }

	// First to Fourth are 0 to 3: Recurrence counts 1 + occurrence matching days.
	public enum Occurrence { First, Second, Third, Fourth, Last }

	// The specific days follow Sunday in DayOfWeek order: Recurrence takes day - Sunday.
	public enum DayOfWeekType { AnyDay, Workday, Weekend, Sunday, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday }

	[Flags]
	public enum DaysOfWeek
	{
		None = 0, Sunday = 1, Monday = 2, Tuesday = 4, Wednesday = 8, Thursday = 16, Friday = 32, Saturday = 64
	}

	public enum ReminderType { Leading, Absolute }
}

namespace MindFusion.Scheduling.Compact
{
	public enum CalendarView { SingleMonth, MonthRange, List, Timetable, ResourceView }

	// The Day view that the month header leaves without buttons is the single-day timetable.
	internal static class ViewType
	{
		internal const CalendarView Day = CalendarView.Timetable;
	}

	public enum GroupType
	{
		None, FilterByContacts, FilterByLocations, FilterByResources, FilterByTasks,
		GroupByContacts, GroupByLocations, GroupByResources, GroupByTasks
	}

	public enum CalendarElement { Cell, MonthWeek, ResourceViewCell, TimetableInfoHeader }

	public enum CellSettingsType { Calendar, List }

	[Flags]
	public enum CellTypes
	{
		Cell = 0x1, CalendarCell = 0x2, MultiCalendarCell = 0x4, MonthCell = 0x8, PaddingDayCell = 0x10,
		UnitCell = 0x20, Year = 0x40, YearCell = 0x80, ListCell = 0x100, ListColumnCell = 0x200,
		Schedule = 0x400, ScheduleCell = 0x800, ScheduleColumnCell = 0x1000, ResourceViewCell = 0x2000,
		ResourceRowCell = 0x4000, All = 0x7fff
	}

	[Flags]
	public enum HitTestResults
	{
		None = 0, Date = 0x1, MonthCell = 0x2, MonthHeader = 0x4, MonthWeekHeader = 0x8, MonthWeekHeaderCell = 0x10,
		ItemMove = 0x20, ItemMoveOnly = 0x40, ItemNoMove = 0x80, ItemResizeStart = 0x100, ItemResizeEnd = 0x200,
		MoreIcon = 0x400, LessIcon = 0x800, ResourceViewDate = 0x1000, ResourceViewExpandIcon = 0x2000,
		ResourceViewRowHeader = 0x4000
	}

	public enum CustomDrawElements
	{
		CalendarItem, ScheduleItem, CellHeader, CellContents, MonthMainHeader, MonthSubHeader, MonthSubHeaderCell,
		MonthContents, MonthWeekNumbersHeader, MonthWeekNumbersHeaderCell, ResourceViewCell, ResourceViewCellComplete,
		ResourceViewItem, ResourceViewRowHeader
	}
}
