/*
 * Lists the theme types, numbered explicitly from 0 to 3.
 */
namespace MindFusion.Scheduling.Compact
{
	public enum ThemeType
	{
        Standard = 0,
        LightBlue = 1,
        LightBrown = 2,
        WindowsXP = 3
	}
}
