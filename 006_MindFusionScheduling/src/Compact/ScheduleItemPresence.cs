namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Specifies item presence in the resource viewport.
	/// </summary>
	internal enum ScheduleItemPresence
	{
		/// <summary>
		/// NotVisible is 0, so default(ScheduleItemPresence) means not visible.
		/// </summary>
		NotVisible,
		WholeDay,
		Inside
	}
}
