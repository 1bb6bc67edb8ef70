namespace MindFusion.Scheduling.Compact
{
	public enum WeekRangeViewStyle
	{
		/// <summary>
		/// Unspecified is -1, so WeekPerRow is 0.
		/// </summary>
		Unspecified = -1,
		/// <summary>
		/// Renders for each week a seperate row with a weeknumber.
		/// </summary>
		WeekPerRow,

		/// <summary>
		/// Only displays the Weeknumber with its items.
		/// </summary>
		SingleWeek
	}
}
