/*
 * Declares the callback type for time-range notifications that are internal to the assembly.
 */
namespace MindFusion.Scheduling.Compact
{
	internal delegate void TimeRangeEventHandler(System.Object sender, TimeRangeArgs e);
}
