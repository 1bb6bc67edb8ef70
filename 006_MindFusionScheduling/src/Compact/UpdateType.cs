namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Specifies update type when an UI change occurs.
	/// </summary>
	internal enum UpdateType
	{
		/// <summary>
		/// The client area of the control is refreshed. Usually used in response to Paint.
		/// </summary>
		Rebuild = 0,

		/// <summary>
		/// Bounds and layout of the widgets in the control are computed. 
		/// It is faster than <see cref="Rebuild"/>, because doesn't actually repaint the client area.
		/// In rare cases, the control may decide not to repaint.
		/// </summary>
		ForceRebuild = 1,

		/// <summary>
		/// Widget bounds are precomputed. It is faster than <see cref="ForceRebuild"/>, 
		/// because item visuals are taken from a cache.
		/// </summary>
		Rebound = 2,

		/// <summary>
		/// The compact refreshes the client area only. It is faster than <see cref="Rebuild"/>, 
		/// but can only be used if the control structure can be determined not to have changed.
		/// </summary>
		Repaint = 3,

		/// <summary>
		/// Client area of the control is not refreshed in response to a state change.
		/// </summary>
		None = 4
	}
}
