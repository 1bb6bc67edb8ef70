/*
 * Lists placements, with None at 0 and Unspecified at -1.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum Position
	{
		Unspecified = -1,
		None,
		Left,
		Top,
		Right,
		Bottom,
		Hidden
	}
}
