namespace MindFusion.Scheduling.Reporting
{
	/// <summary>
	/// Options for sorting data in reports.
	/// </summary>
	public enum Sort
	{
		/// <summary>
		/// Do not sort the data.
		/// </summary>
		None,
		/// <summary>
		/// Sort the data in ascending order.
		/// </summary>
		Ascending,
		/// <summary>
		/// Sort the data in descending order.
		/// </summary>
		Descending
	}
}
