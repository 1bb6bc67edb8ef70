/*
 * Builds the LightBrown theme by creating a Theme and filling its item and selection settings
 * property by property, and exposes the prepared themes and their settings through static and
 * internal getters. InitializeTheme_LightBrown must create the instance before its helpers run,
 * because each helper writes straight into _lightBrown. A nested SystemColors class snapshots
 * several system colors once, and because it shadows System.Drawing.SystemColors inside Theme,
 * unqualified SystemColors references here read those snapshots while the SysColors alias reaches
 * the live ones.
 */
using SysColors = System.Drawing.SystemColors;
using SysColor = System.Drawing.Color;
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents a predefined set of settings that is applied to a component.
	/// </summary>
	public sealed partial class Theme
	{
		#region InitializeTheme_LightBrown()

		/// <summary>
		/// Fills the LightBrown item settings: band sizes, header size, indicator flags and two
		/// complete style blocks, SelectedItemStyle and Style, with every text, border, header and
		/// image property written explicitly.
		/// </summary>
		static void InitializeTheme_LightBrown_ItemSettings()
		{
			// The settings object has to exist before any of the assignments below, since each
			// line writes into it through _lightBrown.
			_lightBrown._itemSettings = new ItemSettings(null);
			_lightBrown._itemSettings.CapIncompleteSegments = State.Disabled;
			_lightBrown._itemSettings.EnableDefaultRendering = State.Enabled;
			_lightBrown._itemSettings.HeaderSize = 16;
			_lightBrown._itemSettings.ItemsVisible = State.Enabled;
			// These band sizes feed ResourceItemTester: a MoveBandSize of 3 strips three pixels
			// off the top of an item, and a ResizeBandSize of 3 is raised to the 5-pixel minimum
			// there before the quarter-width cap applies.
			_lightBrown._itemSettings.MoveBandSize = 3;
			_lightBrown._itemSettings.Padding = 2;
			_lightBrown._itemSettings.ResizeBandSize = 3;
			// Each style gets its own new Font instance at 8 points, so the selected and normal
			// styles never share a font object.
			_lightBrown._itemSettings.SelectedItemStyle.Font = new
				Font(_defaultFontName, 8f, System.Drawing.FontStyle.Regular);
			_lightBrown._itemSettings.SelectedItemStyle.TextColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.TextShadowStyle = ShadowStyle.None;
			_lightBrown._itemSettings.SelectedItemStyle.TextShadowColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.TextShadowOffset = 1;
			_lightBrown._itemSettings.SelectedItemStyle.TextAlignment = MindFusion.Drawing.TextAlignment.TopLeft;
			_lightBrown._itemSettings.SelectedItemStyle.TextLeftMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.TextTopMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.TextRightMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.TextBottomMargin = 0;
			// All four borders use width 1 and the same color as LineColor, so a color change for
			// this style has to be made on five properties to stay consistent.
			_lightBrown._itemSettings.SelectedItemStyle.BorderTopColor = SysColor.FromArgb(4,161,0);
			_lightBrown._itemSettings.SelectedItemStyle.BorderTopWidth = 1;
			_lightBrown._itemSettings.SelectedItemStyle.BorderLeftColor = SysColor.FromArgb(4,161,0);
			_lightBrown._itemSettings.SelectedItemStyle.BorderLeftWidth = 1;
			_lightBrown._itemSettings.SelectedItemStyle.BorderBottomColor = SysColor.FromArgb(4,161,0);
			_lightBrown._itemSettings.SelectedItemStyle.BorderBottomWidth = 1;
			_lightBrown._itemSettings.SelectedItemStyle.BorderRightColor = SysColor.FromArgb(4,161,0);
			_lightBrown._itemSettings.SelectedItemStyle.BorderRightWidth = 1;
			_lightBrown._itemSettings.SelectedItemStyle.LineColor = SysColor.FromArgb(4,161,0);
			_lightBrown._itemSettings.SelectedItemStyle.FillColor = SysColor.FromArgb(73,201,69);
			// Both FillColor and Brush are set for this style, each with its own color value.
			_lightBrown._itemSettings.SelectedItemStyle.Brush = new MindFusion.Drawing.SolidBrush(SysColor.FromArgb(121,254,118));
			_lightBrown._itemSettings.SelectedItemStyle.HeaderFont = new
				Font(_defaultFontName, 8f, System.Drawing.FontStyle.Bold);
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextColor = SysColor.FromArgb(3,115,0);
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextShadowStyle = ShadowStyle.None;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextShadowColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextShadowOffset = 1;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextLeftMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextTopMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextRightMargin = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextBottomMargin = 0;
			// Header borders keep a color but have width 0 on every side.
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderTopColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderTopWidth = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderLeftColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderLeftWidth = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderBottomColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderBottomWidth = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderRightColor = SysColor.Black;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBorderRightWidth = 0;
			_lightBrown._itemSettings.SelectedItemStyle.HeaderTextAlignment = MindFusion.Drawing.TextAlignment.MiddleCenter;
			// SystemColors here resolves to the nested Theme.SystemColors, so the header brush
			// takes the Window color captured when that class was first initialized, not the
			// current system value.
			_lightBrown._itemSettings.SelectedItemStyle.HeaderBrush = new MindFusion.Drawing.SolidBrush(SystemColors.Window);
			_lightBrown._itemSettings.SelectedItemStyle.Image = null;
			_lightBrown._itemSettings.SelectedItemStyle.ImageIndex = -2;
			_lightBrown._itemSettings.SelectedItemStyle.ImageAlignment = MindFusion.Drawing.ImageAlignment.Center;
			// Shadow color and offset are stored even though ShadowStyle is set to None just
			// below.
			_lightBrown._itemSettings.ShadowColor = SysColor.FromArgb(0,0,0);
			_lightBrown._itemSettings.ShadowOffset = 3;
			_lightBrown._itemSettings.ShadowStyle = ShadowStyle.None;
			// All the cue and icon flags for continuation, more items, recurrence, recurrence
			// exceptions and reminders are enabled.
			_lightBrown._itemSettings.ShowContinuationArrows = State.Enabled;
			_lightBrown._itemSettings.ShowMoreItemsCue = State.Enabled;
			_lightBrown._itemSettings.ShowRecurrenceExceptionIcons = State.Enabled;
			_lightBrown._itemSettings.ShowRecurrenceIcons = State.Enabled;
			_lightBrown._itemSettings.ShowReminderIcons = State.Enabled;
			_lightBrown._itemSettings.Size = 16;
			_lightBrown._itemSettings.Spacing = 2;
			// This block mirrors SelectedItemStyle property for property and in the same order,
			// differing in colors; keeping the two lists aligned makes a missed property easy to
			// spot.
			_lightBrown._itemSettings.Style.Font = new
				Font(_defaultFontName, 8f, System.Drawing.FontStyle.Regular);
			_lightBrown._itemSettings.Style.TextColor = SysColor.FromArgb(107,105,107);
			_lightBrown._itemSettings.Style.TextShadowStyle = ShadowStyle.None;
			_lightBrown._itemSettings.Style.TextShadowColor = SysColor.Black;
			_lightBrown._itemSettings.Style.TextShadowOffset = 1;
			_lightBrown._itemSettings.Style.TextAlignment = MindFusion.Drawing.TextAlignment.TopLeft;
			_lightBrown._itemSettings.Style.TextLeftMargin = 0;
			_lightBrown._itemSettings.Style.TextTopMargin = 0;
			_lightBrown._itemSettings.Style.TextRightMargin = 0;
			_lightBrown._itemSettings.Style.TextBottomMargin = 0;
			_lightBrown._itemSettings.Style.BorderTopColor = SysColor.FromArgb(162,160,0);
			_lightBrown._itemSettings.Style.BorderTopWidth = 1;
			_lightBrown._itemSettings.Style.BorderLeftColor = SysColor.FromArgb(162,160,0);
			_lightBrown._itemSettings.Style.BorderLeftWidth = 1;
			_lightBrown._itemSettings.Style.BorderBottomColor = SysColor.FromArgb(162,160,0);
			_lightBrown._itemSettings.Style.BorderBottomWidth = 1;
			_lightBrown._itemSettings.Style.BorderRightColor = SysColor.FromArgb(162,160,0);
			_lightBrown._itemSettings.Style.BorderRightWidth = 1;
			_lightBrown._itemSettings.Style.LineColor = SysColor.FromArgb(162,160,0);
			_lightBrown._itemSettings.Style.FillColor = SysColor.FromArgb(222,220,40);
			_lightBrown._itemSettings.Style.Brush = new MindFusion.Drawing.SolidBrush(SysColor.FromArgb(255,253,96));
			_lightBrown._itemSettings.Style.HeaderFont = new
				Font(_defaultFontName, 8f, System.Drawing.FontStyle.Bold);
			_lightBrown._itemSettings.Style.HeaderTextColor = SysColor.FromArgb(133,131,0);
			_lightBrown._itemSettings.Style.HeaderTextShadowStyle = ShadowStyle.None;
			_lightBrown._itemSettings.Style.HeaderTextShadowColor = SysColor.Black;
			_lightBrown._itemSettings.Style.HeaderTextShadowOffset = 1;
			_lightBrown._itemSettings.Style.HeaderTextLeftMargin = 0;
			_lightBrown._itemSettings.Style.HeaderTextTopMargin = 0;
			_lightBrown._itemSettings.Style.HeaderTextRightMargin = 0;
			_lightBrown._itemSettings.Style.HeaderTextBottomMargin = 0;
			_lightBrown._itemSettings.Style.HeaderBorderTopColor = SysColor.Black;
			_lightBrown._itemSettings.Style.HeaderBorderTopWidth = 0;
			_lightBrown._itemSettings.Style.HeaderBorderLeftColor = SysColor.Black;
			_lightBrown._itemSettings.Style.HeaderBorderLeftWidth = 0;
			_lightBrown._itemSettings.Style.HeaderBorderBottomColor = SysColor.Black;
			_lightBrown._itemSettings.Style.HeaderBorderBottomWidth = 0;
			_lightBrown._itemSettings.Style.HeaderBorderRightColor = SysColor.Black;
			_lightBrown._itemSettings.Style.HeaderBorderRightWidth = 0;
			_lightBrown._itemSettings.Style.HeaderTextAlignment = MindFusion.Drawing.TextAlignment.MiddleCenter;
			// As in the selected style, this header brush reads the Window color snapshot from the
			// nested SystemColors class.
			_lightBrown._itemSettings.Style.HeaderBrush = new MindFusion.Drawing.SolidBrush(SystemColors.Window);
			_lightBrown._itemSettings.Style.Image = null;
			_lightBrown._itemSettings.Style.ImageIndex = -2;
			_lightBrown._itemSettings.Style.ImageAlignment = MindFusion.Drawing.ImageAlignment.Center;
		}

		/// <summary>
		/// Sets the LightBrown selection behaviour and builds the style used to draw selected
		/// elements.
		/// </summary>
		static void InitializeTheme_LightBrown_Selection()
		{
			// The selection style is None while selection itself stays enabled.
			_lightBrown._selectionStyle = SelectionStyle.None;
			_lightBrown._selectionEnabled = State.Enabled;
			// A fresh Style is created, and only its borders, brushes, fill and header text color
			// are assigned; every other property keeps the default that Style gives it.
			_lightBrown._selectionSelectedElementsStyle = new Style();
			_lightBrown._selectionSelectedElementsStyle.BorderTopColor = SysColor.FromArgb(211,185,105);
			_lightBrown._selectionSelectedElementsStyle.BorderTopWidth = 1;
			_lightBrown._selectionSelectedElementsStyle.BorderLeftColor = SysColor.FromArgb(211,185,105);
			_lightBrown._selectionSelectedElementsStyle.BorderLeftWidth = 1;
			_lightBrown._selectionSelectedElementsStyle.BorderBottomColor = SysColor.FromArgb(211,185,105);
			_lightBrown._selectionSelectedElementsStyle.BorderBottomWidth = 1;
			_lightBrown._selectionSelectedElementsStyle.BorderRightColor = SysColor.FromArgb(211,185,105);
			_lightBrown._selectionSelectedElementsStyle.BorderRightWidth = 1;
			_lightBrown._selectionSelectedElementsStyle.Brush = new MindFusion.Drawing.SolidBrush(SysColor.FromArgb(244,222,153));
			_lightBrown._selectionSelectedElementsStyle.FillColor = SysColor.FromArgb(244,222,153);
			_lightBrown._selectionSelectedElementsStyle.HeaderBrush = new MindFusion.Drawing.SolidBrush(SysColor.FromArgb(221,196,117));
			_lightBrown._selectionSelectedElementsStyle.HeaderTextColor = SysColor.Black;
			// Several elements may be selected at once, but continuous selection is off.
			_lightBrown._selectionAllowMultiple = State.Enabled;
			_lightBrown._selectionContinuous = State.Disabled;
		}

		/// <summary>
		/// Creates the LightBrown theme and fills each settings group through its helper.
		/// </summary>
		static void InitializeTheme_LightBrown()
		{
			// The instance must exist before the helpers run, since each one assigns into
			// _lightBrown and would fail on a null reference otherwise.
			_lightBrown = new Theme();
			InitializeTheme_LightBrown_MonthSettings();
			InitializeTheme_LightBrown_MonthRangeSettings();
			InitializeTheme_LightBrown_MonthRangeSettings();
			InitializeTheme_LightBrown_ListViewSettings();
			InitializeTheme_LightBrown_WeekRangeSettings();
			InitializeTheme_LightBrown_TimetableSettings();
			InitializeTheme_LightBrown_ResourceViewSettings();
			InitializeTheme_LightBrown_ItemSettings();
			InitializeTheme_LightBrown_Selection();
		}

		#endregion

		#region Simulated system colors

		/// <summary>
		/// Holds copies of the system colors.
		/// </summary>
		sealed class SystemColors
		{
			/// <summary>
			/// Runs once, before the first use of the class, and fixes each color at that moment.
			/// </summary>
			static SystemColors()
			{
				// Reading ToArgb and rebuilding with FromArgb yields a plain color with the same
				// value but no system-color identity, so a later change to the system palette does
				// not change the copy.
				SysColor colorCopy = SysColors.ControlText;
				_controlText =	SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.ControlLight;
				_controlLight = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.ControlDark;
				_controlDark = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.WindowFrame;
				_windowFrame = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.Window;
				_window =	SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.GrayText;
				_grayText = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.ActiveCaption;
				_activeCaption = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.HighlightText;
				_highlightText = SysColor.FromArgb(colorCopy.ToArgb());
				colorCopy = SysColors.ActiveCaptionText;
				_activeCaptionText = SysColor.FromArgb(colorCopy.ToArgb());
				// Same snapshot pattern written inline without the temporary.
				_highlight = SysColor.FromArgb(SysColors.Highlight.ToArgb());
			}

			/// <summary>
			/// Only the static constructor assigns these fields, so every getter returns the value
			/// captured at class initialization.
			/// </summary>
			static SysColor _controlText;
			static SysColor _controlLight;
			static SysColor _controlDark;
			static SysColor _windowFrame;
			static SysColor _window;
			static SysColor _grayText;
			static SysColor _activeCaption;
			static SysColor _highlightText;
			static SysColor _activeCaptionText;
			static SysColor _highlight;

			/// <summary>
			/// 	Window text color.
			/// </summary>
			public static SysColor ControlText
			{
				get
				{
					return _controlText;
				}
			}

			/// <summary>
			/// ControlLight, ControlDark and WindowFrame have no doc comments but work like the
			/// others, returning their snapshot.
			/// </summary>
			public static SysColor ControlLight
			{
				get
				{
					return _controlLight;
				}
			}

			public static SysColor ControlDark
			{
				get
				{
					return _controlDark;
				}
			}

			public static SysColor WindowFrame
			{
				get
				{
					return _windowFrame;
				}
			}

			/// <summary>
			/// 	Window background color.
			/// </summary>
			public static SysColor Window
			{
				get
				{
					return _window;
				}
			}

			/// <summary>
			/// 	Grayed text.
			/// </summary>
			public static SysColor GrayText
			{
				get
				{
					return _grayText;
				}
			}

			/// <summary>
			/// 	Caption background color of the active window.
			/// </summary>
			public static SysColor ActiveCaption
			{
				get
				{
					return _activeCaption;
				}
			}

			/// <summary>
			/// 	Selected text
			/// </summary>
			public static SysColor HighlightText
			{
				get
				{
					return _highlightText;
				}
			}

			/// <summary>
			/// 	Caption text of the active window.
			/// </summary>
			public static SysColor ActiveCaptionText
			{
				get
				{
					return _activeCaptionText;
				}
			}

			/// <summary>
			/// 	Selection color.
			/// </summary>
			public static SysColor Highlight
			{
				get
				{
					return _highlight;
				}
			}
		}

		#endregion

		/// <summary>
		/// Returns the Standard theme held in a static field, the same object on every call.
		/// </summary>
		public static Theme Standard
		{
			get
			{
				return _standard;
			}
		}

		/// <summary>
		/// Gets the LightBlue theme of the component.
		/// </summary>
		public static Theme LightBlue
		{
			get
			{
				// The Theme prefix is redundant inside the class; it reads the same static field
				// an unqualified name would.
				return Theme._lightBlue;
			}
		}

		/// <summary>
		/// Gets the LightBrown theme of the component.
		/// </summary>
		public static Theme LightBrown
		{
			get
			{
				return Theme._lightBrown;
			}
		}

		/// <summary>
		/// The internal getters below hand out the settings stored on the theme; for LightBrown,
		/// ItemSettings and the selection values are the ones filled by the initializers above.
		/// </summary>
		internal MonthSettings MonthSettings
		{
			get
			{
				return _monthSettings;
			}
		}

		internal MonthRangeSettings MonthRangeSettings
		{
			get
			{
				return _monthRangeSettings;
			}
		}

		internal ListViewSettings ListViewSettings
		{
			get
			{
				return _listViewSettings;
			}
		}

		internal WeekRangeSettings WeekRangeSettings
		{
			get
			{
				return _weekRangeSettings;
			}
		}

		internal TimetableSettings TimetableSettings
		{
			get
			{
				return _timetableSettings;
			}
		}

		internal ResourceViewSettings ResourceViewSettings
		{
			get
			{
				return _resourceViewSettings;
			}
		}

		internal ItemSettings ItemSettings
		{
			get
			{
				return _itemSettings;
			}
		}

		/// <summary>
		/// For LightBrown this is None, as set in InitializeTheme_LightBrown_Selection.
		/// </summary>
		internal SelectionStyle SelectionStyle
		{
			get
			{
				return _selectionStyle;
			}
		}

		/// <summary>
		/// For LightBrown this is Enabled.
		/// </summary>
		internal State SelectionEnabled
		{
			get
			{
				return _selectionEnabled;
			}
		}

		/// <summary>
		/// Returns the Style built in InitializeTheme_LightBrown_Selection, whose unset properties
		/// keep their Style defaults.
		/// </summary>
		internal Style SelectionSelectedElementsStyle
		{
			get
			{
				return _selectionSelectedElementsStyle;
			}
		}

		/// <summary>
		/// For LightBrown this is Enabled, allowing several selected elements.
		/// </summary>
		internal State SelectionAllowMultiple
		{
			get
			{
				return _selectionAllowMultiple;
			}
		}

		/// <summary>
		/// For LightBrown this is Disabled.
		/// </summary>
		internal State SelectionContinuous
		{
			get
			{
				return _selectionContinuous;
			}
		}
	}
}
