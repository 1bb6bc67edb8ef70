/*
 * Lets the user drag to change how many timetable columns are visible. The first Update records
 * the starting mouse point and the current column size. Every later Update, and Complete, turns
 * the mouse offset along the layout axis into a new column size and a column count that fits the
 * contents bounds. Draw previews that count as separator lines. Only Complete writes the count
 * into the timetable settings, and Cancel does nothing, so an abandoned drag leaves the settings
 * untouched.
 */
using System;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary> This tool is used to change the number of visible columns </summary>
	internal sealed class ColumnResizeTool : ITool
	{
		private Calendar _calendar;
		private bool	_initialized;
		/// <summary>
		/// Pixel size of one column when the drag began, measured along the axis columns are laid
		/// out on.
		/// </summary>
		private	int		_initialSize;
		private	Point	_initialMouse;
		/// <summary>
		/// Preview column size in pixels after the count is rounded, so the separator lines Draw
		/// places always divide the contents evenly.
		/// </summary>
		private float	_newSize;
		private int		_newCount;
		private Point	_mouse;

        /// <summary> Create a new column resize tool </summary>
		public ColumnResizeTool(Calendar calendar)
		{
			_calendar = calendar;
			_initialized = false;
		}

        /// <summary> Update the tool </summary>
		public void Update(ToolInfo info)
		{
			// The first call captures the drag origin. Later calls only measure the mouse offset
			// from it.
			if (!_initialized)
			{
				_initialMouse = info.Mouse;
				_initialSize = 0;
				// Vertical timetables lay columns side by side across the width; horizontal ones
				// stack them down the height. Integer division truncates, so 700 pixels and 7
				// columns give 100.
				if (_calendar.TimetableSettings.IsVertical)
					_initialSize = _calendar.Root.ContentsBounds.Width / _calendar.GetTimetableRealVisibleColumns();
				else
					_initialSize = _calendar.Root.ContentsBounds.Height / _calendar.GetTimetableRealVisibleColumns();
				_initialized = true;
			}

			_mouse = info.Mouse;
			Update(false);
		}

        /// <summary> Cancel the tool </summary>
		public void Cancel()
		{
		}

        /// <summary> Complete the tool </summary>
		public void Complete(Point mouse)
		{
			_mouse = mouse;
			Update(true);
		}

        /// <summary> Draw the tool graphics </summary>
		public void Draw(GraphicsEx graphics)
		{
			Rectangle b = _calendar.Root.ContentsBounds;
			if (_calendar.TimetableSettings.IsVertical)
			{
				// Only the inner boundaries are drawn, so a count of 1 draws no lines.
				for (int i = 1; i < _newCount; i++)
				{
					int x = (int)Math.Round((double)(b.Left + i * _newSize));
					graphics.DrawLine(Pens.Black, x, b.Top, x, b.Bottom);
				}

			}
			else
			{
				for (int i = 1; i < _newCount; i++)
				{
					int y = (int)Math.Round((double)(b.Top + i * _newSize));
					graphics.DrawLine(Pens.Black, b.Left, y, b.Right, y);
				}
			}
		}

		/// <summary>
		/// Example: initial size 100, a drag of +40 pixels, and a width of 700 give size 140 and
		/// round(700/140) = 5 columns, each 140 pixels wide.
		/// </summary>
		private void Update(bool complete)
		{
			TimetableSettings s = _calendar.TimetableSettings;

			int currentSize = 0;
			if (s.IsVertical)
				currentSize = _initialSize + (_mouse.X - _initialMouse.X);
			else
				currentSize = _initialSize + (_mouse.Y - _initialMouse.Y);
			if (currentSize < s.MinColumnSize)
				currentSize = s.MinColumnSize;

			// The count is capped at the total column count and kept at least 1.
			if (currentSize <= 0)
				_newCount = _calendar.GetTimetableTotalColumns();
			else if (s.IsVertical)
				_newCount = (int)Math.Round((float)_calendar.Root.ContentsBounds.Width / (float)currentSize);
			else
				_newCount = (int)Math.Round((float)_calendar.Root.ContentsBounds.Height / (float)currentSize);

			int totalCount = _calendar.GetTimetableTotalColumns();
			if (_newCount > totalCount)
				_newCount = totalCount;
			if (_newCount < 1)
				_newCount = 1;

			if (s.IsVertical)
				_newSize = (float)_calendar.Root.ContentsBounds.Width / (float)_newCount;
			else
				_newSize = (float)_calendar.Root.ContentsBounds.Height / (float)_newCount;

			// Only the final call commits the count. Intermediate updates just refresh the
			// preview.
			if (complete)
				s.VisibleColumns = _newCount;
		}

        /// <summary> States whether the tool requires redrawing </summary>
		public bool RequiresRedraw
		{
			get
			{
				return true;
			}
		}
	}
}
