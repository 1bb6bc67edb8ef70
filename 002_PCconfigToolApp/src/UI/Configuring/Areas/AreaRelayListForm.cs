/*
 * Shows the relays assigned to the current area in a read-only grid, listing plain relays first
 * and then DRC relays in one list. Both Load and Activated rebuild the list, so the grid refreshes
 * when focus returns from a detail or Add/Delete form. Double-clicking a row opens a detail form
 * chosen by the row's runtime type. Add/Delete opens an assignment form for the current area, and
 * column widths are recomputed whenever the grid is resized.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.UserControls;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaRelayListForm : PCconfigToolBaseForm
    {
        private System.Windows.Forms.Label lblRelays;
        private PCconfigToolBaseDataGrid dgAreaRelays;
        private AreaNavigationUC areaNavigationUC1;
        private System.Windows.Forms.BindingSource bindingSourceAreaRelays;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Label lblArea;

        public AreaRelayListForm()
        {
            InitializeComponent();
            // Texts come from the string resources; the area description is appended only when a
            // current area exists, giving for example "Area: " plus that description.
            lblRelays.Text = CommonResources.Assigned + " " + ConfigResources.Relays;
            btnAdd.Text = CommonResources.AddDel;
            lblArea.Text = ConfigResources.Area + ": ";
            if (ConfigurationMgr.CurrentArea != null)
            {
                lblArea.Text += ConfigurationMgr.CurrentArea.Description;
            }
        }

        private void AreaRelayListForm_Load(object sender, EventArgs e)
        {
            PopulateAreaRelays();
        }

        private void PopulateAreaRelays()
        {
            List<Relay> allRelays = new List<Relay>();
            // With no current area the grid is bound to an empty list, so it shows no rows.
            if (ConfigurationMgr.CurrentArea != null)
            {
                foreach (Relay relay in ConfigurationMgr.CurrentArea.Relays.Values)
                {
                    allRelays.Add(relay);
                }
                foreach (DRCRelay drcRelay in ConfigurationMgr.CurrentArea.DRCRelays.Values)
                {
                    allRelays.Add(drcRelay);
                }
            }

            // Adding DRC relays to a List<Relay> means DRCRelay derives from Relay, so a single
            // binding source holds both kinds.
            bindingSourceAreaRelays.DataSource = allRelays;

            DataGridTableStyle ts = new DataGridTableStyle();
            ts.MappingName = "Relay";

            // Column styles bind to the property names given in MappingName, so renaming those
            // Relay properties would leave the columns empty.
            DataGridTextBoxColumn cc = new DataGridTextBoxColumn();
            cc.MappingName = "RelayPanelDescription";
            cc.HeaderText = ConfigResources.Panel;
            ts.GridColumnStyles.Add(cc);

            DataGridTextBoxColumn c1 = new DataGridTextBoxColumn();
            c1.MappingName = "Description";
            c1.HeaderText = ConfigResources.Relay;
            ts.GridColumnStyles.Add(c1);

            // Clearing first keeps the grid from collecting a second table style with the same
            // mapping name each time Activated repopulates it.
            dgAreaRelays.TableStyles.Clear();
            dgAreaRelays.TableStyles.Add(ts);

            // Widths are recomputed after the new style is in place, because the style replaces
            // the previous columns.
            ConfigurationMgrLocal.resizeDataGridCols(dgAreaRelays);

        }

        private void DgAreaRelays_Click(object sender, EventArgs e)
        {
            // On an empty list there is no current item, so the type checks below are skipped.
            if (bindingSourceAreaRelays.Count > 0)
            {
                // The DRCRelay test must come first; since a DRCRelay is also a Relay, the plain
                // Relay branch would otherwise catch it.
                if (bindingSourceAreaRelays.Current is DRCRelay)
                {
                    DRCSmartPackConfigurationForm drcSpcForm = new DRCSmartPackConfigurationForm();
                    drcSpcForm.DRCRelay = (DRCRelay)bindingSourceAreaRelays.Current;
                    openNewForm(this, drcSpcForm);
                    return;
                }
                else
                {
                    RelayDetailForm relayDetailForm = new RelayDetailForm();
                    relayDetailForm.Relay = (Relay)bindingSourceAreaRelays.Current;
                    openNewForm(this, relayDetailForm);                    
                }
            }

        }

        private void BtnAddDel_Click(object sender, EventArgs e)
        {
            AvailableAssignedForm availableAssignedForm = new AvailableAssignedForm();
            availableAssignedForm.Area = ConfigurationMgr.CurrentArea;
            openNewForm(this, availableAssignedForm);
        }

        private void dgAreaRelays_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgAreaRelays);
        }

        /// <summary>
        /// Rebuilding on activation picks up relays added or removed in the forms opened from this
        /// one.
        /// </summary>
        private void AreaRelayListForm_Activated(object sender, EventArgs e)
        {
            PopulateAreaRelays();
        }
    }
}
