/*
 * Edits one photocell zone. On load it fills the description and the two numeric values from the
 * zone, or 1 and 1 when adding, and chooses the labels from the parent photocell's type. On OK it
 * validates, copies the values back, saves behind a progress indicator and closes. The relays, DRC
 * relays and groups assigned to the zone are listed in a read-only grid that ends with an add
 * item, and clicking that item opens a form to assign or remove them. The grid is rebuilt each
 * time the form is activated, so assignments made there appear when this form regains focus.
 * PhotocellZone, with its parent and number, must be set before the form loads, because loading,
 * validation and the grid all dereference it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaPhotocellZoneForm : PCconfigToolBaseForm
    {
        public AreaPhotocellZoneForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The photocell zone being edited
        /// </summary> 
        public PhotocellZone PhotocellZone { get; set; }

        /// <summary>
        /// flag to indicate if we are adding or editing a PhotocellZone
        /// </summary> 
        public bool areWeAddingZone = false;

        #region Events

        /// <summary>
        /// Form Load
        /// </summary>
        private void AreaPhotocellZoneForm_Load(object sender, EventArgs e)
        {
            // The heading joins the parent device type's description with the localized word for
            // zone.
            lblPhotocellZone.Text = ConfigurationMgr.GetDeviceTypeDescription(PhotocellZone.PhotocellParent.Type) + " "
                + ConfigResources.Zone;
            lblDescription.Text = CommonResources.Description;
            tbDescription.Text = PhotocellZone.Description;
            // TextBox.MaxLength only limits what the user types; text assigned in code, as on the
            // line above, is not cut to 50.
            tbDescription.MaxLength = 50;

            // A trigger-point photocell treats the two values as increasing and decreasing
            // percentages, and other photocell types treat them as gain numerator and denominator.
            // Validate branches on this same test.
            if (PhotocellZone.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                lblZoneValOne.Text = ConfigResources.IncreasingPercent;
                lblZoneValTwo.Text = ConfigResources.DecreasingPercent;
            }
            else
            {
                lblZoneValOne.Text = ConfigResources.GainNumerator;
                lblZoneValTwo.Text = ConfigResources.GainDenominator;
            }

            // A new zone starts at 1 and 1 rather than the designer's 10 and 20, so it already
            // passes the non-zero checks in Validate.
            if (areWeAddingZone)
            {
                numericUpDownZoneValOne.Value = 1;
                numericUpDownZoneValTwo.Value = 1;
            }
            else
            {
                numericUpDownZoneValOne.Value = PhotocellZone.ZoneValueOne;
                numericUpDownZoneValTwo.Value = PhotocellZone.ZoneValueTwo;
            }

            btnOK.Text = CommonResources.OK;
            btnCancel.Text = CommonResources.Cancel;
            // The grid is also rebuilt on Activated, so here it is only the first fill.
            PopulateRelaysAndGroups();
        }

        /// <summary>
        /// Form Activated, refresh the relays and groups
        /// </summary>
        private void AreaPhotocellZoneForm_Activated(object sender, EventArgs e)
        {
            PopulateRelaysAndGroups();
        }

        /// <summary>
        /// Open form to add or remove relays and groups
        /// </summary>
        private void DgRelaysAndGroups_Click(object sender, EventArgs e)
        {
            // Only the trailing add row opens the assignment form, and clicking an assigned relay
            // or group does nothing. The count test comes first because Current is null on an
            // empty source.
            if (bindingSourceRelaysAndGroups.Count > 0
                && bindingSourceRelaysAndGroups.Current is AddDelEntityListItem)
            {
                AvailableAssignedForm wrkForm = new AvailableAssignedForm();
                // The assignment form receives the current area and this zone as the device whose
                // relays and groups it edits.
                wrkForm.AreaForDevice = ConfigurationMgr.CurrentArea;
                wrkForm.Device = PhotocellZone;
                openNewForm(this, wrkForm);
            }
        }

        private void dgRelaysAndGroups_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgRelaysAndGroups, new bool[1]);
        }

        #endregion Events

        #region Button Events

        /// <summary>
        /// The OK button is pressed
        /// </summary>
        private void BtnOK_Click(object sender, EventArgs e)
        {
            // Validate shows its own message boxes. When it fails, the form stays open and nothing
            // is written to the zone.
            if (Validate())
            {
                PhotocellZone.Description = tbDescription.Text.Trim();

                // Both controls keep the designer's default range of 0 to 100 with no decimal
                // places, so these casts stay within a byte.
                PhotocellZone.ZoneValueOne = (byte)numericUpDownZoneValOne.Value;
                PhotocellZone.ZoneValueTwo = (byte)numericUpDownZoneValTwo.Value;

                // Save runs inside the progress helper, and the form closes only after that call
                // returns.
                ProcessWithIndeterminateProgress(() => { PhotocellZone.Save(); });

                this.Close();
            }
        }

        /// <summary>
        /// Cancel button is pressed
        /// </summary>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        #endregion Button Events

        #region Private Methods

        /// <summary>
        /// Initializes the datasource of the relays and groups datagrid to the relays
        /// and groups assigned to the zone, followed by an add item
        /// </summary>
        private void PopulateRelaysAndGroups()
        {
            // populate the grid with the relays and groups for this zone
            List<IEntityListItem> listOfRelaysAndGroups = new List<IEntityListItem>();

            // Relays come first, then DRC relays, then groups, and the add item goes last. The add
            // row therefore always sits at the bottom, and the list is never empty.
            foreach (Relay relay in PhotocellZone.Relays.Values)
            {
                listOfRelaysAndGroups.Add(relay);
            }

            foreach (DRCRelay relay in PhotocellZone.DRCRelays.Values)
            {
                listOfRelaysAndGroups.Add(relay);
            }

            foreach (Group group in PhotocellZone.Groups.Values)
            {
                listOfRelaysAndGroups.Add(group);
            }

            AddDelEntityListItem addItem = new AddDelEntityListItem();
            listOfRelaysAndGroups.Add(addItem);

            // Mono reads a List's item type from its first item, an array's from its element type.
            bindingSourceRelaysAndGroups.DataSource = listOfRelaysAndGroups.ToArray();

            // Setup the Relays and Groups Grid Columns to show the Description
            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // The style takes effect only when this name matches the grid's list name for the
            // bound items, which for an IEntityListItem array is the element type name. With any
            // other name the grid falls back to default columns.
            tableStyle.MappingName = "IEntityListItem";

            DataGridTextBoxColumn colName = new DataGridTextBoxColumn();
            colName.MappingName = "Description";
            colName.HeaderText = ConfigResources.RelayGroup;
            colName.Width = 235;

            tableStyle.GridColumnStyles.Add(colName);

            // This method runs on every activation, and the collection rejects a second style with
            // the same mapping name, so the old style is cleared first.
            dgRelaysAndGroups.TableStyles.Clear();
            dgRelaysAndGroups.TableStyles.Add(tableStyle);
            ConfigurationMgrLocal.resizeDataGridCols(dgRelaysAndGroups, new bool[1]);
        }

        /// <summary>
        /// Validate the form
        /// </summary>
        private Boolean Validate()
        {
            // Every check runs even after one fails, and each failure shows its own message box,
            // so the user may see several messages before false is returned.
            Boolean isValid = true;

            string msg;

            // Zero is rejected for both values of either photocell type. The message names the
            // value using the same labels chosen on load.
            if ((byte)numericUpDownZoneValOne.Value == 0)
            {
                if (PhotocellZone.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
                {
                    msg = ConfigResources.IncreasingPercent;
                }
                else
                {
                    msg = ConfigResources.GainNumerator;
                }

                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(msg + " " + ConfigResources.CannotBe + " 0",
                       string.Empty, //Title
                       MessageBoxButtons.OK, //Buttons
                       MessageBoxIcon.Hand,
                       MessageBoxDefaultButton.Button1);
                isValid = false;
            }

            if ((byte)numericUpDownZoneValTwo.Value == 0)
            {
                if (PhotocellZone.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
                {
                    msg = ConfigResources.DecreasingPercent;
                }
                else
                {
                    msg = ConfigResources.GainDenominator;
                }

                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(msg + " " + ConfigResources.CannotBe + " 0",
                       string.Empty, //Title
                       MessageBoxButtons.OK, //Buttons
                       MessageBoxIcon.Hand,
                       MessageBoxDefaultButton.Button1);
                isValid = false;
            }

            // if we aren't trigger point than no need to compare
            if (PhotocellZone.PhotocellParent.Type == DeviceType.TriggerPointPhotocell)
            {
                // test to see if our zones values are within range of the other zones
                Byte zoneValueOne = (byte)numericUpDownZoneValOne.Value;
                Byte zoneValueTwo = (byte)numericUpDownZoneValTwo.Value;

                // On a trigger point, the increasing value may equal the decreasing value but not
                // be below it. For example, 60 and 40 pass here, while 40 and 60 fail and skip the
                // neighbour checks below.
                if (zoneValueOne < zoneValueTwo)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigResources.PCIncreasingLessThanDecreasingValidationError,
                           string.Empty, //Title
                           MessageBoxButtons.OK, //Buttons
                           MessageBoxIcon.Hand,
                           MessageBoxDefaultButton.Button1);

                    isValid = false;
                }
                else
                {
                    // compare to the zone before
                    PhotocellZone previousZone;
                    // Neighbours are found by Number plus or minus one in the parent's Zones
                    // dictionary, so Number must have a value. Both values must rise strictly with
                    // the zone number. For example, if the previous zone holds 30 and 20, this
                    // zone's 30 and 25 fail only on the increasing value.
                    if (PhotocellZone.PhotocellParent.Zones.ContainsKey(PhotocellZone.Number.Value - 1))
                    {
                        previousZone = PhotocellZone.PhotocellParent.Zones[PhotocellZone.Number.Value - 1];
                        if (zoneValueOne <= previousZone.ZoneValueOne)
                        {
                            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                            MessageBox.Show(ConfigResources.IncreasingMustBeGreater,
                                   string.Empty, //Title
                                   MessageBoxButtons.OK, //Buttons
                                   MessageBoxIcon.Hand,
                                   MessageBoxDefaultButton.Button1);

                            isValid = false;
                        }

                        if (zoneValueTwo <= previousZone.ZoneValueTwo)
                        {
                            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                            MessageBox.Show(ConfigResources.DecreasingMustBeGreater,
                                   string.Empty, //Title
                                   MessageBoxButtons.OK, //Buttons
                                   MessageBoxIcon.Hand,
                                   MessageBoxDefaultButton.Button1);

                            isValid = false;
                        }
                    }

                    // compare to the zone after
                    PhotocellZone nextZone;
                    if (PhotocellZone.PhotocellParent.Zones.ContainsKey(PhotocellZone.Number.Value + 1))
                    {
                        nextZone = PhotocellZone.PhotocellParent.Zones[PhotocellZone.Number.Value + 1];

                        // A next zone whose value is 0 is skipped for that comparison. For
                        // example, if the next zone holds 0 and 50, this zone's 70 and 40 pass: 70
                        // is not compared, and 40 is below 50.
                        if (nextZone.ZoneValueOne > 0 && zoneValueOne >= nextZone.ZoneValueOne)
                        {
                            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                            MessageBox.Show(ConfigResources.IncreasingMustBeGreater,
                                   string.Empty, //Title
                                   MessageBoxButtons.OK, //Buttons
                                   MessageBoxIcon.Hand,
                                   MessageBoxDefaultButton.Button1);

                            isValid = false;
                        }

                        if (nextZone.ZoneValueTwo > 0 && zoneValueTwo >= nextZone.ZoneValueTwo)
                        {
                            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                            MessageBox.Show(ConfigResources.DecreasingMustBeGreater,
                                   string.Empty, //Title
                                   MessageBoxButtons.OK, //Buttons
                                   MessageBoxIcon.Hand,
                                   MessageBoxDefaultButton.Button1);

                            isValid = false;
                        }
                    }

                }
            }
            // A zone with no neighbour on either side is checked only against zero and, for a
            // trigger point, against its own increasing and decreasing order.
            return isValid;
        }

        #endregion Private Methods
    }
}
