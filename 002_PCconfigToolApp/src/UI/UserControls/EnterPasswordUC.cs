using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.UserControls
{
    /// <summary>
    /// Password entry for ProjectToolsForm, which handles btnSubmit and EnterKeyPressedInTextbox.
    /// </summary>
    public partial class EnterPasswordUC : PCconfigToolBaseUserControl
    {
        /// <summary>
        /// Raised when Enter is pressed in the password box, so the host can treat it as Submit.
        /// </summary>
        public event EventHandler EnterKeyPressedInTextbox;

        public EnterPasswordUC()
        {
            InitializeComponent();
        }

        private void TbPassword_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && EnterKeyPressedInTextbox != null)
            {
                EnterKeyPressedInTextbox(this, EventArgs.Empty);
            }
        }
    }
}
