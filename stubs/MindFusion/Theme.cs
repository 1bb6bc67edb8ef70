// Stands in for the rest of the scheduling library's partial class Theme (Theme.cs in 006 holds
// only the LightBrown item and selection parts): the theme fields, the built-in themes and the
// LightBrown view settings, which take the settings' own defaults.
using System;

namespace MindFusion.Scheduling.Compact
{
	public sealed partial class Theme
	{
		const string _defaultFontName = "Tahoma";

		static Theme _standard;
		static Theme _lightBlue;
		static Theme _lightBrown;
		static Theme _windowsXP;

		MonthSettings _monthSettings;
		MonthRangeSettings _monthRangeSettings;
		ListViewSettings _listViewSettings;
		WeekRangeSettings _weekRangeSettings;
		TimetableSettings _timetableSettings;
		ResourceViewSettings _resourceViewSettings;
		ItemSettings _itemSettings;
		CellSettings _calendarCellSettings;
		SelectionStyle _selectionStyle;
		State _selectionEnabled;
		Style _selectionSelectedElementsStyle;
		State _selectionAllowMultiple;
		State _selectionContinuous;

		static Theme()
		{
			// Standard, LightBlue and WindowsXP are built alike here from the settings' defaults,
			// while in the library each built-in theme has its own colors and styles.
			_standard = CreateDefault();
			_lightBlue = CreateDefault();
			_windowsXP = CreateDefault();
			InitializeTheme_LightBrown();
		}

		Theme()
		{
			_calendarCellSettings = new CellSettings(null, CellSettingsType.Calendar);
		}

		static Theme CreateDefault()
		{
			Theme theme = new Theme();
			theme._monthSettings = new MonthSettings(null);
			theme._monthRangeSettings = new MonthRangeSettings(null);
			theme._listViewSettings = new ListViewSettings(null);
			theme._weekRangeSettings = new WeekRangeSettings(null);
			theme._timetableSettings = new TimetableSettings(null);
			theme._resourceViewSettings = new ResourceViewSettings(null);
			theme._itemSettings = new ItemSettings(null);
			theme._selectionStyle = SelectionStyle.None;
			theme._selectionEnabled = State.Enabled;
			theme._selectionSelectedElementsStyle = new Style();
			theme._selectionAllowMultiple = State.Enabled;
			theme._selectionContinuous = State.Disabled;
			return theme;
		}

		public static Theme WindowsXP
		{
			get { return _windowsXP; }
		}

		internal static Theme FromType(ThemeType type)
		{
			switch (type)
			{
				case ThemeType.LightBlue: return _lightBlue;
				case ThemeType.LightBrown: return _lightBrown;
				case ThemeType.WindowsXP: return _windowsXP;
			}
			return _standard;
		}

		internal CellSettings GetCellSettings(CellSettingsType type)
		{
			return type == CellSettingsType.List ? _listViewSettings.CellSettings : _calendarCellSettings;
		}

		static void InitializeTheme_LightBrown_MonthSettings()
		{
			_lightBrown._monthSettings = new MonthSettings(null);
		}

		static void InitializeTheme_LightBrown_MonthRangeSettings()
		{
			_lightBrown._monthRangeSettings = new MonthRangeSettings(null);
		}

		static void InitializeTheme_LightBrown_ListViewSettings()
		{
			_lightBrown._listViewSettings = new ListViewSettings(null);
		}

		static void InitializeTheme_LightBrown_WeekRangeSettings()
		{
			_lightBrown._weekRangeSettings = new WeekRangeSettings(null);
		}

		static void InitializeTheme_LightBrown_TimetableSettings()
		{
			_lightBrown._timetableSettings = new TimetableSettings(null);
		}

		static void InitializeTheme_LightBrown_ResourceViewSettings()
		{
			_lightBrown._resourceViewSettings = new ResourceViewSettings(null);
		}
	}
}
