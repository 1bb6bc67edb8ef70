/*
 * Filters visitor calls by a flag mask of cell kinds, as the rebuild visitor does, but
 * recalculates bounds instead of rebuilding. Every selected Visit method goes through UpdateCell.
 * UpdateCell skips cells that their parent reports as not visible, then calls UpdateBounds.
 */
namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Updates the bounds of specified cell types.
	/// </summary>
	internal class CellUpdateVisitor : ICellVisitor
	{
		/// <summary>
		/// Mask of cell kinds whose bounds are updated; it is fixed at construction.
		/// </summary>
		private CellTypes _types;

		/// <summary>
		/// Initializes a new instance of the CellUpdateVisitor class.
		/// </summary>
		/// <param name="types">The cell types to work with.</param>
		public CellUpdateVisitor(CellTypes types)
		{
			_types = types;
		}

		#region ICellVisitor interface implementation

		public void VisitUnitCell(UnitCell cell)
		{
			// Cells whose kind is not in the mask are left untouched, and no visibility check is
			// made for them.
			if ((_types & CellTypes.UnitCell) > 0)
				UpdateCell(cell);
		}

		public void VisitPaddingDayCell(PaddingDayCell cell)
		{
			if ((_types & CellTypes.PaddingDayCell) > 0)
				UpdateCell(cell);
		}

		public void VisitMonthCell(MonthCell cell)
		{
			if ((_types & CellTypes.MonthCell) > 0)
				UpdateCell(cell);
		}

		public void VisitCalendarCell(CalendarCell cell)
		{
			if ((_types & CellTypes.CalendarCell) > 0)
				UpdateCell(cell);
		}

		public void VisitMultiCalendarCell(MultiCalendarCell cell)
		{
			if ((_types & CellTypes.MultiCalendarCell) > 0)
				UpdateCell(cell);
		}

		public void VisitYearCell(YearCell cell)
		{
			if ((_types & CellTypes.YearCell) > 0)
				UpdateCell(cell);
		}

		public void VisitListCell(ListCell cell)
		{
			if ((_types & CellTypes.ListCell) > 0)
				UpdateCell(cell);
		}

		public void VisitScheduleCell(ScheduleCell cell)
		{
			if ((_types & CellTypes.ScheduleCell) > 0)
				UpdateCell(cell);
		}

		public void VisitScheduleColumnCell(ScheduleColumnCell cell)
		{
			if ((_types & CellTypes.ScheduleColumnCell) > 0)
				UpdateCell(cell);
		}

		public void VisitResourceViewCell(ResourceViewCell cell)
		{
			if ((_types & CellTypes.ResourceViewCell) > 0)
				UpdateCell(cell);
		}

		public void VisitResourceRowCell(ResourceRowCell cell)
		{
			if ((_types & CellTypes.ResourceRowCell) > 0)
				UpdateCell(cell);
		}

		public void VisitListColumnCell(ListColumnCell cell)
		{
			if ((_types & CellTypes.ListColumnCell) > 0)
				UpdateCell(cell);
		}
		#endregion

		/// <summary>
		/// All Visit methods share this method, so the visibility rule lives in one place. A cell
		/// with no parent is always updated, because the visibility test needs a parent to ask.
		/// </summary>
		private void UpdateCell(ICell cell)
		{
			// Update bounds of the visible cells only.
			if (cell.Parent != null && !cell.Parent.IsVisible(cell))
				return;

			cell.UpdateBounds();
		}
	}
}
