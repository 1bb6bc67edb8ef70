/*
 * Declares the callback type for events that concern an item's tooltip.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void ItemTooltipEventHandler(System.Object sender, ItemTooltipEventArgs e);
}
