namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Header styles of a MonthSingle, MonthRange and MonthList.
	/// </summary>
	[System.Flags]
	public enum MonthHeaderStyles
	{
		/// <summary>
		/// Unspecified is -1, all bits set, so test it by equality before any flag checks. Buttons
		/// use 0x10 and 0x20, days 0x100.
		/// </summary>
		Unspecified = -1,

		/// <summary>
		/// The header is not visible.
		/// </summary>
		None = 0x0,

		/// <summary>
		/// Only a title is displayed.
		/// </summary>
		Title = 0x1,

		/// <summary>
		/// Each day has it own header.
		/// </summary>
		SubheaderPerDay = 0x100,

		/// <summary>
		/// The header contains buttons to change the current month.
		/// </summary>
		MonthButtons = 0x10,

		/// <summary>
		/// The header contains buttons to change the current year.
		/// </summary>
		YearButtons = 0x20,

		PreviousButton = 0x2,

		NextButton = 0x4
	}
}
