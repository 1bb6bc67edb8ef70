/*
 * Lists time units from Second at 0 up to Year at 6.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum TimeUnit 
	{
		Unspecified = -1,
		Second,
		Minute,
		Hour,
		Day,
		Week,
		Month,
		Year
	}
}
