/*
 * Declares the callback type for general tooltip events.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void TooltipEventHandler(System.Object sender, TooltipEventArgs e);
}
