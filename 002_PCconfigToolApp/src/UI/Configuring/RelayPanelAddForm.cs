using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Adds a relay panel to the project: node id, size and starting channel are chosen here.
    /// </summary>
    public partial class RelayPanelAddForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// The number of panels (smart packs included) in the list that opens this form.
        /// </summary>
        public int relayPanelCount;

        public RelayPanelAddForm()
        {
            InitializeComponent();
            this.BackColor = ShadeAddDeviceBackcolor;
        }

        private void RelayPanelAddForm_Load(object sender, EventArgs e)
        {
            // -1: no node of this form's own to keep in the list.
            ConfigurationMgrLocal.availableNodeIdsList(domainUpDownNodeId, -1);
            foreach (int size in ConfigurationMgrLocal.panelSizes)
            {
                domainUpDownSize.Items.Add(new HandheldUpDownItem((short)size, size.ToString()));
            }
            // Selecting the size fills the starting channels for it.
            domainUpDownSize.SelectedIndex = 0;
        }

        private void domainUpDownSize_SelectedItemChanged(object sender, EventArgs e)
        {
            HandheldUpDownItem sizeItem = (HandheldUpDownItem)domainUpDownSize.SelectedItem;
            // Mono's DomainUpDown keeps its old index through Clear, moves it on each Add and reads the item at it.
            domainUpDownStartChannel.SelectedIndex = -1;
            domainUpDownStartChannel.Items.Clear();
            foreach (int channel in RelayPanel.GetAvailableStartChannelNumbers(sizeItem.ShortKey, relayPanelCount, null))
            {
                domainUpDownStartChannel.Items.Add(new HandheldUpDownItem((short)channel, channel.ToString()));
            }
            if (domainUpDownStartChannel.Items.Count > 0)
            {
                domainUpDownStartChannel.SelectedIndex = 0;
            }
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            byte nodeId = (byte)((HandheldUpDownItem)domainUpDownNodeId.SelectedItem).ShortKey;
            byte size = (byte)((HandheldUpDownItem)domainUpDownSize.SelectedItem).ShortKey;
            int startChannel = ((HandheldUpDownItem)domainUpDownStartChannel.SelectedItem).ShortKey;

            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    // The program supports subnet 0 only. The firmware version is not known
                    // until the panel is found by a network inventory.
                    RelayPanel panel = RelayPanel.Create(0, nodeId, size, 0, 0, 0, lumacan);
                    // The starts offered are numbered from 1, as the panel list shows them; the
                    // panel keeps its first channel numbered from 0.
                    panel.SetStartingChannelNumber(startChannel - 1);
                    (new ChannelInfo()).SaveChannelNumber(panel.NodeId, panel.StartingChannelNumber,
                        panel.StartingChannelNumber + panel.Size - 1);
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
