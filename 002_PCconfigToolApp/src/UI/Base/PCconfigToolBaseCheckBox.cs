using System.Windows.Forms;

namespace PCconfigToolApp.UI.Base
{
	/// <summary>
	/// The check box every tool form places; it keeps the standard CheckBox behaviour.
	/// </summary>
	public class PCconfigToolBaseCheckBox : CheckBox
	{
	}
}
