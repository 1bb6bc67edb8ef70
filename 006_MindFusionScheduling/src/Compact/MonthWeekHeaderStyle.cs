namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Unspecified is -1 and None is 0, so Left is 1 and Right is 2.
	/// </summary>
	public enum MonthWeekHeaderStyle
	{
		/// <summary>
		/// Use the default setting.
		/// </summary>
		Unspecified = -1,
		/// <summary>
		/// The option is disabled.
		/// </summary>
		None = 0,

		/// <summary>
		/// The week numbers are displayed at the left side of the weeks.
		/// </summary>
		Left,

		/// <summary>
		/// The week numbers are displayed at the right side of the weeks.
		/// </summary>
		Right
	}
}
