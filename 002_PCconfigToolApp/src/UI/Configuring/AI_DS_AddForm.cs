using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Adds an input board (AI board) or a digital switch to the project from the inputs list.
    /// </summary>
    public partial class AI_DS_AddForm : PCconfigToolBaseForm
    {
        public AI_DS_AddForm()
        {
            InitializeComponent();
            this.BackColor = ShadeAddDeviceBackcolor;
        }

        private void AI_DS_AddForm_Load(object sender, EventArgs e)
        {
            // -1: no node of this form's own to keep in the list.
            ConfigurationMgrLocal.availableNodeIdsList(domainUpDownNodeId, -1);
            PopulateSizes();
        }

        /// <summary>
        /// Input boards come in port counts, digital switches in button counts (3 is the key
        /// switch).
        /// </summary>
        private void PopulateSizes()
        {
            int[] sizes = rbAIBoard.Checked ? ConfigurationMgrLocal.aIBoardSizes : ConfigurationMgrLocal.dsButtonCounts;
            // Mono's DomainUpDown keeps its old index through Clear, moves it on each Add and reads the item at it.
            domainUpDownSize.SelectedIndex = -1;
            domainUpDownSize.Items.Clear();
            foreach (int size in sizes)
            {
                domainUpDownSize.Items.Add(new HandheldUpDownItem((short)size, size.ToString()));
            }
            domainUpDownSize.SelectedIndex = 0;
        }

        private void rbAIBoard_CheckedChanged(object sender, EventArgs e)
        {
            PopulateSizes();
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            byte nodeId = (byte)((HandheldUpDownItem)domainUpDownNodeId.SelectedItem).ShortKey;
            byte size = (byte)((HandheldUpDownItem)domainUpDownSize.SelectedItem).ShortKey;
            bool isAIBoard = rbAIBoard.Checked;

            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    // The program supports subnet 0 only. The firmware version is not known
                    // until the device is found by a network inventory.
                    if (isAIBoard)
                    {
                        AIBoard.Create(0, nodeId, size, 0, 0, 0);
                    }
                    else
                    {
                        DigitalSwitch.Create(0, nodeId, size, null, 0, 0, 0);
                    }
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
