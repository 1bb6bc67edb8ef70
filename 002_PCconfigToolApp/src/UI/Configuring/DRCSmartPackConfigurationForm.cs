/*
 * Edits one DRCRelay's settings across four tabs and writes them back when Ok is pressed. On load,
 * PopulateUpDowns fills the blink-warning and strategy lists from ConfigurationMgr. It then copies
 * into the controls either the relay's own values or the Project.Current defaults, depending on
 * the Use System Defaults flag. The Demand Response tab holds two sets of strategy controls:
 * number text boxes for analog operation and item lists otherwise, and the checkbox handlers swap
 * and enable them. btnOk_Click checks the inputs, copies the controls back into the relay and
 * calls Save.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    public class DRCSmartPackConfigurationForm : PCconfigToolBaseForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabDetails;
        private System.Windows.Forms.TabPage tabAnalog;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblNumber;
        private System.Windows.Forms.TabPage tabDR;
        private System.Windows.Forms.TabPage tabMetering;
        private System.Windows.Forms.Label lblDescription;
        private System.Windows.Forms.Label lblBWTime;
        private System.Windows.Forms.Label lblBWOvrd;
        private System.Windows.Forms.Label lblBWDelay;
        private System.Windows.Forms.Label lblChannel;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox cbBlinkWarnEnabled;
        private System.Windows.Forms.DomainUpDown domainBWOvrd;
        private System.Windows.Forms.DomainUpDown domainBWDelay;
        private System.Windows.Forms.DomainUpDown domainBWTime;
        private System.Windows.Forms.Button btnLocate;
        private System.Windows.Forms.Button btnTest;
        private System.Windows.Forms.Label lblChannelAnalog;
        private System.Windows.Forms.Label lblNumberAnalog;
        private System.Windows.Forms.Label lblChannelDR;
        private System.Windows.Forms.Label lblNumberDR;
        private System.Windows.Forms.Label lblChannelMetering;
        private System.Windows.Forms.Label lblNumberMetering;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        /// <summary>
        /// Mirrors the relay's DeviceOperationConfiguration flag, where true means analog
        /// operation. Its handler swaps the two strategy control sets, and btnOk_Click compares it
        /// to the relay flag to detect a mode change.
        /// </summary>
        private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox cbAnalogOperation;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label label8;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbMinFade;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbPartialOn;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbPartialOff;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbMaxFade;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox cbDRState;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// The three strategy lists sit at the same tab positions as tbStrategy1 to tbStrategy3, so
        /// only one set is visible at a time.
        /// </summary>
        private System.Windows.Forms.DomainUpDown domainStrategy3;
        private System.Windows.Forms.DomainUpDown domainStrategy2;
        private System.Windows.Forms.DomainUpDown domainStrategy1;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbStrategy3;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbStrategy2;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbStrategy1;
        private System.Windows.Forms.Button btnRestore;
        private System.Windows.Forms.Button btnReset;
        /// <summary>
        /// Mirrors DRCRelay.UseSystemDefaults. While checked, the blink-warning and strategy
        /// controls show Project.Current defaults and are disabled.
        /// </summary>
        private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox cbUseDefaults;

        /// <summary>
        /// Must be assigned before the form is shown, because the Load handler and PopulateUpDowns
        /// read it without a null check.
        /// </summary>
        public DRCRelay DRCRelay {get;set;}

        public DRCSmartPackConfigurationForm()
        {
            InitializeComponent();            
        }

        private void DRCSmartPackConfigurationForm_Load(object sender, EventArgs e)
        {
            btnOk.Focus();
            // Runs before the visibility switch below, because PopulateUpDowns can change
            // cbAnalogOperation.Checked and fire its handler, which also sets visibility; the
            // lines below then settle visibility from the relay's stored mode.
            PopulateUpDowns(DRCRelay.UseSystemDefaults);

            if (DRCRelay.DeviceOperationConfiguration)   // The Relay is in Analog Operation
            {
                domainStrategy1.Visible = false;
                domainStrategy2.Visible = false;
                domainStrategy3.Visible = false;
                tbStrategy1.Visible = true;
                tbStrategy2.Visible = true;
                tbStrategy3.Visible = true;               
            }
            else
            {
                domainStrategy1.Visible = true;
                domainStrategy2.Visible = true;
                domainStrategy3.Visible = true;
                tbStrategy1.Visible = false;
                tbStrategy2.Visible = false;
                tbStrategy3.Visible = false;
            }
        }

        /// <summary>
        /// Shared by the Load handler and cbUseDefaults_CheckedChanged. It fills the labels and
        /// fields from the relay, and then takes the blink-warning values and strategies from
        /// either the relay or the project defaults. Assigning checkbox states here raises their
        /// CheckedChanged handlers whenever the value actually changes.
        /// </summary>
        private void PopulateUpDowns(bool useDefaults)
        {
            // If this changes the box, cbUseDefaults_CheckedChanged runs and calls this method
            // again with the same flag before the rest of this call runs. The inner call finds the
            // box already matching, so the nesting stops after one level.
            cbUseDefaults.Checked = useDefaults;

            // Every list is emptied before it is refilled because this method runs on load and
            // again on each Use System Defaults toggle; without the clear the items would pile up
            // on each call.
            // Mono's DomainUpDown keeps its old index through RemoveRange, moves it on each Add and reads the item at it.
            domainBWTime.SelectedIndex = domainBWDelay.SelectedIndex = domainBWOvrd.SelectedIndex = domainStrategy1.SelectedIndex = domainStrategy2.SelectedIndex = domainStrategy3.SelectedIndex = -1;
            domainStrategy1.Items.RemoveRange(0, this.domainStrategy1.Items.Count);
            domainStrategy2.Items.RemoveRange(0, this.domainStrategy2.Items.Count);
            domainStrategy3.Items.RemoveRange(0, this.domainStrategy3.Items.Count);

            // Each item is added to all three strategy lists, so the lists always have the same
            // items in the same order. That is why a stored signal value can be used directly as
            // an index into any of them.
            foreach (HandheldUpDownItem item in ConfigurationMgr.GetLoadShedNonDimmingActions())
            {
                Logger.LogMessage(item.ToString());
                domainStrategy1.Items.Add(item);
                domainStrategy2.Items.Add(item);
                domainStrategy3.Items.Add(item);
            }

            lblNumber.Text = "Number: " + DRCRelay.Id;
            lblNumberAnalog.Text = lblNumberDR.Text = lblNumberMetering.Text = "Number: " + DRCRelay.Id;
            // Channel is shown one-based: a stored Channel of 0 displays as "Channel:1", and 3
            // displays as "Channel:4".
            lblChannel.Text = "Channel:" + (DRCRelay.Channel + 1);
            lblChannelAnalog.Text = "Channel:" + (DRCRelay.Channel + 1);
            lblChannelMetering.Text = "Channel:" + (DRCRelay.Channel + 1);
            lblChannelDR.Text = "Channel:" + (DRCRelay.Channel + 1);
            tbDescription.Text = DRCRelay.Description;
            tbMaxFade.Text = DRCRelay.PortDimmingMaxLevel.ToString();
            tbMinFade.Text = DRCRelay.PortDimmingMinLevel.ToString();
            // When this changes the box, cbAnalogOperation_CheckedChanged runs at once and loads
            // the project's default strategies. The branches at the end of this method then
            // overwrite those values where they apply.
            cbAnalogOperation.Checked = DRCRelay.DeviceOperationConfiguration ? true : false;
            tbPartialOff.Text = DRCRelay.PortPartialOffLevel.ToString();
            tbPartialOn.Text = DRCRelay.PortPartialOnLevel.ToString();

            byte BlinkTime;
            byte BlinkDelay;
            byte BlinkOverride;
            bool BlinkWarningState;

            // With defaults on, the blink values come from the project and the controls are locked
            // so the user cannot diverge from them. With defaults off, the relay's own values are
            // shown and the controls are unlocked.
            if (useDefaults)
            {
                BlinkTime = Project.Current.BlinkTimeDefault;
                BlinkDelay = Project.Current.BlinkDelayDefault;
                BlinkOverride = Project.Current.BlinkOvrdDefault;
                BlinkWarningState = Project.Current.BlinkWarnEnabledDefault;
                cbBlinkWarnEnabled.Checked = BlinkWarningState;
                cbBlinkWarnEnabled.Enabled = false;
                domainBWDelay.Enabled = false;
                domainBWOvrd.Enabled = false;
                domainBWTime.Enabled = false;
            }
            else
            {
                BlinkTime = DRCRelay.BlinkTime;
                BlinkDelay = DRCRelay.BlinkDelayTime;
                BlinkOverride = DRCRelay.BlinkOverrideTime;
                BlinkWarningState = DRCRelay.BlinkWarnEnabled;
                cbBlinkWarnEnabled.Checked = BlinkWarningState;
                // Setting this fires cbDRState_CheckedChanged when the value changes, which
                // enables or disables both strategy control sets to match.
                cbDRState.Checked = DRCRelay.PortDemandResponeEnabled;

                cbBlinkWarnEnabled.Enabled = true;
                domainBWDelay.Enabled = true;
                domainBWOvrd.Enabled = true;
                domainBWTime.Enabled = true;
            }

            domainBWTime.Items.RemoveRange(0, this.domainBWTime.Items.Count);

            // The index is chosen by matching ShortKey to the stored byte. If no item matches,
            // SelectedIndex keeps whatever it had before, and btnOk_Click does not save while
            // it is -1.
            int i = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgr.GetBlinkWarnTimes())
            {
                domainBWTime.Items.Add(item);
                // If several items share a ShortKey, the last one wins. For example, with keys 5,
                // 10, 5 and a stored value of 5, SelectedIndex ends at 2.
                if (item.ShortKey == BlinkTime)
                {
                	domainBWTime.SelectedIndex = i;
                }
                i++;
            }

            domainBWDelay.Items.RemoveRange(0, this.domainBWDelay.Items.Count);

            i = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgr.GetBlinkWarnDelays())
            {
                domainBWDelay.Items.Add(item);
                if (item.ShortKey == BlinkDelay)
                {
                    domainBWDelay.SelectedIndex = i;
                }
                i++;
            }
            
            domainBWOvrd.Items.RemoveRange(0, this.domainBWOvrd.Items.Count);

            i = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgr.GetBlinkWarnOverrides())
            {
                domainBWOvrd.Items.Add(item);
                if (item.ShortKey == BlinkOverride)
                {
                    domainBWOvrd.SelectedIndex = i;
                }
                i++;
            }

            // Strategy values come from the project's dimming or non-dimming defaults in default
            // mode, and from the relay's three signals otherwise. In analog mode the signals are
            // numbers shown in text boxes; otherwise they are list indexes.
            if (useDefaults )
            {
                if (cbAnalogOperation.Checked)
                {
                    cbDRState.Checked = Project.Current.DemandResponseDimmingEnabled;
                    tbStrategy1.Text = Project.Current.DemandResponseDimmingStrategy1.ToString();
                    tbStrategy2.Text = Project.Current.DemandResponseDimmingStrategy2.ToString();
                    tbStrategy3.Text = Project.Current.DemandResponseDimmingStrategy3.ToString();
                    cbDRState.Enabled = false;
                    tbStrategy1.Enabled = false;
                    tbStrategy2.Enabled = false;
                    tbStrategy3.Enabled = false;
                }
                else
                {
                    // The list branch runs only when the first signal is 0 or 1. For any other
                    // value the lists keep the -1 index set at the top and stay in whatever
                    // enabled state they had.
                    if (DRCRelay.DemandResponseSignal1 == 1 || DRCRelay.DemandResponseSignal1 == 0)
                    {
                        cbDRState.Checked = Project.Current.DemandResponseNonDimmingEnabled;
                        // The stored project value is used directly as a list index: 0 selects the
                        // first item from GetLoadShedNonDimmingActions and 1 the second.
                        domainStrategy1.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy1;
                        domainStrategy2.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy2;
                        domainStrategy3.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy3;
                        domainStrategy1.Enabled = false;
                        domainStrategy2.Enabled = false;
                        domainStrategy3.Enabled = false;
                        cbDRState.Enabled = false;
                    }
                }
            }
            else
            {
                if (cbAnalogOperation.Checked)   // Analog Operation
                {
                    tbStrategy1.Text = DRCRelay.DemandResponseSignal1.ToString();
                    tbStrategy2.Text = DRCRelay.DemandResponseSignal2.ToString();
                    tbStrategy3.Text = DRCRelay.DemandResponseSignal3.ToString();
                    cbDRState.Enabled = true;
                    tbStrategy1.Enabled = true;
                    tbStrategy2.Enabled = true;
                    tbStrategy3.Enabled = true;
                }
                else
                {
                    // Only DemandResponseSignal1 is checked here. Signal2 and Signal3 are used as
                    // indexes just as they are stored.
                    if (DRCRelay.DemandResponseSignal1 == 1 || DRCRelay.DemandResponseSignal1 == 0)
                    {
                        domainStrategy1.SelectedIndex = DRCRelay.DemandResponseSignal1;
                        domainStrategy2.SelectedIndex = DRCRelay.DemandResponseSignal2;
                        domainStrategy3.SelectedIndex = DRCRelay.DemandResponseSignal3;
                        cbDRState.Enabled = true;
                        domainStrategy1.Enabled = true;
                        domainStrategy2.Enabled = true;
                        domainStrategy3.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Checks the inputs in order: no empty field, Min Fade below Max Fade, and a selection in
        /// all three blink-warning lists. Each failed check shows a message and leaves the form
        /// open. Convert.ToByte throws on text that is not a whole number from 0 to 255, and
        /// nothing in this method catches that.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            if (InputsEmpty())
            {
                MessageBox.Show("Please enter values in all the fields.");
            }
            else
            {
                // Both fade levels are written to the relay before the comparison below, so an
                // early return leaves them set on the object even though Save is not reached. For
                // example, Max 40 and Min 40 are rejected because 40 >= 40.
                DRCRelay.PortDimmingMaxLevel = Convert.ToByte(tbMaxFade.Text);
                DRCRelay.PortDimmingMinLevel = Convert.ToByte(tbMinFade.Text);
                if (DRCRelay.PortDimmingMinLevel >= DRCRelay.PortDimmingMaxLevel)
                {
                    MessageBox.Show("The Min Fade value should be lower than the Max Fade value.");
                    return;
                }
                if (this.domainBWTime.SelectedIndex < 0 || this.domainBWDelay.SelectedIndex < 0 || this.domainBWOvrd.SelectedIndex < 0)
                {
                    MessageBox.Show("Please select a BW Time, BW Delay and BW Override value.");
                    return;
                }
                HandheldUpDownItem blinkWarningTime = (HandheldUpDownItem)this.domainBWTime.Items[this.domainBWTime.SelectedIndex];
                HandheldUpDownItem blinkWarningDelay = (HandheldUpDownItem)this.domainBWDelay.Items[this.domainBWDelay.SelectedIndex];
                HandheldUpDownItem blinkWarningOverride = (HandheldUpDownItem)this.domainBWOvrd.Items[this.domainBWOvrd.SelectedIndex];
                DRCRelay.Description = tbDescription.Text;
                DRCRelay.BlinkWarnEnabled = cbBlinkWarnEnabled.Checked;
                DRCRelay.BlinkTime = (byte)blinkWarningTime.ShortKey;
                DRCRelay.BlinkDelayTime = (byte)blinkWarningDelay.ShortKey;
                DRCRelay.BlinkOverrideTime = (byte)blinkWarningOverride.ShortKey;

                // The group and device updates run while the relay still holds its old mode, and
                // the new mode is passed in as an argument. The relay's flag is switched only
                // after both calls.
                if (!DRCRelay.DeviceOperationConfiguration.Equals(cbAnalogOperation.Checked))
                {
                    Logger.LogMessage("cbAnalogOperation changed");

                    DRCRelay.UpdateGroupsWithDRCChange(DRCRelay.Channel);
                    DRCRelay.UpdateDevicesWithDRCChange(cbAnalogOperation.Checked);
                    DRCRelay.DeviceOperationConfiguration = cbAnalogOperation.Checked;
                }
                // Type is worked out from the operation mode being saved.
                DRCRelay.Type = DRCRelay.DeviceOperationConfiguration ? (byte)12 : (byte)0;
                
                DRCRelay.PortPartialOffLevel = Convert.ToByte(tbPartialOff.Text);
                DRCRelay.PortPartialOnLevel = Convert.ToByte(tbPartialOn.Text);       
                DRCRelay.PortDemandResponeEnabled = cbDRState.Checked;
                if (cbAnalogOperation.Checked)
                {
                    DRCRelay.DemandResponseSignal1 = Convert.ToByte(tbStrategy1.Text);
                    DRCRelay.DemandResponseSignal2 = Convert.ToByte(tbStrategy2.Text);
                    DRCRelay.DemandResponseSignal3 = Convert.ToByte(tbStrategy3.Text);
                }
                else
                {
                    // Non-analog signals are taken from the list text: an item showing "On" saves
                    // as 1, and anything else, including no selection, saves as 0.
                    DRCRelay.DemandResponseSignal1 = domainStrategy1.Text.Equals("On") ? (byte)1 : (byte)0;
                    DRCRelay.DemandResponseSignal2 = domainStrategy2.Text.Equals("On") ? (byte)1 : (byte)0;
                    DRCRelay.DemandResponseSignal3 = domainStrategy3.Text.Equals("On") ? (byte)1 : (byte)0;
                }
                DRCRelay.Save();
                this.Close();
            }
        }

        /// <summary>
        /// The flag is written to the relay object as soon as the box changes, not when Ok is
        /// pressed. Closing with Cancel does not set it back on the object. The repopulate then
        /// resets the list selections and the enabled states for the new mode.
        /// </summary>
        private void cbUseDefaults_CheckedChanged(object sender, EventArgs e)
        {
            if (cbUseDefaults.Checked)
            {
                this.DRCRelay.UseSystemDefaults = true;
                PopulateUpDowns(true);
            }
            else
            {
                this.DRCRelay.UseSystemDefaults = false;
                PopulateUpDowns(false);
            }
        }

        /// <summary>
        /// When the user switches modes, the strategies are reset to the project defaults for the
        /// new mode rather than the relay's saved signals. The fade and partial boxes are editable
        /// only in analog mode.
        /// </summary>
        private void cbAnalogOperation_CheckedChanged(object sender, EventArgs e)
        {
            if (cbAnalogOperation.Checked)
            {
                tbMaxFade.Enabled = true;
                tbMinFade.Enabled = true;
                tbPartialOn.Enabled = true;
                tbPartialOff.Enabled = true;
                domainStrategy1.Visible = false;
                domainStrategy2.Visible = false;
                domainStrategy3.Visible = false;
                tbStrategy1.Visible = true;
                tbStrategy2.Visible = true;
                tbStrategy3.Visible = true;
                tbStrategy1.Text = Project.Current.DemandResponseDimmingStrategy1.ToString();
                tbStrategy2.Text = Project.Current.DemandResponseDimmingStrategy2.ToString();
                tbStrategy3.Text = Project.Current.DemandResponseDimmingStrategy3.ToString();
            }
            else
            {
                tbMaxFade.Enabled = false;
                tbMinFade.Enabled = false;
                tbPartialOn.Enabled = false;
                tbPartialOff.Enabled = false;
                domainStrategy1.Visible = true;
                domainStrategy2.Visible = true;
                domainStrategy3.Visible = true;
                tbStrategy1.Visible = false;
                tbStrategy2.Visible = false;
                tbStrategy3.Visible = false;
                // These are used as direct indexes into the non-dimming lists filled in
                // PopulateUpDowns.
                domainStrategy1.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy1;
                domainStrategy2.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy2;
                domainStrategy3.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy3;
            }
        }

        /// <summary>
        /// An empty box is allowed while the user is typing. Text that does not parse as Int16 is
        /// left as it is. Max fade is kept within 1..100.
        /// </summary>
        private void tbMaxFade_TextChanged(object sender, EventArgs e)
        {
            if (tbMaxFade.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbMaxFade.Text, out value))
                return;
            if (value > 100)
                tbMaxFade.Text = "100";
            if (value < 1)
                tbMaxFade.Text = "1";
        }

        /// <summary>
        /// Caps Min Fade at 99, one below the highest Max Fade, so that a value below Max Fade can
        /// still be chosen; for example, "120" becomes "99". There is no lower bound here. Setting
        /// Text raises this handler again with the capped value, and that second call makes no
        /// change.
        /// </summary>
        private void tbMinFade_TextChanged(object sender, EventArgs e)
        {
            if (tbMinFade.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbMinFade.Text, out value))
                return;
            if (value > 99)
                tbMinFade.Text = "99";
        }

        /// <summary>
        /// Caps Partial On at 99. Empty text and text that does not parse as Int16, such as "abc"
        /// or "40000", are left alone.
        /// </summary>
        private void tbPartialOn_TextChanged(object sender, EventArgs e)
        {
            if (tbPartialOn.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbPartialOn.Text, out value))
                return;
            if (value > 99)
                tbPartialOn.Text = "99";
        }

        /// <summary>
        /// Caps Partial Off at 99 in the same way as Partial On.
        /// </summary>
        private void tbPartialOff_TextChanged(object sender, EventArgs e)
        {
            if (tbPartialOff.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbPartialOff.Text, out value))
                return;
            if (value > 99)
                tbPartialOff.Text = "99";
        }

        /// <summary>
        /// Keeps the first analog strategy within 1 to 100: "250" becomes "100" and "0" becomes
        /// "1". The rewrite fires this handler again, and the second call leaves the value
        /// unchanged.
        /// </summary>
        private void tbStrategy1_TextChanged(object sender, EventArgs e)
        {
            if (tbStrategy1.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbStrategy1.Text, out value))
                return;
            if (value > 100)
                tbStrategy1.Text = "100";
            if (value < 1)
                tbStrategy1.Text = "1";
        }

        /// <summary>
        /// Uses the same 1 to 100 bounds as the first strategy.
        /// </summary>
        private void tbStrategy2_TextChanged(object sender, EventArgs e)
        {
            if (tbStrategy2.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbStrategy2.Text, out value))
                return;
            if (value > 100)
                tbStrategy2.Text = "100";
            if (value < 1)
                tbStrategy2.Text = "1";
        }

        /// <summary>
        /// Uses the same 1 to 100 bounds as the first strategy.
        /// </summary>
        private void tbStrategy3_TextChanged(object sender, EventArgs e)
        {
            if (tbStrategy3.Text.Trim().Length == 0)
                return;
            short value;
            if (!short.TryParse(tbStrategy3.Text, out value))
                return;
            if (value > 100)
                tbStrategy3.Text = "100";
            if (value < 1)
                tbStrategy3.Text = "1";
        }

        /// <summary>
        /// Closes without saving the field values. Only btnOk_Click calls DRCRelay.Save.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Passes the relay's subnet, node id and port number to the locate form, then opens it
        /// through the base form's openNewForm.
        /// </summary>
        private void btnLocate_Click(object sender, EventArgs e)
        {
            LocateDeviceForm form = new LocateDeviceForm();
            form.DeviceSubnet = this.DRCRelay.Subnet;
            form.DeviceNodeId = this.DRCRelay.NodeId;
            form.DevicePortNumber = this.DRCRelay.PortNumber;
            openNewForm(this, form);
        }

        /// <summary>
        /// No is the default button, so pressing Enter does not restore. The relay panel list form
        /// opens whichever answer is given.
        /// </summary>
        private void btnRestore_Click(object sender, EventArgs e)
        {
            DialogResult result = MessageBox.Show("This restores the DRC relay to the factory default settings. Would you like to proceed ?", string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

            if (result == DialogResult.Yes)
            {
                DRCRelay.RestoreFactoryDefaults();
            }

            RelayPanelListForm frm = new RelayPanelListForm();
            frm.Show();
        }

        /// <summary>
        /// A field that holds only whitespace counts as empty. In non-analog mode the three
        /// strategy text boxes are ignored, because the strategies come from the lists instead.
        /// </summary>
        public bool InputsEmpty()
        {
            if (cbAnalogOperation.Checked)
            {
                return (tbMaxFade.Text.Trim().Length == 0 ||
                tbMinFade.Text.Trim().Length == 0 ||
                tbPartialOn.Text.Trim().Length == 0 ||
                tbPartialOff.Text.Trim().Length == 0 ||
                tbStrategy1.Text.Trim().Length == 0 ||
                tbStrategy2.Text.Trim().Length == 0 ||
                tbStrategy3.Text.Trim().Length == 0);
            }
            else
            {
                return (tbMaxFade.Text.Trim().Length == 0 ||
                tbMinFade.Text.Trim().Length == 0 ||
                tbPartialOn.Text.Trim().Length == 0 ||
                tbPartialOff.Text.Trim().Length == 0);
            }
        }

        /// <summary>
        /// Enables or disables both strategy sets, including the hidden one, so a later mode switch
        /// shows controls that already match the DR State box.
        /// </summary>
        private void cbDRState_CheckedChanged(object sender, EventArgs e)
        {
            if (cbDRState.Checked)
            {
                domainStrategy1.Enabled = true;
                domainStrategy2.Enabled = true;
                domainStrategy3.Enabled = true;
                tbStrategy1.Enabled = true;
                tbStrategy2.Enabled = true;
                tbStrategy3.Enabled = true;
            }
            else
            {
                domainStrategy1.Enabled = false;
                domainStrategy2.Enabled = false;
                domainStrategy3.Enabled = false;
                tbStrategy1.Enabled = false;
                tbStrategy2.Enabled = false;
                tbStrategy3.Enabled = false;
            }
        }

        /// <summary>
        /// Hands this form's relay object to the test form itself, not a copy made here.
        /// </summary>
        private void btnTest_Click(object sender, EventArgs e)
        {
            RelayTestForm form = new RelayTestForm();
            form.Relay = DRCRelay;
            openNewForm(this, form);
        }

        /// <summary>
        /// Disposes the components container when it exists, then lets the base form release the
        /// controls.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Designer layout that builds the four tabs and wires the Load, Click and CheckedChanged
        /// handlers used above. The strategy text boxes start hidden at the same positions as the
        /// strategy lists.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabDetails = new System.Windows.Forms.TabPage();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.cbBlinkWarnEnabled = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            this.domainBWOvrd = new System.Windows.Forms.DomainUpDown();
            this.domainBWDelay = new System.Windows.Forms.DomainUpDown();
            this.domainBWTime = new System.Windows.Forms.DomainUpDown();
            this.lblChannel = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.lblBWTime = new System.Windows.Forms.Label();
            this.lblBWOvrd = new System.Windows.Forms.Label();
            this.lblBWDelay = new System.Windows.Forms.Label();
            this.lblNumber = new System.Windows.Forms.Label();
            this.tabAnalog = new System.Windows.Forms.TabPage();
            this.tbMinFade = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.tbPartialOn = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.tbPartialOff = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.tbMaxFade = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.cbAnalogOperation = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            this.lblChannelAnalog = new System.Windows.Forms.Label();
            this.lblNumberAnalog = new System.Windows.Forms.Label();
            this.tabDR = new System.Windows.Forms.TabPage();
            this.tbStrategy3 = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.tbStrategy2 = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.tbStrategy1 = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.domainStrategy3 = new System.Windows.Forms.DomainUpDown();
            this.domainStrategy2 = new System.Windows.Forms.DomainUpDown();
            this.domainStrategy1 = new System.Windows.Forms.DomainUpDown();
            this.label13 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.cbDRState = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            this.lblChannelDR = new System.Windows.Forms.Label();
            this.lblNumberDR = new System.Windows.Forms.Label();
            this.tabMetering = new System.Windows.Forms.TabPage();
            this.btnRestore = new System.Windows.Forms.Button();
            this.btnReset = new System.Windows.Forms.Button();
            this.lblChannelMetering = new System.Windows.Forms.Label();
            this.lblNumberMetering = new System.Windows.Forms.Label();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnLocate = new System.Windows.Forms.Button();
            this.btnTest = new System.Windows.Forms.Button();
            this.cbUseDefaults = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabDetails.SuspendLayout();
            this.tabAnalog.SuspendLayout();
            this.tabDR.SuspendLayout();
            this.tabMetering.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabDetails);
            this.tabControl1.Controls.Add(this.tabAnalog);
            this.tabControl1.Controls.Add(this.tabDR);
            this.tabControl1.Controls.Add(this.tabMetering);
            this.tabControl1.Location = new System.Drawing.Point(104, 201);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(372, 272);
            this.tabControl1.TabIndex = 9;
            // 
            // tabDetails
            // 
            this.tabDetails.Controls.Add(this.tbDescription);
            this.tabDetails.Controls.Add(this.cbBlinkWarnEnabled);
            this.tabDetails.Controls.Add(this.domainBWOvrd);
            this.tabDetails.Controls.Add(this.domainBWDelay);
            this.tabDetails.Controls.Add(this.domainBWTime);
            this.tabDetails.Controls.Add(this.lblChannel);
            this.tabDetails.Controls.Add(this.lblDescription);
            this.tabDetails.Controls.Add(this.lblBWTime);
            this.tabDetails.Controls.Add(this.lblBWOvrd);
            this.tabDetails.Controls.Add(this.lblBWDelay);
            this.tabDetails.Controls.Add(this.lblNumber);
            this.tabDetails.Location = new System.Drawing.Point(4, 22);
            this.tabDetails.Name = "tabDetails";
            this.tabDetails.Padding = new System.Windows.Forms.Padding(3);
            this.tabDetails.Size = new System.Drawing.Size(364, 246);
            this.tabDetails.TabIndex = 0;
            this.tabDetails.Text = "Details";
            this.tabDetails.UseVisualStyleBackColor = true;
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(238, 29);
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(120, 20);
            this.tbDescription.TabIndex = 10;
            // 
            // cbBlinkWarnEnabled
            // 
            this.cbBlinkWarnEnabled.AutoSize = true;
            this.cbBlinkWarnEnabled.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbBlinkWarnEnabled.Location = new System.Drawing.Point(15, 133);
            this.cbBlinkWarnEnabled.Name = "cbBlinkWarnEnabled";
            this.cbBlinkWarnEnabled.Size = new System.Drawing.Size(133, 20);
            this.cbBlinkWarnEnabled.TabIndex = 9;
            this.cbBlinkWarnEnabled.Text = "BlinkWarn Enabled";
            this.cbBlinkWarnEnabled.UseVisualStyleBackColor = true;
            // 
            // domainBWOvrd
            // 
            this.domainBWOvrd.Location = new System.Drawing.Point(238, 163);
            this.domainBWOvrd.Name = "domainBWOvrd";
            this.domainBWOvrd.Size = new System.Drawing.Size(120, 20);
            this.domainBWOvrd.TabIndex = 8;
            // 
            // domainBWDelay
            // 
            this.domainBWDelay.Location = new System.Drawing.Point(238, 133);
            this.domainBWDelay.Name = "domainBWDelay";
            this.domainBWDelay.Size = new System.Drawing.Size(120, 20);
            this.domainBWDelay.TabIndex = 7;
            // 
            // domainBWTime
            // 
            this.domainBWTime.Location = new System.Drawing.Point(238, 102);
            this.domainBWTime.Name = "domainBWTime";
            this.domainBWTime.Size = new System.Drawing.Size(120, 20);
            this.domainBWTime.TabIndex = 6;
            // 
            // lblChannel
            // 
            this.lblChannel.AutoSize = true;
            this.lblChannel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblChannel.Location = new System.Drawing.Point(12, 54);
            this.lblChannel.Name = "lblChannel";
            this.lblChannel.Size = new System.Drawing.Size(59, 16);
            this.lblChannel.TabIndex = 5;
            this.lblChannel.Text = "Channel:";
            // 
            // lblDescription
            // 
            this.lblDescription.AutoSize = true;
            this.lblDescription.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDescription.Location = new System.Drawing.Point(123, 29);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(71, 16);
            this.lblDescription.TabIndex = 4;
            this.lblDescription.Text = "Description";
            // 
            // lblBWTime
            // 
            this.lblBWTime.AutoSize = true;
            this.lblBWTime.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBWTime.Location = new System.Drawing.Point(153, 102);
            this.lblBWTime.Name = "lblBWTime";
            this.lblBWTime.Size = new System.Drawing.Size(60, 16);
            this.lblBWTime.TabIndex = 3;
            this.lblBWTime.Text = "BW Time";
            // 
            // lblBWOvrd
            // 
            this.lblBWOvrd.AutoSize = true;
            this.lblBWOvrd.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBWOvrd.Location = new System.Drawing.Point(151, 167);
            this.lblBWOvrd.Name = "lblBWOvrd";
            this.lblBWOvrd.Size = new System.Drawing.Size(80, 16);
            this.lblBWOvrd.TabIndex = 2;
            this.lblBWOvrd.Text = "BW Override";
            // 
            // lblBWDelay
            // 
            this.lblBWDelay.AutoSize = true;
            this.lblBWDelay.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBWDelay.Location = new System.Drawing.Point(151, 133);
            this.lblBWDelay.Name = "lblBWDelay";
            this.lblBWDelay.Size = new System.Drawing.Size(62, 16);
            this.lblBWDelay.TabIndex = 1;
            this.lblBWDelay.Text = "BW Delay";
            // 
            // lblNumber
            // 
            this.lblNumber.AutoSize = true;
            this.lblNumber.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNumber.Location = new System.Drawing.Point(12, 29);
            this.lblNumber.Name = "lblNumber";
            this.lblNumber.Size = new System.Drawing.Size(62, 16);
            this.lblNumber.TabIndex = 0;
            this.lblNumber.Text = "Number :";
            // 
            // tabAnalog
            // 
            this.tabAnalog.Controls.Add(this.tbMinFade);
            this.tabAnalog.Controls.Add(this.tbPartialOn);
            this.tabAnalog.Controls.Add(this.tbPartialOff);
            this.tabAnalog.Controls.Add(this.tbMaxFade);
            this.tabAnalog.Controls.Add(this.label12);
            this.tabAnalog.Controls.Add(this.label11);
            this.tabAnalog.Controls.Add(this.label9);
            this.tabAnalog.Controls.Add(this.label8);
            this.tabAnalog.Controls.Add(this.cbAnalogOperation);
            this.tabAnalog.Controls.Add(this.lblChannelAnalog);
            this.tabAnalog.Controls.Add(this.lblNumberAnalog);
            this.tabAnalog.Location = new System.Drawing.Point(4, 22);
            this.tabAnalog.Name = "tabAnalog";
            this.tabAnalog.Padding = new System.Windows.Forms.Padding(3);
            this.tabAnalog.Size = new System.Drawing.Size(364, 246);
            this.tabAnalog.TabIndex = 1;
            this.tabAnalog.Text = "Analog Operation";
            this.tabAnalog.UseVisualStyleBackColor = true;
            // 
            // tbMinFade
            // 
            this.tbMinFade.Location = new System.Drawing.Point(116, 139);
            this.tbMinFade.Name = "tbMinFade";
            this.tbMinFade.NumericEntryOnly = false;
            this.tbMinFade.Size = new System.Drawing.Size(52, 20);
            this.tbMinFade.TabIndex = 18;
            // 
            // tbPartialOn
            // 
            this.tbPartialOn.Location = new System.Drawing.Point(275, 100);
            this.tbPartialOn.Name = "tbPartialOn";
            this.tbPartialOn.NumericEntryOnly = false;
            this.tbPartialOn.Size = new System.Drawing.Size(52, 20);
            this.tbPartialOn.TabIndex = 17;
            // 
            // tbPartialOff
            // 
            this.tbPartialOff.Location = new System.Drawing.Point(275, 135);
            this.tbPartialOff.Name = "tbPartialOff";
            this.tbPartialOff.NumericEntryOnly = false;
            this.tbPartialOff.Size = new System.Drawing.Size(52, 20);
            this.tbPartialOff.TabIndex = 16;
            // 
            // tbMaxFade
            // 
            this.tbMaxFade.Location = new System.Drawing.Point(116, 100);
            this.tbMaxFade.Name = "tbMaxFade";
            this.tbMaxFade.NumericEntryOnly = false;
            this.tbMaxFade.Size = new System.Drawing.Size(52, 20);
            this.tbMaxFade.TabIndex = 15;
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label12.Location = new System.Drawing.Point(12, 100);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(63, 16);
            this.label12.TabIndex = 14;
            this.label12.Text = "Max Fade";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label11.Location = new System.Drawing.Point(12, 139);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(60, 16);
            this.label11.TabIndex = 13;
            this.label11.Text = "Min Fade";
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label9.Location = new System.Drawing.Point(184, 100);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(64, 16);
            this.label9.TabIndex = 11;
            this.label9.Text = "Partial On";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label8.Location = new System.Drawing.Point(184, 139);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(65, 16);
            this.label8.TabIndex = 10;
            this.label8.Text = "Partial Off";
            // 
            // cbAnalogOperation
            // 
            this.cbAnalogOperation.AutoSize = true;
            this.cbAnalogOperation.Location = new System.Drawing.Point(116, 29);
            this.cbAnalogOperation.Name = "cbAnalogOperation";
            this.cbAnalogOperation.Size = new System.Drawing.Size(144, 17);
            this.cbAnalogOperation.TabIndex = 8;
            this.cbAnalogOperation.Text = "Enable Analog Operation";
            this.cbAnalogOperation.UseVisualStyleBackColor = true;
            this.cbAnalogOperation.CheckedChanged += new System.EventHandler(this.cbAnalogOperation_CheckedChanged);
            // 
            // lblChannelAnalog
            // 
            this.lblChannelAnalog.AutoSize = true;
            this.lblChannelAnalog.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblChannelAnalog.Location = new System.Drawing.Point(12, 54);
            this.lblChannelAnalog.Name = "lblChannelAnalog";
            this.lblChannelAnalog.Size = new System.Drawing.Size(59, 16);
            this.lblChannelAnalog.TabIndex = 7;
            this.lblChannelAnalog.Text = "Channel:";
            // 
            // lblNumberAnalog
            // 
            this.lblNumberAnalog.AutoSize = true;
            this.lblNumberAnalog.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNumberAnalog.Location = new System.Drawing.Point(12, 29);
            this.lblNumberAnalog.Name = "lblNumberAnalog";
            this.lblNumberAnalog.Size = new System.Drawing.Size(62, 16);
            this.lblNumberAnalog.TabIndex = 6;
            this.lblNumberAnalog.Text = "Number :";
            // 
            // tabDR
            // 
            this.tabDR.Controls.Add(this.tbStrategy3);
            this.tabDR.Controls.Add(this.tbStrategy2);
            this.tabDR.Controls.Add(this.tbStrategy1);
            this.tabDR.Controls.Add(this.domainStrategy3);
            this.tabDR.Controls.Add(this.domainStrategy2);
            this.tabDR.Controls.Add(this.domainStrategy1);
            this.tabDR.Controls.Add(this.label13);
            this.tabDR.Controls.Add(this.label10);
            this.tabDR.Controls.Add(this.label1);
            this.tabDR.Controls.Add(this.cbDRState);
            this.tabDR.Controls.Add(this.lblChannelDR);
            this.tabDR.Controls.Add(this.lblNumberDR);
            this.tabDR.Location = new System.Drawing.Point(4, 22);
            this.tabDR.Name = "tabDR";
            this.tabDR.Size = new System.Drawing.Size(364, 246);
            this.tabDR.TabIndex = 2;
            this.tabDR.Text = "Demand Response";
            this.tabDR.UseVisualStyleBackColor = true;
            // 
            // tbStrategy3
            // 
            this.tbStrategy3.Location = new System.Drawing.Point(150, 162);
            this.tbStrategy3.Name = "tbStrategy3";
            this.tbStrategy3.NumericEntryOnly = false;
            this.tbStrategy3.Size = new System.Drawing.Size(67, 20);
            this.tbStrategy3.TabIndex = 17;
            this.tbStrategy3.Visible = false;
            // 
            // tbStrategy2
            // 
            this.tbStrategy2.Location = new System.Drawing.Point(150, 131);
            this.tbStrategy2.Name = "tbStrategy2";
            this.tbStrategy2.NumericEntryOnly = false;
            this.tbStrategy2.Size = new System.Drawing.Size(67, 20);
            this.tbStrategy2.TabIndex = 16;
            this.tbStrategy2.Visible = false;
            // 
            // tbStrategy1
            // 
            this.tbStrategy1.Location = new System.Drawing.Point(150, 95);
            this.tbStrategy1.Name = "tbStrategy1";
            this.tbStrategy1.NumericEntryOnly = false;
            this.tbStrategy1.Size = new System.Drawing.Size(67, 20);
            this.tbStrategy1.TabIndex = 15;
            this.tbStrategy1.Visible = false;
            // 
            // domainStrategy3
            // 
            this.domainStrategy3.Location = new System.Drawing.Point(150, 162);
            this.domainStrategy3.Name = "domainStrategy3";
            this.domainStrategy3.Size = new System.Drawing.Size(67, 20);
            this.domainStrategy3.TabIndex = 14;
            // 
            // domainStrategy2
            // 
            this.domainStrategy2.Location = new System.Drawing.Point(150, 132);
            this.domainStrategy2.Name = "domainStrategy2";
            this.domainStrategy2.Size = new System.Drawing.Size(67, 20);
            this.domainStrategy2.TabIndex = 13;
            // 
            // domainStrategy1
            // 
            this.domainStrategy1.Location = new System.Drawing.Point(150, 95);
            this.domainStrategy1.Name = "domainStrategy1";
            this.domainStrategy1.Size = new System.Drawing.Size(67, 20);
            this.domainStrategy1.TabIndex = 12;
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label13.Location = new System.Drawing.Point(103, 99);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(23, 16);
            this.label13.TabIndex = 11;
            this.label13.Text = "S1";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label10.Location = new System.Drawing.Point(103, 132);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(23, 16);
            this.label10.TabIndex = 10;
            this.label10.Text = "S2";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(103, 166);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(23, 16);
            this.label1.TabIndex = 9;
            this.label1.Text = "S3";
            // 
            // cbDRState
            // 
            this.cbDRState.AutoSize = true;
            this.cbDRState.Location = new System.Drawing.Point(127, 53);
            this.cbDRState.Name = "cbDRState";
            this.cbDRState.Size = new System.Drawing.Size(70, 17);
            this.cbDRState.TabIndex = 8;
            this.cbDRState.Text = "DR State";
            this.cbDRState.UseVisualStyleBackColor = true;
            this.cbDRState.CheckedChanged += new System.EventHandler(this.cbDRState_CheckedChanged);
            // 
            // lblChannelDR
            // 
            this.lblChannelDR.AutoSize = true;
            this.lblChannelDR.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblChannelDR.Location = new System.Drawing.Point(12, 54);
            this.lblChannelDR.Name = "lblChannelDR";
            this.lblChannelDR.Size = new System.Drawing.Size(59, 16);
            this.lblChannelDR.TabIndex = 7;
            this.lblChannelDR.Text = "Channel:";
            // 
            // lblNumberDR
            // 
            this.lblNumberDR.AutoSize = true;
            this.lblNumberDR.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNumberDR.Location = new System.Drawing.Point(12, 29);
            this.lblNumberDR.Name = "lblNumberDR";
            this.lblNumberDR.Size = new System.Drawing.Size(62, 16);
            this.lblNumberDR.TabIndex = 6;
            this.lblNumberDR.Text = "Number :";
            // 
            // tabMetering
            // 
            this.tabMetering.Controls.Add(this.btnRestore);
            this.tabMetering.Controls.Add(this.btnReset);
            this.tabMetering.Controls.Add(this.lblChannelMetering);
            this.tabMetering.Controls.Add(this.lblNumberMetering);
            this.tabMetering.Location = new System.Drawing.Point(4, 22);
            this.tabMetering.Name = "tabMetering";
            this.tabMetering.Size = new System.Drawing.Size(364, 246);
            this.tabMetering.TabIndex = 3;
            this.tabMetering.Text = "Metering";
            this.tabMetering.UseVisualStyleBackColor = true;
            // 
            // btnRestore
            // 
            this.btnRestore.Location = new System.Drawing.Point(103, 147);
            this.btnRestore.Name = "btnRestore";
            this.btnRestore.Size = new System.Drawing.Size(166, 23);
            this.btnRestore.TabIndex = 9;
            this.btnRestore.Text = "Restore Factory Settings";
            this.btnRestore.UseVisualStyleBackColor = true;
            this.btnRestore.Click += new System.EventHandler(this.btnRestore_Click);
            // 
            // btnReset
            // 
            this.btnReset.Location = new System.Drawing.Point(121, 101);
            this.btnReset.Name = "btnReset";
            this.btnReset.Size = new System.Drawing.Size(125, 23);
            this.btnReset.TabIndex = 8;
            this.btnReset.Text = "Reset Meter Data";
            this.btnReset.UseVisualStyleBackColor = true;
            // 
            // lblChannelMetering
            // 
            this.lblChannelMetering.AutoSize = true;
            this.lblChannelMetering.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblChannelMetering.Location = new System.Drawing.Point(12, 54);
            this.lblChannelMetering.Name = "lblChannelMetering";
            this.lblChannelMetering.Size = new System.Drawing.Size(59, 16);
            this.lblChannelMetering.TabIndex = 7;
            this.lblChannelMetering.Text = "Channel:";
            // 
            // lblNumberMetering
            // 
            this.lblNumberMetering.AutoSize = true;
            this.lblNumberMetering.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNumberMetering.Location = new System.Drawing.Point(12, 29);
            this.lblNumberMetering.Name = "lblNumberMetering";
            this.lblNumberMetering.Size = new System.Drawing.Size(62, 16);
            this.lblNumberMetering.TabIndex = 6;
            this.lblNumberMetering.Text = "Number :";
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(320, 479);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 10;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(401, 479);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 11;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnLocate
            // 
            this.btnLocate.Location = new System.Drawing.Point(123, 479);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(75, 23);
            this.btnLocate.TabIndex = 12;
            this.btnLocate.Text = "Locate";
            this.btnLocate.UseVisualStyleBackColor = true;
            this.btnLocate.Click += new System.EventHandler(this.btnLocate_Click);
            // 
            // btnTest
            // 
            this.btnTest.Location = new System.Drawing.Point(201, 479);
            this.btnTest.Name = "btnTest";
            this.btnTest.Size = new System.Drawing.Size(75, 23);
            this.btnTest.TabIndex = 13;
            this.btnTest.Text = "Test";
            this.btnTest.UseVisualStyleBackColor = true;
            this.btnTest.Click += new System.EventHandler(this.btnTest_Click);
            // 
            // cbUseDefaults
            // 
            this.cbUseDefaults.AutoSize = true;
            this.cbUseDefaults.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbUseDefaults.Location = new System.Drawing.Point(322, 178);
            this.cbUseDefaults.Name = "cbUseDefaults";
            this.cbUseDefaults.Size = new System.Drawing.Size(144, 20);
            this.cbUseDefaults.TabIndex = 14;
            this.cbUseDefaults.Text = "Use System Defaults";
            this.cbUseDefaults.UseVisualStyleBackColor = true;
            this.cbUseDefaults.CheckedChanged += new System.EventHandler(this.cbUseDefaults_CheckedChanged);
            // 
            // DRCSmartPackConfigurationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.cbUseDefaults);
            this.Controls.Add(this.btnTest);
            this.Controls.Add(this.btnLocate);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.tabControl1);
            this.Name = "DRCSmartPackConfigurationForm";
            this.Text = "DRCSmartPackConfigurationForm";
            this.Load += new System.EventHandler(this.DRCSmartPackConfigurationForm_Load);
            this.Controls.SetChildIndex(this.tabControl1, 0);
            this.Controls.SetChildIndex(this.btnOk, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.btnTest, 0);
            this.Controls.SetChildIndex(this.cbUseDefaults, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabDetails.ResumeLayout(false);
            this.tabDetails.PerformLayout();
            this.tabAnalog.ResumeLayout(false);
            this.tabAnalog.PerformLayout();
            this.tabDR.ResumeLayout(false);
            this.tabDR.PerformLayout();
            this.tabMetering.ResumeLayout(false);
            this.tabMetering.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
