using System;
using System.Drawing;
using System.Drawing.Design;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents the settings controlling the visual appearance
	/// and functionality of the items that a compact view contains.
	/// </summary>
	public class ItemSettings
	{
		#region Private Methods
		/// <summary>
		/// All numeric fields start at -1 and all State fields at Unspecified, meaning "not set
		/// locally"; each getter then falls back to the calendar theme, or to a built-in default
		/// when there is no calendar.
		/// </summary>
		internal ItemSettings(Calendar calendar)
		{
			_calendar = calendar;
			_size = -1;
			_spacing = -1;
			_padding = -1;
			_showMoreItemsCue = State.Unspecified;
			_showContinuationArrows = State.Unspecified;
			_capIncompleteSegments = State.Unspecified;
			_itemsVisible = State.Unspecified;
			_shadowStyle = ShadowStyle.Unspecified;
			_shadowColor = Color.Empty;
			_shadowOffset = -1;
			_moveBandSize = -1;
			_resizeBandSize = -1;
			_headerSize = -1;
			_showRecurrenceIcons = State.Unspecified;
			_showRecurrenceExceptionIcons = State.Unspecified;
			_showReminderIcons = State.Unspecified;
			_enableDefaultRendering = State.Unspecified;

			// With a calendar, both styles are created from the theme styles and follow theme
			// changes. Without one, they stand alone and never receive a cascade style.
			if(_calendar != null)
			{
				_style = new Style(_calendar.GetTheme().ItemSettings.Style);
				_style.Changed += new EventHandler(OnStyleChanged);
				_selectedItemStyle = new Style(_calendar.GetTheme().ItemSettings.SelectedItemStyle);
				_selectedItemStyle.Changed += new EventHandler(OnStyleChanged);
				// This subscription is never removed in the shown code, so the calendar keeps this
				// settings object reachable for as long as the calendar lives.
				_calendar.ThemeChanged += new EventHandler(OnThemeChanged);
			}
			else
			{
				_style = new Style();
				_selectedItemStyle = new Style();
			}
		}

		/// <summary>
		/// Returns true as soon as any single setting or either style holds a locally set value.
		/// The designer uses this to decide whether to persist the object at all.
		/// </summary>
		internal bool ShouldSerialize()
		{
			return
				ShouldSerializeCapIncompleteSegments() ||
				ShouldSerializeEnableDefaultRendering() ||
				ShouldSerializeHeaderSize() ||
				ShouldSerializeItemsVisible() ||
				ShouldSerializeMoveBandSize() ||
				ShouldSerializePadding() ||
				ShouldSerializeResizeBandSize() ||
				ShouldSerializeSelectedItemStyle() ||
				ShouldSerializeShadowColor() ||
				ShouldSerializeShadowOffset() ||
				ShouldSerializeShadowStyle() ||
				ShouldSerializeShowContinuationArrows() ||
				ShouldSerializeShowMoreItemsCue() ||
				ShouldSerializeShowRecurrenceExceptionIcons() ||
				ShouldSerializeShowRecurrenceIcons() ||
				ShouldSerializeShowReminderIcons() ||
				ShouldSerializeSize() ||
				ShouldSerializeSpacing() ||
				ShouldSerializeStyle();
		}

		/// <summary>
		/// Each Reset call goes through the public setter, so SettingsChanged may fire once per
		/// property that actually changes.
		/// </summary>
		internal void Reset()
		{
			ResetCapIncompleteSegments();
			ResetEnableDefaultRendering();
			ResetHeaderSize();
			ResetItemsVisible();
			ResetMoveBandSize();
			ResetPadding();
			ResetResizeBandSize();
			ResetSelectedItemStyle();			
			ResetShadowColor();
			ResetShadowOffset();
			ResetShadowStyle();
			ResetShowContinuationArrows();
			ResetShowMoreItemsCue();
			ResetShowRecurrenceExceptionIcons();
			ResetShowRecurrenceIcons();
			ResetShowReminderIcons();
			ResetSize();
			ResetSpacing();
			ResetStyle();
		}

		/// <summary>
		/// Forwards edits made inside either style, so that listeners only need to subscribe to
		/// SettingsChanged.
		/// </summary>
		private void OnStyleChanged(object sender, EventArgs e)
		{
			OnSettingsChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Only the cascade source is swapped; locally set style values are kept. SettingsChanged
		/// is not raised here.
		/// </summary>
		private void OnThemeChanged(object sender, EventArgs e)
		{
			if(_calendar != null)
			{
				_style.SetCascadeStyle(_calendar.GetTheme().ItemSettings.Style);
				_selectedItemStyle.SetCascadeStyle(_calendar.GetTheme().ItemSettings.SelectedItemStyle);
			}
		}

		/// <summary>
		/// This virtual method is invoked whenever the item settings have been changed.
		/// If you override this method in a derived class, be sure to call the base class implementation,
		/// to ensure that the changed event is delegated properly.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		protected virtual void OnSettingsChanged(EventArgs e)
		{
			if(_settingsChanged != null)
				_settingsChanged(this, e);
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Gets or sets the style of the items in the view.
		/// </summary>
		public Style Style
		{
			get
			{
				return _style;
			}
			// The order matters: detach the handler and clear the cascade on the old style before
			// replacing it, so the old instance no longer reports changes or inherits from the
			// theme.
			set
			{
				// Null is rejected because the getters and the ShouldSerialize and Reset helpers
				// dereference the style without a check.
				if(value == null)
					throw new ArgumentNullException("value", Resources.GetString("ExNullArgument", new object[]{"Style"}));

				_style.Changed -= new EventHandler(OnStyleChanged);
				_style.SetCascadeStyle(null);
				_style = value;

				if(_calendar != null)
					_style.SetCascadeStyle(_calendar.GetTheme().ItemSettings.Style);

				_style.Changed += new EventHandler(OnStyleChanged);
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Delegates to the style itself, since the style instance is never null and only its
		/// contents can differ from the theme.
		/// </summary>
		private bool ShouldSerializeStyle()
		{
			return _style.ShouldSerialize();
		}

		private void ResetStyle()
		{
			_style.Reset();
		}

		/// <summary>
		/// Gets or sets the style of selected items in the view.
		/// </summary>
		public Style SelectedItemStyle
		{
			get
			{
				return _selectedItemStyle;
			}
			// This follows the same swap sequence as Style: detach the handler, clear the cascade,
			// replace, attach to the theme, then notify.
			set
			{
				if(value == null)
					throw new ArgumentNullException("value", Resources.GetString("ExNullArgument", new object[] {"SelectedItemStyle"}));

				_selectedItemStyle.Changed -= new EventHandler(OnStyleChanged);
				_selectedItemStyle.SetCascadeStyle(null);
				_selectedItemStyle = value;

				if(_calendar != null)
					_selectedItemStyle.SetCascadeStyle(_calendar.GetTheme().ItemSettings.SelectedItemStyle);

				_selectedItemStyle.Changed += new EventHandler(OnStyleChanged);
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeSelectedItemStyle()
		{
			return _selectedItemStyle.ShouldSerialize();
		}

		private void ResetSelectedItemStyle()
		{
			_selectedItemStyle.Reset();
		}

		/// <summary>
		/// Gets or sets the small item size.
		/// </summary>
		public int Size
		{
			// The -1 sentinel marks an unset size. With no calendar the fallback is 16.
			get
			{
				if(_size != -1)
					return _size;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.Size;
				
				return 16;
			}
			// -1 is accepted only as the "unset" marker; any other negative value is rejected. The
			// equality check skips the change event when the value is unchanged.
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "Size", 0}));
				
				if(_size == value)
					return;
				
				_size = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeSize()
		{
			return (_size != -1);
		}

		/// <summary>
		/// Assigning -1 through the setter passes validation and raises SettingsChanged if a value
		/// had been set.
		/// </summary>
		private void ResetSize()
		{
			Size = -1;
		}

		/// <summary>
		/// Gets or sets the spacing between small items.
		/// </summary>
		public int Spacing
		{
			get
			{
				if(_spacing != -1)
					return _spacing;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.Spacing;
				
				return 2;
			}
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "Spacing", 0}));
				
				if(_spacing == value)
					return;
				
				_spacing = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeSpacing()
		{
			return (_spacing != -1);
		}

		private void ResetSpacing()
		{
			Spacing = -1;
		}

		/// <summary>
		/// Gets or sets the padding between small items.
		/// </summary>
		public int Padding
		{
			get
			{
				if(_padding != -1)
					return _padding;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.Padding;
				
				return 2;
			}
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "Padding", 0}));
				
				if(_padding == value)
					return;
				
				_padding = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializePadding()
		{
			return (_padding != -1);
		}

		private void ResetPadding()
		{
			Padding = -1;
		}

		/// <summary>
		/// Gets or sets whether a cue should be rendered at the end of zones 
		/// that contain items which are currently outside the visible view area.
		/// </summary>
		/// <remarks>This property has no effect unless the <see cref="Compact.Zone.AutoSizeItems"/> 
		/// property of a zone is set to true for all zones in the parent view.</remarks>
		public State ShowMoreItemsCue
		{
			// The value resolves in this order: local value, then theme value, then Enabled.
			get
			{
				if(_showMoreItemsCue != State.Unspecified)
					return _showMoreItemsCue;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShowMoreItemsCue;
				
				return State.Enabled;
			}
			set
			{
				if(_showMoreItemsCue == value)
					return;
				
				_showMoreItemsCue = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShowMoreItemsCue()
		{
			return (_showMoreItemsCue != State.Unspecified);
		}

		private void ResetShowMoreItemsCue()
		{
			ShowMoreItemsCue = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether item continuation arrows should be rendered
		/// unless an item is actually at the edge of a compact view.
		/// </summary>
		public State ShowContinuationArrows
		{
			get
			{
				if(_showContinuationArrows != State.Unspecified)
					return _showContinuationArrows;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShowContinuationArrows;
				
				return State.Enabled;
			}
			set
			{
				if(_showContinuationArrows == value)
					return;
				
				_showContinuationArrows = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShowContinuationArrows()
		{
			return (_showContinuationArrows != State.Unspecified);
		}

		private void ResetShowContinuationArrows()
		{
			ShowContinuationArrows = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether item incomplete segments should be rendered capped, i.e. 
		/// having the top and bottom restriction line removed.
		/// </summary>
		public State CapIncompleteSegments
		{
			get
			{
				if(_capIncompleteSegments != State.Unspecified)
					return _capIncompleteSegments;
				
				// This is the only State setting whose final fallback is Disabled rather than
				// Enabled.
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.CapIncompleteSegments;
				
				return State.Disabled;
			}
			set
			{
				if(_capIncompleteSegments == value)
					return;
				
				_capIncompleteSegments = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeCapIncompleteSegments()
		{
			return (_capIncompleteSegments != State.Unspecified);
		}

		private void ResetCapIncompleteSegments()
		{
			CapIncompleteSegments = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether items are visible.
		/// </summary>
		public State ItemsVisible
		{
			get
			{
				if(_itemsVisible != State.Unspecified)
					return _itemsVisible;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ItemsVisible;
				
				return State.Enabled;
			}
			set
			{
				if(_itemsVisible == value)
					return;
				
				_itemsVisible = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeItemsVisible()
		{
			return (_itemsVisible != State.Unspecified);
		}

		private void ResetItemsVisible()
		{
			ItemsVisible = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets the shadow style of the items in the view.
		/// </summary>
		public ShadowStyle ShadowStyle
		{
			get
			{
				if(_shadowStyle != ShadowStyle.Unspecified)
					return _shadowStyle;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShadowStyle;
				
				return ShadowStyle.None;
			}
			set
			{
				if(_shadowStyle == value)
					return;
				
				_shadowStyle = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShadowStyle()
		{
			return (_shadowStyle != ShadowStyle.Unspecified);
		}

		private void ResetShadowStyle()
		{
			ShadowStyle = ShadowStyle.Unspecified;
		}

		/// <summary>
		/// Gets or sets the color of the shadow item style.
		/// </summary>
		public Color ShadowColor
		{
			get
			{
				// Color.Empty is the "unset" marker, so an explicitly set transparent or black
				// colour still counts as set. Equals also compares names, so Color.Black differs
				// from FromArgb(0,0,0).
				if(!_shadowColor.Equals(Color.Empty))
					return _shadowColor;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShadowColor;
				
				return Color.FromArgb(0, 0, 0);
			}
			set
			{
				if(_shadowColor.Equals(value))
					return;
				
				_shadowColor = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShadowColor()
		{
			return !_shadowColor.Equals(Color.Empty);
		}

		private void ResetShadowColor()
		{
			ShadowColor = Color.Empty;
		}

		/// <summary>
		/// Gets or sets the shadow offset in the range [1...5]. The shadow offset determines 
		/// the distance between the item style border and the shadow start.
		/// </summary>
		public int ShadowOffset
		{
			get
			{
				if(_shadowOffset != -1)
					return _shadowOffset;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShadowOffset;
				
				return 3;
			}
			// Unlike the other sizes, the offset has a closed range of 1 to 5, plus the -1 marker,
			// and it throws directly rather than through Utilities. For example, 0 and 6 are both
			// rejected.
			set
			{
				if(value != -1)
				{
					if(value < 1 || value > 5)
						throw new ArgumentOutOfRangeException("value", Resources.GetString("ExOutOfRange", new object[]{value, "ShadowOffset", 1, 5}));
				}

				if (_shadowOffset == value)
					return;
				
				_shadowOffset = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShadowOffset()
		{
			return (_shadowOffset != -1);
		}

		private void ResetShadowOffset()
		{
			ShadowOffset = -1;
		}

		/// <summary>
		/// Gets or sets the size of the item move band.
		/// </summary>
		public int MoveBandSize
		{
			get
			{
				if(_moveBandSize != -1)
					return _moveBandSize;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.MoveBandSize;
				
				return 3;
			}
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "MoveBandSize", 0}));
				
				if(_moveBandSize == value)
					return;

				_moveBandSize = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeMoveBandSize()
		{
			return (_moveBandSize != -1);
		}

		private void ResetMoveBandSize()
		{
			MoveBandSize = -1;
		}

		/// <summary>
		/// Gets or sets the size of the item resize band.
		/// </summary>
		public int ResizeBandSize
		{
			get
			{
				if(_resizeBandSize != -1)
					return _resizeBandSize;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ResizeBandSize;
				
				return 3;
			}
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "ResizeBandSize", 0}));
				
				if(_resizeBandSize == value)
					return;

				_resizeBandSize = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeResizeBandSize()
		{
			return (_resizeBandSize != -1);
		}

		private void ResetResizeBandSize()
		{
			ResizeBandSize = -1;
		}

		/// <summary>
		/// Gets or sets the size of the item title / header.
		/// </summary>
		public int HeaderSize
		{
			get
			{
				if(_headerSize != -1)
					return _headerSize;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.HeaderSize;
				
				return 20;
			}
			set
			{
				if(value != -1 && value < 0)
					Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", new object[]{value, "HeaderSize", 0}));
				
				if(_headerSize == value)
					return;

				_headerSize = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeHeaderSize()
		{
			return (_headerSize != -1);
		}

		private void ResetHeaderSize()
		{
			HeaderSize = -1;
		}

		/// <summary>
		/// Gets or sets whether small icons indicating recurrent items should be rendered.
		/// </summary>
		/// <remarks>
		/// This setting is only effective when the <see cref="Compact.Zone.AutoSizeItems"/> 
		/// property of a zone is set to true for all zones in the parent view.
		/// </remarks>
		public State ShowRecurrenceIcons
		{
			get
			{
				if(_showRecurrenceIcons != State.Unspecified)
					return _showRecurrenceIcons;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShowRecurrenceIcons;
				
				return State.Enabled;
			}
			set
			{
				if(_showRecurrenceIcons == value)
					return;
				
				_showRecurrenceIcons = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShowRecurrenceIcons()
		{
			return (_showRecurrenceIcons != State.Unspecified);
		}

		private void ResetShowRecurrenceIcons()
		{
			ShowRecurrenceIcons = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether small icons indicating recurrence exceptions should be rendered.
		/// </summary>
		public State ShowRecurrenceExceptionIcons
		{
			get
			{
				if(_showRecurrenceExceptionIcons != State.Unspecified)
					return _showRecurrenceExceptionIcons;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShowRecurrenceExceptionIcons;
				
				return State.Enabled;
			}
			set
			{
				if(_showRecurrenceExceptionIcons == value)
					return;
				
				_showRecurrenceExceptionIcons = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShowRecurrenceExceptionIcons()
		{
			return (_showRecurrenceExceptionIcons != State.Unspecified);
		}

		private void ResetShowRecurrenceExceptionIcons()
		{
			ShowRecurrenceExceptionIcons = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether small icons indicating items with reminders should be rendered.
		/// </summary>
		public State ShowReminderIcons
		{
			get
			{
				if(_showReminderIcons != State.Unspecified)
					return _showReminderIcons;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.ShowReminderIcons;
				
				return State.Enabled;
			}
			set
			{
				if(_showReminderIcons == value)
					return;
				
				_showReminderIcons = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeShowReminderIcons()
		{
			return (_showReminderIcons != State.Unspecified);
		}

		private void ResetShowReminderIcons()
		{
			ShowReminderIcons = State.Unspecified;
		}

		/// <summary>
		/// Gets or sets whether the default rendering of items should be enabled.
		/// </summary>
		/// <remarks>This setting is only effective when the <see cref="Compact.Zone.AutoSizeItems"/> 
		/// property of a zone is set to false for all zones in the parent view.</remarks>
		public State EnableDefaultRendering
		{
			get
			{
				if(_enableDefaultRendering != State.Unspecified)
					return _enableDefaultRendering;
				
				if(_calendar != null)
					return _calendar.GetTheme().ItemSettings.EnableDefaultRendering;
				
				return State.Enabled;
			}
			set
			{
				if(_enableDefaultRendering == value)
					return;
				
				_enableDefaultRendering = value;
				OnSettingsChanged(EventArgs.Empty);
			}
		}

		private bool ShouldSerializeEnableDefaultRendering()
		{
			return (_enableDefaultRendering != State.Unspecified);
		}

		private void ResetEnableDefaultRendering()
		{
			EnableDefaultRendering = State.Unspecified;
		}

		/// <summary>
		/// The backing delegate is private; the public SettingsChanged event only wraps adding and
		/// removing handlers.
		/// </summary>
		event EventHandler _settingsChanged;

		/// <summary>
		/// Occurs when the properties of this settings object have changed.
		/// </summary>
		public event EventHandler SettingsChanged
			{ add { _settingsChanged += value; } remove { _settingsChanged -= value; } }
		#endregion

		#region Private Fields
		private Calendar _calendar;

		private Style _style;
		private Style _selectedItemStyle;

		private int _size;
		private int _spacing;
		private int _padding;
		private State _showMoreItemsCue;
		private State _showContinuationArrows;
		private State _capIncompleteSegments;
		private State _itemsVisible;
		
		private ShadowStyle _shadowStyle;
		private Color _shadowColor;
		private int _shadowOffset;

		private int _moveBandSize;
		private int _resizeBandSize;

		private int _headerSize;

		private State _showRecurrenceIcons;
		private State _showRecurrenceExceptionIcons;
		private State _showReminderIcons;
		private State _enableDefaultRendering;
		#endregion
	}
}
