/*
 * Declares the callback type for events that confirm an item modification.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void ItemModifyConfirmEventHandler(System.Object sender, ItemModifyConfirmEventArgs e);
}
