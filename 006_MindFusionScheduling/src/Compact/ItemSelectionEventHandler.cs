/*
 * Declares the callback type for item selection events, following the sender-plus-arguments
 * pattern.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void ItemSelectionEventHandler(System.Object sender, ItemSelectionEventArgs e);
}
