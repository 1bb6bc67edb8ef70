/*
 * Declares the callback type for settings-changed notifications that are internal to the assembly.
 */
namespace MindFusion.Scheduling.Compact
{
	internal delegate void SettingsEventHandler(System.Object sender, SettingsChangedArgs e);
}
