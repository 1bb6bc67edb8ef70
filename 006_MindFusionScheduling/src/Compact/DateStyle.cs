using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using MindFusion;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Specifies style information for a specific scheduling span.
	/// </summary>
	[TypeConverter(typeof(LocalizableExpandableObjectConverter))]
	public class DateStyle
	{
		/// <summary>
		/// Constructs a style attached to the current day.
		/// </summary>
		public DateStyle()
		{
			// A new style covers only today, is selectable and allows items, with priority zero.
			DateTime today = DateTime.Now.Date;
			_from = today;
			_to = today;
			_style = new Style();
			_allowSelect = true;
			_allowItems = true;
		}

		/// <summary>
		/// Specifies the first day attached to a style.
		/// </summary>
		[
			Category("Layout"),
			Description("Defines the first day to which the attached style applies.")
		]
		public DateTime From
		{
			get {return _from;}
			// The time of day is dropped, so the range always compares whole days.
			set { _from = value.Date; }
		}

		/// <summary>
		/// Specifies the last day attached to a style.
		/// </summary>
		[
			Category("Layout"),
			Description("Defines the last day to which the attached style applies.")
		]
		public DateTime To
		{
			get {return _to;}
			// Trimmed to midnight like From, so To names the last whole day included.
			set { _to = value.Date; }
		}

		/// <summary>
		/// Specifies the style that should be applied to the given range.
		/// </summary>
		[
			Category("Layout"),
			Description("Defines the style that should be applied in the given date range.")
		]
		public Style Style
		{
			get {return _style;}
			set 
			{ 
				// A null style is rejected so that ShouldSerializeStyle and ResetStyle can always
				// call into the current style.
				if (value == null)
					throw new ArgumentNullException(
						"value",
						Resources.GetString("ExNullArgument", new object[]{"Style"}));

                _style = value; 
			}
		}

		// VisualStudio.NET handles property caching
		// when the property grid is in Categorized view.
		// Removing this method will reset the group each time 
		// a property is selected.
		private bool ShouldSerializeStyle()
		{
			// Defers to the style itself so the designer saves it only when it holds non-default
			// values.
			return _style.ShouldSerialize();
		}

		// When ShouldSerializeStyle returns false, 
		// the property grid will try to reset the style
		// by calling this method.
		private void ResetStyle()
		{
			// Resets the existing style in place instead of replacing the instance.
			_style.Reset();
		}

		/// <summary>
		/// Spectifies the priority of the style with respect
		/// to other styles for the same date span.
		/// </summary>
		/// <remarks>
		/// If two styles are attached to the same date span,
		/// only one of them is applied - the one with bigger 
		/// priority. If the priorities are equal, the style
		/// added last to the DateStyleCollection object
		/// has the bigger priority.
		/// </remarks>
		[
			Category("Layout"),
			Description("Allows to resolve conflicts with styles for common date range.")
		]
		public int Priority
		{
			get {return _priority;}
			set {_priority = value;}
		}

		/// <summary>
		/// Gets whether the attached date span can be selected.
		/// </summary>
		[
			Category("Layout"),
			DefaultValue(true),
			Description("Allows to specify if dates between 'From' and 'To' can be selected.")
		]
		public bool AllowSelect
		{
			get {return _allowSelect;}
			set {_allowSelect = value;}
		}

		/// <summary>
		/// Gets whether items on the attached calendar date span
		/// can be created and moved with the mouse.
		/// </summary>
		[
			Category("Layout"),
			DefaultValue(true),
			Description("Allows to specify if events between the 'From' and 'To' dates can be created or moved with the mouse.")
		]
		public bool AllowItems
		{
			get {return _allowItems;}
			set {_allowItems = value;}
		}

		private DateTime	_from;
		private DateTime	_to;
		private Style		_style;
		private int			_priority;
		private bool		_allowSelect;
		private bool		_allowItems;
	}
}
