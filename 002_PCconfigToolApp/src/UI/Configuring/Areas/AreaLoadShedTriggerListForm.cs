/*
 * Shows a read-only grid of the load-shed triggers assigned to ConfigurationMgr.CurrentArea, with
 * Add opening AreaLoadShedTriggerAddForm and Delete unassigning the selected trigger. The grid is
 * rebuilt from a copy of the area's list on each activation and after each successful
 * unassignment. Adding is refused once the area holds 16 devices, and a lost LumaCAN message is
 * reported without touching the grid.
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
    /// Lists the load-shed triggers assigned to ConfigurationMgr.CurrentArea, a load-shed area.
    /// </summary>
    public partial class AreaLoadShedTriggerListForm : PCconfigToolBaseForm
    {
        public AreaLoadShedTriggerListForm()
        {
            InitializeComponent();
            // The null check only guards this label; the other handlers read CurrentArea directly,
            // so an area must be selected before they run.
            if (ConfigurationMgr.CurrentArea != null)
            {
                lblArea.Text += ConfigurationMgr.CurrentArea.Description;
            }
        }

        private void PopulateLoadShedTriggers()
        {
            // A copy of the area's cached list, so unassigning does not change the bound list.
            bindingSourceLoadShedTriggers.DataSource = new List<LoadShedTrigger>(ConfigurationMgr.CurrentArea.LoadShedTriggers);
            // ResetBindings(false) makes the grid reread the new list; false means only values
            // changed, not the item schema.
            bindingSourceLoadShedTriggers.ResetBindings(false);

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "LoadShedTrigger";

            DataGridTextBoxColumn idStyle = new DataGridTextBoxColumn();
            idStyle.MappingName = "UserDefinedId";
            idStyle.HeaderText = "ID";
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
            dgLoadShedTriggers.TableStyles.Clear();
            dgLoadShedTriggers.TableStyles.Add(tableStyle);
            // Repeats the Resize handler's call, so the new columns are laid out at once rather
            // than on the next resize.
            ConfigurationMgrLocal.resizeDataGridCols(dgLoadShedTriggers, new bool[] { true, false });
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
            openNewForm(this, new AreaLoadShedTriggerAddForm());
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            // With an empty list Current is null, so this return keeps the cast and the
            // unassignment from running on nothing.
            if (bindingSourceLoadShedTriggers.Count == 0)
            {
                return;
            }

            LoadShedTrigger selectedTrigger = (LoadShedTrigger)bindingSourceLoadShedTriggers.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedTrigger.UnAssignFromArea(ConfigurationMgr.CurrentArea);
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Returning here skips the repopulate, so the grid still shows the trigger whose
                // unassignment failed.
                return;
            }
            // Rebuilds from the area after success, so the unassigned trigger drops out of the
            // grid.
            PopulateLoadShedTriggers();
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void dgLoadShedTriggers_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgLoadShedTriggers, new bool[] { true, false });
        }

        private void AreaLoadShedTriggerListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after the add form closes, so new triggers show.
            PopulateLoadShedTriggers();
        }
    }
}
