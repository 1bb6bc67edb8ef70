using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Provides graphics and style information during item drawing operations.
	/// </summary>
	internal class ItemDrawContext
	{
		#region Construction and Destruction

		/// <summary>
		/// Initializes a new instance of the <see cref="ItemDrawContext"/> class.
		/// </summary>
		public ItemDrawContext(
			Calendar calendar,
			Item item,
			GraphicsEx graphics,
			Rectangle bounds,
			Style style,
			bool allDayEvent,
			bool horizontal,
			bool startsHere,
			bool endsHere,
			bool pointed)
		{
			// The context is built for one segment of one item and only reads these values; only
			// Graphics can be replaced later.
			_calendar = calendar;
			_item = item;
			_graphics = graphics;
			_bounds = bounds;
			_style = style;
			_allDayEvent = allDayEvent;
			_horizontal = horizontal;
			_startsHere = startsHere;
			_endsHere = endsHere;
			_pointed = pointed;
		}

		#endregion

		/// <summary>
		/// Draws the recurrence or exception icon and moves the edge of destination past it, so
		/// later icons, the image and the text start after it. Returns true only when an icon
		/// applies to this item and rendering is enabled.
		/// </summary>
		public bool DrawRecurrenceIcon(
			ref Rectangle destination,
			bool useSettings)
		{
			Bitmap recurrenceBitmap =
				_calendar.Images["Recurrence"] as Bitmap;
			Bitmap recurrenceException =
				_calendar.Images["RecurrenceException"] as Bitmap;
			ItemSettings settings = _calendar.ItemSettings;

			// When useSettings is false, the icon is drawn regardless of EnableDefaultRendering
			// and the Show*Icons settings.
			bool enableRendering = useSettings ?
				(settings.EnableDefaultRendering == State.Enabled) : true;
			
			Image recIcon = null;
			if ((Item.RecurrenceState == RecurrenceState.Occurrence) || (Item.RecurrenceState == RecurrenceState.Exception))
			{
				bool drawRecIcon = false;
				switch (Item.RecurrenceState)
				{
					case RecurrenceState.Occurrence:
						recIcon = recurrenceBitmap;
						if (settings.ShowRecurrenceIcons == State.Enabled || !useSettings)
							drawRecIcon = true;
						break;
					case RecurrenceState.Exception:
						recIcon = recurrenceException;
						if (settings.ShowRecurrenceExceptionIcons == State.Enabled || !useSettings)
							drawRecIcon = true;
						break;
				}

				if (drawRecIcon)
				{
					// In a right-to-left horizontal layout nothing is drawn and destination is
					// left unchanged, yet the method still returns true when the icon applies.
					if (IsHorizontal)
					{
						if (!Calendar.IsRightToLeft)
						{
							if (enableRendering)
							{
								Graphics.DrawImage(
									recIcon,
									destination.Left + 2,
									destination.Top + destination.Height / 2 - recIcon.Height / 2,
									MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
							}

							// The space is taken even when rendering is disabled, so the layout
							// stays the same. For example, X 10 and Width 100 with a 16 px icon
							// become X 28 and Width 82.
							destination.X += recIcon.Width + 2;
							destination.Width -= recIcon.Width + 2;	
						}
					}
					else
					{
						if (enableRendering)
						{
							Graphics.DrawImage(
								recIcon,
								destination.Left + destination.Width / 2 - recIcon.Width / 2,
								destination.Top + 2,
								MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
						}

						// In a vertical layout the icon is centred across the width and stacked
						// downwards from the top.
						destination.Y += recIcon.Height + 2;
						destination.Height -= recIcon.Height + 2;	
					}
				}

				return drawRecIcon ? enableRendering : false;
			}

			return false;
		}

		/// <summary>
		/// Draws the bell icon for an item that has a reminder and shrinks destination the same way
		/// as DrawRecurrenceIcon.
		/// </summary>
		public bool DrawReminderIcon(
			ref Rectangle destination,
			bool useSettings)
		{
			ItemSettings settings = _calendar.ItemSettings;

			bool enableRendering = useSettings ?
				(settings.EnableDefaultRendering == State.Enabled) : true;
			
			if (Item.Reminder != null)
			{
				Image bellBitmap = _calendar.Images["Bell"] as Bitmap;

				// ShowReminderIcons is checked even when useSettings is false, unlike the
				// recurrence icon.
				if (settings.ShowReminderIcons == State.Enabled)
				{
					if (IsHorizontal)
					{
						if (!Calendar.IsRightToLeft)
						{
							if (enableRendering)
							{
								Graphics.DrawImage(
									bellBitmap,
									destination.Left + 2,
									destination.Top + destination.Height / 2 - bellBitmap.Height / 2,
									MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
							}

							destination.X += bellBitmap.Width + 2;
							destination.Width -= bellBitmap.Width + 2;	
						}
					}
					else
					{
						if (enableRendering)
						{
							Graphics.DrawImage(
								bellBitmap,
								destination.Left + destination.Width / 2 - bellBitmap.Width / 2,
								destination.Top + 2,
								MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
						}

						destination.Y += bellBitmap.Height + 2;
						destination.Height -= bellBitmap.Height + 2;	
					}
				}

				// Whenever a reminder exists, the result depends only on enableRendering, whether
				// or not the bell was shown.
				return enableRendering;
			}

			return false;
		}

		#region Properties

		/// <summary>
		/// Gets a value indicating the parent calendar.
		/// </summary>
		public Calendar Calendar { get { return _calendar; }}

		/// <summary>
		/// Gets a value indicating the item whose style is being obtained.
		/// </summary>
		public Item Item { get { return _item; }}
	
		/// <summary>
		/// Gets or sets the graphics surface used for drawing.
		/// </summary>
		public GraphicsEx Graphics
		{
			get
			{ 
				return _graphics;
			}
			set
			{	 
				_graphics = value;
			}
		}

		/// <summary>
		/// Gets a rectangle describing the bounds of item being drawn.
		/// </summary>
		public Rectangle Bounds { get { return _bounds;		}		}

		/// <summary>
		/// Gets current style for the item being drawn.
		/// </summary>
		public Style Style { get { return _style;		}}

		/// <summary>
		/// Returns a value indicating whether we are drawing all day event.
		/// </summary>
		public bool IsAllDayEvent { get { return _allDayEvent;		}}

		/// <summary>
		/// Returns a value indicating whether we drawing a item horizontally.
		/// </summary>
		public bool IsHorizontal {  get { return _horizontal;	}}

		/// <summary>
		/// Returns a value indicating whether the item starts in the current segment.
		/// </summary>
		public bool StartsHere	{ get { return _startsHere;		}}

		/// <summary>
		/// Returns a value indicating whether the item ends in the current segment.
		/// </summary>
		public bool EndsHere { get { return _endsHere;}}

		/// <summary>
		/// Returns a value indicating whether the item is pointed right now.
		/// </summary>
		public bool Pointed { get { return _pointed;}}

		#endregion

		#region Implementation

		private Calendar	_calendar;
		private Item		_item;
		private GraphicsEx	_graphics;
		private Rectangle	_bounds;
		private Style		_style;
		private bool		_allDayEvent;
		private bool		_horizontal;
		private bool		_startsHere;
		private bool		_endsHere;
		private bool		_pointed;

		#endregion
	}
}
