/*
 * Shows the zones of the assigned Photocell in a read-only grid and lets the user add, edit or
 * delete them. The grid is bound to a snapshot list of Photocell.Zones, which PopulateZones
 * rebuilds on every activation and after a delete. Add and Delete run their device calls through
 * ProcessWithIndeterminateProgress; if a LumaCAN message is lost, the user sees an error and the
 * rest of the step is skipped. Add and Edit both open AreaPhotocellZoneForm, and Photocell must be
 * set before the form loads.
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
    /// Lists the zones of a photocell; each zone is edited in AreaPhotocellZoneForm.
    /// </summary>
    public partial class AreaPhotocellZoneListForm : PCconfigToolBaseForm
    {
        public AreaPhotocellZoneListForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The photocell whose zones are listed; set by the caller before the form opens.
        /// </summary>
        public Photocell Photocell { get; set; }

        private void AreaPhotocellZoneListForm_Load(object sender, EventArgs e)
        {
            // Appends to the designer text "Photocell: ", and Load runs once, so the name is added
            // only once; a null Photocell throws here.
            lblPhotocell.Text += Photocell.Description;
        }

        private void PopulateZones()
        {
            // A new list is a snapshot of the dictionary values, so any later change to Zones
            // shows only after PopulateZones runs again.
            bindingSourceZones.DataSource = new List<PhotocellZone>(Photocell.Zones.Values);
            bindingSourceZones.ResetBindings(false);

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "PhotocellZone";

            DataGridTextBoxColumn numberStyle = new DataGridTextBoxColumn();
            numberStyle.MappingName = "Number";
            numberStyle.HeaderText = "Zone";
            numberStyle.Width = 40;
            numberStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(numberStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            // Clearing first matters because this runs on every activation and would otherwise add
            // a second style with the same mapping name.
            dgZones.TableStyles.Clear();
            dgZones.TableStyles.Add(tableStyle);
            // One flag per column style, in column order, so keep it in step with the two columns
            // above; the same array is used in dgZones_Resize.
            ConfigurationMgrLocal.resizeDataGridCols(dgZones, new bool[] { true, false });
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // The limit is checked before any device call, so at the maximum nothing is created.
            if (Photocell.Zones.Count >= PhotocellZone.MaxPhotocellZones)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show("A photocell can have at most " + PhotocellZone.MaxPhotocellZones + " zones.", string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }

            // Zones are numbered 1..Count without gaps (deletes compact them). The new zone starts
            // at 0/0, which the neighbour checks skip, and AreaPhotocellZoneForm offers 1/1.
            byte zoneNumber = (byte)(Photocell.Zones.Count + 1);
            // Assigned inside the delegate; if Create throws, the method returns before the null
            // zone reaches the dictionary.
            PhotocellZone zone = null;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    zone = PhotocellZone.Create(Photocell, zoneNumber, 0, 0, string.Empty);
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            // Added only after a successful create, keyed by its number; with two zones the key is
            // 3.
            Photocell.Zones.Add(zoneNumber, zone);

            AreaPhotocellZoneForm form = new AreaPhotocellZoneForm();
            form.PhotocellZone = zone;
            // Tells the zone form that it is editing a zone that was just added.
            form.areWeAddingZone = true;
            openNewForm(this, form);
        }

        private void DgZones_Click(object sender, EventArgs e)
        {
            // Shared by double-click and the Edit button; with an empty list, Current would be
            // null, so nothing opens.
            if (bindingSourceZones.Count > 0)
            {
                AreaPhotocellZoneForm form = new AreaPhotocellZoneForm();
                form.PhotocellZone = (PhotocellZone)bindingSourceZones.Current;
                openNewForm(this, form);
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            // Returns before the confirmation prompt, so an empty list asks nothing.
            if (bindingSourceZones.Count == 0)
            {
                return;
            }

            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
            // The default button is No, so pressing Enter does not delete.
            DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, string.Empty,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            if (result != DialogResult.Yes)
            {
                return;
            }

            PhotocellZone selectedZone = (PhotocellZone)bindingSourceZones.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedZone.Delete();
                    // Renumbers the zones above the deleted one, so the numbers stay 1..Count.
                    Photocell.CompactZones();
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            // The bound list is a snapshot, so it is rebuilt at once to drop the deleted zone and
            // show the new numbers.
            PopulateZones();
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgZones_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgZones, new bool[] { true, false });
        }

        private void AreaPhotocellZoneListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after the zone form closes, so edits show.
            PopulateZones();
        }
    }
}
