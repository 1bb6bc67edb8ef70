/*
 * Shows one SwitchButton's settings (description, initial level, delay and override time) for
 * editing, and lists the relays, DRC relays and groups assigned to it. On Load, labels are filled
 * and three DomainUpDown lists are built. Their extra items and starting indexes depend on
 * Project.LumicanVersion (2 or 3) and on the button's DeviceType. The TextChanged handlers raise
 * per-control flags, and the Validating handlers check those flags before validating typed text.
 * Save copies each selected item's ShortKey back into SwitchButton, turning the version's N/A key
 * into a null delay, then persists it under a progress display. The grid is rebuilt on Load and on
 * each Activated, and its last row opens AvailableAssignedForm.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaSwitchButtonDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Only builds the designer controls; SwitchButton must be assigned before the form loads,
        /// because the Load handler dereferences it throughout.
        /// </summary>
        public AreaSwitchButtonDetailForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Gets or sets the switch button.
        /// </summary>
        /// <value>The switch button.</value>
        public SwitchButton SwitchButton { get; set; }

        /// <summary>
        /// Set by the matching TextChanged handler and cleared by Load and by a passing Validating,
        /// so a control is re-validated only after its text changed since the last successful
        /// check.
        /// </summary>
        private bool isInitialLevelChanged;
        private bool isDelayChanged;
        private bool isOverrideChanged;

        /// <summary>
        /// Handles the Load event of the AreaSwitchDetailForm control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void AreaSwitchDetailForm_Load(object sender, EventArgs e)
        {
            // Limits the description the user can type to 50 characters before it is trimmed and
            // stored on Save.
            tbDescription.MaxLength = 50;
            //set header texts 
            if (SwitchButton.IsLVSwitchType(SwitchButton.Type))
            {
                // The header is "0:" plus the node id, followed by a low-voltage or digital
                // caption chosen by IsLVSwitchType on the button's type.
                lblSwitchButtonDetails.Text = "0:" + SwitchButton.NodeId + " " + ConfigResources.LowVoltageSwitchDetails;
            }
            else
            {
                lblSwitchButtonDetails.Text = "0:" + SwitchButton.NodeId + " " + ConfigResources.DigitalSwitchButtonDetails;
            }

            lblButtonNumber.Text = ConfigResources.ButtonNumber + ": " + SwitchButton.Number;
            // The type caption comes from ConfigurationMgr's description of the DeviceType rather
            // than the enum name.
            lblType.Text = CommonResources.Type + ": " + ConfigurationMgr.GetDeviceTypeDescription(SwitchButton.Type);
            lblId.Text = ConfigResources.Id + ": " + SwitchButton.UserDefinedId ?? string.Empty;
            lblInitialOnLevel.Text = ConfigResources.InitialLevel;
            lblOverride.Text = ConfigResources.OverrideTime;
            // For en-US, the delay label gets an "Off " prefix that the append further down
            // completes; other cultures instead hide the dimming-settings and time captions in the
            // panel.
            if (CultureInfo.CurrentCulture.Name == "en-US")
            {
                lblDelay.Text = "Off ";
            }
            else
            {
                lblDimSettings.Visible = false;
                lblTime.Visible = false;
            }
            // When no current area is set, the label stays as the bare "Area: " prefix.
            lblArea.Text = ConfigResources.Area + ": ";
            if (ConfigurationMgr.CurrentArea != null)
            {
                lblArea.Text += ConfigurationMgr.CurrentArea.Description;
            }
            lblDelay.Text += ConfigResources.Delay;
            //initial dim level
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetInitialLevelPercentageItems())
            {
                // The starting-index formula below depends on the order of these percentage items.
                domainUpDownInitialLevel.Items.Add(item);
            }
            // A level of 75 gives index 100 - 75 = 25; a level of 0 leaves the control's default
            // selection untouched.
            if (SwitchButton.InitialLevel != 0)
            {
                domainUpDownInitialLevel.SelectedIndex = 100 - SwitchButton.InitialLevel;
            }

            // The delay items differ by protocol version, so the fixed indexes used below only
            // hold for the list this call returns.
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetSwitchButtonDelays(Project.LumicanVersion))
            {
                domainUpDownDelay.Items.Add(item);
            }
            //added 'N/A' and 'Infinite' for Delay
            if (Project.LumicanVersion == 3)
            {
                // Version 3 marks N/A with key 256, which no byte delay can equal, and Infinite
                // with 255. Save turns key 256 into a null delay.
                domainUpDownDelay.Items.Add(new HandheldUpDownItem { ShortKey = 256, Text = CommonResources.NA });
                domainUpDownDelay.Items.Add(new HandheldUpDownItem { ShortKey = 255, Text = "Infinite" });
            }
            else if (Project.LumicanVersion == 2)
            {
                // Version 2 marks N/A with key 0 and Infinite with 128. Save turns key 0 into a
                // null delay.
                domainUpDownDelay.Items.Add(new HandheldUpDownItem { ShortKey = 0, Text = CommonResources.NA });
                domainUpDownDelay.Items.Add(new HandheldUpDownItem { ShortKey = 128, Text = "Infinite" });
            }
            //added 'N/A' for Override Time
            domainUpDownOverride.Items.Add(new HandheldUpDownItem {
                       ShortKey = 0, Text = CommonResources.NA});

            #region Start Position DUDs
            // Picks each up-down's starting item and enabled state from the version and button
            // type. The override list here still holds only its N/A item at index 0.
            if (Project.LumicanVersion == 3)
            {
                // Off-only buttons have no delay, override or level to edit, so all three controls
                // are disabled and set to their N/A entries.
                if (SwitchButton.Type == DeviceType.OffOnlyDSButton || SwitchButton.Type == DeviceType.OffOnlyLVSwitchButton)
                {
                    domainUpDownDelay.Enabled = false;
                    domainUpDownOverride.Enabled = false;
                    // The N/A delay item was appended after the version-3 list, so index 254 lands
                    // on it only when GetSwitchButtonDelays returned 254 items.
                    domainUpDownDelay.SelectedIndex = 254;//N/A for Delay
                    domainUpDownOverride.SelectedIndex = 0;//N/A for Override Time
                    domainUpDownInitialLevel.Items.Add(new HandheldUpDownItem { ShortKey = 0, Text = CommonResources.NA });
                    // The N/A item was just appended after the percentage items, so index 100 is
                    // that item when the percentage list holds 100 entries.
                    domainUpDownInitialLevel.SelectedIndex = 100;//N/A for Initial Dim Level
                    domainUpDownInitialLevel.Enabled = false;
                }
                else
                {
                    // Only brighten and dim buttons get an editable override time. Save uses the
                    // same four-type test to decide whether to store it.
                    if ((SwitchButton.Type == DeviceType.BrightenLVSwitchButton)
                        || (SwitchButton.Type == DeviceType.DimLVSwitchButton)
                        || (SwitchButton.Type == DeviceType.BrightenDSButton)
                        || (SwitchButton.Type == DeviceType.DimDSButton))
                    {
                        domainUpDownOverride.Enabled = true;
                        // The N/A entry is removed first, so the list becomes exactly keys 255
                        // down to 1, with the item at index k having key 255 - k.
                        domainUpDownOverride.Items.RemoveAt(0);//for 'N/A'
                        for (int i = 255; i >= 1; i--)
                        {
                            domainUpDownOverride.Items.Add(new HandheldUpDownItem
                            {
                                ShortKey = (short)i,
                                Text = i + " " + CommonResources.MinutesAbbreviation
                            });
                        }
                        // An override of 30 selects index 255 - 30 = 225 (the "30" item). A null
                        // override selects the last item, the 1-minute entry.
                        domainUpDownOverride.SelectedIndex = SwitchButton.SwitchOverrideTime == null ? domainUpDownOverride.Items.Count - 1 : 255 - (int)SwitchButton.SwitchOverrideTime;
                    }
                    else
                    {
                        // With only the N/A item in the list, index 0 is the only valid choice.
                        domainUpDownOverride.Enabled = false;
                        domainUpDownOverride.SelectedIndex = 0;//N/A for Override Time
                    }
                    //delay
                    if (SwitchButton.Delay == null)
                    {
                        // A null delay starts on index 254, the same index used for N/A on
                        // off-only buttons.
                        domainUpDownDelay.SelectedIndex = 254;
                    }
                    else
                    {
                        // Delay 255 selects index 255 directly; any other delay d maps to 254 - d,
                        // so d = 10 gives 244.
                        domainUpDownDelay.SelectedIndex = SwitchButton.Delay == 255 ? 255 : 254 - (int)SwitchButton.Delay;
                    }
                }
            }
            else if (Project.LumicanVersion == 2)
            {
                // In version 2 only momentary-contact buttons have an editable delay.
                if (SwitchButton.Type == DeviceType.MomentaryContactLVSwitchButton || SwitchButton.Type == DeviceType.MomentaryDSButton)
                {
                    if (SwitchButton.Delay == 128)
                    {
                        domainUpDownDelay.SelectedIndex = 128;
                    }
                    else
                    {
                        // The cast applies before the division, so the division is integer: delay
                        // 20 or 21 both give 127 - 10 = 117, and a null delay gives 127.
                        domainUpDownDelay.SelectedIndex = SwitchButton.Delay == null ? 127 : 127 - (int) SwitchButton.Delay / 2;
                    }
                }
                else
                {
                    // Other version-2 types are fixed at index 127, the item the comment calls
                    // zero delay.
                    domainUpDownDelay.Enabled = false;
                    domainUpDownDelay.SelectedIndex = 127;//'0' delay for other Switch Types
                }


                // The delay was already set in the block above, so this block handles only the
                // override and initial level.
                if (SwitchButton.Type == DeviceType.OffOnlyDSButton || SwitchButton.Type == DeviceType.OffOnlyLVSwitchButton)
                {
                    domainUpDownOverride.Enabled = false;
                    domainUpDownOverride.SelectedIndex = 0;//N/A for Override Time
                    domainUpDownInitialLevel.Items.Add(new HandheldUpDownItem { ShortKey = 0, Text = CommonResources.NA });
                    domainUpDownInitialLevel.SelectedIndex = 100;//N/A for Initial Dim Level
                    domainUpDownInitialLevel.Enabled = false;
                }
                else
                {
                    if ((SwitchButton.Type == DeviceType.BrightenLVSwitchButton)
                        || (SwitchButton.Type == DeviceType.DimLVSwitchButton)
                        || (SwitchButton.Type == DeviceType.BrightenDSButton)
                        || (SwitchButton.Type == DeviceType.DimDSButton))
                    {
                        domainUpDownOverride.Enabled = true;
                        domainUpDownOverride.Items.RemoveAt(0);//for 'N/A'
                        for (int i = 255; i >= 1; i--)
                        {
                            domainUpDownOverride.Items.Add(new HandheldUpDownItem
                            {
                                ShortKey = (short)i,
                                Text = i + " " + CommonResources.MinutesAbbreviation
                            });
                        }
                        // Same mapping as version 3: override t gives index 255 - t, and null
                        // gives the last (1-minute) item.
                        domainUpDownOverride.SelectedIndex = SwitchButton.SwitchOverrideTime == null ? domainUpDownOverride.Items.Count - 1 : 255 - (int)SwitchButton.SwitchOverrideTime;

                        //'Infinite' in Delay 
                        if (SwitchButton.Delay == 128)
                            domainUpDownOverride.SelectedIndex = 128;

                    }
                    else
                    {
                        // Non-dimming types keep only the N/A override item.
                        domainUpDownOverride.Enabled = false;
                        domainUpDownOverride.SelectedIndex = 0;//N/A for Override Time
                    }
                }
            }
            #endregion

            // Captions are set from resources, replacing the designer's placeholder text.
            lblDescription.Text = CommonResources.Description;
            btnLocate.Text = ConfigResources.Locate;
            btnSave.Text = CommonResources.OK;
            btnCancel.Text = CommonResources.Cancel;

            // Loads the stored description; Save trims it before writing it back.
            tbDescription.Text = SwitchButton.Description;

            // Builds the relay and group grid; the Activated handler calls this again later.
            PopulateRelaysAndGroups();

            //reset validation flags
            isInitialLevelChanged = false;
            // Filling the lists and setting SelectedIndex above changes the controls' text and so
            // raises TextChanged. Clearing the flags stops that programmatic text from being
            // validated as if the user had typed it.
            isDelayChanged = false;
            isOverrideChanged = false;
        }

        private void PopulateRelaysAndGroups()
        {
            // Rows appear in a fixed order: relays, then DRC relays, then groups, each in its
            // dictionary's Values order.
            var relaysGroups = new List<IEntityListItem>();
            foreach (Relay relay in SwitchButton.Relays.Values)
            {
                relaysGroups.Add(relay);
            }
            foreach (DRCRelay drcRelay in SwitchButton.DRCRelays.Values)
            {
                relaysGroups.Add(drcRelay);
            }
            foreach (Group group in SwitchButton.Groups.Values)
            {
                relaysGroups.Add(group);
            }
            // The add/delete row is always last, and clicking it opens the assignment form in
            // dgGroupsRelays_Click.
            relaysGroups.Add(new AddDelEntityListItem());
            // Mono reads a List's item type from its first item, an array's from its element type.
            bindingSourceRelaysGroups.DataSource = relaysGroups.ToArray();

            // A single text column shows each row's Description under the relay/group header.
            DataGridTableStyle tableStyle = new DataGridTableStyle();
            tableStyle.MappingName = "IEntityListItem"; //see entity list item interface for column names.
            DataGridTextBoxColumn colDescription = new DataGridTextBoxColumn();
            colDescription.MappingName = "Description";
            colDescription.HeaderText = ConfigResources.RelayGroup;
            // Starting width; resizeDataGridCols below recomputes it from the grid's size.
            colDescription.Width = 235;
            tableStyle.GridColumnStyles.Add(colDescription);
            // Clearing first keeps exactly one style for this mapping name when the method runs
            // again on each Activated.
            dgGroupsRelays.TableStyles.Clear();
            dgGroupsRelays.TableStyles.Add(tableStyle);
            PCconfigToolBaseDataGrid dataGridRelaysGroups = dgGroupsRelays;
            // The one-element flag array matches the single column defined above.
            ConfigurationMgrLocal.resizeDataGridCols(dataGridRelaysGroups, new bool[] { false });
        }

        /// <summary>
        /// Handles the Click event of the BtnSave control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            //save stuff
            SwitchButton.Description = tbDescription.Text.Trim();
            /*Save Initial Dim Level*/
            var initDimObject = (HandheldUpDownItem)domainUpDownInitialLevel.Items[domainUpDownInitialLevel.SelectedIndex];
            // Convert.ToByte throws OverflowException for a key outside 0 to 255; the off-only N/A
            // item has key 0, so those buttons store level 0.
            SwitchButton.InitialLevel = Convert.ToByte(initDimObject.ShortKey);
            /*Save Override Time*/
            if ((SwitchButton.Type == DeviceType.BrightenLVSwitchButton)
                || (SwitchButton.Type == DeviceType.DimLVSwitchButton)
                || (SwitchButton.Type == DeviceType.BrightenDSButton)
                || (SwitchButton.Type == DeviceType.DimDSButton))
            {
                // Override keys run from 1 to 255 or are the N/A key 0, so they fit a byte. Other
                // types keep their existing override.
                var overrideObject = (HandheldUpDownItem)domainUpDownOverride.Items[domainUpDownOverride.SelectedIndex];
                SwitchButton.SwitchOverrideTime = Convert.ToByte(overrideObject.ShortKey); 
            }

            /*Save Delay*/
            var delayObject = (HandheldUpDownItem)domainUpDownDelay.Items[domainUpDownDelay.SelectedIndex];
            // The selected item's key is interpreted per version: each version's N/A key becomes a
            // null delay, and any other key, including Infinite, is stored as is.
            var delayValue = delayObject.ShortKey;
            if (Project.LumicanVersion == 3)
            {
                if (delayValue == 256)
                    SwitchButton.Delay = null;
                else
                    SwitchButton.Delay = delayValue;
            }
            else if (Project.LumicanVersion == 2)
            {
                if (delayValue == 0)
                    SwitchButton.Delay = null;
                else
                    SwitchButton.Delay = delayValue;
            }
            // Description, level, override and delay are already written to SwitchButton at this
            // point, so they stay changed in memory even if Save fails.
            try
            {
                // Save runs inside the base form's indeterminate progress wrapper, and a
                // LumaCANMessageLostException thrown by it is caught below.
                ProcessWithIndeterminateProgress(() =>
                {
                    SwitchButton.Save();
                });
            }
            catch (LumaCANMessageLostException)
            {
                // Centres the message box over this form before showing the LumaCAN error.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                // Returning leaves the form open so the user can retry or cancel.
                return;
            }
            // The form closes only after a successful save.
            Close();
        }

        /// <summary>
        /// Handles the Click event of the BtnCancel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            // Nothing has been copied to SwitchButton at this point, so closing discards the
            // edits. The designer sets CausesValidation to false on this button, so an invalid
            // up-down does not block it.
            Close();
        }

        /// <summary>
        /// Handles the Click event of the BtnLocate control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void BtnLocate_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Handles the Validating event of the domainUpDownInitialDim control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void domainUpDownInitialLevel_Validating(object sender, CancelEventArgs e)
        {
            // Validates only when the text changed; the message includes the upper bound of 100.
            if (isInitialLevelChanged)
            {
                // see documentation at http://support.microsoft.com/kb/406382 for differences between
                // how Compact framework and full framework handle Cancel.
                // CF will immediately return to code when Cancel is set but CF will still execute
                // all code after Validating completes.  FF will execute code in Validating, but won't run
                // code in those controls event handlers after Validating has run if Cancel=true
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownInitialLevel, ConfigResources.InvalidPercentage + " 100");
                if (!e.Cancel)
                isInitialLevelChanged = false;
            }
        }

        /// <summary>
        /// Handles the TextChanged event of the domainUpDownInitialDim control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void domainUpDownInitialLevel_TextChanged(object sender, EventArgs e)
        {
            // Any text change, typed or programmatic, marks the level for validation on the next
            // Validating.
            isInitialLevelChanged = true;
        }

        /// <summary>
        /// Handles the Validating event of the domainUpDownDelay control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void domainUpDownDelay_Validating(object sender, CancelEventArgs e)
        {
            // Same pattern as the initial level, with a generic invalid-value message.
            if (isDelayChanged)
            {
                // see documentation at http://support.microsoft.com/kb/406382 for differences between
                // how Compact framework and full framework handle Cancel.
                // CF will immediately return to code when Cancel is set but CF will still execute
                // all code after Validating completes.  FF will execute code in Validating, but won't run
                // code in those controls event handlers after Validating has run if Cancel=true
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownDelay, ConfigResources.InvalidValueEntered);
                if (!e.Cancel)
                    isDelayChanged = false;
            }
        }

        /// <summary>
        /// Handles the TextChanged event of the domainUpDownDelay control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void domainUpDownDelay_TextChanged(object sender, EventArgs e)
        {
            // Marks the delay for validation on the next Validating.
            isDelayChanged = true;
        }

        /// <summary>
        /// Handles the Validating event of the domainUpDownOverride control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void domainUpDownOverride_Validating(object sender, CancelEventArgs e)
        {
            // Same pattern, with 255 as the bound shown in the message.
            if (isOverrideChanged)
            {
                // see documentation at http://support.microsoft.com/kb/406382 for differences between
                // how Compact framework and full framework handle Cancel.
                // CF will immediately return to code when Cancel is set but CF will still execute
                // all code after Validating completes.  FF will execute code in Validating, but won't run
                // code in those controls event handlers after Validating has run if Cancel=true
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownOverride, ConfigResources.InvalidValue + " 255");
                if (!e.Cancel)
                    isOverrideChanged = false;
            }
        }

        /// <summary>
        /// Handles the TextChanged event of the domainUpDownOverride control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void domainUpDownOverride_TextChanged(object sender, EventArgs e)
        {
            // Marks the override for validation on the next Validating.
            isOverrideChanged = true;
        }

        /// <summary>
        /// Handles the GotFocus event of the domainUpDownInitialDim control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void domainUpDownInitialLevel_GotFocus(object sender, EventArgs e)
        {
            // Shows the red note about non-daylight-harvesting use while the level control has
            // focus.
            lblInitialDimLevelMessage.Visible = true;
        }

        /// <summary>
        /// Handles the LostFocus event of the domainUpDownInitialDim control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void domainUpDownInitialLevel_LostFocus(object sender, EventArgs e)
        {
            // Hides the note again once focus leaves the level control.
            lblInitialDimLevelMessage.Visible = false;
        }

        /// <summary>
        /// Handles the Resize event of the dgGroupsRelays control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void dgGroupsRelays_Resize(object sender, EventArgs e)
        {
            // Recomputes the single column's width whenever the grid's size changes through its
            // anchors.
            PCconfigToolBaseDataGrid dataGridRelaysGroups = dgGroupsRelays;
            ConfigurationMgrLocal.resizeDataGridCols(dataGridRelaysGroups, new bool[] { false });
        }

        /// <summary>
        /// Handles the Activated event of the AreaSwitchButtonDetailForm control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void AreaSwitchButtonDetailForm_Activated(object sender, EventArgs e)
        {
            // Rebuilding on every activation makes assignments changed in a child form such as
            // AvailableAssignedForm appear when this form becomes active again.
            PopulateRelaysAndGroups();
        }

        /// <summary>
        /// Handles the Click event of the dgGroupsRelays control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void dgGroupsRelays_Click(object sender, EventArgs e)
        {
            // Only the trailing add/delete row reacts; clicks on relay or group rows do nothing.
            if (bindingSourceRelaysGroups.Current is AddDelEntityListItem)
            {
                var availableAssignedForm = new AvailableAssignedForm();
                availableAssignedForm.AreaForDevice = ConfigurationMgr.CurrentArea;
                availableAssignedForm.Device = SwitchButton;
                // The child form receives the current area and this button, so its assignments
                // apply to this device.
                openNewForm(this, availableAssignedForm);
            }
        }

        /// <summary>
        /// Reenables the close after cancel.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.FormClosingEventArgs"/> instance containing the event data.</param>
        private void AreaSwitchButtonDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Forces the close through even when a Validating handler has cancelled, so Save and
            // Cancel can always close the form.
            e.Cancel = false;
        }

        #region from Form Designer generated code

        //Required by the Forms Designer
        private IContainer components;

        //NOTE: The following procedure is required by the Windows Forms Designer
        //It can be modified using the Windows Forms Designer.  
        //Do not modify it using the code editor.
        private Label lblSwitchButtonDetails;
        /// <summary>
        /// Designer-created controls. The three DomainUpDowns and their TextChanged, Validating and
        /// focus events are wired in InitializeComponent.
        /// </summary>
        private Button btnCancel;
        private BindingSource bindingSourceRelaysGroups;
        private Label lblDescription;
        private PCconfigToolBaseTextBox tbDescription;
        private Button btnSave;
        private PCconfigToolBaseDataGrid dgGroupsRelays;
        private Label lblId;
        private Label lblButtonNumber;
        private Button btnLocate;
        private DomainUpDown domainUpDownOverride;
        private Label lblOverride;
        private Label lblType;
        private DomainUpDown domainUpDownInitialLevel;
        private Label lblInitialOnLevel;
        private Label lblDelay;
        private DomainUpDown domainUpDownDelay;
        private Panel panel1;
        private Label lblDimSettings;
        private Label lblTime;
        private Label lblArea;
        private Label lblInitialDimLevelMessage;
        /// <summary>
        /// Disposes the designer component container when disposing, then lets the base form
        /// release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblSwitchButtonDetails = new System.Windows.Forms.Label();
            this.bindingSourceRelaysGroups = new System.Windows.Forms.BindingSource(this.components);
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.dgGroupsRelays = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.lblId = new System.Windows.Forms.Label();
            this.lblButtonNumber = new System.Windows.Forms.Label();
            this.btnLocate = new System.Windows.Forms.Button();
            this.domainUpDownOverride = new System.Windows.Forms.DomainUpDown();
            this.lblOverride = new System.Windows.Forms.Label();
            this.lblType = new System.Windows.Forms.Label();
            this.domainUpDownInitialLevel = new System.Windows.Forms.DomainUpDown();
            this.lblInitialOnLevel = new System.Windows.Forms.Label();
            this.lblDelay = new System.Windows.Forms.Label();
            this.domainUpDownDelay = new System.Windows.Forms.DomainUpDown();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblTime = new System.Windows.Forms.Label();
            this.lblDimSettings = new System.Windows.Forms.Label();
            this.lblInitialDimLevelMessage = new System.Windows.Forms.Label();
            this.lblArea = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysGroups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgGroupsRelays)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblSwitchButtonDetails
            // 
            this.lblSwitchButtonDetails.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top));
            this.lblSwitchButtonDetails.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSwitchButtonDetails.Location = new System.Drawing.Point(135, 114);
            this.lblSwitchButtonDetails.Name = "lblSwitchButtonDetails";
            this.lblSwitchButtonDetails.Size = new System.Drawing.Size(312, 23);
            this.lblSwitchButtonDetails.TabIndex = 17;
            this.lblSwitchButtonDetails.Text = "Low Voltage Switch Button Details";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(355, 479);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(24, 301);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(74, 20);
            this.lblDescription.TabIndex = 16;
            this.lblDescription.Text = "Description";
            this.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(104, 301);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(229, 39);
            this.tbDescription.TabIndex = 3;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(295, 479);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 6;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // dgGroupsRelays
            // 
            this.dgGroupsRelays.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgGroupsRelays.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgGroupsRelays.CaptionVisible = false;
            this.dgGroupsRelays.DataMember = "";
            this.dgGroupsRelays.DataSource = this.bindingSourceRelaysGroups;
            this.dgGroupsRelays.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgGroupsRelays.Location = new System.Drawing.Point(143, 346);
            this.dgGroupsRelays.Name = "dgGroupsRelays";
            this.dgGroupsRelays.ReadOnly = true;
            this.dgGroupsRelays.Size = new System.Drawing.Size(272, 127);
            this.dgGroupsRelays.TabIndex = 4;
            this.dgGroupsRelays.Resize += new System.EventHandler(this.dgGroupsRelays_Resize);
            this.dgGroupsRelays.Click += new System.EventHandler(this.dgGroupsRelays_Click);
            // 
            // lblId
            // 
            this.lblId.Location = new System.Drawing.Point(34, 241);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(115, 20);
            this.lblId.TabIndex = 15;
            this.lblId.Text = "Id: 1202";
            // 
            // lblButtonNumber
            // 
            this.lblButtonNumber.Location = new System.Drawing.Point(247, 208);
            this.lblButtonNumber.Name = "lblButtonNumber";
            this.lblButtonNumber.Size = new System.Drawing.Size(78, 14);
            this.lblButtonNumber.TabIndex = 11;
            this.lblButtonNumber.Text = "Button #: 3";
            // 
            // btnLocate
            // 
            this.btnLocate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLocate.Enabled = false;
            this.btnLocate.Location = new System.Drawing.Point(235, 479);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(60, 20);
            this.btnLocate.TabIndex = 5;
            this.btnLocate.Text = "Locate";
            this.btnLocate.Visible = false;
            this.btnLocate.Click += new System.EventHandler(this.BtnLocate_Click);
            // 
            // domainUpDownOverride
            // 
            this.domainUpDownOverride.Enabled = false;
            this.domainUpDownOverride.Location = new System.Drawing.Point(80, 44);
            this.domainUpDownOverride.Name = "domainUpDownOverride";
            this.domainUpDownOverride.Size = new System.Drawing.Size(75, 20);
            this.domainUpDownOverride.TabIndex = 2;
            this.domainUpDownOverride.Text = "255 Min.";
            this.domainUpDownOverride.TextChanged += new System.EventHandler(this.domainUpDownOverride_TextChanged);
            this.domainUpDownOverride.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownOverride_Validating);
            // 
            // lblOverride
            // 
            this.lblOverride.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblOverride.Location = new System.Drawing.Point(3, 39);
            this.lblOverride.Name = "lblOverride";
            this.lblOverride.Size = new System.Drawing.Size(75, 12);
            this.lblOverride.TabIndex = 3;
            this.lblOverride.Text = "Override";
            // 
            // lblType
            // 
            this.lblType.Location = new System.Drawing.Point(31, 207);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(210, 15);
            this.lblType.TabIndex = 14;
            this.lblType.Text = "Type: Momentary Contact Switch";
            // 
            // domainUpDownInitialLevel
            // 
            this.domainUpDownInitialLevel.Location = new System.Drawing.Point(80, 18);
            this.domainUpDownInitialLevel.Name = "domainUpDownInitialLevel";
            this.domainUpDownInitialLevel.Size = new System.Drawing.Size(75, 20);
            this.domainUpDownInitialLevel.TabIndex = 0;
            this.domainUpDownInitialLevel.Text = "100%";
            this.domainUpDownInitialLevel.TextChanged += new System.EventHandler(this.domainUpDownInitialLevel_TextChanged);
            this.domainUpDownInitialLevel.GotFocus += new System.EventHandler(this.domainUpDownInitialLevel_GotFocus);
            this.domainUpDownInitialLevel.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownInitialLevel_Validating);
            this.domainUpDownInitialLevel.LostFocus += new System.EventHandler(this.domainUpDownInitialLevel_LostFocus);
            // 
            // lblInitialOnLevel
            // 
            this.lblInitialOnLevel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblInitialOnLevel.Location = new System.Drawing.Point(3, 20);
            this.lblInitialOnLevel.Name = "lblInitialOnLevel";
            this.lblInitialOnLevel.Size = new System.Drawing.Size(75, 16);
            this.lblInitialOnLevel.TabIndex = 2;
            this.lblInitialOnLevel.Text = "Initial Level";
            // 
            // lblDelay
            // 
            this.lblDelay.Location = new System.Drawing.Point(12, 265);
            this.lblDelay.Name = "lblDelay";
            this.lblDelay.Size = new System.Drawing.Size(56, 20);
            this.lblDelay.TabIndex = 13;
            this.lblDelay.Text = "Delay";
            this.lblDelay.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownDelay
            // 
            this.domainUpDownDelay.Location = new System.Drawing.Point(74, 263);
            this.domainUpDownDelay.Name = "domainUpDownDelay";
            this.domainUpDownDelay.Size = new System.Drawing.Size(75, 20);
            this.domainUpDownDelay.TabIndex = 1;
            this.domainUpDownDelay.Text = "127 min.";
            this.domainUpDownDelay.TextChanged += new System.EventHandler(this.domainUpDownDelay_TextChanged);
            this.domainUpDownDelay.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownDelay_Validating);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.ControlLight;
            this.panel1.Controls.Add(this.lblTime);
            this.panel1.Controls.Add(this.lblDimSettings);
            this.panel1.Controls.Add(this.lblInitialOnLevel);
            this.panel1.Controls.Add(this.lblOverride);
            this.panel1.Controls.Add(this.domainUpDownInitialLevel);
            this.panel1.Controls.Add(this.domainUpDownOverride);
            this.panel1.Location = new System.Drawing.Point(167, 225);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(166, 70);
            this.panel1.TabIndex = 12;
            // 
            // lblTime
            // 
            this.lblTime.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTime.Location = new System.Drawing.Point(3, 54);
            this.lblTime.Name = "lblTime";
            this.lblTime.Size = new System.Drawing.Size(75, 12);
            this.lblTime.TabIndex = 0;
            this.lblTime.Text = "Time";
            // 
            // lblDimSettings
            // 
            this.lblDimSettings.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDimSettings.Location = new System.Drawing.Point(3, 1);
            this.lblDimSettings.Name = "lblDimSettings";
            this.lblDimSettings.Size = new System.Drawing.Size(121, 14);
            this.lblDimSettings.TabIndex = 1;
            this.lblDimSettings.Text = "    Dimming Settings";
            // 
            // lblInitialDimLevelMessage
            // 
            this.lblInitialDimLevelMessage.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblInitialDimLevelMessage.ForeColor = System.Drawing.Color.Red;
            this.lblInitialDimLevelMessage.Location = new System.Drawing.Point(339, 225);
            this.lblInitialDimLevelMessage.Name = "lblInitialDimLevelMessage";
            this.lblInitialDimLevelMessage.Size = new System.Drawing.Size(238, 15);
            this.lblInitialDimLevelMessage.TabIndex = 9;
            this.lblInitialDimLevelMessage.Text = "This setting applies to non-Daylight Harvesting";
            this.lblInitialDimLevelMessage.Visible = false;
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblArea.Location = new System.Drawing.Point(31, 181);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(210, 14);
            this.lblArea.TabIndex = 10;
            this.lblArea.Text = "Area:";
            // 
            // AreaSwitchButtonDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblType);
            this.Controls.Add(this.dgGroupsRelays);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.lblInitialDimLevelMessage);
            this.Controls.Add(this.lblButtonNumber);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.domainUpDownDelay);
            this.Controls.Add(this.lblDelay);
            this.Controls.Add(this.lblId);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.btnLocate);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblSwitchButtonDetails);
            this.Controls.Add(this.lblDescription);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaSwitchButtonDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaSwitchDetailForm_Load);
            this.Activated += new System.EventHandler(this.AreaSwitchButtonDetailForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AreaSwitchButtonDetailForm_FormClosing);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.lblSwitchButtonDetails, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.lblId, 0);
            this.Controls.SetChildIndex(this.lblDelay, 0);
            this.Controls.SetChildIndex(this.domainUpDownDelay, 0);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.Controls.SetChildIndex(this.lblButtonNumber, 0);
            this.Controls.SetChildIndex(this.lblInitialDimLevelMessage, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.dgGroupsRelays, 0);
            this.Controls.SetChildIndex(this.lblType, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysGroups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgGroupsRelays)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
