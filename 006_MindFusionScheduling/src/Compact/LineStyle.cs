/*
 * Lists line styles, with -1 meaning no explicit choice.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum LineStyle
	{
		Unspecified = -1,
		Invisible,
		/// <summary>
		/// Invisible takes 0 and Solid is fixed at 2, so no member has the value 1.
		/// </summary>
		Solid = 2		
	}
}
