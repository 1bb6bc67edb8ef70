/*
 * Lists the actions that are internal to the assembly for the item tool, with None as the default
 * zero value.
 */
namespace MindFusion.Scheduling.Compact
{
	internal enum ItemToolAction
	{
		None,
		Move,
		MoveOnly,
		ResizeStart,
		ResizeEnd
	}
}
