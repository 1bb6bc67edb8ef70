/*
 * Lists minute formats, with -1 meaning no explicit choice.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum MinuteFormat
	{
		Unspecified = -1,
		NoLeadingZero,
		LeadingZero,
		Colons
	}
}
