using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Shows a DRC smart pack: its description and its relays, each configured in
    /// DRCSmartPackConfigurationForm.
    /// </summary>
    public partial class DRCSmartPackDetailForm : PCconfigToolBaseForm
    {
        public DRCSmartPackDetailForm()
        {
            InitializeComponent();
            tbDescription.MaxLength = 50;
        }

        /// <summary>
        /// The smart pack being edited; set by the caller before the form opens.
        /// </summary>
        public DRCSmartPack DRCSmartPack { get; set; }

        private void DRCSmartPackDetailForm_Load(object sender, EventArgs e)
        {
            lblSmartPackDetail.Text = DRCSmartPack.LumaCANAddress + " " + lblSmartPackDetail.Text;
            lblSize.Text += DRCSmartPack.Size;
            lblChannels.Text += DRCSmartPack.ChannelNumberRange;
            tbDescription.Text = DRCSmartPack.Description;

            // DRCRelays adds the rows to the pack's list on every read, so it is read once here.
            bindingSourceRelays.DataSource = new List<DRCRelay>(DRCSmartPack.DRCRelays);

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "DRCRelay";

            DataGridTextBoxColumn channelStyle = new DataGridTextBoxColumn();
            channelStyle.MappingName = "Channel";
            channelStyle.HeaderText = "Channel";
            channelStyle.Width = 55;
            tableStyle.GridColumnStyles.Add(channelStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            dgRelays.TableStyles.Clear();
            dgRelays.TableStyles.Add(tableStyle);
            ConfigurationMgrLocal.resizeDataGridCols(dgRelays, new bool[] { true, false });
        }

        private void DgRelays_Click(object sender, EventArgs e)
        {
            if (bindingSourceRelays.Count > 0)
            {
                DRCSmartPackConfigurationForm form = new DRCSmartPackConfigurationForm();
                form.DRCRelay = (DRCRelay)bindingSourceRelays.Current;
                openNewForm(this, form);
            }
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            DRCSmartPack.Description = tbDescription.Text.Trim();
            DRCSmartPack.Save();
            Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgRelays_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgRelays, new bool[] { true, false });
        }

        private void DRCSmartPackDetailForm_Activated(object sender, EventArgs e)
        {
            // The configuration form edits the listed relays in place; this redraws them.
            bindingSourceRelays.ResetBindings(false);
        }
    }
}
