/*
 * Declares the callback type for events that report a modified item.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void ItemModifiedEventHandler(System.Object sender, ItemModifiedEventArgs e);
}
