/*
 * Declares an enum that is internal to the assembly and has one member.
 */
namespace MindFusion.Scheduling.Compact
{
	internal enum RightToLeft
	{
		WhoCares
	}
}
