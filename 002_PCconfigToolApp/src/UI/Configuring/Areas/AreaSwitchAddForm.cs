/*
 * Lists the switch buttons available for assignment and assigns the selected ones to the current
 * area. The list is loaded on Load, and each grid row's index points into the same list. Add or a
 * double-click assigns every selected button under a progress indicator, then closes the form. A
 * lost CAN message shows an error and leaves the form open.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaSwitchAddForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Held in grid row order: row i shows element i. Assignment relies on this, so the rows
        /// must stay in the order they were filled.
        /// </summary>
        private List<SwitchButton> switchButtonsToAdd;

        #region Constructor

        public AreaSwitchAddForm()
        {
            InitializeComponent();

            this.BackColor = PCconfigToolBaseForm.ShadeAddDeviceBackcolor;
            dgSwitches.BackgroundColor = PCconfigToolBaseDataGrid.ShadeAddDeviceDatagridBackcolor;

            lblAddSwitch.Text = ConfigResources.AddSwitchToArea;
            lblShiftCntrl.Text = CommonResources.CanUseShiftOrCntl;
            btnAdd.Text = CommonResources.Add;
            btnCancel.Text = CommonResources.Cancel;
        }

        #endregion

        #region Private Methods

        private void AreaSwitchAddForm_Load(object sender, EventArgs e)
        {
            PopulateSwitches();
        }

        private void PopulateSwitches()
        {
            dgSwitches.SuspendLayout();
            // Clearing first makes each new row's index match i in the loop below.
            dgSwitches.Rows.Clear();

            switchButtonsToAdd = SwitchButton.GetAvailableSwitchButtons();
            for (int i = 0; i < switchButtonsToAdd.Count; i++)
            {
                DataGridViewRow row = new DataGridViewRow();
                dgSwitches.Rows.Add(row);

                dgSwitches.Rows[i].Cells[0].Value = switchButtonsToAdd[i].UserDefinedId.ToString();
                dgSwitches.Rows[i].Cells[1].Value = switchButtonsToAdd[i].InputDescription.ToString();
                dgSwitches.Rows[i].Cells[2].Value = switchButtonsToAdd[i].Description;
            }

            dgSwitches.ResumeLayout();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // Add and double-click share one path, so both assign the whole selection.
            dgSwitches_DoubleClick(this, new EventArgs());
        }

        private void dgSwitches_Resize(object sender, EventArgs e)
        {
            // The three column fractions add up to 1.0. For example, a width of 337 leaves 279
            // after padding, giving columns of 25, 128 and 125 after truncation.
            short padding = 58;
            dgSwitches.Columns[0].Width = (int)((dgSwitches.Width - padding) * 0.09); // ID
            dgSwitches.Columns[1].Width = (int)((dgSwitches.Width - padding) * 0.46); // SWITCHES
            dgSwitches.Columns[2].Width = (int)((dgSwitches.Width - padding) * 0.45); // DESCRIPTION
        }

        private void dgSwitches_DoubleClick(object sender, EventArgs e)
        {
            // With no selection nothing is assigned and the form stays open.
            if (dgSwitches.SelectedRows.Count > 0)
            {
                try
                {
                    ProcessWithIndeterminateProgress(delegate
                    {
                        foreach (DataGridViewRow row in dgSwitches.SelectedRows)
                        {
                            // The row index maps straight into switchButtonsToAdd, matching the
                            // order set in PopulateSwitches.
                            SwitchButton selectedSwitchButton = switchButtonsToAdd[row.Index];
                            selectedSwitchButton.AssignToArea(ConfigurationMgr.CurrentArea);
                        }
                        return;
                    });
                }
                catch (Exceptions.LumaCANMessageLostException)
                {
                    // The return skips Close, so the user can retry after the error message.
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }

                // Clean up and close form.
                this.Close();
            }
        }

        #endregion

    }
}
