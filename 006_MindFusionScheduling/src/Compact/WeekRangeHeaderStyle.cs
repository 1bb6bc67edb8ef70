namespace MindFusion.Scheduling.Compact
{
	[System.Flags]
	public enum WeekRangeHeaderStyle
	{
		/// <summary>
		/// Unspecified is -1, all bits set; Title and Reference are distinct bits and can be
		/// combined.
		/// </summary>
		Unspecified = -1,
		/// <summary>
		/// No header.
		/// </summary>
		None = 0,

		/// <summary>
		/// A Title.
		/// </summary>
		Title = 1,

		/// <summary>
		/// The date range is displayed.
		/// </summary>
		Reference = 2
	}
}
