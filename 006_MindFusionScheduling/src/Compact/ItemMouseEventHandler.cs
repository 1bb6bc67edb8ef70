/*
 * Declares the callback type for mouse events raised on an item.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void ItemMouseEventHandler(System.Object sender, ItemMouseEventArgs e);
}
