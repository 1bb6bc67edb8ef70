namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// The orientation of a ResourceView control.
	/// </summary>
	public enum Orientation
	{
		// Can be used to set the orientation used by default.
		Unspecified = -1,

		/// <summary>
		/// The view is horizontal.
		/// </summary>
		Horizontal,

		/// <summary>
		/// The view is vertical.
		/// </summary>
		Vertical,

		Finite
	}
}
