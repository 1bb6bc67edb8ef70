/*
 * Shows every area in a one-column grid and sends the user to AreaDetailForm to add or edit, or
 * deletes the selected area in place. PopulateAreas rebinds the data from Area.GetAllAreas and
 * rebuilds the grid's table style, and it runs each time the form is activated. Deletion asks for
 * confirmation, then runs under the indeterminate progress helper. A lost LumaCAN message is
 * reported and the list is left as it was. Otherwise the shared current area is cleared if it was
 * the one deleted, and the list reloads.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    /// <summary>
    /// Lists the areas. The area forms work on ConfigurationMgr.CurrentArea, so it is set (or
    /// cleared for a new area) before AreaDetailForm opens.
    /// </summary>
    public partial class AreaListForm : PCconfigToolBaseForm
    {
        public AreaListForm()
        {
            InitializeComponent();
        }

        private void PopulateAreas()
        {
            // Rebinding replaces the whole list, so each call shows the current set of areas
            // rather than adding to what was shown.
            bindingSourceAreas.DataSource = Area.GetAllAreas();

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // The grid applies this style only when the mapping name matches the list name of the
            // bound source; otherwise it falls back to its default columns.
            tableStyle.MappingName = "Area";

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            // An empty NullText shows a null description as blank instead of the grid's default
            // null text.
            descStyle.NullText = string.Empty;
            descStyle.HeaderText = "Description";
            tableStyle.GridColumnStyles.Add(descStyle);

            // Clearing first keeps repeated calls from adding a second style with the same mapping
            // name, which the styles collection rejects.
            dgAreas.TableStyles.Clear();
            dgAreas.TableStyles.Add(tableStyle);
            ConfigurationMgrLocal.resizeDataGridCols(dgAreas, new bool[] { false });
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // No current area puts AreaDetailForm in create mode.
            ConfigurationMgr.CurrentArea = null;
            openNewForm(this, new AreaDetailForm());
        }

        private void DgAreas_Click(object sender, EventArgs e)
        {
            // An empty binding source has no current item, so a click on an empty grid does
            // nothing.
            if (bindingSourceAreas.Count > 0)
            {
                ConfigurationMgr.CurrentArea = (Area)bindingSourceAreas.Current;
                openNewForm(this, new AreaDetailForm());
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceAreas.Count == 0)
            {
                return;
            }

            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
            // Button2 is the default, so pressing Enter answers No and nothing is deleted.
            DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, string.Empty,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            if (result != DialogResult.Yes)
            {
                return;
            }

            Area selectedArea = (Area)bindingSourceAreas.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedArea.Delete();
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Returning here skips the reload, so the grid still lists the area whose delete
                // failed.
                return;
            }

            // The match is by Id rather than by reference, so the shared current area is cleared
            // whenever it is the deleted area.
            if (ConfigurationMgr.CurrentArea != null && ConfigurationMgr.CurrentArea.Id == selectedArea.Id)
            {
                ConfigurationMgr.CurrentArea = null;
            }
            PopulateAreas();
        }

        private void dgAreas_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgAreas, new bool[] { false });
        }

        private void AreaListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after a detail form closes, so added and renamed areas show.
            PopulateAreas();
        }
    }
}
