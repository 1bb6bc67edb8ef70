/*
 * Declares the callback type for events that confirm a change to a recurring item.
 */
namespace MindFusion.Scheduling.Compact
{
	public delegate void RecurringItemConfirmEventHandler(System.Object sender, RecurringItemConfirmEventArgs e);
}
