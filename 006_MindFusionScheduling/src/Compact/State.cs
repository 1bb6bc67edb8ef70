/*
 * Lists tri-state switches, with -1 meaning no explicit choice.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum State
	{
		Unspecified = -1,
		Disabled,
		Enabled,
		/// <summary>
		/// False shares the value 0 with Disabled, so the two compare equal.
		/// </summary>
		False = Disabled
    }
}
