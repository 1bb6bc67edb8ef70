/*
 * Shows and edits one Relay's settings: description, blink-warn values, emergency action and pulse
 * timing on a Details tab, and, when the project offers demand response, an enabled flag and three
 * load-shed strategy values on a second tab. Load, Next and Previous all run the same sequence:
 * clear isLoaded, call PopulateUpDowns to rebuild the lists and pick the stored keys, call
 * PopulateData to fill labels and checkboxes, set chkUseSystemDefaults, then set isLoaded again.
 * Save copies the controls back into the Relay, checks the pulse times, then saves, writes to the
 * device and rewrites load-shed rows inside a progress call before closing. Each editable up-down
 * has a changed flag that its TextChanged handler sets and its Validating handler checks.
 */
namespace PCconfigToolApp.UI.Configuring
{
    using PrinoNo;
    using PCconfigToolApp.DataAccess;
    using PCconfigToolApp.Entities;
    using PCconfigToolApp.Exceptions;
    using PCconfigToolApp.UI.Base;
    using PCconfigToolApp.UI.StringResources;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class RelayDetailForm : PCconfigToolBaseForm
    {
        private IContainer components;
        /// <summary>
        /// Set by the matching TextChanged handler and cleared when Validating accepts the text or
        /// PopulateUpDowns rebuilds the lists. Because of this, validation runs only after the text
        /// has changed since the last accepted or loaded value.
        /// </summary>
        private bool isBlinkDelayChanged;
        private bool isBlinkOvrdChanged;
        private bool isBlinkTimeChanged;
        /// <summary>
        /// False while Load, Next or Previous is filling the controls. The chkDREnabled and
        /// chkUseSystemDefaults handlers do nothing while it is false, so setting Checked from code
        /// does not trigger a second repopulation. It starts false, so events raised during
        /// InitializeComponent are ignored as well.
        /// </summary>
        private bool isLoaded;
        /// <summary>
        /// These three flags work the same way as the blink flags, but only for the strategy
        /// up-downs on the Demand Response tab.
        /// </summary>
        private bool isStrategy1Changed;
        private bool isStrategy2Changed;
        private bool isStrategy3Changed;
        private Button btnCancel;
        private Button btnNext;
        private Button btnPrevious;
        private Button btnSave;
        private Button btnTest;
        private DomainUpDown domainUpDownBlinkDelay;
        private DomainUpDown domainUpDownBlinkOvrd;
        private DomainUpDown domainUpDownBlinkTime;
        private DomainUpDown domainUpDownEmergency;
        private DomainUpDown domainUpDownStrategy1;
        private DomainUpDown domainUpDownStrategy2;
        private DomainUpDown domainUpDownStrategy3;
        private Label label1;
        private Label label2;
        private Label lbl1S3;
        private Label lbl1Strategy1;
        private Label lbl1Strategy2;
        private Label lblBlinkDelay;
        private Label lblBlinkOvrd;
        private Label lblBlinkTime;
        private Label lblChannel;
        private Label lblChannelDR;
        private Label lblDescription;
        private Label lblEmergency;
        private Label lblNumber;
        private Label lblNumberDR;
        private Label lblRelayDetail;
        private Label lblType;
        private Label lblTypeDR;
        private PCconfigToolBaseCheckBox chkBlinkWarnEnabled;
        private PCconfigToolBaseCheckBox chkDREnabled;
        private PCconfigToolBaseCheckBox chkUseSystemDefaults;
        private PCconfigToolBaseCheckBox ckNormalRelay;
        private PCconfigToolBaseCheckBox ckOffSec;
        private PCconfigToolBaseCheckBox ckONSEC;
        private PCconfigToolBaseCheckBox ckPulsedRelay;
        private PCconfigToolBaseTextBox tbDescription;
        private PCconfigToolBaseTextBox txtOFFSEC;
        private PCconfigToolBaseTextBox txtONSEC;
        private TabControl tabControl;
        private TabPage tabDemandResponse;
        private TabPage tabRelayDetails;

        /// <summary>
        /// The designer text is replaced with resource strings after InitializeComponent, and the
        /// description is limited to 50 characters.
        /// </summary>
        public RelayDetailForm()
        {
            this.InitializeComponent();
            this.tbDescription.MaxLength = 50;
            this.lblRelayDetail.Text = ConfigResources.Relay;
            this.lblDescription.Text = CommonResources.Description;
            this.chkBlinkWarnEnabled.Text = CommonResources.BlinkWarnEnabled;
            this.lblBlinkTime.Text = CommonResources.BlinkWarnBlinkTime;
            this.lblBlinkDelay.Text = CommonResources.BlinkWarnDelay;
            this.lblBlinkOvrd.Text = CommonResources.BlinkWarnOverride;
            this.lblEmergency.Text = ConfigResources.Emergency;
            this.btnPrevious.Text = ConfigResources.PreviousAbbreviation;
            this.btnNext.Text = ConfigResources.Next;
            this.btnTest.Text = CommonResources.Test;
            this.btnSave.Text = CommonResources.OK;
            this.btnCancel.Text = CommonResources.Cancel;
            this.tabRelayDetails.Text = ConfigResources.Details;
            this.tabDemandResponse.Text = ConfigResources.DemandResponse;
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            base.Close();
        }

        /// <summary>
        /// Moves to NextRelay. If there is none, the form shows NotFound, goes back to the relay it
        /// had and disables Next, so the user stays on the last relay. Otherwise it enables both
        /// navigation buttons and reloads every control for the new relay.
        /// </summary>
        private void BtnNext_Click(object sender, EventArgs e)
        {
            // Kept so the form can return to this relay when NextRelay is null.
            Relay relay = this.Relay;
            this.Relay = this.Relay.NextRelay;
            if (this.Relay == null)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigResources.NotFound, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
                this.btnNext.Enabled = false;
                this.Relay = relay;
            }
            else
            {
                this.btnPrevious.Enabled = true;
                this.btnNext.Enabled = true;
                // Cleared so that setting chkUseSystemDefaults.Checked below does not run
                // PopulateUpDowns and PopulateData a second time through its handler.
                this.isLoaded = false;
                bool useGlobals = false;
                // Global relay settings are consulted only when LumicanVersion is 3. In any other
                // case the checkbox is unchecked and hidden, and values come from the relay with
                // project defaults where the relay has none.
                if (Project.LumicanVersion == 3)
                {
                    useGlobals = this.Relay.globalRelaySettingsAreBeingUsed();
                    this.PopulateUpDowns(useGlobals);
                    this.PopulateData(useGlobals);
                    this.chkUseSystemDefaults.Checked = useGlobals;
                }
                else
                {
                    this.PopulateUpDowns(useGlobals);
                    this.PopulateData(useGlobals);
                    this.chkUseSystemDefaults.Checked = false;
                    this.chkUseSystemDefaults.Visible = false;
                }
                this.isLoaded = true;
            }
        }

        /// <summary>
        /// Mirrors BtnNext_Click using PreviousRelay. Reaching the first relay disables Previous
        /// and keeps the current relay.
        /// </summary>
        private void BtnPrevious_Click(object sender, EventArgs e)
        {
            Relay relay = this.Relay;
            this.Relay = this.Relay.PreviousRelay;
            if (this.Relay == null)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigResources.NotFound, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
                this.btnPrevious.Enabled = false;
                this.Relay = relay;
            }
            else
            {
                this.btnPrevious.Enabled = true;
                this.btnNext.Enabled = true;
                this.isLoaded = false;
                bool useGlobals = false;
                if (Project.LumicanVersion == 3)
                {
                    useGlobals = this.Relay.globalRelaySettingsAreBeingUsed();
                    this.PopulateUpDowns(useGlobals);
                    this.PopulateData(useGlobals);
                    this.chkUseSystemDefaults.Checked = useGlobals;
                }
                else
                {
                    this.PopulateUpDowns(useGlobals);
                    this.PopulateData(useGlobals);
                    this.chkUseSystemDefaults.Checked = false;
                    this.chkUseSystemDefaults.Visible = false;
                }
                this.isLoaded = true;
            }
        }

        /// <summary>
        /// Writes every control into the Relay, checks the pulse settings and converts the pulse
        /// times, then saves and pushes the result to the device. Any validation or conversion
        /// failure returns early and leaves the form open. A lost LumaCAN message also leaves the
        /// form open. The form closes only after both try blocks succeed.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            this.Relay.Description = this.tbDescription.Text.Trim();
            // Each selected item's ShortKey is narrowed to a byte to fit the relay's nullable byte
            // properties.
            HandheldUpDownItem item = (HandheldUpDownItem) this.domainUpDownBlinkTime.Items[this.domainUpDownBlinkTime.SelectedIndex];
            HandheldUpDownItem item2 = (HandheldUpDownItem) this.domainUpDownBlinkDelay.Items[this.domainUpDownBlinkDelay.SelectedIndex];
            HandheldUpDownItem item3 = (HandheldUpDownItem) this.domainUpDownBlinkOvrd.Items[this.domainUpDownBlinkOvrd.SelectedIndex];
            HandheldUpDownItem item4 = (HandheldUpDownItem) this.domainUpDownEmergency.Items[this.domainUpDownEmergency.SelectedIndex];
            bool flag = false;
            string str = null;
            // These assignments happen before the pulse checks below. If a check fails, the Relay
            // object already holds the new flags and keys but has not been saved.
            this.Relay.BlinkWarnEnabled = new bool?(this.chkBlinkWarnEnabled.Checked);
            this.Relay.BlinkDelay = new byte?((byte) item2.ShortKey);
            this.Relay.BlinkTime = new byte?((byte) item.ShortKey);
            this.Relay.BlinkOverride = new byte?((byte) item3.ShortKey);
            this.Relay.Emergency = new byte?((byte) item4.ShortKey);
            this.Relay.IsPulse = new bool?(this.ckPulsedRelay.Checked);
            this.Relay.IsNormal = new bool?(this.ckNormalRelay.Checked);
            this.Relay.OnRelay = new bool?(this.ckONSEC.Checked);
            this.Relay.OffRelay = new bool?(this.ckOffSec.Checked);
            if (this.txtONSEC.Text.Trim() == "")
            {
                this.txtONSEC.Text = "0";
            }
            if (this.txtOFFSEC.Text.Trim() == "")
            {
                this.txtOFFSEC.Text = "0";
            }
            try
            {
                // The pulse rules apply only when Pulsed is checked. At least one of On and Off
                // must be ticked, and each ticked time must lie in the range greater than 0 and at
                // most 255. Both messages are appended to str, so On and Off errors are shown
                // together.
                if (this.ckPulsedRelay.Checked)
                {
                    if (!this.ckONSEC.Checked && !this.ckOffSec.Checked)
                    {
                        str = str + ConfigResources.RelayPulseRateError;
                        flag = true;
                    }
                    else
                    {
                        if (this.ckONSEC.Checked && ((Convert.ToDouble(this.txtONSEC.Text.Trim()) <= 0.0) || (Convert.ToDouble(this.txtONSEC.Text.Trim()) > 255.0)))
                        {
                            str = str + ConfigResources.RelayOnPulseRateError;
                            flag = true;
                        }
                        if (this.ckOffSec.Checked && ((Convert.ToDouble(this.txtOFFSEC.Text.Trim()) <= 0.0) || (Convert.ToDouble(this.txtOFFSEC.Text.Trim()) > 255.0)))
                        {
                            str = str + " " + ConfigResources.RelayOffPulseRateError;
                            flag = true;
                        }
                    }
                    if (flag)
                    {
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        MessageBox.Show(str);
                        return;
                    }
                }
                // Seconds are stored as tenths: 2.34 becomes Math.Round(23.4) = 23. Math.Round
                // rounds halves to even, so 3.25 becomes 32.5 and then 32. These conversions run
                // even when Pulsed is unchecked. Text that is not a number, or a result beyond the
                // Int16 range, throws into the catch below.
                double d = Math.Round((double) (Convert.ToDouble(this.txtONSEC.Text.Trim()) * 10.0));
                double num2 = Math.Round((double) (Convert.ToDouble(this.txtOFFSEC.Text.Trim()) * 10.0));
                this.Relay.ONPulseTime = Convert.ToInt16(d);
                this.Relay.OFFPulseTime = Convert.ToInt16(num2);
            }
            catch
            {
                // Any conversion error from either box ends up here. One combined message is
                // shown, nothing is saved and the form stays open.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigResources.RelayOnOffPulseRateError);
                return;
            }
            try
            {
                // The checkbox states are read into locals before the delegate, so it uses the
                // values as they were when Save was clicked.
                bool isDemandResponseEnabled = this.chkDREnabled.Checked;
                bool useSystemDefaultSettings = this.chkUseSystemDefaults.Checked;
                base.ProcessWithIndeterminateProgress(delegate {
                    // Relay.Save runs first. The device write and the load-shed rows are reached
                    // only if it does not throw.
                    this.Relay.Save();
                    // The device is written only when communication is ready. The payload is
                    // CommunicationMgr.GetTimeBytes() under RELAY_CONFIG, addressed by the relay's
                    // subnet, node and port.
                    if (PCconfigToolBaseForm.CommReady)
                    {
                        CommunicationMgr.WriteDeviceConfigValue(this.Relay.Subnet, this.Relay.NodeId, 0, this.Relay.PortNumber, LumaCANTranslate.SystemConfigDBSubProps.RELAY_CONFIG, CommunicationMgr.GetTimeBytes());
                    }
                    if (Project.currentProject.isDemandResponseAvailable)
                    {
                        // All existing strategy rows for the relay are deleted first, so the loop
                        // inserts a fresh set. In system-default mode the relay is left with no
                        // rows.
                        DBMgr.ExecNonQuery("DELETE FROM RelayLoadShedStrategy \r\n                                    WHERE RelayId = @RelayId", new List<string> { "@RelayId" }, new List<object> { this.Relay.Id });
                        if (!useSystemDefaultSettings)
                        {
                            // Strategies numbered 1 to 3 take the selection of the matching
                            // up-down. Any other strategy number keeps the freshly constructed
                            // item. Every row carries the same enabled flag, taken from
                            // chkDREnabled.
                            foreach (LoadShed.LoadShedStrategy strategy in LoadShed.GetAllLoadShedStrategies())
                            {
                                HandheldUpDownItem item = new HandheldUpDownItem();
                                if (strategy.strategyNumber == 1)
                                {
                                    item = (HandheldUpDownItem) this.domainUpDownStrategy1.Items[this.domainUpDownStrategy1.SelectedIndex];
                                }
                                else if (strategy.strategyNumber == 2)
                                {
                                    item = (HandheldUpDownItem) this.domainUpDownStrategy2.Items[this.domainUpDownStrategy2.SelectedIndex];
                                }
                                else if (strategy.strategyNumber == 3)
                                {
                                    item = (HandheldUpDownItem) this.domainUpDownStrategy3.Items[this.domainUpDownStrategy3.SelectedIndex];
                                }
                                // Convert.ToByte on the bool gives type 1 for dimming relays and 0
                                // otherwise. These are the type values PopulateData filters on
                                // when it reads LoadShedSettings back.
                                LoadShed.insertRelayLoadShedStrategy(this.Relay.Id, strategy.strategyNumber, Convert.ToByte(Relay.IsDimmingRelayType(this.Relay)), (byte) item.ShortKey, isDemandResponseEnabled);
                            }
                            // The export flag is false when local strategy rows were written and
                            // true when system defaults apply. Both branches then export the
                            // use-local-settings property.
                            this.Relay.ExportLoadShedSettings(false);
                            this.Relay.ExportUseLocalSettingsProperty();
                        }
                        else
                        {
                            this.Relay.ExportLoadShedSettings(true);
                            this.Relay.ExportUseLocalSettingsProperty();
                        }
                    }
                });
            }
            catch (LumaCANMessageLostException)
            {
                // Only a lost LumaCAN message is caught here. The form stays open, so Save can be
                // pressed again.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                return;
            }
            base.Close();
        }

        private void BtnTest_Click(object sender, EventArgs e)
        {
            // The test form gets the same Relay object. Load disables the Test button when
            // CommReady is false.
            RelayTestForm form = new RelayTestForm();
            form.Relay = this.Relay;
            base.openNewForm(this, form);
        }

        /// <summary>
        /// Wired to CheckedChanged. Ticking or unticking the box enables or disables the three
        /// strategy up-downs. During population the handler does nothing, because PopulateUpDowns
        /// sets their Enabled state itself.
        /// </summary>
        private void chkDREnabled_CheckStateChanged(object sender, EventArgs e)
        {
            if (this.isLoaded)
            {
                this.domainUpDownStrategy1.Enabled = this.chkDREnabled.Checked;
                this.domainUpDownStrategy2.Enabled = this.chkDREnabled.Checked;
                this.domainUpDownStrategy3.Enabled = this.chkDREnabled.Checked;
            }
        }

        /// <summary>
        /// Toggling reloads the lists and values, either from project defaults or from the Relay
        /// object's properties. Either way, unsaved edits on screen are replaced.
        /// </summary>
        private void chkUseSystemDefaults_CheckStateChanged(object sender, EventArgs e)
        {
            if (this.isLoaded)
            {
                this.PopulateUpDowns(this.chkUseSystemDefaults.Checked);
                this.PopulateData(this.chkUseSystemDefaults.Checked);
            }
        }

        private void ChkAS100_CheckStateChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Checking Pulsed enables the Normal, On and Off options and both time boxes. Unchecking
        /// it clears and disables Normal, On and Off and disables the time boxes, but their text
        /// stays. Because the handler is on CheckedChanged, it also runs when PopulateData sets
        /// Checked.
        /// </summary>
        private void ckPulsedRelay_CheckStateChanged(object sender, EventArgs e)
        {
            if (this.ckPulsedRelay.Checked)
            {
                this.ckNormalRelay.Enabled = true;
                this.ckONSEC.Enabled = true;
                this.ckOffSec.Enabled = true;
                this.txtONSEC.Enabled = true;
                this.txtOFFSEC.Enabled = true;
            }
            else
            {
                this.ckNormalRelay.Checked = false;
                this.ckNormalRelay.Enabled = false;
                this.ckONSEC.Checked = false;
                this.ckONSEC.Enabled = false;
                this.ckOffSec.Checked = false;
                this.ckOffSec.Enabled = false;
                this.txtONSEC.Enabled = false;
                this.txtOFFSEC.Enabled = false;
            }
        }

        private void domainUpDownBlinkDelay_TextChanged(object sender, EventArgs e)
        {
            this.isBlinkDelayChanged = true;
        }

        /// <summary>
        /// Runs only after an edit. When validateAndSelectDomainUpDown returns false, Cancel is
        /// set, which keeps focus in the control, and the flag stays set so the next focus change
        /// validates again.
        /// </summary>
        private void domainUpDownBlinkDelay_Validating(object sender, CancelEventArgs e)
        {
            if (this.isBlinkDelayChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownBlinkDelay, ConfigResources.InvalidValue + " 254");
                if (!e.Cancel)
                {
                    this.isBlinkDelayChanged = false;
                }
            }
        }

        private void domainUpDownBlinkOvrd_TextChanged(object sender, EventArgs e)
        {
            this.isBlinkOvrdChanged = true;
        }

        /// <summary>
        /// Same pattern as the blink delay check, applied to the override up-down.
        /// </summary>
        private void domainUpDownBlinkOvrd_Validating(object sender, CancelEventArgs e)
        {
            if (this.isBlinkOvrdChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownBlinkOvrd, ConfigResources.InvalidValue + " 254");
                if (!e.Cancel)
                {
                    this.isBlinkOvrdChanged = false;
                }
            }
        }

        private void domainUpDownBlinkTime_TextChanged(object sender, EventArgs e)
        {
            this.isBlinkTimeChanged = true;
        }

        /// <summary>
        /// Same pattern, applied to the blink time up-down, with its own message suffix.
        /// </summary>
        private void domainUpDownBlinkTime_Validating(object sender, CancelEventArgs e)
        {
            if (this.isBlinkTimeChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownBlinkTime, ConfigResources.InvalidValue + " 25.4");
                if (!e.Cancel)
                {
                    this.isBlinkTimeChanged = false;
                }
            }
        }

        private void domainUpDownStrategy1_TextChanged(object sender, EventArgs e)
        {
            this.isStrategy1Changed = true;
        }

        /// <summary>
        /// Strategy up-downs follow the same changed-flag pattern. TextChanged also fires on
        /// selection in the read-only non-dimming lists.
        /// </summary>
        private void domainUpDownStrategy1_Validating(object sender, CancelEventArgs e)
        {
            if (this.isStrategy1Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy1, "Please select or enter a valid value for Strategy 1");
                if (!e.Cancel)
                {
                    this.isStrategy1Changed = false;
                }
            }
        }

        private void domainUpDownStrategy2_TextChanged(object sender, EventArgs e)
        {
            this.isStrategy2Changed = true;
        }

        private void domainUpDownStrategy2_Validating(object sender, CancelEventArgs e)
        {
            if (this.isStrategy2Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy2, "Please select or enter a valid value for Strategy 2");
                if (!e.Cancel)
                {
                    this.isStrategy2Changed = false;
                }
            }
        }

        private void domainUpDownStrategy3_TextChanged(object sender, EventArgs e)
        {
            this.isStrategy3Changed = true;
        }

        private void domainUpDownStrategy3_Validating(object sender, CancelEventArgs e)
        {
            if (this.isStrategy3Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy3, "Please select or enter a valid value for Strategy 3");
                if (!e.Cancel)
                {
                    this.isStrategy3Changed = false;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a Details tab with the description, blink, pulse and emergency controls, and a
        /// Demand Response tab with the enabled box and three strategy up-downs, which start
        /// disabled. Cancel has CausesValidation set to false, so it can be clicked while an
        /// up-down holds rejected text. Load removes the second tab when demand response is
        /// unavailable.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblRelayDetail = new Label();
            this.lblNumber = new Label();
            this.lblDescription = new Label();
            this.lblType = new Label();
            this.tbDescription = new PCconfigToolBaseTextBox();
            this.btnSave = new Button();
            this.btnCancel = new Button();
            this.lblChannel = new Label();
            this.lblBlinkDelay = new Label();
            this.domainUpDownBlinkDelay = new DomainUpDown();
            this.domainUpDownBlinkOvrd = new DomainUpDown();
            this.lblBlinkOvrd = new Label();
            this.domainUpDownEmergency = new DomainUpDown();
            this.domainUpDownBlinkTime = new DomainUpDown();
            this.lblBlinkTime = new Label();
            this.chkBlinkWarnEnabled = new PCconfigToolBaseCheckBox();
            this.ckNormalRelay = new PCconfigToolBaseCheckBox();
            this.ckONSEC = new PCconfigToolBaseCheckBox();
            this.btnTest = new Button();
            this.btnPrevious = new Button();
            this.btnNext = new Button();
            this.txtONSEC = new PCconfigToolBaseTextBox();
            this.txtOFFSEC = new PCconfigToolBaseTextBox();
            this.ckOffSec = new PCconfigToolBaseCheckBox();
            this.label1 = new Label();
            this.label2 = new Label();
            this.ckPulsedRelay = new PCconfigToolBaseCheckBox();
            this.tabControl = new TabControl();
            this.tabRelayDetails = new TabPage();
            this.lblEmergency = new Label();
            this.tabDemandResponse = new TabPage();
            this.lblNumberDR = new Label();
            this.lblTypeDR = new Label();
            this.lblChannelDR = new Label();
            this.lbl1S3 = new Label();
            this.lbl1Strategy2 = new Label();
            this.lbl1Strategy1 = new Label();
            this.domainUpDownStrategy3 = new DomainUpDown();
            this.domainUpDownStrategy2 = new DomainUpDown();
            this.chkDREnabled = new PCconfigToolBaseCheckBox();
            this.domainUpDownStrategy1 = new DomainUpDown();
            this.chkUseSystemDefaults = new PCconfigToolBaseCheckBox();
            ((ISupportInitialize) this.pictureBoxLogo).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabRelayDetails.SuspendLayout();
            this.tabDemandResponse.SuspendLayout();
            base.SuspendLayout();
            this.lblRelayDetail.Anchor = AnchorStyles.Top;
            this.lblRelayDetail.Font = new Font("Tahoma", 12f, FontStyle.Bold);
            this.lblRelayDetail.Location = new Point(0x4a, 0);
            this.lblRelayDetail.Name = "lblRelayDetail";
            this.lblRelayDetail.Size = new Size(0xb9, 0x13);
            this.lblRelayDetail.TabIndex = 0x17;
            this.lblRelayDetail.Text = "Relay";
            this.lblNumber.Location = new Point(3, 10);
            this.lblNumber.Name = "lblNumber";
            this.lblNumber.Size = new Size(0x58, 20);
            this.lblNumber.TabIndex = 0x16;
            this.lblNumber.Text = "Number: 1";
            this.lblDescription.Location = new Point(0x73, 0x1d);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new Size(0x48, 0x10);
            this.lblDescription.TabIndex = 0x15;
            this.lblDescription.Text = "Description";
            this.lblType.Location = new Point(3, 50);
            this.lblType.Name = "lblType";
            this.lblType.Size = new Size(0x8e, 0x12);
            this.lblType.TabIndex = 20;
            this.lblType.Text = "Type: asdf";
            this.tbDescription.Location = new Point(0xc1, 0x13);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.ScrollBars = ScrollBars.Vertical;
            this.tbDescription.Size = new Size(0xf7, 0x25);
            this.tbDescription.TabIndex = 0;
            this.btnSave.Anchor = AnchorStyles.Bottom;
            this.btnSave.Location = new Point(310, 0x1ce);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new Size(60, 20);
            this.btnSave.TabIndex = 15;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new EventHandler(this.BtnSave_Click);
            this.btnCancel.Anchor = AnchorStyles.Bottom;
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new Point(370, 0x1ce);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(60, 20);
            this.btnCancel.TabIndex = 0x10;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.BtnCancel_Click);
            this.lblChannel.Location = new Point(3, 30);
            this.lblChannel.Name = "lblChannel";
            this.lblChannel.Size = new Size(0x4f, 20);
            this.lblChannel.TabIndex = 0x13;
            this.lblChannel.Text = "Channel: 1";
            this.lblBlinkDelay.Location = new Point(0x13, 150);
            this.lblBlinkDelay.Name = "lblBlinkDelay";
            this.lblBlinkDelay.Size = new Size(0x48, 20);
            this.lblBlinkDelay.TabIndex = 0x12;
            this.lblBlinkDelay.Text = "lblBlinkDelay";
            this.domainUpDownBlinkDelay.Location = new Point(0x61, 0x92);
            this.domainUpDownBlinkDelay.Name = "domainUpDownBlinkDelay";
            this.domainUpDownBlinkDelay.Size = new Size(80, 20);
            this.domainUpDownBlinkDelay.TabIndex = 3;
            this.domainUpDownBlinkDelay.TextChanged += new EventHandler(this.domainUpDownBlinkDelay_TextChanged);
            this.domainUpDownBlinkDelay.Validating += new CancelEventHandler(this.domainUpDownBlinkDelay_Validating);
            this.domainUpDownBlinkOvrd.Location = new Point(0x61, 0xac);
            this.domainUpDownBlinkOvrd.Name = "domainUpDownBlinkOvrd";
            this.domainUpDownBlinkOvrd.Size = new Size(80, 20);
            this.domainUpDownBlinkOvrd.TabIndex = 4;
            this.domainUpDownBlinkOvrd.TextChanged += new EventHandler(this.domainUpDownBlinkOvrd_TextChanged);
            this.domainUpDownBlinkOvrd.Validating += new CancelEventHandler(this.domainUpDownBlinkOvrd_Validating);
            this.lblBlinkOvrd.Location = new Point(0x13, 0xaf);
            this.lblBlinkOvrd.Name = "lblBlinkOvrd";
            this.lblBlinkOvrd.Size = new Size(0x48, 20);
            this.lblBlinkOvrd.TabIndex = 0x11;
            this.lblBlinkOvrd.Text = "lblBlinkOvrd";
            this.domainUpDownEmergency.Location = new Point(0x124, 0xde);
            this.domainUpDownEmergency.Name = "domainUpDownEmergency";
            this.domainUpDownEmergency.ReadOnly = true;
            this.domainUpDownEmergency.Size = new Size(0x76, 20);
            this.domainUpDownEmergency.TabIndex = 11;
            this.domainUpDownBlinkTime.Location = new Point(0x61, 0x7a);
            this.domainUpDownBlinkTime.Name = "domainUpDownBlinkTime";
            this.domainUpDownBlinkTime.Size = new Size(80, 20);
            this.domainUpDownBlinkTime.TabIndex = 2;
            this.domainUpDownBlinkTime.TextChanged += new EventHandler(this.domainUpDownBlinkTime_TextChanged);
            this.domainUpDownBlinkTime.Validating += new CancelEventHandler(this.domainUpDownBlinkTime_Validating);
            this.lblBlinkTime.Location = new Point(0x13, 0x7d);
            this.lblBlinkTime.Name = "lblBlinkTime";
            this.lblBlinkTime.Size = new Size(0x48, 20);
            this.lblBlinkTime.TabIndex = 0x10;
            this.lblBlinkTime.Text = "lblBlinkTime";
            this.chkBlinkWarnEnabled.Location = new Point(0x13, 0x66);
            this.chkBlinkWarnEnabled.Name = "chkBlinkWarnEnabled";
            this.chkBlinkWarnEnabled.Size = new Size(0x98, 20);
            this.chkBlinkWarnEnabled.TabIndex = 1;
            this.chkBlinkWarnEnabled.Text = "Blink Warn Enabled";
            this.ckNormalRelay.Enabled = false;
            this.ckNormalRelay.Location = new Point(240, 0x7f);
            this.ckNormalRelay.Name = "ckNormalRelay";
            this.ckNormalRelay.Size = new Size(0x8a, 0x12);
            this.ckNormalRelay.TabIndex = 6;
            this.ckNormalRelay.Text = "Normally Open";
            this.ckONSEC.Enabled = false;
            this.ckONSEC.Location = new Point(240, 0x97);
            this.ckONSEC.Name = "ckONSEC";
            this.ckONSEC.Size = new Size(0x39, 0x18);
            this.ckONSEC.TabIndex = 7;
            this.ckONSEC.Text = "On";
            this.ckONSEC.CheckStateChanged += new EventHandler(this.ChkAS100_CheckStateChanged);
            this.btnTest.Anchor = AnchorStyles.Bottom;
            this.btnTest.Location = new Point(0xf5, 0x1ce);
            this.btnTest.Name = "btnTest";
            this.btnTest.Size = new Size(50, 20);
            this.btnTest.TabIndex = 14;
            this.btnTest.Text = "Test";
            this.btnTest.Click += new EventHandler(this.BtnTest_Click);
            this.btnPrevious.Anchor = AnchorStyles.Bottom;
            this.btnPrevious.Location = new Point(0x91, 0x1ce);
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Size = new Size(50, 20);
            this.btnPrevious.TabIndex = 12;
            this.btnPrevious.Text = "Prev";
            this.btnPrevious.Click += new EventHandler(this.BtnPrevious_Click);
            this.btnNext.Anchor = AnchorStyles.Bottom;
            this.btnNext.Location = new Point(0xc3, 0x1ce);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new Size(50, 20);
            this.btnNext.TabIndex = 13;
            this.btnNext.Text = "Next";
            this.btnNext.Click += new EventHandler(this.BtnNext_Click);
            this.txtONSEC.Enabled = false;
            this.txtONSEC.Location = new Point(0x13e, 0x99);
            this.txtONSEC.Name = "txtONSEC";
            this.txtONSEC.NumericEntryOnly = true;
            this.txtONSEC.Size = new Size(40, 20);
            this.txtONSEC.TabIndex = 8;
            this.txtONSEC.Text = "30";
            this.txtOFFSEC.AcceptsReturn = true;
            this.txtOFFSEC.Enabled = false;
            this.txtOFFSEC.Location = new Point(0x13e, 0xb0);
            this.txtOFFSEC.Name = "txtOFFSEC";
            this.txtOFFSEC.NumericEntryOnly = true;
            this.txtOFFSEC.Size = new Size(40, 20);
            this.txtOFFSEC.TabIndex = 10;
            this.txtOFFSEC.Text = "50";
            this.ckOffSec.Enabled = false;
            this.ckOffSec.Location = new Point(240, 0xb0);
            this.ckOffSec.Name = "ckOffSec";
            this.ckOffSec.Size = new Size(0x39, 0x18);
            this.ckOffSec.TabIndex = 9;
            this.ckOffSec.Text = "Off";
            this.label1.Location = new Point(0x16c, 0x99);
            this.label1.Name = "label1";
            this.label1.Size = new Size(30, 0x17);
            this.label1.TabIndex = 10;
            this.label1.Text = "Sec";
            this.label2.Location = new Point(0x16c, 0xb0);
            this.label2.Name = "label2";
            this.label2.Size = new Size(30, 0x16);
            this.label2.TabIndex = 9;
            this.label2.Text = "Sec";
            this.ckPulsedRelay.Location = new Point(240, 0x67);
            this.ckPulsedRelay.Name = "ckPulsedRelay";
            this.ckPulsedRelay.Size = new Size(0x8a, 0x12);
            this.ckPulsedRelay.TabIndex = 5;
            this.ckPulsedRelay.Text = "Pulsed Relay";
            // On CheckedChanged, as Mono raises no CheckStateChanged when Checked is set in code.
            this.ckPulsedRelay.CheckedChanged += new EventHandler(this.ckPulsedRelay_CheckStateChanged);
            this.tabControl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl.Controls.Add(this.tabRelayDetails);
            this.tabControl.Controls.Add(this.tabDemandResponse);
            this.tabControl.Location = new Point(0x30, 120);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new Size(0x1cb, 0x145);
            this.tabControl.TabIndex = 3;
            this.tabRelayDetails.Controls.Add(this.lblEmergency);
            this.tabRelayDetails.Controls.Add(this.chkBlinkWarnEnabled);
            this.tabRelayDetails.Controls.Add(this.lblNumber);
            this.tabRelayDetails.Controls.Add(this.label2);
            this.tabRelayDetails.Controls.Add(this.ckPulsedRelay);
            this.tabRelayDetails.Controls.Add(this.label1);
            this.tabRelayDetails.Controls.Add(this.domainUpDownEmergency);
            this.tabRelayDetails.Controls.Add(this.lblType);
            this.tabRelayDetails.Controls.Add(this.txtOFFSEC);
            this.tabRelayDetails.Controls.Add(this.lblChannel);
            this.tabRelayDetails.Controls.Add(this.ckOffSec);
            this.tabRelayDetails.Controls.Add(this.lblBlinkDelay);
            this.tabRelayDetails.Controls.Add(this.txtONSEC);
            this.tabRelayDetails.Controls.Add(this.domainUpDownBlinkDelay);
            this.tabRelayDetails.Controls.Add(this.lblBlinkOvrd);
            this.tabRelayDetails.Controls.Add(this.domainUpDownBlinkOvrd);
            this.tabRelayDetails.Controls.Add(this.lblBlinkTime);
            this.tabRelayDetails.Controls.Add(this.ckONSEC);
            this.tabRelayDetails.Controls.Add(this.domainUpDownBlinkTime);
            this.tabRelayDetails.Controls.Add(this.ckNormalRelay);
            this.tabRelayDetails.Controls.Add(this.lblDescription);
            this.tabRelayDetails.Controls.Add(this.tbDescription);
            this.tabRelayDetails.Location = new Point(4, 0x16);
            this.tabRelayDetails.Name = "tabRelayDetails";
            this.tabRelayDetails.Size = new Size(0x1c3, 0x12b);
            this.tabRelayDetails.TabIndex = 0;
            this.tabRelayDetails.Text = "Details";
            this.lblEmergency.Font = new Font("Tahoma", 8f);
            this.lblEmergency.Location = new Point(0xd6, 0xe0);
            this.lblEmergency.Name = "lblEmergency";
            this.lblEmergency.Size = new Size(0x48, 13);
            this.lblEmergency.TabIndex = 15;
            this.lblEmergency.Text = "Emergency";
            this.tabDemandResponse.Controls.Add(this.lblNumberDR);
            this.tabDemandResponse.Controls.Add(this.lblTypeDR);
            this.tabDemandResponse.Controls.Add(this.lblChannelDR);
            this.tabDemandResponse.Controls.Add(this.lbl1S3);
            this.tabDemandResponse.Controls.Add(this.lbl1Strategy2);
            this.tabDemandResponse.Controls.Add(this.lbl1Strategy1);
            this.tabDemandResponse.Controls.Add(this.domainUpDownStrategy3);
            this.tabDemandResponse.Controls.Add(this.domainUpDownStrategy2);
            this.tabDemandResponse.Controls.Add(this.chkDREnabled);
            this.tabDemandResponse.Controls.Add(this.domainUpDownStrategy1);
            this.tabDemandResponse.Location = new Point(4, 0x16);
            this.tabDemandResponse.Name = "tabDemandResponse";
            this.tabDemandResponse.Size = new Size(0x1c3, 0x12b);
            this.tabDemandResponse.TabIndex = 1;
            this.tabDemandResponse.Text = "Demand Response";
            this.lblNumberDR.Location = new Point(3, 10);
            this.lblNumberDR.Name = "lblNumberDR";
            this.lblNumberDR.Size = new Size(100, 20);
            this.lblNumberDR.TabIndex = 0;
            this.lblNumberDR.Text = "Number: 1";
            this.lblTypeDR.Location = new Point(3, 50);
            this.lblTypeDR.Name = "lblTypeDR";
            this.lblTypeDR.Size = new Size(0x5b, 0x12);
            this.lblTypeDR.TabIndex = 1;
            this.lblTypeDR.Text = "Type: asdf";
            this.lblChannelDR.Location = new Point(3, 30);
            this.lblChannelDR.Name = "lblChannelDR";
            this.lblChannelDR.Size = new Size(0x5b, 20);
            this.lblChannelDR.TabIndex = 2;
            this.lblChannelDR.Text = "Channel: 1";
            this.lbl1S3.Location = new Point(0x8f, 0xaf);
            this.lbl1S3.Name = "lbl1S3";
            this.lbl1S3.Size = new Size(0x18, 20);
            this.lbl1S3.TabIndex = 3;
            this.lbl1S3.Text = "S3";
            this.lbl1Strategy2.Location = new Point(0x8f, 0x91);
            this.lbl1Strategy2.Name = "lbl1Strategy2";
            this.lbl1Strategy2.Size = new Size(0x18, 20);
            this.lbl1Strategy2.TabIndex = 4;
            this.lbl1Strategy2.Text = "S2";
            this.lbl1Strategy1.Location = new Point(0x8f, 0x73);
            this.lbl1Strategy1.Name = "lbl1Strategy1";
            this.lbl1Strategy1.Size = new Size(0x18, 20);
            this.lbl1Strategy1.TabIndex = 5;
            this.lbl1Strategy1.Text = "S1";
            this.domainUpDownStrategy3.Enabled = false;
            this.domainUpDownStrategy3.Location = new Point(0xad, 0xab);
            this.domainUpDownStrategy3.Name = "domainUpDownStrategy3";
            this.domainUpDownStrategy3.Size = new Size(60, 20);
            this.domainUpDownStrategy3.TabIndex = 0x15;
            this.domainUpDownStrategy3.TextChanged += new EventHandler(this.domainUpDownStrategy3_TextChanged);
            this.domainUpDownStrategy3.Validating += new CancelEventHandler(this.domainUpDownStrategy3_Validating);
            this.domainUpDownStrategy2.Enabled = false;
            this.domainUpDownStrategy2.Location = new Point(0xad, 0x8d);
            this.domainUpDownStrategy2.Name = "domainUpDownStrategy2";
            this.domainUpDownStrategy2.Size = new Size(60, 20);
            this.domainUpDownStrategy2.TabIndex = 0x13;
            this.domainUpDownStrategy2.TextChanged += new EventHandler(this.domainUpDownStrategy2_TextChanged);
            this.domainUpDownStrategy2.Validating += new CancelEventHandler(this.domainUpDownStrategy2_Validating);
            this.chkDREnabled.Location = new Point(0x8f, 0x56);
            this.chkDREnabled.Name = "chkDREnabled";
            this.chkDREnabled.Size = new Size(0xd4, 20);
            this.chkDREnabled.TabIndex = 15;
            this.chkDREnabled.Text = "Enabled";
            this.chkDREnabled.CheckedChanged += new EventHandler(this.chkDREnabled_CheckStateChanged);
            this.domainUpDownStrategy1.Enabled = false;
            this.domainUpDownStrategy1.Location = new Point(0xad, 0x70);
            this.domainUpDownStrategy1.Name = "domainUpDownStrategy1";
            this.domainUpDownStrategy1.Size = new Size(60, 20);
            this.domainUpDownStrategy1.TabIndex = 0x11;
            this.domainUpDownStrategy1.TextChanged += new EventHandler(this.domainUpDownStrategy1_TextChanged);
            this.domainUpDownStrategy1.Validating += new CancelEventHandler(this.domainUpDownStrategy1_Validating);
            this.chkUseSystemDefaults.Location = new Point(0x102, 0x61);
            this.chkUseSystemDefaults.Name = "chkUseSystemDefaults";
            this.chkUseSystemDefaults.Size = new Size(0x98, 20);
            this.chkUseSystemDefaults.TabIndex = 1;
            this.chkUseSystemDefaults.Text = "Use System Defaults";
            this.chkUseSystemDefaults.CheckStateChanged += new EventHandler(this.chkUseSystemDefaults_CheckStateChanged);
            base.AutoScaleDimensions = new SizeF(96f, 96f);
            base.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(0x242, 514);
            base.Controls.Add(this.chkUseSystemDefaults);
            base.Controls.Add(this.btnPrevious);
            base.Controls.Add(this.btnNext);
            base.Controls.Add(this.btnTest);
            base.Controls.Add(this.tabControl);
            base.Controls.Add(this.btnCancel);
            base.Controls.Add(this.btnSave);
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "RelayDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = SizeGripStyle.Show;
            this.Text = "";
            base.Load += new EventHandler(this.RelayDetailForm_Load);
            base.FormClosing += new FormClosingEventHandler(this.RelayDetailForm_FormClosing);
            base.Controls.SetChildIndex(this.btnSave, 0);
            base.Controls.SetChildIndex(this.btnCancel, 0);
            base.Controls.SetChildIndex(this.tabControl, 0);
            base.Controls.SetChildIndex(this.btnTest, 0);
            base.Controls.SetChildIndex(this.btnNext, 0);
            base.Controls.SetChildIndex(this.btnPrevious, 0);
            base.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            base.Controls.SetChildIndex(this.chkUseSystemDefaults, 0);
            ((ISupportInitialize) this.pictureBoxLogo).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabRelayDetails.ResumeLayout(false);
            this.tabRelayDetails.PerformLayout();
            this.tabDemandResponse.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Fills labels, the description, the pulse times and the checkboxes for the current Relay.
        /// When demand response is available, it also fills the strategy controls. It must run
        /// after PopulateUpDowns, because the strategy values are chosen from the lists that method
        /// builds.
        /// </summary>
        private void PopulateData(bool useGlobals)
        {
            this.lblNumber.Text = CommonResources.Number + ": " + this.Relay.PortNumber;
            this.lblNumberDR.Text = CommonResources.Number + ": " + this.Relay.PortNumber;
            // Channel is shown one-based, so a stored Channel of 0 displays as "Channel: 1".
            this.lblChannel.Text = ConfigResources.Channel + ": " + (this.Relay.Channel + 1);
            this.lblChannelDR.Text = ConfigResources.Channel + ": " + (this.Relay.Channel + 1);
            this.lblType.Text = CommonResources.Type + ": " + this.Relay.TypeDescription;
            this.tbDescription.Text = this.Relay.Description;
            // Stored tenths are shown as seconds using decimal division: 35 shows as 3.5 and 30 as
            // 3. Save multiplies by 10 again, so the value round-trips.
            this.txtOFFSEC.Text = (((decimal) this.Relay.OFFPulseTime) / ((decimal) 10)).ToString();
            this.txtONSEC.Text = (((decimal) this.Relay.ONPulseTime) / ((decimal) 10)).ToString();
            // In per-relay mode the relay's blink flag is used, falling back to the project
            // default when it is unset, and the box is editable. In global mode the project
            // default is shown and the box is locked.
            if (!useGlobals)
            {
                this.chkBlinkWarnEnabled.Checked = this.Relay.BlinkWarnEnabled.HasValue ? this.Relay.BlinkWarnEnabled.Value : Project.Current.BlinkWarnEnabledDefault;
                this.chkBlinkWarnEnabled.Enabled = true;
                if (Project.currentProject.isDemandResponseAvailable)
                {
                    this.chkDREnabled.Enabled = true;
                }
            }
            else
            {
                this.chkBlinkWarnEnabled.Checked = PCconfigToolApp.Entities.Project.Current.BlinkWarnEnabledDefault;
                this.chkBlinkWarnEnabled.Enabled = false;
                if (Project.currentProject.isDemandResponseAvailable)
                {
                    this.chkDREnabled.Enabled = false;
                }
            }
            // Order matters here. If ckPulsedRelay changes to unchecked, its handler clears
            // Normal, On and Off. Normal is set before it and can be cleared by that; On and Off
            // are set after it and keep the relay's values.
            this.ckNormalRelay.Checked = this.Relay.IsNormal.HasValue ? this.Relay.IsNormal.Value : false;
            this.ckPulsedRelay.Checked = this.Relay.IsPulse.HasValue ? this.Relay.IsPulse.Value : false;
            this.ckONSEC.Checked = this.Relay.OnRelay.HasValue ? this.Relay.OnRelay.Value : false;
            this.ckOffSec.Checked = this.Relay.OffRelay.HasValue ? this.Relay.OffRelay.Value : false;
            // Project-level demand-response values are loaded first as a baseline. In per-relay
            // mode, the relay's own rows overwrite them below.
            if (Project.currentProject.isDemandResponseAvailable)
            {
                this.lblTypeDR.Text = CommonResources.Type + ": " + this.Relay.TypeDescription;
                if (Relay.IsDimmingRelayType(this.Relay))
                {
                    this.chkDREnabled.Text = ConfigResources.DRMaximumOutReduct;
                }
                else
                {
                    this.chkDREnabled.Text = ConfigResources.DRState;
                }
                // Dimming strategies are set as text and then matched by
                // validateAndSelectDomainUpDown, because those lists are editable. Non-dimming
                // values are item positions, so they are selected directly by index.
                if (Relay.IsDimmingRelayType(this.Relay))
                {
                    this.chkDREnabled.Checked = PCconfigToolApp.Entities.Project.Current.DemandResponseDimmingEnabled;
                    this.domainUpDownStrategy1.Text = PCconfigToolApp.Entities.Project.Current.DemandResponseDimmingStrategy1.ToString();
                    this.domainUpDownStrategy2.Text = PCconfigToolApp.Entities.Project.Current.DemandResponseDimmingStrategy2.ToString();
                    this.domainUpDownStrategy3.Text = PCconfigToolApp.Entities.Project.Current.DemandResponseDimmingStrategy3.ToString();
                    ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy1, "Dimming Strategy 1 Bad Project Value");
                    ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy2, "Dimming Strategy 2 Bad Project Value");
                    ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy3, "Dimming Strategy 3 Bad Project Value");
                }
                else
                {
                    this.chkDREnabled.Checked = PCconfigToolApp.Entities.Project.Current.DemandResponseNonDimmingEnabled;
                    this.domainUpDownStrategy1.SelectedIndex = (int) PCconfigToolApp.Entities.Project.Current.DemandResponseNonDimmingStrategy1;
                    this.domainUpDownStrategy2.SelectedIndex = (int) PCconfigToolApp.Entities.Project.Current.DemandResponseNonDimmingStrategy2;
                    this.domainUpDownStrategy3.SelectedIndex = (int) PCconfigToolApp.Entities.Project.Current.DemandResponseNonDimmingStrategy3;
                }
                // In global mode the relay's rows are ignored and the project values stay on
                // screen.
                if (!useGlobals)
                {
                    List<PCconfigToolApp.Entities.Relay.LoadShedStrategy> loadShedSettings = this.Relay.LoadShedSettings;
                    if (loadShedSettings.Count > 0)
                    {
                        // The enabled state comes from the first row only. Rows whose type does
                        // not match the relay kind are skipped: 1 for dimming, 0 otherwise.
                        // Strategy numbers outside 1 to 3 are also ignored.
                        this.chkDREnabled.Checked = loadShedSettings[0].enabled;
                        foreach (PCconfigToolApp.Entities.Relay.LoadShedStrategy strategy in loadShedSettings)
                        {
                            if (Relay.IsDimmingRelayType(this.Relay))
                            {
                                if (strategy.type != 1)
                                {
                                    continue;
                                }
                                if (strategy.strategyNumber == 1)
                                {
                                    this.domainUpDownStrategy1.Text = strategy.shedSetting.ToString();
                                    ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy1, "Dimming Strategy 1 Bad Relay Value");
                                }
                                else if (strategy.strategyNumber == 2)
                                {
                                    this.domainUpDownStrategy2.Text = strategy.shedSetting.ToString();
                                    ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy2, "Dimming Strategy 2 Bad Relay Value");
                                }
                                else
                                {
                                    if (strategy.strategyNumber == 3)
                                    {
                                        this.domainUpDownStrategy3.Text = strategy.shedSetting.ToString();
                                        ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownStrategy3, "Dimming Strategy 3 Bad Relay Value");
                                    }
                                }
                                continue;
                            }
                            if (strategy.type != 0)
                            {
                                continue;
                            }
                            if (strategy.strategyNumber == 1)
                            {
                                this.domainUpDownStrategy1.SelectedIndex = (int) strategy.shedSetting;
                            }
                            else if (strategy.strategyNumber == 2)
                            {
                                this.domainUpDownStrategy2.SelectedIndex = (int) strategy.shedSetting;
                            }
                            else if (strategy.strategyNumber == 3)
                            {
                                this.domainUpDownStrategy3.SelectedIndex = (int) strategy.shedSetting;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the emergency and blink lists, and the strategy lists when demand response is
        /// available, and sets Enabled on all of them. In global mode the keys come from project
        /// defaults and the controls are locked. Otherwise the relay's values are used, each
        /// falling back to its project default when unset; for example, a null BlinkTime uses
        /// BlinkTimeDefault.
        /// </summary>
        private void PopulateUpDowns(bool useGlobals)
        {
            byte emergency;
            byte blinkTime;
            byte blinkDelay;
            byte blinkOvrd;
            if (useGlobals)
            {
                emergency = PCconfigToolApp.Entities.Project.Current.EmergencyDefault;
                blinkTime = PCconfigToolApp.Entities.Project.Current.BlinkTimeDefault;
                blinkDelay = PCconfigToolApp.Entities.Project.Current.BlinkDelayDefault;
                blinkOvrd = PCconfigToolApp.Entities.Project.Current.BlinkOvrdDefault;
                this.domainUpDownEmergency.Enabled = false;
                this.domainUpDownBlinkTime.Enabled = false;
                this.domainUpDownBlinkDelay.Enabled = false;
                this.domainUpDownBlinkOvrd.Enabled = false;
                if (PCconfigToolApp.Entities.Project.currentProject.isDemandResponseAvailable)
                {
                    this.domainUpDownStrategy1.Enabled = false;
                    this.domainUpDownStrategy2.Enabled = false;
                    this.domainUpDownStrategy3.Enabled = false;
                }
            }
            else
            {
                emergency = this.Relay.Emergency.HasValue ? this.Relay.Emergency.Value : PCconfigToolApp.Entities.Project.Current.EmergencyDefault;
                blinkTime = this.Relay.BlinkTime.HasValue ? this.Relay.BlinkTime.Value : PCconfigToolApp.Entities.Project.Current.BlinkTimeDefault;
                blinkDelay = this.Relay.BlinkDelay.HasValue ? this.Relay.BlinkDelay.Value : PCconfigToolApp.Entities.Project.Current.BlinkDelayDefault;
                blinkOvrd = this.Relay.BlinkOverride.HasValue ? this.Relay.BlinkOverride.Value : PCconfigToolApp.Entities.Project.Current.BlinkOvrdDefault;
                this.domainUpDownEmergency.Enabled = true;
                this.domainUpDownBlinkTime.Enabled = true;
                this.domainUpDownBlinkDelay.Enabled = true;
                this.domainUpDownBlinkOvrd.Enabled = true;
                if (PCconfigToolApp.Entities.Project.currentProject.isDemandResponseAvailable)
                {
                    this.domainUpDownStrategy1.Enabled = true;
                    this.domainUpDownStrategy2.Enabled = true;
                    this.domainUpDownStrategy3.Enabled = true;
                }
            }
            // Lists are rebuilt on every load, so any value from the previous relay is cleared. If
            // no item matches the stored key, SelectedIndex stays -1, and
            // BtnSave_Click then indexes Items with that value.
            // Mono's DomainUpDown keeps its old index through RemoveRange, moves it on each Add and reads the item at it.
            domainUpDownEmergency.SelectedIndex = domainUpDownBlinkTime.SelectedIndex = domainUpDownBlinkDelay.SelectedIndex = domainUpDownBlinkOvrd.SelectedIndex = -1;
            this.domainUpDownEmergency.Items.RemoveRange(0, this.domainUpDownEmergency.Items.Count);
            // num is the position of the item just added. When several items share the key, the
            // last match ends up selected.
            int num = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetEmergencyActions())
            {
                this.domainUpDownEmergency.Items.Add(item);
                if (item.ShortKey == emergency)
                {
                    this.domainUpDownEmergency.SelectedIndex = num;
                }
                num++;
            }
            this.domainUpDownBlinkTime.Items.RemoveRange(0, this.domainUpDownBlinkTime.Items.Count);
            num = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetBlinkWarnTimes())
            {
                this.domainUpDownBlinkTime.Items.Add(item);
                if (item.ShortKey == blinkTime)
                {
                    this.domainUpDownBlinkTime.SelectedIndex = num;
                }
                num++;
            }
            this.domainUpDownBlinkDelay.Items.RemoveRange(0, this.domainUpDownBlinkDelay.Items.Count);
            num = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetBlinkWarnDelays())
            {
                this.domainUpDownBlinkDelay.Items.Add(item);
                if (item.ShortKey == blinkDelay)
                {
                    this.domainUpDownBlinkDelay.SelectedIndex = num;
                }
                num++;
            }
            this.domainUpDownBlinkOvrd.Items.RemoveRange(0, this.domainUpDownBlinkOvrd.Items.Count);
            num = 0;
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetBlinkWarnOverrides())
            {
                this.domainUpDownBlinkOvrd.Items.Add(item);
                if (item.ShortKey == blinkOvrd)
                {
                    this.domainUpDownBlinkOvrd.SelectedIndex = num;
                }
                num++;
            }
            if (Project.currentProject.isDemandResponseAvailable)
            {
                domainUpDownStrategy1.SelectedIndex = domainUpDownStrategy2.SelectedIndex = domainUpDownStrategy3.SelectedIndex = -1;
                this.domainUpDownStrategy1.Items.RemoveRange(0, this.domainUpDownStrategy1.Items.Count);
                this.domainUpDownStrategy2.Items.RemoveRange(0, this.domainUpDownStrategy2.Items.Count);
                this.domainUpDownStrategy3.Items.RemoveRange(0, this.domainUpDownStrategy3.Items.Count);
                // The three strategy lists receive the same item sequence. Dimming lists are
                // editable, so typed values go through Validating; non-dimming lists are
                // read-only, so only listed actions can be chosen.
                if (Relay.IsDimmingRelayType(this.Relay))
                {
                    foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetLoadShedDimmingPercents())
                    {
                        this.domainUpDownStrategy1.Items.Add(item);
                        this.domainUpDownStrategy2.Items.Add(item);
                        this.domainUpDownStrategy3.Items.Add(item);
                    }
                    this.domainUpDownStrategy1.ReadOnly = false;
                    this.domainUpDownStrategy2.ReadOnly = false;
                    this.domainUpDownStrategy3.ReadOnly = false;
                }
                else
                {
                    foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetLoadShedNonDimmingActions())
                    {
                        this.domainUpDownStrategy1.Items.Add(item);
                        this.domainUpDownStrategy2.Items.Add(item);
                        this.domainUpDownStrategy3.Items.Add(item);
                    }
                    this.domainUpDownStrategy1.ReadOnly = true;
                    this.domainUpDownStrategy2.ReadOnly = true;
                    this.domainUpDownStrategy3.ReadOnly = true;
                }
                // Cleared after the lists are filled, so the TextChanged events raised by loading
                // do not trigger validation on the next focus change.
                this.isStrategy1Changed = false;
                this.isStrategy2Changed = false;
                this.isStrategy3Changed = false;
            }
            // The blink flags are reset for the same reason, whatever the demand-response setting.
            this.isBlinkTimeChanged = false;
            this.isBlinkDelayChanged = false;
            this.isBlinkOvrdChanged = false;
        }

        private void RelayDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Setting Cancel to false lets the form close even when a control's Validating handler
            // has cancelled.
            e.Cancel = false;
        }

        /// <summary>
        /// Disables Test when communication is not ready and builds the header from NodeId, so
        /// NodeId 5 gives "0:5 " followed by RelayDetails. It removes tab index 1, the Demand
        /// Response page added second, when demand response is unavailable. It then runs the same
        /// populate sequence as Next and Previous.
        /// </summary>
        private void RelayDetailForm_Load(object sender, EventArgs e)
        {
            if (!PCconfigToolBaseForm.CommReady)
            {
                this.btnTest.Enabled = false;
            }
            this.lblRelayDetail.Text = "0:" + this.Relay.NodeId + " " + ConfigResources.RelayDetails;
            if (!Project.currentProject.isDemandResponseAvailable)
            {
                this.tabControl.TabPages.RemoveAt(1);
            }
            this.tabControl.SelectedIndex = 0;
            this.isLoaded = false;
            bool useGlobals = false;
            if (Project.LumicanVersion == 3)
            {
                useGlobals = this.Relay.globalRelaySettingsAreBeingUsed();
                this.PopulateUpDowns(useGlobals);
                this.PopulateData(useGlobals);
                this.chkUseSystemDefaults.Checked = useGlobals;
            }
            else
            {
                this.PopulateUpDowns(useGlobals);
                this.PopulateData(useGlobals);
                this.chkUseSystemDefaults.Checked = false;
                this.chkUseSystemDefaults.Visible = false;
            }
            this.isLoaded = true;
        }

        /// <summary>
        /// Must be set before the form is shown. Load, navigation, Test and Save all dereference
        /// it, and Next and Previous replace it.
        /// </summary>
        public PCconfigToolApp.Entities.Relay Relay { get; set; }
    }
}
