// Stands in for the cell tree of the scheduling library's Calendar control: the Cell base that
// MonthCell, UnitCell, ListColumnCell and ResourceRowCell derive from, its interface, the
// visitor, the child collection and the container cells that the visitors name. Child bounds are
// relative to the parent cell.
using System;
using System.Collections;
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal interface ICell
	{
		Calendar Calendar { get; }
		ICell Parent { get; }
		Rectangle Bounds { get; set; }
		Point ScrollPosition { get; set; }
		IList Children { get; }
		Orientation Orientation { get; }
		int RowCount { get; }
		int ColumnCount { get; }
		int VisibleRowCount { get; }
		int VisibleColumnCount { get; }
		void Draw(DrawContext context);
		bool IsVisible(ICell child);
		void HitTest(Point point, HitTestInfo info);
		void UpdateBounds();
		DateTime GetFirstDate();
		DateTime GetLastDate();
		DateTime GetFirstVisibleDate();
		DateTime GetLastVisibleDate();
		void Accept(ICellVisitor visitor);
	}

	internal interface ICellVisitor
	{
		void VisitUnitCell(UnitCell cell);
		void VisitPaddingDayCell(PaddingDayCell cell);
		void VisitMonthCell(MonthCell cell);
		void VisitCalendarCell(CalendarCell cell);
		void VisitMultiCalendarCell(MultiCalendarCell cell);
		void VisitYearCell(YearCell cell);
		void VisitListCell(ListCell cell);
		void VisitScheduleCell(ScheduleCell cell);
		void VisitScheduleColumnCell(ScheduleColumnCell cell);
		void VisitResourceViewCell(ResourceViewCell cell);
		void VisitResourceRowCell(ResourceRowCell cell);
		void VisitListColumnCell(ListColumnCell cell);
	}

	internal class CellCollection : CollectionBase
	{
		public void Add(Cell cell)
		{
			List.Add(cell);
		}

		public int IndexOf(ICell cell)
		{
			return List.IndexOf(cell);
		}

		public Cell this[int index]
		{
			get { return (Cell)List[index]; }
		}

		public Cell First
		{
			get { return this[0]; }
		}

		public Cell Last
		{
			get { return this[Count - 1]; }
		}
	}

	internal abstract class Cell : ICell
	{
		private Calendar _calendar;
		private ICell _parent;
		private Rectangle _bounds;
		private static readonly IList NoChildren = ArrayList.ReadOnly(new ArrayList());

		protected Cell(Calendar calendar, ICell parent)
		{
			_calendar = calendar;
			_parent = parent;
		}

		public Calendar Calendar
		{
			get { return _calendar; }
		}

		public ICell Parent
		{
			get { return _parent; }
		}

		// Setting the bounds lays the cell out again.
		public Rectangle Bounds
		{
			get { return _bounds; }
			set
			{
				_bounds = value;
				UpdateBounds();
			}
		}

		// How far the children are scrolled, in rows (Y) and columns (X).
		public virtual Point ScrollPosition { get; set; }

		// The cell's own area in its own coordinates.
		public Rectangle ClientBounds
		{
			get { return new Rectangle(Point.Empty, _bounds.Size); }
		}

		// Converts rc from the coordinates of cell to those of the root.
		public static Rectangle ToGlobal(ICell cell, Rectangle rc)
		{
			for (ICell c = cell; c != null; c = c.Parent)
				rc.Offset(c.Bounds.Location);
			return rc;
		}

		public virtual Rectangle HeaderBounds { get { return Rectangle.Empty; } }
		public virtual Rectangle ContentsBounds { get { return ClientBounds; } }
		public virtual IList Children { get { return NoChildren; } }
		public virtual Orientation Orientation { get { return Orientation.Unspecified; } }
		public virtual int RowCount { get { return 1; } }
		public virtual int ColumnCount { get { return 1; } }
		public virtual int VisibleRowCount { get { return RowCount; } }
		public virtual int VisibleColumnCount { get { return ColumnCount; } }

		// Draws the visible children, each moved to its place in this cell.
		public virtual void Draw(DrawContext context)
		{
			foreach (ICell child in Children)
			{
				if (!IsVisible(child))
					continue;
				context.Target.TranslateTransform(child.Bounds.X, child.Bounds.Y);
				child.Draw(BuildContext(child, context));
				context.Target.TranslateTransform(-child.Bounds.X, -child.Bounds.Y);
			}
		}

		public virtual bool IsVisible(ICell child)
		{
			return true;
		}

		protected virtual DrawContext BuildContext(ICell child, DrawContext context)
		{
			return context;
		}

		public virtual Rectangle GetElementRectangle(CalendarElement element, int index)
		{
			return Rectangle.Empty;
		}

		public virtual void HitTest(Point point, HitTestInfo info)
		{
			foreach (ICell child in Children)
			{
				if (!IsVisible(child) || !child.Bounds.Contains(point))
					continue;
				child.HitTest(new Point(point.X - child.Bounds.X, point.Y - child.Bounds.Y), info);
				if (info.ShouldStop)
					return;
			}
		}

		public virtual void GetVisibleItems(ItemCollection result)
		{
			foreach (ICell child in Children)
				if (IsVisible(child))
					((Cell)child).GetVisibleItems(result);
		}

		public virtual Rectangle GetItemRectangle(Item item)
		{
			foreach (ICell child in Children)
			{
				Rectangle rc = ((Cell)child).GetItemRectangle(item);
				if (!rc.IsEmpty)
					return rc;
			}
			return Rectangle.Empty;
		}

		public abstract void Accept(ICellVisitor visitor);

		public virtual void UpdateBounds()
		{
			UpdateChildren(false);
		}

		protected void UpdateChildren()
		{
			UpdateChildren(false);
		}

		protected virtual void UpdateChildren(bool fromScroll)
		{
			foreach (ICell child in Children)
				if (IsVisible(child))
					child.UpdateBounds();
		}

		public virtual void Rebuild()
		{
		}

		public virtual DateTime GetFirstDate() { return DateTime.MinValue; }
		public virtual DateTime GetLastDate() { return DateTime.MinValue; }
		public virtual DateTime GetFirstEndDate() { return GetLastDate(); }
		public virtual DateTime GetLastStartDate() { return GetFirstDate(); }
		public virtual DateTime GetFirstVisibleDate() { return GetFirstDate(); }
		public virtual DateTime GetLastVisibleDate() { return GetLastDate(); }

		public virtual bool EnsureVisible(DateTime date, Resource resource, Item item)
		{
			return false;
		}

		public virtual void OverrideVisibleRange(int rows, int columns)
		{
		}
	}

	// Containers of the views that the visitors name; the Calendar stand-in builds none of them.
	internal class CalendarCell : Cell
	{
		public CalendarCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitCalendarCell(this); }
	}

	internal class MultiCalendarCell : Cell
	{
		public MultiCalendarCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitMultiCalendarCell(this); }
	}

	internal class YearCell : Cell
	{
		public YearCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitYearCell(this); }
	}

	internal class ListCell : Cell
	{
		public ListCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitListCell(this); }
	}

	internal class ScheduleCell : Cell
	{
		public ScheduleCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitScheduleCell(this); }
	}

	internal class ScheduleColumnCell : Cell
	{
		public ScheduleColumnCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitScheduleColumnCell(this); }
	}

	internal class ResourceViewCell : Cell
	{
		public ResourceViewCell(Calendar calendar, ICell parent) : base(calendar, parent) { }
		public override void Accept(ICellVisitor visitor) { visitor.VisitResourceViewCell(this); }

		// The time under a point of the row area, spread evenly over the visible dates.
		public DateTime GetTimeFromPoint(Point point)
		{
			DateTime first = GetFirstVisibleDate();
			long span = (GetLastVisibleDate() - first).Ticks;
			if (Bounds.Width <= 0)
				return first;
			return first.AddTicks(span * point.X / Bounds.Width);
		}
	}
}
