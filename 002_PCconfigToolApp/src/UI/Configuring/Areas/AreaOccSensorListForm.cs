/*
 * Shows a read-only grid of the occupancy sensors assigned to ConfigurationMgr.CurrentArea and
 * routes the user's choices. Edit or a double-click opens AreaOccSensorDetailForm for the selected
 * sensor. Add opens AreaOccSensorAddForm unless the area already holds 16 devices, and Delete
 * unassigns the selected sensor. The grid is rebuilt from a copy of the area's list on every
 * activation, which is how changes made in the child forms appear. ShowOccSensorColumns is shared
 * with the add form, so both grids show the same two columns.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    /// <summary>
    /// Lists the occupancy sensors assigned to ConfigurationMgr.CurrentArea, and adds more.
    /// </summary>
    public partial class AreaOccSensorListForm : PCconfigToolBaseForm
    {
        public AreaOccSensorListForm()
        {
            InitializeComponent();
            if (ConfigurationMgr.CurrentArea != null)
            {
                lblArea.Text += ConfigurationMgr.CurrentArea.Description;
            }
        }

        private void PopulateOccSensors()
        {
            // A copy of the area's cached list, so unassigning does not change the bound list.
            List<OccSensor> list = new List<OccSensor>();
            // With no current area the grid is bound to an empty list and simply shows no rows.
            if (ConfigurationMgr.CurrentArea != null)
            {
                list.AddRange(ConfigurationMgr.CurrentArea.OccSensors);
            }
            bindingSourceOccSensors.DataSource = list;
            bindingSourceOccSensors.ResetBindings(false);
            // The table style is rebuilt on each populate through the same helper the add form
            // uses.
            ShowOccSensorColumns(dgOccSensors);
        }

        /// <summary>
        /// The ID and description columns of a grid of occupancy sensors, here and on the add form.
        /// </summary>
        internal static void ShowOccSensorColumns(PCconfigToolBaseDataGrid grid)
        {
            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "OccSensor";

            DataGridTextBoxColumn idStyle = new DataGridTextBoxColumn();
            idStyle.MappingName = "UserDefinedId";
            idStyle.HeaderText = "ID";
            // Only the ID column gets a fixed width; Description's width is left to the grid and
            // the resize call below.
            idStyle.Width = 25;
            // An empty NullText shows a blank cell instead of the default "(null)" text.
            idStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(idStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            // Clearing first matters because this runs on every activation, and the collection
            // rejects a second style with the same MappingName.
            grid.TableStyles.Clear();
            grid.TableStyles.Add(tableStyle);
            ConfigurationMgrLocal.resizeDataGridCols(grid, new bool[] { true, false });
        }

        private void DgOccSensors_Click(object sender, EventArgs e)
        {
            // This handler serves both the grid's double-click and the Edit button, and does
            // nothing when the grid is empty.
            if (bindingSourceOccSensors.Count > 0)
            {
                AreaOccSensorDetailForm form = new AreaOccSensorDetailForm();
                // The sensor is set before the form is opened, so the detail form has it from the
                // start.
                form.OccSensor = (OccSensor)bindingSourceOccSensors.Current;
                openNewForm(this, form);
            }
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // The same 16-device limit as the other area lists.
            if (ConfigurationMgr.CurrentArea.DeviceCount >= 16)
            {
                // Example: with DeviceCount at 16 this warning shows and the add form never opens;
                // at 15 it opens.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(string.Format(ConfigResources.MaxAreaDevicesExceeded, (byte)16), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }
            openNewForm(this, new AreaOccSensorAddForm());
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            // With an empty list Current is null, so this return keeps the cast and the
            // unassignment from running on nothing.
            if (bindingSourceOccSensors.Count == 0)
            {
                return;
            }

            OccSensor selectedOccSensor = (OccSensor)bindingSourceOccSensors.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedOccSensor.UnAssignFromArea(ConfigurationMgr.CurrentArea);
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Returning here skips the repopulate, so the grid still shows the sensor whose
                // unassignment failed.
                return;
            }
            // Rebuilds from the area after success, so the unassigned sensor drops out of the
            // grid.
            PopulateOccSensors();
        }

        private void dgOccSensors_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgOccSensors, new bool[] { true, false });
        }

        private void AreaOccSensorListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after the detail form closes, so edits show.
            PopulateOccSensors();
        }
    }
}
