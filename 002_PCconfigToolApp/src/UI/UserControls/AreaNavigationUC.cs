/*
 * Provides a row of buttons that swap the hosting area screen for another screen of the same area.
 * When the control is given a parent, it records the hosting form and disables the button whose
 * target is that form's own type. Each click builds the target form, opens it through openNewForm
 * with the host, then closes the host, so navigation replaces the screen rather than stacking a
 * new one.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.Configuring.Areas;

namespace PCconfigToolApp.UI.UserControls
{
    /// <summary>
    /// Moves between the screens of the current area (ConfigurationMgr.CurrentArea).
    /// </summary>
    public partial class AreaNavigationUC : PCconfigToolBaseUserControl
    {
        public AreaNavigationUC()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Disables the button for the form that hosts this control, so a screen cannot reopen
        /// itself.
        /// </summary>
        private void AreaNavigationUC_ParentChanged(object sender, EventArgs e)
        {
            // Set only here, and OpenInsteadOfParent relies on it; it is null when the parent is
            // not a Form.
            parentForm = this.Parent as Form;
            btnDetails.Enabled = !(parentForm is AreaDetailForm);
            btnRelays.Enabled = !(parentForm is AreaRelayListForm);
            btnSwitches.Enabled = !(parentForm is AreaSwitchListForm);
            btnOccSensors.Enabled = !(parentForm is AreaOccSensorListForm);
            btnPhotocells.Enabled = !(parentForm is AreaPhotocellListForm);
        }

        private void OpenInsteadOfParent(PCconfigToolBaseForm form)
        {
            // The new screen is opened while the host is still open, then the host closes, so one
            // screen takes the other's place.
            openNewForm(parentForm, form);
            parentForm.Close();
        }

        private void BtnDetails_Click(object sender, EventArgs e)
        {
            OpenInsteadOfParent(new AreaDetailForm());
        }

        private void BtnRelays_Click(object sender, EventArgs e)
        {
            OpenInsteadOfParent(new AreaRelayListForm());
        }

        private void BtnSwitches_Click(object sender, EventArgs e)
        {
            OpenInsteadOfParent(new AreaSwitchListForm());
        }

        private void BtnOccSensors_Click(object sender, EventArgs e)
        {
            OpenInsteadOfParent(new AreaOccSensorListForm());
        }

        private void BtnPhotocells_Click(object sender, EventArgs e)
        {
            OpenInsteadOfParent(new AreaPhotocellListForm());
        }
    }
}
