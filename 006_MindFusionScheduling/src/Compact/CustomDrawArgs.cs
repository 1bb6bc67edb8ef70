using System;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Provides data for the schedule's CustomDraw event.
	/// </summary>
	public sealed class CustomDrawArgs : EventArgs
	{
		/// <summary>
		/// The element being drawn.
		/// </summary>
		public CustomDrawElements Element
		{
			get { return _element; }
		}

		/// <summary>
		/// The style used for drawing the element.
		/// </summary>
		public Style Style
		{
			get { return _style; }
		}

		/// <summary>
		/// Rectangle, in view coordinates, of the element
		/// that is being drawn.
		/// </summary>
		public Rectangle Bounds
		{
			get { return _bounds; }
		}

		/// <summary>
		/// String assigned to the item, day or resource, which is being drawn.
		/// </summary>
		public string Text
		{
			get { return _text; }
		}

		/// <summary>
		/// GraphicsEx object for drawing the element.
		/// </summary>
		public GraphicsEx Graphics
		{
			get { return _graphics; }
		}

		/// <summary>
		/// Index of the resource that is being drawn in
		/// the schedule.
		/// </summary>
		public int Index
		{
			get { return _index; }
		}

		/// <summary>
		/// The day whose header or cell is being drawn.
		/// </summary>
		public DateTime Date
		{
			get { return _date; }
		}

		/// <summary>
		/// The start time of the cell that is being drawn.
		/// </summary>
		public TimeSpan StartTime
		{
			get { return _startTime; }
		}

		/// <summary>
		/// The end time of the cell that is being drawn.
		/// </summary>
		public TimeSpan EndTime
		{
			get { return _endTime; }
		}

		/// <summary>
		/// The item that is being drawn.
		/// </summary>
		public Item Item
		{
			get { return _item; }
		}

		/// <summary>
		/// The resource whose header or cell is being drawn.
		/// </summary>
		public Resource Resource
		{
			get { return _resource; }
		}

		/// <summary>
		/// Built only inside the library; every value is read-only for handlers.
		/// </summary>
		internal CustomDrawArgs(CustomDrawElements element, Style style, Rectangle bounds, string text,
			GraphicsEx graphics, int index, DateTime date, TimeSpan startTime, TimeSpan endTime, Item item, Resource resource)
		{
			_element = element;
			_style = style;
			_bounds = bounds;
			_text = text;
			_graphics = graphics;
			// The resource index; which other values are meaningful depends on the element being
			// drawn.
			_index = index;
			_date = date;
			_startTime = startTime;
			_endTime = endTime;
			_item = item;
			_resource = resource;
		}

		private CustomDrawElements	_element;
		private Style				_style;
		private Rectangle			_bounds;
		private string				_text;
		private GraphicsEx			_graphics;
		private int					_index;
		private DateTime			_date;
        /// <summary>
        /// StartTime and EndTime are time-of-day offsets bounding the cell, separate from Date.
        /// </summary>
        private TimeSpan            _startTime;
		private TimeSpan			_endTime;
		private Item				_item;
		private Resource			_resource;
	}
}
