/*
 * Holds the layout and text settings of the month range view, each stored in a field whose
 * sentinel value (-1, -2 for HeaderSpacing, Unspecified, or null) means "not set". While a field
 * holds its sentinel, its getter defers to the calendar's current theme, or to a fixed default
 * when there is no calendar. Setters check the range, return early on an unchanged value and then
 * call OnInternalSettingsChanged with an update type that depends on the setting. The style
 * cascades from the theme's month range style and is re-pointed when the theme changes.
 * ShouldSerialize and Reset combine the per-property helpers, and GetKeyOffset maps arrow keys to
 * day or week steps.
 */
using System;
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Determines font, padding and colors of the month range view.
    /// </summary>
    public sealed class MonthRangeSettings : ViewSettings
    {
        /// <summary>
        /// This style is owned here; OnStyleChanged is attached to its Changed event, and its
        /// cascade parent is the theme's style whenever a calendar exists.
        /// </summary>
        private Style _style;

        /// <summary>
        /// Every int field below uses -1 for "not set" except _headerSpacing, which uses -2 because
        /// HeaderSpacing accepts -1 as a real value.
        /// </summary>
        private int _monthsPerRow;
        private int _visibleRows;
        private int _numberOfMonths;
        private int _contentsMargin;
        private int _margin;
        private int _monthSpacing;
        private MonthRangeHeaderStyles _headerStyle;
        private int _headerHeight;
        private int _headerSpacing;
        /// <summary>
        /// null means "not set" for both strings; any non-null string overrides the theme.
        /// </summary>
        private string _titleFormat;
        private string _titleSeparator;
        private int _scrollInterval;

        internal MonthRangeSettings(Calendar calendar)
            : base(calendar)
        {
            // Each field starts at its sentinel, so every getter defers to the theme until a value
            // is assigned.
            _monthsPerRow = -1;
            _visibleRows = -1;
            _numberOfMonths = -1;
            _contentsMargin = -1;
            _margin = -1;
            _monthSpacing = -1;
            _headerStyle = MonthRangeHeaderStyles.Unspecified;
            _headerHeight = -1;
            // -2 rather than -1, because -1 is a value the HeaderSpacing setter accepts.
            _headerSpacing = -2;
            _titleFormat = null;
            _titleSeparator = null;
            _scrollInterval = -1;

            // Without a calendar the style gets no cascade parent and no theme subscription is
            // made.
            if (calendar != null)
            {
                _style = new Style(calendar.GetTheme().MonthRangeSettings.Style);
                _style.Changed += new EventHandler(OnStyleChanged);
                // ThemeChanged is watched so that the style's cascade can follow later theme
                // switches.
                calendar.ThemeChanged += new EventHandler(OnThemeChanged);
            }
            else
                _style = new Style();
        }


        /// <summary>
        /// True when at least one property holds a value other than its sentinel, or when the style
        /// itself reports that it should be serialized.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return
                ShouldSerializeContentsMargin() ||
                ShouldSerializeHeaderHeight() ||
                ShouldSerializeHeaderSpacing() ||
                ShouldSerializeHeaderStyle() ||
                ShouldSerializeMargin() ||
                ShouldSerializeMonthSpacing() ||
                ShouldSerializeMonthsPerRow() ||
                ShouldSerializeNumberOfMonths() ||
                ShouldSerializeScrollInterval() ||
                ShouldSerializeStyle() ||
                ShouldSerializeTitleFormat() ||
                ShouldSerializeTitleSeparator() ||
                ShouldSerializeVisibleRows();
        }

        /// <summary>
        /// The value helpers reset through the public setters by assigning sentinels, so a
        /// notification is raised only for properties that held a value; the style is reset in
        /// place.
        /// </summary>
        internal void Reset()
        {
            ResetContentsMargin();
            ResetHeaderHeight();
            ResetHeaderSpacing();
            ResetHeaderStyle();
            ResetMargin();
            ResetMonthSpacing();
            ResetMonthsPerRow();
            ResetNumberOfMonths();
            ResetScrollInterval();
            ResetStyle();
            ResetTitleFormat();
            ResetTitleSeparator();
            ResetVisibleRows();
        }

        /// <summary>
        /// Called when the style settings have changed.
        /// </summary>
        /// <param name="sender">The style.</param>
        /// <param name="e">Additional event information.</param>
        /// <remarks>This method is a handler for the <see cref="Style.Changed"/> event.</remarks>
        private void OnStyleChanged(object sender, EventArgs e)
        {
            // A style change rebounds cells of all types, while most property setters here name
            // only Year cells.
            OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All);
        }

        private void OnThemeChanged(object sender, EventArgs e)
        {
            // Re-points the style's cascade parent at the style of the newly active theme.
            if (Calendar != null)
                _style.SetCascadeStyle(Calendar.GetTheme().MonthRangeSettings.Style);
        }


        /// <summary>
        /// Sets or gets the style settings for the month range view.
        /// </summary>
        public override Style Style
        {
            get { return _style; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value", Resources.GetString("ExNullArgument", "Style"));

                // The old style is detached first, so its later changes stop triggering updates
                // here and it loses its link to the theme.
                _style.Changed -= new EventHandler(OnStyleChanged);
                _style.SetCascadeStyle(null);

                _style = value;

                // As in the constructor, the incoming style is cascaded to the theme only when a
                // calendar exists.
                if (Calendar != null)
                    _style.SetCascadeStyle(Calendar.GetTheme().MonthRangeSettings.Style);

                _style.Changed += new EventHandler(OnStyleChanged);

                // No equality check is made, so every assignment, even of the same instance,
                // requests a rebound.
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.All);
            }
        }

        private bool ShouldSerializeStyle()
        {
            return _style.ShouldSerialize();
        }

        private void ResetStyle()
        {
            _style.Reset();
        }

        /// <summary>
        /// Gets or sets the number of months displayed in a single row in the month range view.
        /// </summary>
        public int MonthsPerRow
        {
            // Resolution order is the explicit value, then the theme, then 2. For example, with
            // _monthsPerRow at -1 and a theme value of 3, the getter returns 3.
            get
            {
                if (_monthsPerRow != -1)
                    return _monthsPerRow;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.MonthsPerRow;
                else
                    return 2;
            }
            set
            {
                // -1 passes as the "clear" sentinel; other values must lie in 1..12, so 0 or 13 go
                // to the out-of-range helper.
                if (value != -1 && (value < 1 || value > 12))
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExOutOfRange" /* [MLOC] */, value, "MonthsPerRow", 1, 12));


                // The early return skips a redundant update when the value is unchanged.
                if (_monthsPerRow == value)
                    return;

                _monthsPerRow = value;
                // Requests a Rebound of Year cells; NumberOfMonths is the only setter that
                // requests Rebuild, and the title settings request only Repaint.
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeMonthsPerRow()
        {
            return _monthsPerRow != -1;
        }

        private void ResetMonthsPerRow()
        {
            // Assigning -1 through the setter clears the override and notifies only if a value had
            // been set.
            MonthsPerRow = -1;
        }

        /// <summary>
        /// Gets or sets the number of visible rows in the month range view.
        /// </summary>
        public int VisibleRows
        {
            get
            {
                if (_visibleRows != -1)
                    return _visibleRows;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.VisibleRows;
                else
                    return 2;
            }
            set
            {
                // -1 clears the override; any other value below 1 is rejected, and unlike
                // MonthsPerRow there is no upper limit.
                if (value != -1 && value < 1)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "VisibleRows", 1));

                if (_visibleRows == value)
                    return;

                _visibleRows = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeVisibleRows()
        {
            return _visibleRows != -1;
        }

        private void ResetVisibleRows()
        {
            VisibleRows = -1;
        }

        /// <summary>
        /// Gets or sets the number of months displayed 
        /// in the month range view.
        /// </summary>
        public int NumberOfMonths
        {
            get
            {
                // Falls back to the theme, then to 4 months. Without a calendar that is 2 months
                // per row times 2 visible rows.
                if (_numberOfMonths != -1)
                    return _numberOfMonths;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.NumberOfMonths;
                else
                    return 4;
            }
            set
            {
                if (value != -1 && value < 1)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "NumberOfMonths", 1));

                if (_numberOfMonths == value)
                    return;

                _numberOfMonths = value;
                // This is the one numeric setting here that requests Rebuild rather than Rebound.
                OnInternalSettingsChanged(UpdateType.Rebuild, CellTypes.Year);
            }
        }

        private bool ShouldSerializeNumberOfMonths()
        {
            return _numberOfMonths != -1;
        }

        private void ResetNumberOfMonths()
        {
            NumberOfMonths = -1;
        }

        /// <summary>
        /// Gets or sets the number of pixels between the view contents bounds 
        /// and the calendar columns in the month range view.
        /// </summary>
        public int ContentsMargin
        {
            get
            {
                if (_contentsMargin != -1)
                    return _contentsMargin;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.ContentsMargin;
                else
                    return 0;
            }
            set
            {
                // Zero is valid, so only negative values other than -1 are rejected; -1 can't be
                // stored as a real margin because it means "not set".
                if (value != -1 && value < 0)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "ContentsMargin", 0));

                if (_contentsMargin == value)
                    return;

                _contentsMargin = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeContentsMargin()
        {
            return _contentsMargin != -1;
        }

        private void ResetContentsMargin()
        {
            ContentsMargin = -1;
        }

        /// <summary>
        /// Gets or sets the number of pixels between the contents of neighbor
        /// month range view cells.
        /// </summary>
        public int Margin
        {
            get
            {
                // Without a calendar the default is 1, unlike ContentsMargin, which defaults to 0.
                if (_margin != -1)
                    return _margin;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.Margin;
                else
                    return 1;
            }
            set
            {
                if (value != -1 && value < 0)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "Margin", 0));

                if (_margin == value)
                    return;

                _margin = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeMargin()
        {
            return _margin != -1;
        }

        private void ResetMargin()
        {
            Margin = -1;
        }

        /// <summary>
        /// Accepts zero or more; it resolves like the other numeric settings and defaults to 0 when
        /// no calendar exists.
        /// </summary>
        public int MonthSpacing
        {
            get
            {
                if (_monthSpacing != -1)
                    return _monthSpacing;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.MonthSpacing;
                else
                    return 0;
            }
            set
            {
                if (value != -1 && value < 0)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "MonthSpacing", 0));

                if (_monthSpacing == value)
                    return;

                _monthSpacing = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeMonthSpacing()
        {
            return _monthSpacing != -1;
        }

        private void ResetMonthSpacing()
        {
            MonthSpacing = -1;
        }


        /// <summary>
        /// Determines which common controls are displayed in the header of the month range view.
        /// </summary>
        public MonthRangeHeaderStyles HeaderStyle
        {
            get
            {
                // Unspecified acts as the sentinel here; without a calendar the default combines
                // the Title and Buttons flags.
                if (_headerStyle != MonthRangeHeaderStyles.Unspecified)
                    return _headerStyle;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.HeaderStyle;
                else
                    return MonthRangeHeaderStyles.Title | MonthRangeHeaderStyles.Buttons;
            }
            set
            {
                // No validation is done, so any flag combination is accepted, and assigning
                // Unspecified clears the override.
                if (_headerStyle == value)
                    return;

                _headerStyle = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeHeaderStyle()
        {
            return _headerStyle != MonthRangeHeaderStyles.Unspecified;
        }

        private void ResetHeaderStyle()
        {
            HeaderStyle = MonthRangeHeaderStyles.Unspecified;
        }
        /// <summary>
        /// Gets or sets the height of the header in the month range view.
        /// </summary>
        public int HeaderHeight
        {
            get
            {
                // Without a calendar the header height defaults to 24.
                if (_headerHeight != -1)
                    return _headerHeight;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.HeaderHeight;
                else
                    return 24;
            }
            set
            {
                if (value != -1 && value < 0)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "HeaderHeight", 0));

                if (_headerHeight == value)
                    return;

                _headerHeight = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeHeaderHeight()
        {
            return _headerHeight != -1;
        }

        private void ResetHeaderHeight()
        {
            HeaderHeight = -1;
        }
        /// <summary>
        /// Gets or sets the number of pixels between the common controls in the month range view header.
        /// </summary>
        public int HeaderSpacing
        {
            get
            {
                // Only -2 defers to the theme. For example, after HeaderSpacing = -1 the getter
                // returns -1 rather than the theme's value.
                if (_headerSpacing != -2)
                    return _headerSpacing;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.HeaderSpacing;
                else
                    return 0;
            }
            set
            {
                // Accepts -2 (clear) and any value from -1 upward; -3 or lower is rejected, with
                // -1 reported as the bound.
                if (value != -2 && value < -1)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound" /* [MLOC] */, value, "HeaderSpacing", -1));

                if (_headerSpacing == value)
                    return;

                _headerSpacing = value;
                OnInternalSettingsChanged(UpdateType.Rebound, CellTypes.Year);
            }
        }

        private bool ShouldSerializeHeaderSpacing()
        {
            return _headerSpacing != -2;
        }

        private void ResetHeaderSpacing()
        {
            HeaderSpacing = -2;
        }

        /// <summary>
        /// Gets or sets the format used to display dates as text in the month range view header.
        /// </summary>
        public string TitleFormat
        {
            get
            {
                if (_titleFormat != null)
                    return _titleFormat;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.TitleFormat;
                else
                    return "MMMM, yyyy";
            }
            set
            {
                if (value != null)
                {
                    try
                    {
                        // Checks the pattern by trial: DateTime.ToString throws FormatException
                        // for an invalid format, and the exception propagates before the field is
                        // changed.
                        DateTime.Now.ToString(value);
                    }
                    catch (System.Exception ex)
                    {
                        throw ex;
                    }
                }

                if (_titleFormat == value)
                    return;

                _titleFormat = value;
                // Requests only a Repaint of Year cells, the lightest update used apart from
                // ScrollInterval's.
                OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Year);
            }
        }

        private bool ShouldSerializeTitleFormat()
        {
            return _titleFormat != null;
        }

        private void ResetTitleFormat()
        {
            TitleFormat = null;
        }
        /// <summary>
        /// Gets or sets the string used to separate the headers of neighbor month views
        /// in the title of the month range view.
        /// </summary>
        public string TitleSeparator
        {
            get
            {
                if (_titleSeparator != null)
                    return _titleSeparator;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.TitleSeparator;
                else
                    return " - " /* [NOLOC] */;
            }
            set
            {
                // No validation; null clears the override, and the getter then falls back to the
                // theme and then to a literal separator.
                if (_titleSeparator == value)
                    return;

                _titleSeparator = value;
                OnInternalSettingsChanged(UpdateType.Repaint, CellTypes.Year);
            }
        }

        private bool ShouldSerializeTitleSeparator()
        {
            return _titleSeparator != null;
        }

        private void ResetTitleSeparator()
        {
            TitleSeparator = null;
        }
        /// <summary>
        /// Gets or sets the scroll interval of the scroll buttons in the month range view.
        /// </summary>
        public int ScrollInterval
        {
            get
            {
                if (_scrollInterval != -1)
                    return _scrollInterval;
                else if (Calendar != null)
                    return Calendar.GetTheme().MonthRangeSettings.ScrollInterval;
                else
                    return 4;
            }
            set
            {
                // Must be at least 1 unless it is -1; without a calendar it defaults to 4, the
                // same as the default NumberOfMonths.
                if (value != -1 && value < 1)
                    Utilities.RaiseArgumentOutOfRangeException("value",
                        Resources.GetString("ExBelowLowBound", value, "ScrollInterval", 1));

                if (_scrollInterval == value)
                    return;

                _scrollInterval = value;
                // The notification is raised with UpdateType.None, not with a layout or repaint
                // type.
                OnInternalSettingsChanged(UpdateType.None, CellTypes.Year);
            }
        }

        private bool ShouldSerializeScrollInterval()
        {
            return _scrollInterval != -1;
        }

        private void ResetScrollInterval()
        {
            ScrollInterval = -1;
        }


        internal override Orientation Layout
        {
            // This view reports a horizontal layout regardless of any other setting.
            get { return Orientation.Horizontal; }
        }

        internal override TimeSpan GetKeyOffset(DateTime current,
            System.Windows.Forms.Keys key, bool allowTurn, Rectangle contents, RightToLeft rtl)
        {
            // Only the four arrow keys produce an offset. current, allowTurn, contents and rtl are
            // not read, so Left steps back a day even when rtl is set.
            switch (key)
            {
                case System.Windows.Forms.Keys.Left:
                    return TimeSpans.MinusDay;
                case System.Windows.Forms.Keys.Up:
                    return TimeSpans.MinusWeek;
                case System.Windows.Forms.Keys.Right:
                    return TimeSpans.Day;
                case System.Windows.Forms.Keys.Down:
                    return TimeSpans.Week;
            }

            // Any key other than an arrow key yields a zero offset.
            return TimeSpan.Zero;
        }
    }
}
