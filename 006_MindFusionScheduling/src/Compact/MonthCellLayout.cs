namespace MindFusion.Scheduling.Compact
{
	public enum MonthCellLayout
	{
		/// <summary>
		/// Unspecified is 0 here, unlike most enums in this namespace, so default(MonthCellLayout)
		/// is Unspecified.
		/// </summary>
		Unspecified,
		/// <summary>
		/// Item bars are placed linearly in every cell.
		/// </summary>
		Linear,

		/// <summary>
		/// If there is enough free space item bars are placed in 2 columns.
		/// </summary>
		Grid
	}
}
