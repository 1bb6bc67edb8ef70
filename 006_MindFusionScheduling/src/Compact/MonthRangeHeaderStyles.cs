namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Combination of MonthRangeHeaderStyle flags.
	/// </summary>
	[System.Flags]
	public enum MonthRangeHeaderStyles
	{
		/// <summary>
		/// Buttons covers four bits, 0x10 through 0x80, so all four must be set for
		/// HasFlag(Buttons).
		/// </summary>
		Unspecified = -1,
		None = 0x0,
		Title = 0x1,
		Buttons = 0x10 + 0x20 + 0x40 + 0x80
	}
}
