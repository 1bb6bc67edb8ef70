namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// How an item behaves when the user modifies it with the mouse.
	/// </summary>
	/// <remarks>
	/// Note that this option does not apply to month/week range views and agenda view.
	/// </remarks>
	public enum ItemModificationStyle
	{
		/// <summary>
		/// The item changes as the user modifies it.
		/// </summary>
		InPlace,

		/// <summary>
		/// The item is drawn transparent when modified, with outline.
		/// </summary>
		Transparent,

		/// <summary>
		/// The item is drawn with solid outline.
		/// </summary>
		SolidOutline,

		/// <summary>
		/// The item is drawn as a rectangle with dash outline.
		/// </summary>
		DashOutline,

		/// <summary>
		/// The item is drawn as a black rectangle.
		/// </summary>
		Black,
	}
}
