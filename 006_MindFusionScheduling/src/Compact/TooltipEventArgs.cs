using System;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Provides event arguments for the OnGetTooltip event.
	/// </summary>
	public class TooltipEventArgs : EventArgs
	{
		#region Private Methods
		/// <summary>
		/// Only the tooltip text can be changed by handlers; the element, resource and time are
		/// fixed when the arguments are created.
		/// </summary>
		internal TooltipEventArgs(
			CalendarElement element, string tooltip, Resource resource, DateTime time)
		{
			_element = element;
			_tooltip = tooltip;
			_resource = resource;
			_time = time;
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Gets the calendar element under the cursor. 
		/// </summary>
		public CalendarElement Element
		{
			get
			{
				return _element;
			}
		}

		/// <summary>
		/// Gets or sets the text of the tooltip.
		/// </summary>
		public string Tooltip
		{
			get
			{
				return _tooltip;
			}
			// A handler writes here to replace the text that will be shown.
			set
			{
				_tooltip = value;
			}
		}
		
		/// <summary>
		/// Gets the resource under the cursor.
		/// Returns a null reference if the calendar does not contain resources.
		/// </summary>
		public Resource Resource
		{
			get
			{
				return this._resource;
			}
		}

		/// <summary>
		/// Gets the time under the cursor.
		/// </summary>
		public DateTime Time
		{
			get
			{
				return _time;
			}
		}
		#endregion

		#region Private Fields
		private CalendarElement _element;
		private string _tooltip;
		private Resource _resource;
		private DateTime _time;
		#endregion
	}
}
