/*
 * Shows relay panels and DRC smart packs together in one read-only grid, and sends Edit, Add and
 * Delete to the matching forms or database calls. Each time the form is activated,
 * PopulateRelayPanels reloads the bound list from the database. It then reapplies the column style
 * and sizing, and checks starting channel numbers in list order to show or hide a warning label.
 * The list is reloaded on activation and again after a delete, so changes made in the detail and
 * add forms appear when focus returns here. The binding source's current item decides which panel
 * the edit and delete handlers act on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    public partial class RelayPanelListForm : PCconfigToolBaseForm
    {
        public RelayPanelListForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Only captions are set here. The grid is filled by the Activated handler, which also runs
        /// when the form first appears.
        /// </summary>
        private void RelayPanelListForm_Load(object sender, EventArgs e)
        {
            // Set the text for the title.
            this.lblRelayPanels.Text = ConfigResources.RelayPanels;	

			// Set the text for the Edit label.
			btnEdit.Text = CommonResources.Edit;

		}

        /// <summary>
        /// Rebuilds the grid's data, style and warning from scratch, so it can run on every
        /// activation without leaving stale state.
        /// </summary>
        private void PopulateRelayPanels()
        {
            // Populate the global RelayPanel array.
            List<RelayPanel> allRelayPanels = RelayPanel.GetAllRelayPanels(); ;
            // Smart packs go into a List<RelayPanel>, so DRCSmartPack must be a RelayPanel. They
            // are appended after all ordinary panels, so the channel checks below see them last.
            List<DRCSmartPack> dsps = DRCSmartPack.GetAllSmartPacks();
            foreach(DRCSmartPack dsp in dsps){
                allRelayPanels.Add(dsp);
            }
            bindingSourceRelayPanels.DataSource = allRelayPanels;

            // Add the column style to the relay panel table.
            DataGridTableStyle relayPanelTableStyle = new DataGridTableStyle();
            // The DataGrid applies a table style only when its MappingName matches the name of the
            // bound list, so this name decides whether the four columns below are used.
            relayPanelTableStyle.MappingName = "RelayPanel";

            DataGridTextBoxColumn column = new DataGridTextBoxColumn();
            column.MappingName = "LumaCANAddress";
            column.HeaderText = CommonResources.LumaCAN;
            column.Width = 70;
            relayPanelTableStyle.GridColumnStyles.Add(column);

            column = new DataGridTextBoxColumn();
            column.MappingName = "Size";
            column.HeaderText = ConfigResources.Size;
            column.Width = 50;
            relayPanelTableStyle.GridColumnStyles.Add(column);

            column = new DataGridTextBoxColumn();
            column.MappingName = "ChannelNumberRange";
            column.HeaderText = "Channels";
            column.Width = 70;
            relayPanelTableStyle.GridColumnStyles.Add(column);

            column = new DataGridTextBoxColumn();
            column.MappingName = "Description";
            column.HeaderText = CommonResources.Description;
            column.NullText = string.Empty;
            column.Width = 130;
            relayPanelTableStyle.GridColumnStyles.Add(column);

            // Clearing first keeps a single style on the grid even though this method runs
            // repeatedly.
            this.dgRelayPanels.TableStyles.Clear();
            this.dgRelayPanels.TableStyles.Add(relayPanelTableStyle);

            // Dynamically resize the data grid columns.
            ConfigurationMgrLocal.resizeDataGridCols(this.dgRelayPanels, new bool[] { true, true, true, false });

            // Check to see if prog has relay panels with non-ascending starting channel numbers.
            if (channelsNotOrderedByPanelAddress(allRelayPanels))
            {
                // Out-of-order starts take priority, so when both problems exist only this message
                // is shown.
                this.lblChannelWarning.Text = ConfigResources.WarnChannelNumberPanelOrder;
                this.lblChannelWarning.Text += ConfigResources.WarnChannelsHDUInvWillReorder;
                this.lblChannelWarning.Visible = true;
            }
            else if (gapsInChannelNumbers(allRelayPanels))
            {
                this.lblChannelWarning.Text = ConfigResources.WarnChannelNumberGaps;
                this.lblChannelWarning.Text += ConfigResources.WarnChannelsHDUInvWillReorder;
                this.lblChannelWarning.Visible = true;
            }
            else
            {
                // Hiding here clears a warning left by an earlier call once the channel numbers
                // are consistent.
                this.lblChannelWarning.Visible = false;
            }

		}

        /// <summary>
        /// Handles both a grid double-click and the Edit button. The smart pack test comes first
        /// because a smart pack is also a RelayPanel and would otherwise open the relay panel
        /// detail form.
        /// </summary>
        private void DgRelayPanels_Click(object sender, EventArgs e)
        {
            // If one or more relay panels exist, then move from one form to the next.
            if (this.bindingSourceRelayPanels.Count > 0)
            {
                // Display the detail for the currently selected relay panel.
                if (this.bindingSourceRelayPanels.Current is DRCSmartPack)
                {
                    DRCSmartPackDetailForm drcForm = new DRCSmartPackDetailForm();
                    drcForm.DRCSmartPack = (DRCSmartPack)bindingSourceRelayPanels.Current;
                    openNewForm(this, drcForm);
                }
                else
                {
                    RelayPanelDetailForm relayPanelDetailForm = new RelayPanelDetailForm();
                    relayPanelDetailForm.RelayPanel = (RelayPanel)bindingSourceRelayPanels.Current;
                    openNewForm(this, relayPanelDetailForm);
                }
            }
            
        }

        /// <summary>
        /// Reapplies the same per-column flags as PopulateRelayPanels so the column widths follow
        /// the grid's new size. The array has one entry per column, in the order the columns were
        /// added.
        /// </summary>
        private void dgRelayPanels_Resize(object sender, System.EventArgs e)
        {
            // Dynamically resize the data grid columns.
            ConfigurationMgrLocal.resizeDataGridCols(this.dgRelayPanels, new bool[] { true, true, true, false });
        }

        /// <summary>
        /// Reloading here means edits and additions made in forms opened from this one show up when
        /// this form regains focus.
        /// </summary>
        private void RelayPanelListForm_Activated(object sender, System.EventArgs e)
        {
            // Populate the Relay Panel data grid.
            PopulateRelayPanels();
        }

        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            // Check if the node limit has been met.
            if (ConfigurationMgrLocal.availableNodeIdsCount() == 0)
            {
                //node limit has been reached
                MessageBox.Show(ConfigResources.NodeLimitReached, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // Stops before the add form opens when no node IDs remain.
                return;
            }
            RelayPanelAddForm form = new RelayPanelAddForm();
            // The count includes smart packs, since both kinds share this binding source.
            form.relayPanelCount = bindingSourceRelayPanels.Count;
            openNewForm(this, form);
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceRelayPanels.Count == 0)
            {
                return;
            }

            // The cast also succeeds for smart packs because they derive from RelayPanel. This
            // reference is used only in the ordinary-panel branch.
            RelayPanel relayPanel = (RelayPanel)bindingSourceRelayPanels.Current;

            // Display confirmation of delete.
            DialogResult result = MessageBox.Show(
                ConfigResources.NodeDeleteVerifyWarnMess, string.Empty, MessageBoxButtons.YesNo,
                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);

            // Button2 makes No the default answer, so pressing Enter cancels the delete.
            if (result == DialogResult.Yes)
            {
                if (bindingSourceRelayPanels.Current is DRCSmartPack)
                {
                    DRCSmartPack dsp = (DRCSmartPack)bindingSourceRelayPanels.Current;
                    // see if relay panel is assigned to any groups
                    List<Group> groups = DRCSmartPack.GetAllChannelGroups(dsp.Id);
                    // For two groups with Id 3 "Hall" and Id 5 "Lobby", the loop builds "Groups:
                    // (3) Hall (5) Lobby ", and the prompt lists both before asking to continue.
                    if (groups.Count > 0)
                    {
                        //build warning message for active groups
                        string message;
                        if (groups.Count > 1)
                        {
                            message = "Groups: ";
                        }
                        else
                        {
                            message = "Group: ";
                        }
                        foreach (Group group in groups)
                        {
                            message = message + "(" + group.Id + ") " + group.Description + " ";
                        }
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        result = MessageBox.Show("If you delete this panel " + message + " will need to be modified. Continue?", string.Empty, MessageBoxButtons.YesNo, 
                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                        // Declining leaves the smart pack in place and skips the grid refresh.
                        if (result == DialogResult.No)
                        {
                            //dialog canceled...
                            return;
                        }
                    }
                    // Smart packs are deleted through their own typed reference, not the
                    // RelayPanel reference taken above.
                    dsp.Delete();

                }
                else
                {
                    // check groups for onlyOne settings
                    List<Group> groups = RelayPanel.GetAllChannelGroups(relayPanel.Id);
                    if (groups.Count > 0)
                    { 
                        //build warning message for active groups
                        string message;
                        if (groups.Count > 1)
                        {
                            message = "Groups: ";
                        }
                        else
                        {
                            message = "Group: ";
                        }
                        foreach (Group group in groups)
                        {
                            message = message + "("+group.Id+") "+group.Description + " ";
                        }
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        result = MessageBox.Show("If you delete this panel " + message + " will need to be modified. Continue?", string.Empty, MessageBoxButtons.YesNo, 
                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                        // Declining here likewise leaves the panel undeleted and skips the
                        // refresh.
                        if (result == DialogResult.No)
                        {
                            //dialog canceled...
                            return;
                        }
                    }
                
                    // Delete NodeId in database.
                    relayPanel.Delete();
                }
                // Refresh the Relay Panel data grid.
                PopulateRelayPanels();
            }
        }

        /// <summary>
        /// Returns true at the first neighbouring pair whose starting channel decreases, for
        /// example a start of 9 followed by 1. Equal starts pass, and an empty or single-item list
        /// returns false.
        /// </summary>
        private bool channelsNotOrderedByPanelAddress(List<RelayPanel> allRelayPanels)
        {
            RelayPanel relayPanelPrev = null;

            foreach (RelayPanel relayPanel in allRelayPanels)
            {
                if (relayPanelPrev != null)
                {
                    if (relayPanelPrev.StartingChannelNumber > relayPanel.StartingChannelNumber)
                    {
                        return true;
                    }
                }

                relayPanelPrev = relayPanel;
            }

            return false;
        }

        /// <summary>
        /// Expects each panel to begin right after the previous one ends. A panel starting at 1
        /// with Size 8 must be followed by one starting at 9; a start of 12 makes this return true.
        /// Any mismatch counts, including overlaps. This check is reached only when the starts are
        /// already in ascending order.
        /// </summary>
        private bool gapsInChannelNumbers(List<RelayPanel> allRelayPanels)
        {
            RelayPanel relayPanelPrev = null;

            foreach (RelayPanel relayPanel in allRelayPanels)
            {
                if (relayPanelPrev != null)
                {
                    // Adding Size to the previous start gives the first channel after that panel,
                    // which is the start the next panel must have.
                    if (relayPanelPrev.StartingChannelNumber + relayPanelPrev.Size != relayPanel.StartingChannelNumber)
                    {
                        return true;
                    }
                }

                relayPanelPrev = relayPanel;
            }

            return false;
        }
    }
}
