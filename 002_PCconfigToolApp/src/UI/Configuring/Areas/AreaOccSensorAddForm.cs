/*
 * Lists the occupancy sensors returned by OccSensor.GetAvailableOccSensors in a grid tinted with
 * the add-device shades, and assigns the chosen one to ConfigurationMgr.CurrentArea. On load it
 * borrows the column setup from AreaOccSensorListForm.ShowOccSensorColumns, so both forms lay out
 * their columns the same way. The Add button and a double-click on the grid both run the same
 * handler, which closes the form after a successful assignment or when no sensors are listed.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    /// <summary>
    /// Lists the occupancy sensors not yet in an area and assigns the chosen one to
    /// ConfigurationMgr.CurrentArea.
    /// </summary>
    public partial class AreaOccSensorAddForm : PCconfigToolBaseForm
    {
        public AreaOccSensorAddForm()
        {
            InitializeComponent();
            this.BackColor = ShadeAddDeviceBackcolor;
            dgOccSensors.BackgroundColor = PCconfigToolBaseDataGrid.ShadeAddDeviceDatagridBackcolor;
        }

        private void AreaOccSensorAddForm_Load(object sender, EventArgs e)
        {
            bindingSourceOccSensors.DataSource = OccSensor.GetAvailableOccSensors();
            AreaOccSensorListForm.ShowOccSensorColumns(dgOccSensors);
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgOccSensors_DoubleClick(object sender, EventArgs e)
        {
            // With no sensors listed, nothing is assigned and the form just closes.
            if (bindingSourceOccSensors.Count > 0)
            {
                OccSensor selectedOccSensor = (OccSensor)bindingSourceOccSensors.Current;
                try
                {
                    ProcessWithIndeterminateProgress(delegate
                    {
                        // The area is read at the time the user confirms, and this form never sets
                        // it, so the opening form must have set CurrentArea first.
                        selectedOccSensor.AssignToArea(ConfigurationMgr.CurrentArea);
                    });
                }
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    // Returning here keeps the form open after a lost message, so the user can try
                    // again or cancel.
                    return;
                }
            }
            Close();
        }

        private void dgOccSensors_Resize(object sender, EventArgs e)
        {
            // Column widths are applied again each time the grid changes size.
            ConfigurationMgrLocal.resizeDataGridCols(dgOccSensors, new bool[] { true, false });
        }
    }
}
