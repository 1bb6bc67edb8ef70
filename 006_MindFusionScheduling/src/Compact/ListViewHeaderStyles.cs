namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Header styles of an EventList, CustomList and GanttList.
	/// </summary>
	[System.Flags]
	public enum ListViewHeaderStyles
	{
		/// <summary>
		/// Unspecified is -1, all bits set, so flag tests against it always match; compare it by
		/// equality.
		/// </summary>
		Unspecified = -1,

		/// <summary>
		/// The header is not visible.
		/// </summary>
		None = 0x0,

		/// <summary>
		/// Only a title line is displayed.
		/// </summary>
		Title = 0x1,

		/// <summary>
		/// Each column has its own header.
		/// </summary>
		SubheaderPerCell = 0x10 + 0x20 + 0x40 + 0x80,

		/// <summary>
		/// One common header for all columns.
		/// </summary>
		Subheader = 0x100
	}
}
