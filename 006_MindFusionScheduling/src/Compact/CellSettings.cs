using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace MindFusion.Scheduling.Compact
{
	///<summary>Exposes the appearance settings of calendar cells.</summary>
	public sealed class CellSettings : ViewSettings
	{
		/// <summary>
		/// Selects which of the theme's cell settings this instance falls back to.
		/// </summary>
		private CellSettingsType _type;

		/// <summary>
		/// Initializes a new instance of the CellSettings class.
		/// </summary>
		/// <param name="calendar">The parent calendar.</param>
		/// <param name="type">The type of the associate cell.</param>
		internal CellSettings(Calendar calendar, CellSettingsType type)
			: base(calendar)
		{
			_type = type;
			// Sentinels meaning "use the theme": -1 for sizes, Unspecified for enums, Color.Empty
			// for the color, and null for formats. Without a calendar, each getter returns a fixed
			// default instead.
			_margin = -1;
			_headerPosition = Position.Unspecified;
			_headerSize = -1;
			_showToday = State.Unspecified;
			_todayColor = Color.Empty;
			_generalFormat = null;
			_firstDayOfMonthFormat = null;
			_firstDayOfYearFormat = null;

			if (Calendar != null)
			{
				// The style is built from the theme's cell style. On a theme change,
				// OnThemeChanged re-points its cascade source to the new theme.
				_style = new Style(calendar.GetTheme().GetCellSettings(_type).Style);
				_style.Changed += new EventHandler(OnStyleChanged);
				calendar.ThemeChanged += new EventHandler(OnThemeChanged);
			}
			else
				_style = new Style();
		}

		/// <summary>
		/// True when any property holds an explicit override. Values that come only from the theme
		/// are not saved.
		/// </summary>
		internal bool ShouldSerialize()
		{
			return ShouldSerializeFirstDayOfMonthFormat() || ShouldSerializeFirstDayOfYearFormat() || ShouldSerializeGeneralFormat() ||
				ShouldSerializeHeaderPosition() || ShouldSerializeHeaderSize() || ShouldSerializeMargin() ||
				ShouldSerializeShowToday() || ShouldSerializeStyle() || ShouldSerializeTodayColor();
		}

		/// <summary>
		/// Each resetter except ResetStyle goes through its property setter. A reset therefore
		/// raises a notice for every override that actually changes.
		/// </summary>
		internal void Reset()
		{
			ResetFirstDayOfMonthFormat();
			ResetFirstDayOfYearFormat();
			ResetGeneralFormat();
			ResetHeaderPosition();
			ResetHeaderSize();
			ResetMargin();
			ResetShowToday();
			ResetStyle();
			ResetTodayColor();
		}

		private void OnStyleChanged(object sender, EventArgs e)
		{
			// A style change rebinds all cell types. This is wider than the Cell-only notices
			// raised by the other properties.
			OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All);
		}

		private void OnThemeChanged(object sender, System.EventArgs e)
		{
			// Only the cascade source is replaced. No settings notice is raised from here.
			if (Calendar != null)
				_style.SetCascadeStyle(Calendar.GetTheme().GetCellSettings(_type).Style);
		}

		private Style _style;

		///<summary>Gets the style to apply to the matrix cell.</summary>
		///<exception cref="ArgumentNullException">The specified value is a null reference.</exception>
		public override Style Style
		{
			get { return _style; }
			set
			{
				// Null is rejected before the old style is detached, so a failed set leaves the
				// current style fully wired.
				if (value == null) throw new ArgumentNullException("value", Resources.GetString("ExNullArgument", new object[] { "Style" }));
				// The old style is unsubscribed and cut from the theme cascade, so later edits to
				// it no longer reach this instance. Removing a new delegate works because delegate
				// equality compares target and method.
				_style.Changed -= new EventHandler(OnStyleChanged);
				_style.SetCascadeStyle(null);
				_style = value;
				if (Calendar != null)
					_style.SetCascadeStyle(Calendar.GetTheme().GetCellSettings(_type).Style);
				_style.Changed += new EventHandler(OnStyleChanged);
				// There is no equality check, so assigning the same style again still raises a
				// rebound of all cells.
				OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All);
			}
		}

		private bool ShouldSerializeStyle() { return _style.ShouldSerialize(); }

		private void ResetStyle() { _style.Reset(); }

		private int _margin;

		///<summary>Gets or sets the space between cell items and the cell borders.</summary>
		///<exception cref="System.ArgumentOutOfRangeException">The specified value is below the allowed low bound.</exception>
		public int Margin
		{
			get
			{
				// -1 defers to the theme; with no calendar the margin is 0.
				if (_margin != -1) return _margin;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).Margin;
				return 0;
			}
			set
			{
				// -1 is accepted as the reset sentinel, and any other negative value is rejected.
				// For example, 5 stores 5, -1 returns to the theme value, and -2 throws.
				if (value != -1 && value < 0) Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", value, "Margin", 0));
				// The comparison is on the stored field, not the effective value. Setting 4 while
				// the theme also gives 4 still stores an override and raises a notice.
				if (_margin == value) return;
				_margin = value;
				OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeMargin() { return _margin != -1; }

		private void ResetMargin() { Margin = -1; }

		private Position _headerPosition;

		///<summary>Gets or sets the position of the cell header.</summary>
		public Position HeaderPosition
		{
			get
			{
				// With neither an override nor a calendar, the header sits at the top.
				if (_headerPosition != Position.Unspecified) return _headerPosition;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).HeaderPosition;
				else
					return Position.Top;
			}
			set
			{
				if (_headerPosition == value) return;
				_headerPosition = value;
				OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeHeaderPosition() { return _headerPosition != Position.Unspecified; }

		private void ResetHeaderPosition() { HeaderPosition = Position.Unspecified; }

		private int _headerSize;

		///<summary>Gets or sets the size of the cell header.</summary>
		///<exception cref="System.ArgumentOutOfRangeException">The specified value is below the allowed low bound.</exception>
		public int HeaderSize
		{
			get
			{
				if (_headerSize != -1) return _headerSize;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).HeaderSize;
				else
					return 0;
			}
			set
			{
				// Same range rule as Margin: -1 means the theme value, other negatives are
				// rejected.
				if (value != -1 && value < 0) Utilities.RaiseArgumentOutOfRangeException("value", Resources.GetString("ExBelowLowBound", value, "HeaderSize", 0));
				if (_headerSize == value) return;
				_headerSize = value;
				OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeHeaderSize() { return _headerSize != -1; }

		private void ResetHeaderSize() { HeaderSize = -1; }

		private State _showToday;

		///<summary>Gets or sets an enumeration value that determines the visibility of a marker which indicates the current day on a given cell.</summary>
		public State ShowToday
		{
			get
			{
				if (_showToday != State.Unspecified) return _showToday;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).ShowToday;
				else
					return State.Disabled;
			}
			set
			{
				if (_showToday == value) return;
				_showToday = value;
				// The today marker and the date formats only need a repaint. Margin and the header
				// settings need a rebound.
				OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeShowToday() { return _showToday != State.Unspecified; }

		private void ResetShowToday() { ShowToday = State.Unspecified; }

		private Color _todayColor;

		///<summary>Gets or sets the color of the today marker.</summary>
		public Color TodayColor
		{
			get
			{
				// Color.Empty marks "no override". Without a calendar the marker is orange.
				if (_todayColor.Equals(Color.Empty))
				{
					if (Calendar != null)
						return Calendar.GetTheme().GetCellSettings(_type).TodayColor;
					else
						return Color.Orange;
				}
				else
					return _todayColor;
			}
			set
			{
				if (_todayColor.Equals(value)) return;
				_todayColor = value;
				OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeTodayColor() { return !_todayColor.Equals(Color.Empty); }

		private void ResetTodayColor() { TodayColor = Color.Empty; }

		private string _generalFormat;

		///<summary>Gets or sets the formatting to apply to dates displayed in the cell header.</summary>
		///<exception cref="System.Exception">A runtime exception thrown by the DateTime.ToString(String) method.</exception>
		public string GeneralFormat
		{
			get
			{
				if (_generalFormat != null) return _generalFormat;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).GeneralFormat;
				else
					return "d ";
			}
			set
			{
				if (value != null)
					try
					{
						// A trial format with the current time makes an invalid pattern throw
						// before anything is stored. Null skips the check and restores the theme
						// value.
						DateTime.Now.ToString(value);
					}
					catch (Exception e)
					{ throw e; }

				if (_generalFormat == value) return;
				_generalFormat = value;
				OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Cell);
			}
		}

		/// <summary>
		/// Only explicit formats are serialized; a null format follows the theme.
		/// </summary>
		private bool ShouldSerializeGeneralFormat() { return !(_generalFormat == null); }

		private void ResetGeneralFormat() { GeneralFormat = null; }

		private string _firstDayOfMonthFormat;

		///<summary>Gets or sets the formatting to apply to dates that are equal to the first day of th current month.</summary>
		///<exception cref="System.Exception">A runtime exception thrown by the DateTime.ToString(String) method.</exception>
		public string FirstDayOfMonthFormat
		{
			get
			{
				if (_firstDayOfMonthFormat != null) return _firstDayOfMonthFormat;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).FirstDayOfMonthFormat;
				else
					return "d ";
			}
			set
			{
				if (value != null)
					try
					{
						DateTime.Now.ToString(value);
					}
					catch (Exception e)
					{ throw e; }

				if (_firstDayOfMonthFormat == value) return;
				_firstDayOfMonthFormat = value;
				OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeFirstDayOfMonthFormat() { return !(_firstDayOfMonthFormat == null); }

		private void ResetFirstDayOfMonthFormat() { FirstDayOfMonthFormat = null; }

		private string _firstDayOfYearFormat;

		///<summary>Gets or sets the formatting to apply to dates that are equal to the first day of th current year.</summary>
		///<exception cref="System.Exception">A runtime exception thrown by the DateTime.ToString(String) method.</exception>
		public string FirstDayOfYearFormat
		{
			get
			{
				if (_firstDayOfYearFormat != null) return _firstDayOfYearFormat;
				else if (Calendar != null)
					return Calendar.GetTheme().GetCellSettings(_type).FirstDayOfYearFormat;
				else
					return "d ";
			}
			set
			{
				if (value != null)
					try
					{
						DateTime.Now.ToString(value);
					}
					catch (Exception e)
					{ throw e; }

				if (_firstDayOfYearFormat == value) return;
				_firstDayOfYearFormat = value;
				OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Cell);
			}
		}

		private bool ShouldSerializeFirstDayOfYearFormat() { return !(_firstDayOfYearFormat == null); }

		private void ResetFirstDayOfYearFormat() { FirstDayOfYearFormat = null; }

		/// <summary>
		/// Cell settings carry no layout orientation of their own.
		/// </summary>
		internal override Orientation Layout { get { return Orientation.Unspecified; } }

		internal override TimeSpan GetKeyOffset(DateTime current, Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
		{
			return TimeSpan.Zero;
		}
	}
}
