/*
 * Lists clock display options, where Unspecified is the zero default.
 */
namespace MindFusion.Scheduling.Compact 
{
	public enum ShowClocks
	{
		Unspecified,
		Never,
		Default,
		Always
	}
}
