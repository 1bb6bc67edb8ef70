using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.UserControls
{
	/// <summary>
	/// Base of the user controls placed on the tool forms.
	/// </summary>
	public class PCconfigToolBaseUserControl : UserControl
	{
		/// <summary>
		/// Opens a form as a child of the main window, filling its client area, as
		/// PCconfigToolBaseForm.openNewForm does.
		/// </summary>
		public static void openNewForm(Form previousForm, PCconfigToolBaseForm newForm)
		{
			newForm.MdiParent = KeypadMgr.mainForm;
			newForm.Dock = DockStyle.Fill;

			newForm.Show();
		}
	}
}
