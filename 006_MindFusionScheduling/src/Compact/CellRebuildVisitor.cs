/*
 * Each Visit method checks whether its cell kind is in the flag mask given to the constructor and,
 * if so, calls Rebuild on that cell. The visitor keeps no other state and does not walk child
 * cells itself. Whatever calls the Visit methods decides which cells are reached.
 */
namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Rebuilds the specified cell types.
	/// </summary>
	internal class CellRebuildVisitor : ICellVisitor
	{
		/// <summary>
		/// Flag mask of cell kinds to rebuild. It is set once in the constructor, so one instance
		/// applies the same filter to every cell it visits.
		/// </summary>
		private CellTypes _types;

		/// <summary>
		/// Initializes a new instance of the CellRebuildVisitor class.
		/// </summary>
		/// <param name="types">The cell types to work with.</param>
		public CellRebuildVisitor(CellTypes types)
		{
			_types = types;
		}

		#region ICellVisitor interface implementation

		public void VisitUnitCell(UnitCell cell)
		{
			// A nonzero intersection means the kind is selected. For example, a mask of UnitCell
			// combined with MonthCell rebuilds here and in VisitMonthCell, while VisitYearCell
			// does nothing.
			if ((_types & CellTypes.UnitCell) > 0)
				cell.Rebuild();
		}

		public void VisitPaddingDayCell(PaddingDayCell cell)
		{
			if ((_types & CellTypes.PaddingDayCell) > 0)
				cell.Rebuild();
		}

		public void VisitMonthCell(MonthCell cell)
		{
			if ((_types & CellTypes.MonthCell) > 0)
				cell.Rebuild();
		}

		public void VisitCalendarCell(CalendarCell cell)
		{
			if ((_types & CellTypes.CalendarCell) > 0)
				cell.Rebuild();
		}

		public void VisitMultiCalendarCell(MultiCalendarCell cell)
		{
			if ((_types & CellTypes.MultiCalendarCell) > 0)
				cell.Rebuild();
		}

		public void VisitYearCell(YearCell cell)
		{
			if ((_types & CellTypes.YearCell) > 0)
				cell.Rebuild();
		}

		public void VisitListCell(ListCell cell)
		{
			if ((_types & CellTypes.ListCell) > 0)
				cell.Rebuild();
		}

		public void VisitScheduleCell(ScheduleCell cell)
		{
			if ((_types & CellTypes.ScheduleCell) > 0)
				cell.Rebuild();
		}

		public void VisitScheduleColumnCell(ScheduleColumnCell cell)
		{
			if ((_types & CellTypes.ScheduleColumnCell) > 0)
				cell.Rebuild();
		}

		public void VisitResourceViewCell(ResourceViewCell cell)
		{
			if ((_types & CellTypes.ResourceViewCell) > 0)
				cell.Rebuild();
		}

		public void VisitResourceRowCell(ResourceRowCell cell)
		{
			if ((_types & CellTypes.ResourceRowCell) > 0)
				cell.Rebuild();
		}

		public void VisitListColumnCell(ListColumnCell cell)
		{
			if ((_types & CellTypes.ListColumnCell) > 0)
				cell.Rebuild();
		}
		#endregion
	}
}
