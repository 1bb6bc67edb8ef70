namespace MindFusion.Scheduling.Compact
{
	public enum ResourceLengthMethod
	{
		/// <summary>
		/// Unspecified is -1, so Exact is 0 and MinimumAuto is 2. MinimumFixed and MinimumAuto
		/// share the same lower bound; only MinimumAuto also extends on resize.
		/// </summary>
		Unspecified = -1,
		/// <summary>
		/// The resource bounds take exactly the size of its callenders.
		/// </summary>
		Exact,

		/// <summary>
		/// The resource bounds cannot become smaller than the bounds of its callenders.
		/// </summary>
		MinimumFixed,

		/// <summary>
		/// The resource bounds cannot become smaller than the bounds of its callenders.
		/// When an item is resized, the callenders automatically extend to accommodate it,
		/// if it crosses outside the boundaries of the resource.
		/// </summary>
		MinimumAuto
	}
}
