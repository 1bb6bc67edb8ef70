/*
 * Lists timeline placements that are internal to the assembly, numbered 0 to 2.
 */
namespace MindFusion.Scheduling.Compact
{
	internal enum ResourceViewTimeline
	{
		Top,
		Middle,
		Bottom
	}
}
