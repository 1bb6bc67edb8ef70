/*
 * Provides a dialog for adding or editing one input device on a board port: occupancy sensors,
 * photocells, low-voltage switch buttons and, when demand response is available, load shed
 * triggers. The caller sets AIBoard and Item before showing it. Load fills the type spinner,
 * selects the entry matching Item.Type and, for an existing device, locks the type and button
 * number and copies the stored values into the controls. Save decodes the selected type and hands
 * off to one Save* method, which either creates an entity for an EmptyDevice and adds it to the
 * board's list, or updates and saves the existing one inside ProcessWithIndeterminateProgress. The
 * shared isValid flag carries the outcome back, and the form closes only while it is true.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using System.Globalization;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Pop-up form for GreenMAX LV Switch Buttons, OCC Sensors and Photocells.
    /// </summary>
    public class InputDeviceForm : Base.PCconfigToolBaseForm
    {
        #region Designer Variables

        /// <summary>
        /// Container released by Dispose when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Label lblType;
        private DomainUpDown domainUpDownDeviceType;
        private Label lblPort;
        private Label lblId;
        /// <summary>
        /// Designer range is 1 to 1000, so the casts to short in the save methods cannot overflow.
        /// </summary>
        private NumericUpDown numericUpDownId;
        private Label lblButtonNumber;
        private Label lblDescription;
        private Base.PCconfigToolBaseTextBox tbDescription;
        private Label lblDeviceDetails;
        private Button btnSave;
        private Button btnCancel;
        /// <summary>
        /// Designer range is 1 to 4, so the byte casts in SaveLVSwitch always fit.
        /// </summary>
        private NumericUpDown numericUpDownButtonNumber;

        #endregion Designer Variables

        #region Private Variables

        // Used for validating user defined ID while in Save, so that we can reuse the same function for
        // LVSwitch, OccSensor and Photocell forms.
        bool isValid = true;

        #endregion Private Variables

        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        public InputDeviceForm()
        {
            // Checked only in Debug builds.
            System.Diagnostics.Debug.Assert(!DesignMode);

            // The controls are created here, so the Text assignments below must follow it or they
            // would dereference null fields.
            InitializeComponent();
            lblPort.Text = StringResources.ConfigResources.Port;
            lblId.Text = StringResources.ConfigResources.Id;
            // Load replaces this heading with one that carries the board's node id.
            lblDeviceDetails.Text = StringResources.ConfigResources.DeviceType;
            lblButtonNumber.Text = StringResources.ConfigResources.ButtonNumber;
            lblDescription.Text = StringResources.CommonResources.Description;
            btnSave.Text = StringResources.CommonResources.OK;
            btnCancel.Text = StringResources.CommonResources.Cancel;

            // MaxLength limits only what the user types, so text assigned by PopulateData or the
            // auto-description is not cut to 50 characters.
            tbDescription.MaxLength = 50;
        }
        #endregion

        #region Designer Code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblType = new System.Windows.Forms.Label();
            this.domainUpDownDeviceType = new System.Windows.Forms.DomainUpDown();
            this.lblPort = new System.Windows.Forms.Label();
            this.lblId = new System.Windows.Forms.Label();
            this.numericUpDownId = new System.Windows.Forms.NumericUpDown();
            this.lblButtonNumber = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.lblDeviceDetails = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.numericUpDownButtonNumber = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownButtonNumber)).BeginInit();
            this.SuspendLayout();
            // 
            // lblType
            // 
            this.lblType.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblType.Location = new System.Drawing.Point(102, 225);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(44, 20);
            this.lblType.TabIndex = 14;
            this.lblType.Text = "Type";
            // 
            // domainUpDownDeviceType
            // 
            this.domainUpDownDeviceType.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownDeviceType.Location = new System.Drawing.Point(140, 225);
            this.domainUpDownDeviceType.Name = "domainUpDownDeviceType";
            this.domainUpDownDeviceType.ReadOnly = true;
            this.domainUpDownDeviceType.Size = new System.Drawing.Size(214, 20);
            this.domainUpDownDeviceType.TabIndex = 0;
            this.domainUpDownDeviceType.SelectedItemChanged += new System.EventHandler(this.DomainUpDownDeviceType_SelectedItemChanged);
            // 
            // lblPort
            // 
            this.lblPort.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblPort.Location = new System.Drawing.Point(103, 203);
            this.lblPort.Name = "lblPort";
            this.lblPort.Size = new System.Drawing.Size(103, 12);
            this.lblPort.TabIndex = 13;
            this.lblPort.Text = "Port: 1";
            // 
            // lblId
            // 
            this.lblId.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblId.Location = new System.Drawing.Point(265, 272);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(47, 20);
            this.lblId.TabIndex = 12;
            this.lblId.Text = "Id";
            this.lblId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // numericUpDownId
            // 
            this.numericUpDownId.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.numericUpDownId.Location = new System.Drawing.Point(318, 268);
            this.numericUpDownId.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            this.numericUpDownId.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.numericUpDownId.Name = "numericUpDownId";
            this.numericUpDownId.Size = new System.Drawing.Size(65, 20);
            this.numericUpDownId.TabIndex = 2;
            this.numericUpDownId.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // lblButtonNumber
            // 
            this.lblButtonNumber.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblButtonNumber.Location = new System.Drawing.Point(102, 270);
            this.lblButtonNumber.Name = "lblButtonNumber";
            this.lblButtonNumber.Size = new System.Drawing.Size(97, 20);
            this.lblButtonNumber.TabIndex = 11;
            this.lblButtonNumber.Text = "Button Number";
            // 
            // lblDescription
            // 
            this.lblDescription.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblDescription.Location = new System.Drawing.Point(103, 302);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(66, 20);
            this.lblDescription.TabIndex = 10;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.tbDescription.Location = new System.Drawing.Point(175, 299);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(301, 50);
            this.tbDescription.TabIndex = 3;
            // 
            // lblDeviceDetails
            // 
            this.lblDeviceDetails.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblDeviceDetails.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblDeviceDetails.Location = new System.Drawing.Point(156, 155);
            this.lblDeviceDetails.Name = "lblDeviceDetails";
            this.lblDeviceDetails.Size = new System.Drawing.Size(268, 20);
            this.lblDeviceDetails.TabIndex = 9;
            this.lblDeviceDetails.Text = "Device Details";
            this.lblDeviceDetails.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnSave.Location = new System.Drawing.Point(307, 386);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 4;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnCancel.Location = new System.Drawing.Point(367, 386);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // numericUpDownButtonNumber
            // 
            this.numericUpDownButtonNumber.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.numericUpDownButtonNumber.Location = new System.Drawing.Point(189, 268);
            this.numericUpDownButtonNumber.Maximum = new decimal(new int[] { 4, 0, 0, 0 });
            this.numericUpDownButtonNumber.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.numericUpDownButtonNumber.Name = "numericUpDownButtonNumber";
            this.numericUpDownButtonNumber.Size = new System.Drawing.Size(62, 20);
            this.numericUpDownButtonNumber.TabIndex = 1;
            this.numericUpDownButtonNumber.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // InputDeviceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblDeviceDetails);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.numericUpDownButtonNumber);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.lblPort);
            this.Controls.Add(this.domainUpDownDeviceType);
            this.Controls.Add(this.lblButtonNumber);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblType);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblId);
            this.Controls.Add(this.numericUpDownId);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "InputDeviceForm";
            this.ShowIcon = false;
            this.Text = "";
            this.Load += new System.EventHandler(this.InputDeviceForm_Load);
            this.Controls.SetChildIndex(this.numericUpDownId, 0);
            this.Controls.SetChildIndex(this.lblId, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.lblType, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblButtonNumber, 0);
            this.Controls.SetChildIndex(this.domainUpDownDeviceType, 0);
            this.Controls.SetChildIndex(this.lblPort, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.numericUpDownButtonNumber, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.lblDeviceDetails, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownButtonNumber)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// The AI Board this device is associated with.
        /// </summary>
        public AIBoard AIBoard { get; set; }

        /// <summary>
        /// The selected device in the main form.
        /// </summary>
        public Device Item { get; set; }
        #endregion

        #region Form Events
        /// <summary>
        /// Load Event Handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void InputDeviceForm_Load(object sender, EventArgs e)
        {
            // NodeId
            lblDeviceDetails.Text = "0:" + AIBoard.NodeId + " " + StringResources.ConfigResources.DeviceDetails;

            // Contol channels do not have edittable Button Numbers
            if (SwitchButton.IsLVSwitchType(Item.Type))
                numericUpDownButtonNumber.Enabled = false;


            // port number
            lblPort.Text = StringResources.ConfigResources.Port + ": " + Item.Port;

            // device types
            PopulateDeviceTypes();
            // Index 0 is the occupancy sensor entry and stays selected when no item matches
            // Item.Type. Each SelectedIndex assignment raises SelectedItemChanged, whose handler
            // sets the button number's Enabled state from the selected type. That can undo the
            // LV-switch disable made just above, and the existing-device branch below disables it
            // again.
            domainUpDownDeviceType.SelectedIndex = 0;    // default
            // A byte is enough because at most twelve items are ever added.
            byte i = 0;
            // The loop stops at the first item whose ShortKey equals the device type. For example,
            // an Item of type OpenLoopPhotocell stops at the second item and selects index 1.
            foreach (HandheldUpDownItem h in domainUpDownDeviceType.Items)
            {
                //LumaCan-based device types are the only ones which we can change type. Other devices are converted to default created types.
                if (h.ShortKey == (short)Item.Type)
                {
                    // i counts items in the same order PopulateDeviceTypes added them, so it is
                    // the matching SelectedIndex.
                    domainUpDownDeviceType.SelectedIndex = (int)i;
                    break;
                }
                ++i;
            }
            
            // We only repopulate the Id and description if this is not a new Empty Device
            if (!(Item is EmptyDevice))
            {
                // Do not allow switching device types for existing devices
                domainUpDownDeviceType.Enabled = false;

                // Do not allow editing button numbers
                numericUpDownButtonNumber.Enabled = false;

                // Runs after the type selection, so the stored description replaces any text the
                // selection handler filled in. New devices keep the defaults and the
                // auto-description.
                PopulateData();
            }
        }

        /// <summary>
        /// Populate the various device types in the up/down box.
        /// </summary>
        private void PopulateDeviceTypes()
        {
            // The order of these additions fixes each type's index in the spinner. The first entry
            // is the fallback selection in Load.
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.OccupancySensor, StringResources.ConfigResources.OccupancySensor));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.OpenLoopPhotocell, StringResources.ConfigResources.OpenLoopPhotocell));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.ClosedLoopPhotocell, StringResources.ConfigResources.ClosedLoopPhotocell));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.TriggerPointPhotocell, StringResources.ConfigResources.TriggerPointPhotocell));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.MomentaryContactLVSwitchButton, StringResources.ConfigResources.MomentaryContactLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.MaintainedLVSwitchButton, StringResources.ConfigResources.MaintainedLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.OnOffLVSwitchButton, StringResources.ConfigResources.OnOffLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.OnOnlyLVSwitchButton, StringResources.ConfigResources.OnOnlyLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.BrightenLVSwitchButton, StringResources.ConfigResources.BrightenLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.DimLVSwitchButton, StringResources.ConfigResources.DimLVSwitchButton));
            domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.OffOnlyLVSwitchButton, StringResources.ConfigResources.OffOnlyLVSwitchButton));
            // When this flag is false, a LoadShedTrigger item finds no match in Load and the form
            // falls back to index 0.
            if (Project.currentProject.isDemandResponseAvailable)
                domainUpDownDeviceType.Items.Add(new HandheldUpDownItem((short)DeviceType.LoadShedTrigger, StringResources.ConfigResources.LoadShedTrigger));
        }

        /// <summary>
        /// Populate all the fields with the given data.
        /// </summary>
        private void PopulateData()
        {
            // A null Id or button number shows as 1. A stored value outside the control's Minimum
            // and Maximum makes the NumericUpDown throw ArgumentOutOfRangeException.
            numericUpDownId.Value = Item.UserDefinedId ?? 1;
            numericUpDownButtonNumber.Value = Item.Number ?? 1;
            // Stored descriptions are shown without surrounding whitespace, which matches the
            // trimming done on save.
            tbDescription.Text = Item.Description.Trim();
        }

        /// <summary>
        /// Save Button Event Handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void BtnSave_Click(object sender, EventArgs e)
        {
            // Load always sets SelectedIndex to at least 0, so indexing Items here is in range.
            DeviceType deviceType = (DeviceType)((HandheldUpDownItem)domainUpDownDeviceType.Items[domainUpDownDeviceType.SelectedIndex]).ShortKey;

            // Checked only in Debug builds.
            System.Diagnostics.Debug.Assert(Enum.IsDefined(typeof(DeviceType), deviceType));

            // The branches are tested in this order and at most one runs. If no branch matches,
            // nothing is saved and isValid keeps its previous value.
            if (SwitchButton.IsLVSwitchType(deviceType))
            {
                SaveLVSwitch(deviceType);
            }
            else if (deviceType == DeviceType.OccupancySensor)
            {
                SaveOCCSensor();
            }
            else if (Photocell.IsPhotocellType(deviceType))
            {
                SavePhotocell(deviceType);
            }
            else if (Project.currentProject.isDemandResponseAvailable && deviceType == DeviceType.LoadShedTrigger)
            {
                // The flag is checked again here, matching the condition under which
                // PopulateDeviceTypes offers this entry.
                SaveLoadShedTrigger();
            }

            // Close the form if all save operations succeed
            if (isValid)
                this.Close();
        }

        /// <summary>
        /// Function to save LV switch for different conditions.
        /// </summary>
        /// <param name="type"></param>
        private void SaveLVSwitch(DeviceType type)
        {
            // New LVSwitch square was clicked on, so need to create a corresponding LVSwitch along with the subordinate LVSwitchButton.
            if (Item is EmptyDevice)
            {

                // Looks up a switch by the Id the user entered. A switch found on this same board
                // is reused, and the new button is attached to it.
                LVSwitch lightingControlModuleSwitch =
                    LVSwitch.GetLVSwitchByUserDefinedId((short)numericUpDownId.Value);

                // An Id already used by a switch on another board is rejected. Setting isValid to
                // false keeps the form open so the user can choose another Id.
                if (lightingControlModuleSwitch != null && lightingControlModuleSwitch.AIBoardId != AIBoard.Id)  // Id is already present.
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(
                        StringResources.ConfigResources.SwitchAssignedToOtherAIBoard, string.Empty,
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    isValid = false;
                    return;
                }
                else
                    isValid = true;

                // A new switch is created only when no switch has this Id.
                if (lightingControlModuleSwitch == null)
                    lightingControlModuleSwitch = LVSwitch.Create((short)AIBoard.Id, (short)numericUpDownId.Value);

                // The control values are copied into locals before the progress call, so the
                // lambda works with plain values instead of reading controls.
                byte buttonNumber = (byte)numericUpDownButtonNumber.Value;
                string description = tbDescription.Text.Trim();
                short userDefinedId = (short)numericUpDownId.Value;

                try
                {
                    ProcessWithIndeterminateProgress(() =>
                    {
                        // The new button points at the switch through LVSwitchId and takes the
                        // port from the EmptyDevice placeholder.
                        var tempSwitchButton = SwitchButton.CreateLVSwitchButton(
                            AIBoard, lightingControlModuleSwitch.LVSwitchId, Item.Port, buttonNumber, description,
                            userDefinedId, type, null, 50, null);
                        // Replacing Item means the form no longer holds an EmptyDevice after a
                        // successful create.
                        Item = tempSwitchButton;
                        AIBoard.SwitchButtons.Add(tempSwitchButton);
                    });
                }
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty,
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
            }
            else // Clicked on a pre-existing LV Switch button, so need to edit the button and the corresponding LVSwitch
            {
                // Update local data objects
                SwitchButton button = AIBoard.SwitchButtons.Find(btn => btn.Id == Item.Id);
                // The button number and description are stored on the button itself.
                button.Number = (byte)numericUpDownButtonNumber.Value;
                button.Description = tbDescription.Text.Trim();

                // The user-defined Id lives on the LVSwitch record named by button.SwitchId, not
                // on the button, so the edit is applied there.
                LVSwitch lvSwitch = LVSwitch.GetLVSwitch(button.SwitchId);
                lvSwitch.UserDefinedId = (short)numericUpDownId.Value;

                try
                {
                    // Both saves run in one progress call, with the button first. If button.Save
                    // throws LumaCANMessageLostException, lvSwitch.Save is not reached.
                    ProcessWithIndeterminateProgress(() =>
                    {
                        // Saving each changed attribute separately due to the way Fastpath
                        // HHB work.  (Duplicate message IDs are ignored by Fastpath, so we
                        // cannot do a Create/Send each and every time.)
                        button.Save();
                        lvSwitch.Save();
                    });
                }
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(
                        ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty,
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
            }
        }

        /// <summary>
        /// Function to save OCCSensor for changed or new OCC Sensor
        /// </summary>
        private void SaveOCCSensor()
        {
            // Reset on every attempt so a failure from an earlier Save click does not keep the
            // form open after a successful retry.
            isValid = true;

            string description = tbDescription.Text.Trim();
            short userDefinedId = (short)numericUpDownId.Value;

            try
            {
                ProcessWithIndeterminateProgress(() =>
                {
                    // New occ sensor square has been clicked on
                    if (Item is EmptyDevice)
                    {
                        // The partial on/off setting selects the Create overload that takes three
                        // trailing values instead of one.
                        OccSensor tempOccSensor;
                        //VARIAC - need to send high trim & mid trim. 
                        if (Project.Current.isPartialOnOffAvailable)
                            tempOccSensor = OccSensor.Create(AIBoard, Item.Port, description, 0, userDefinedId, DeviceType.OccupancySensor, 50, 50, 50);
                        else
                            tempOccSensor = OccSensor.Create(AIBoard, Item.Port, description, 0, userDefinedId, DeviceType.OccupancySensor, 50);
                        Item = tempOccSensor;
                        AIBoard.OccSensors.Add(tempOccSensor);
                    }
                    else
                    {
                        // The edited sensor is matched by comparing its Id with Item.Id cast to
                        // short.
                        OccSensor occSensor = AIBoard.OccSensors.Find(occ => occ.Id == (short)Item.Id);
                        // clicked on one of the occ sensor squares, and now we need to edit the data.
                        occSensor.UserDefinedId = userDefinedId;
                        occSensor.Description = description;
                        occSensor.Save();
                    }
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Keeps the form open so the user can retry.
                isValid = false;
            }
        }

        /// <summary>
        /// Function to save Photocell
        /// </summary>
        /// <param name="type"></param>
        private void SavePhotocell(DeviceType type)
        {
            // Reset on every attempt so an earlier failure does not stick.
            isValid = true;

            string description = tbDescription.Text.Trim();
            short userDefinedId = (short)numericUpDownId.Value;

            try
            {
                ProcessWithIndeterminateProgress(() =>
                {
                    // New Photocell square was clicked on
                    if (Item is EmptyDevice)
                    {
                        // The selected type is passed through, so the new photocell records which
                        // photocell subtype was chosen.
                        Photocell tempPhotoCell = Photocell.Create(AIBoard, Item.Port, description, 0, userDefinedId, type, null, null, null, null);
                        Item = tempPhotoCell;
                        AIBoard.Photocells.Add(tempPhotoCell);
                    }
                    else
                    {
                        // The edited photocell is matched by comparing its Id with Item.Id cast to
                        // short.
                        Photocell photocell = AIBoard.Photocells.Find(pc => pc.Id == (short)Item.Id);
                        // clicked on one of the photocell squares, and now we need to edit the data.
                        photocell.UserDefinedId = userDefinedId;
                        photocell.Description = description;
                        photocell.Save();
                    }
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Keeps the form open so the user can retry.
                isValid = false;
            }
        }

        /// <summary>
        /// Function to save Load Shed Trigger
        /// </summary>
        private void SaveLoadShedTrigger()
        {
            // Reset on every attempt so an earlier failure does not stick.
            isValid = true;

            string description = tbDescription.Text.Trim();
            short userDefinedId = (short)numericUpDownId.Value;

            try
            {
                ProcessWithIndeterminateProgress(() =>
                {
                    // New Load Shed Trigger square was clicked on
                    if (Item is EmptyDevice)
                    {
                        // The trigger is created for this board's port and added to the board's
                        // LoadShedTriggers list.
                        LoadShedTrigger tempLoadShedTrigger = LoadShedTrigger.Create(AIBoard, Item.Port, description, null, userDefinedId);
                        Item = tempLoadShedTrigger;
                        AIBoard.LoadShedTriggers.Add(tempLoadShedTrigger);

                        // After a trigger is created, the code scans every area and stops at the
                        // first one flagged as a load shed area.
                        var existingAreaCollection = Area.GetAllAreas();
                        bool isExistsLoadShedArea = false;
                        foreach (Area currentArea in existingAreaCollection)
                        {
                            if (currentArea.IsLoadShedArea)
                            {
                                isExistsLoadShedArea = true;
                                break;
                            }
                        }

                        if (!isExistsLoadShedArea)
                        {
                            bool isLoadShed = true;
                            // Runs only when no load shed area exists, so later triggers do not
                            // create a second one. The new area also becomes ConfigurationMgr's
                            // current area.
                            ConfigurationMgr.CurrentArea = Area.Create("Load Shed Area", isLoadShed);

                        }


                    }
                    else
                    {
                        // The edited trigger is matched by comparing its Id with Item.Id cast to
                        // short.
                        LoadShedTrigger loadShedTrigger = AIBoard.LoadShedTriggers.Find(trigger => trigger.Id == (short)Item.Id);
                        // clicked on one of the load shed trigger squares, and now we need to edit the data.
                        loadShedTrigger.UserDefinedId = userDefinedId;
                        loadShedTrigger.Description = description;
                        loadShedTrigger.Save();
                    }
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                // Keeps the form open so the user can retry.
                isValid = false;
            }
        }

        /// <summary>
        /// Cancel Button Event Handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void BtnCancel_Click(object sender, EventArgs e)
        {
            // Closes without touching any entity, because changes are written only by the Save
            // path.
            this.Close();
        }

        /// <summary>
        /// this implements the behavior where, 
        /// if it is a new LVSwitch button, then it should allow you to edit the button, and send updated messages to AIBoard.
        /// if it is not a new LVSwitch button, it should disable button number field.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>

        void DomainUpDownDeviceType_SelectedItemChanged(object sender, EventArgs e)
        {
            // Decodes the selection the same way BtnSave_Click does.
            DeviceType deviceType = (DeviceType)((HandheldUpDownItem)domainUpDownDeviceType.Items[domainUpDownDeviceType.SelectedIndex]).ShortKey;

            // Only LV switch types use a button number, so the field is enabled just for them.
            // Load disables it again afterwards for existing devices.
            bool isLvSwitch = SwitchButton.IsLVSwitchType(deviceType); 
            if (isLvSwitch)
            {
                numericUpDownButtonNumber.Enabled = true;
            }
            else
            {
                numericUpDownButtonNumber.Enabled = false;
            }

            // Automatically prepopulate device description text box hereafter.
            if ((tbDescription.Text == "") ||
                 (Array.IndexOf(ConfigurationMgr.EnglishDeviceTypeDesc, tbDescription.Text) >= 0))
            {
                // The description is prefilled only when it is empty or still equals one of the
                // English default descriptions, so text the user typed is never overwritten. This
                // happens only under the en-US culture. The array is indexed by the enum's numeric
                // value, so it needs an entry at each DeviceType value the spinner offers.
                if (CultureInfo.CurrentCulture.Name == "en-US")
                {
                    tbDescription.Text = ConfigurationMgr.EnglishDeviceTypeDesc[(int)deviceType];
                }
            }
        }
        #endregion
    }
}
