namespace MindFusion.Scheduling.Compact
{
	public enum ResourceViewStyle
	{
		Unspecified = -1,
		/// <summary>
		/// Each resource takes an equally sized region and items are positioned proportionally.
		/// </summary>
		General,
		/// <summary>
		/// Lanes is 1, following General at 0.
		/// </summary>
		Lanes,

		Group
	}
}
