namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Specifies how an item is drawn when selected.
	/// </summary>
	public enum SelectionStyle
	{
		/// <summary>
		/// Unspecified is -1, so None is 0 and FocusFrame 1.
		/// </summary>
		Unspecified = -1,
		None,
		FocusFrame
	}
}
