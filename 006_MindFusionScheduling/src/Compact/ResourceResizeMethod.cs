namespace MindFusion.Scheduling.Compact
{
	public enum ResourceResizeMethod
	{
		/// <summary>
		/// Values are set explicitly; Unspecified is -1 and never a resize mode.
		/// </summary>
		Unspecified = -1,
		/// <summary>
		/// The column is resized to fit items within.
		/// </summary>
		ItemBounds = 0,

		/// <summary>
		/// The column is resized to fit its item times.
		/// </summary>
		DurationBounds = 1
	}
}
