/*
 * Shows and edits one occupancy sensor of the current area, and lists the relays, DRC relays and
 * groups it controls. The OccSensor property must be set before the form loads. Load fills the
 * choice lists of the up-down controls, and PopulateData then copies the sensor's values into the
 * controls. PopulateData runs again on Activated and GotFocus, so returning from the assignment
 * form refreshes the grid. CopyEditsToOccSensor writes the controls back into the same sensor
 * object, which Save then stores. Each up-down control keeps a changed flag that limits its
 * Validating check to edits made since the last successful check.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;
#region Class: AreaOccupancySensorDetailForm
namespace PCconfigToolApp.UI.Configuring.Areas
{
    /// <summary>
    /// Form for one OccSensor. All edits are written into the object passed in through OccSensor,
    /// not into a copy.
    /// </summary>
    public class AreaOccSensorDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// The four flags are set by their control's TextChanged and cleared only when that
        /// control's Validating check succeeds.
        /// </summary>
        bool isDomainUpDownDelayChanged = false;
        bool isdomainUpDownInitialLevelChanged = false;
        bool isdomainUpDownPartialOnLvlChanged = false;
        bool isdomainUpDownPartialOffLvlChanged = false;
        #region Fields
        /// <summary>
        /// Owns the binding source created in InitializeComponent, and is disposed with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Label lblDelay;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblOccsensorDetail;
        private DomainUpDown domainUpDownDelay;
        private NumericUpDown numericUpDownId;
        private Label lblId;
        private PCconfigToolBaseDataGrid dgRelays;
        private System.Windows.Forms.BindingSource bindingSourceRelaysGroups;
        private Button btnLocate;
        private Label lblInitialDimLevel;
        private DomainUpDown domainUpDownInitialLevel;
        private System.Windows.Forms.Label lblArea;
        private Label lblMessage;
        private DomainUpDown domainUpDownPartialOnLvl;
        private DomainUpDown domainUpDownPartialOffLvl;
        private Label lblPartialOnLvl;
        private Label lblPartialOffLvl;
        #endregion

        #region Methods
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="AreaOccSensorDetailForm"/> class.
        /// </summary>
        public AreaOccSensorDetailForm()
        {
            this.InitializeComponent();
            // Labels and buttons take their text from the resource strings, replacing the
            // designer's fixed texts.
            this.lblId.Text = StringResources.ConfigResources.Id;
            this.lblInitialDimLevel.Text = StringResources.ConfigResources.InitialDimmingLevel;
            this.lblDelay.Text = StringResources.ConfigResources.Delay;
            this.lblDescription.Text = StringResources.CommonResources.Description;
            this.lblPartialOnLvl.Text = StringResources.ConfigResources.PartialOnLevel;
            this.lblPartialOffLvl.Text = StringResources.ConfigResources.PartialOffLevel;
            this.btnLocate.Text = StringResources.ConfigResources.Locate;
            this.btnSave.Text = StringResources.CommonResources.OK;
            this.btnCancel.Text = StringResources.CommonResources.Cancel;
            // Caps the description length in the text box itself, so CopyEditsToOccSensor never
            // sees a longer entry.
            this.tbDescription.MaxLength = 50;
            this.lblArea.Text = StringResources.ConfigResources.Area + ": ";
            // With no current area the label shows only the prefix, for example "Area: ".
            if (ConfigurationMgr.CurrentArea != null)
            {
                this.lblArea.Text += (ConfigurationMgr.CurrentArea.Description);
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the OccupancySensor.
        /// </summary>
        /// <value>The OccupancySensor.</value>
        internal OccSensor OccSensor { get; set; }
        #endregion

        #region Event Handling Methods

        #region AreaOccSensorDetailForm_Load
        private void AreaOccSensorDetailForm_Load(object sender, EventArgs e)
        {
            // Builds the heading from the sensor's address. For example, NodeId 5 and Port 2 give
            // "0:5 Port 2 " followed by the resource text.
            this.lblOccsensorDetail.Text = "0:" + OccSensor.NodeId +
                " Port " + OccSensor.Port +" "+ StringResources.ConfigResources.OccSensorDetails;
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetInitialLevelPercentageItems())
            {
                this.domainUpDownInitialLevel.Items.Add(item);
            }
            if (Project.Current.isPartialOnOffAvailable)
            {
                foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetPartialOnOffLevelPercentageItems())
                {
                    // The same item objects are added to both partial-level lists, so both
                    // controls offer identical choices.
                    this.domainUpDownPartialOnLvl.Items.Add(item);
                    this.domainUpDownPartialOffLvl.Items.Add(item);
                }
            }
            else
            {
                // When partial on/off is unavailable, the two controls stay empty and hidden.
                // PopulateData and CopyEditsToOccSensor skip them under the same project flag.
                this.domainUpDownPartialOnLvl.Visible = false;
                this.domainUpDownPartialOffLvl.Visible = false;
                this.lblPartialOnLvl.Visible = false;
                this.lblPartialOffLvl.Visible = false;
            }

            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetDelays())
            {
                this.domainUpDownDelay.Items.Add(item);
            }          

            // Runs only after every list is filled, because PopulateData selects items by index.
            PopulateData();
        }
        #endregion

        #region PopulateData()
        // Populate form
        private void PopulateData()
        {
            // Populate numericUpDownId with Id
            this.numericUpDownId.Value = OccSensor.UserDefinedId ?? 1;
            this.tbDescription.Text = OccSensor.Description;
            // The delay list is indexed in reverse. Delay 10 selects index 244, and a null Delay
            // selects index 254. DomainUpDown throws if the computed index is past the end of its
            // items.
            this.domainUpDownDelay.SelectedIndex = OccSensor.Delay == null ? 254 : 254 - OccSensor.Delay.Value;

            //set initiallevel idx, combox items
            if (OccSensor.InitialLevel > 100 || OccSensor.InitialLevel < 1)
            {
                // An initial level outside 1..100 is reset to 50 on the sensor object itself, not
                // only in the control, so a later save stores 50.
                OccSensor.InitialLevel = 50;
            }
            // Also reversed: level 100 selects index 0, 50 selects 50, and 1 selects 99.
            this.domainUpDownInitialLevel.SelectedIndex  = 100 - OccSensor.InitialLevel;
            if (Project.Current.isPartialOnOffAvailable)
            {
                // Partial levels map as 50 minus the level. Level 50 selects index 0, and level 20
                // selects 30.
                this.domainUpDownPartialOnLvl.SelectedIndex = 50 - OccSensor.PartialOnLevel;
                this.domainUpDownPartialOffLvl.SelectedIndex = 50 - OccSensor.PartialOffLevel;
            }

            // Populate relays and groups
            List<IEntityListItem> sourceList = new List<IEntityListItem>();
            // Rows are ordered as relays, then DRC relays, then groups. The add/delete entry goes
            // last and acts as the row that opens the assignment form.
            foreach (Relay item in OccSensor.Relays.Values)
                sourceList.Add(item);
            foreach (DRCRelay item in OccSensor.DRCRelays.Values)
                sourceList.Add(item);
            foreach (Group item in OccSensor.Groups.Values)
                sourceList.Add(item);
            // Add AddDel Entity
            sourceList.Add(new AddDelEntityListItem());
            // Mono reads a List's item type from its first item, an array's from its element type.
            this.bindingSourceRelaysGroups.DataSource = sourceList.ToArray();

            // Create a DataGridTableStyle. 
            DataGridTableStyle ts1 = new DataGridTableStyle();
            // The grid applies a table style only when its mapping name matches the name of the
            // bound list. Otherwise it shows default columns instead of the single description
            // column.
            ts1.MappingName = "IEntityListItem";
            DataGridTextBoxColumn descColumn =
                new DataGridTextBoxColumn();
            descColumn.MappingName = "Description";
            descColumn.HeaderText = StringResources.ConfigResources.RelayGroup;
            descColumn.Width = 235;

            // Add columns to the DataGridTableStyle.
            ts1.GridColumnStyles.Add(descColumn);

            // PopulateData runs on every activation, so existing styles are cleared first to keep
            // them from piling up.
            this.dgRelays.TableStyles.Clear();
            this.dgRelays.TableStyles.Add(ts1);
            // Fits the columns to the grid's current width. The Resize handler repeats this step.
            ConfigurationMgrLocal.resizeDataGridCols(dgRelays, false);
        }
        #endregion

        /// <summary>
        /// Copies the values edited on the form into OccSensor.
        /// </summary>
        private void CopyEditsToOccSensor()
        {
            // Reads the items at the selected indexes. An index of -1 or past the end throws here,
            // before the sensor is changed.
            HandheldUpDownItem delayItem = (HandheldUpDownItem)
                this.domainUpDownDelay.Items[this.domainUpDownDelay.SelectedIndex];
            HandheldUpDownItem initialLevelItem = (HandheldUpDownItem)
                   this.domainUpDownInitialLevel.Items[this.domainUpDownInitialLevel.SelectedIndex];
            // The Id control is limited to 1..1000 in the designer, which fits in Int16.
            OccSensor.UserDefinedId = Convert.ToInt16(this.numericUpDownId.Value);
            OccSensor.Description = this.tbDescription.Text.Trim();
            // ShortKey of the selected item becomes the stored value. Convert.ToByte throws
            // OverflowException for keys outside 0..255.
            OccSensor.InitialLevel = Convert.ToByte(initialLevelItem.ShortKey);
            OccSensor.Delay = Convert.ToByte(delayItem.ShortKey);
            if (Project.Current.isPartialOnOffAvailable)
            {
                HandheldUpDownItem partOnLevelItem = (HandheldUpDownItem)
                    this.domainUpDownPartialOnLvl.Items[this.domainUpDownPartialOnLvl.SelectedIndex];
                HandheldUpDownItem partOffLevelItem = (HandheldUpDownItem)
                       this.domainUpDownPartialOffLvl.Items[this.domainUpDownPartialOffLvl.SelectedIndex];
                OccSensor.PartialOnLevel = Convert.ToByte(partOnLevelItem.ShortKey);
                OccSensor.PartialOffLevel = Convert.ToByte(partOffLevelItem.ShortKey);
            }
        }

        #region BtnSave_Click
        private void BtnSave_Click(object sender, EventArgs e)
        {
            // Runs before the try block. If sending fails, the sensor object still holds the
            // edits, and the form stays open so the user can retry.
            CopyEditsToOccSensor();

            try
            {
                // The save runs under the base form's progress helper. Only
                // LumaCANMessageLostException is handled here; any other exception leaves this
                // method.
                ProcessWithIndeterminateProgress(delegate
                {
                    OccSensor.Save();
                });
            }
            catch (LumaCANMessageLostException)
            {
                // Positions the message box over this form before it is shown.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), String.Empty, MessageBoxButtons.OK,
                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            
            // The form closes only after a successful save.
            this.Close();
        }
        #endregion

        #region BtnCancel_Click
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        #region DgRelays_Click
        private void DgRelays_Click(object sender, EventArgs e)
        {
            // Only the add/delete row opens the assignment form. Clicking a relay or group row
            // does nothing.
            if (bindingSourceRelaysGroups.Current is AddDelEntityListItem)
            {
                // Edits are copied first because the form repopulates from the sensor when it
                // regains activation, which would discard unsaved control values.
                CopyEditsToOccSensor();
                AvailableAssignedForm form = new AvailableAssignedForm();
                // The assignment form gets the same sensor object, so assignments it makes appear
                // in this grid on return.
                form.AreaForDevice = ConfigurationMgr.CurrentArea;
                form.Device = OccSensor;
                
                openNewForm(this, form);
            }
        }
        #endregion

        #region AreaOccSensorDetailForm_GotFocus
        private void AreaOccSensorDetailForm_GotFocus(object sender, EventArgs e)
        {
            // Reloads every control from the sensor, overwriting unsaved edits that were not
            // copied by CopyEditsToOccSensor.
            PopulateData();
        }
        #endregion

        #region BtnLocate_Click
        private void BtnLocate_Click(object sender, EventArgs e)
        {

        }
        #endregion
        #endregion

        #endregion

        #region IDisposable support
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's components only on an explicit dispose, not from the
            // finalizer path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Designer
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.lblDelay = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblOccsensorDetail = new System.Windows.Forms.Label();
            this.domainUpDownDelay = new System.Windows.Forms.DomainUpDown();
            this.numericUpDownId = new System.Windows.Forms.NumericUpDown();
            this.lblId = new System.Windows.Forms.Label();
            this.bindingSourceRelaysGroups = new System.Windows.Forms.BindingSource(this.components);
            this.dgRelays = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnLocate = new System.Windows.Forms.Button();
            this.lblInitialDimLevel = new System.Windows.Forms.Label();
            this.domainUpDownInitialLevel = new System.Windows.Forms.DomainUpDown();
            this.lblArea = new System.Windows.Forms.Label();
            this.lblMessage = new System.Windows.Forms.Label();
            this.domainUpDownPartialOnLvl = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownPartialOffLvl = new System.Windows.Forms.DomainUpDown();
            this.lblPartialOnLvl = new System.Windows.Forms.Label();
            this.lblPartialOffLvl = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysGroups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).BeginInit();
            this.SuspendLayout();
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(22, 286);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(77, 20);
            this.lblDescription.TabIndex = 15;
            this.lblDescription.Text = "Description";
            this.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(114, 283);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(229, 39);
            this.tbDescription.TabIndex = 5;
            this.tbDescription.Text = "test occ sensor";
            // 
            // lblDelay
            // 
            this.lblDelay.Location = new System.Drawing.Point(235, 202);
            this.lblDelay.Name = "lblDelay";
            this.lblDelay.Size = new System.Drawing.Size(70, 20);
            this.lblDelay.TabIndex = 14;
            this.lblDelay.Text = "Delay";
            this.lblDelay.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(266, 482);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 8;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(326, 482);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblOccsensorDetail
            // 
            this.lblOccsensorDetail.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top));
            this.lblOccsensorDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblOccsensorDetail.Location = new System.Drawing.Point(134, 110);
            this.lblOccsensorDetail.Name = "lblOccsensorDetail";
            this.lblOccsensorDetail.Size = new System.Drawing.Size(342, 27);
            this.lblOccsensorDetail.TabIndex = 13;
            this.lblOccsensorDetail.Text = "Occupancy Sensor Detail";
            // 
            // domainUpDownDelay
            // 
            this.domainUpDownDelay.Location = new System.Drawing.Point(307, 202);
            this.domainUpDownDelay.Name = "domainUpDownDelay";
            this.domainUpDownDelay.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownDelay.TabIndex = 3;
            this.domainUpDownDelay.TextChanged += new System.EventHandler(this.domainUpDownDelay_TextChanged);
            this.domainUpDownDelay.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownDelay_Validating);
            // 
            // numericUpDownId
            // 
            this.numericUpDownId.Location = new System.Drawing.Point(306, 178);
            this.numericUpDownId.Maximum = new decimal(new int[] {
            1000,
            0,
            0,
            0});
            this.numericUpDownId.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numericUpDownId.Name = "numericUpDownId";
            this.numericUpDownId.Size = new System.Drawing.Size(80, 20);
            this.numericUpDownId.TabIndex = 1;
            this.numericUpDownId.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lblId
            // 
            this.lblId.Location = new System.Drawing.Point(250, 182);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(55, 20);
            this.lblId.TabIndex = 12;
            this.lblId.Text = "Id";
            this.lblId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // dgRelays
            // 
            this.dgRelays.AllowNavigation = false;
            this.dgRelays.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgRelays.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgRelays.CaptionVisible = false;
            this.dgRelays.DataMember = "";
            this.dgRelays.DataSource = this.bindingSourceRelaysGroups;
            this.dgRelays.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgRelays.Location = new System.Drawing.Point(115, 328);
            this.dgRelays.Name = "dgRelays";
            this.dgRelays.ReadOnly = true;
            this.dgRelays.Size = new System.Drawing.Size(272, 143);
            this.dgRelays.TabIndex = 6;
            this.dgRelays.Resize += new System.EventHandler(this.dgRelays_Resize);
            this.dgRelays.Click += new System.EventHandler(this.DgRelays_Click);
            // 
            // btnLocate
            // 
            this.btnLocate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLocate.Enabled = false;
            this.btnLocate.Location = new System.Drawing.Point(206, 482);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(60, 20);
            this.btnLocate.TabIndex = 7;
            this.btnLocate.Text = "Locate";
            this.btnLocate.Visible = false;
            this.btnLocate.Click += new System.EventHandler(this.BtnLocate_Click);
            // 
            // lblInitialDimLevel
            // 
            this.lblInitialDimLevel.Location = new System.Drawing.Point(3, 184);
            this.lblInitialDimLevel.Name = "lblInitialDimLevel";
            this.lblInitialDimLevel.Size = new System.Drawing.Size(109, 18);
            this.lblInitialDimLevel.TabIndex = 11;
            this.lblInitialDimLevel.Text = "Initial Dimming Level";
            // 
            // domainUpDownInitialLevel
            // 
            this.domainUpDownInitialLevel.Location = new System.Drawing.Point(114, 182);
            this.domainUpDownInitialLevel.Name = "domainUpDownInitialLevel";
            this.domainUpDownInitialLevel.Size = new System.Drawing.Size(67, 20);
            this.domainUpDownInitialLevel.TabIndex = 0;
            this.domainUpDownInitialLevel.Text = "50%";
            this.domainUpDownInitialLevel.TextChanged += new System.EventHandler(this.domainUpDownInitialLevel_TextChanged);
            this.domainUpDownInitialLevel.GotFocus += new System.EventHandler(this.domainUpDownInitialLevel_GotFocus);
            this.domainUpDownInitialLevel.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownInitialLevel_Validating);
            this.domainUpDownInitialLevel.LostFocus += new System.EventHandler(this.domainUpDownInitialLevel_LostFocus);
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblArea.Location = new System.Drawing.Point(31, 152);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(312, 14);
            this.lblArea.TabIndex = 10;
            this.lblArea.Text = "Area: ";
            // 
            // lblMessage
            // 
            this.lblMessage.ForeColor = System.Drawing.Color.Red;
            this.lblMessage.Location = new System.Drawing.Point(112, 253);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(247, 18);
            this.lblMessage.TabIndex = 9;
            this.lblMessage.Text = "This setting applies to non-Daylight Harvesting";
            this.lblMessage.Visible = false;
            // 
            // domainUpDownPartialOnLvl
            // 
            this.domainUpDownPartialOnLvl.Location = new System.Drawing.Point(114, 206);
            this.domainUpDownPartialOnLvl.Name = "domainUpDownPartialOnLvl";
            this.domainUpDownPartialOnLvl.Size = new System.Drawing.Size(67, 20);
            this.domainUpDownPartialOnLvl.TabIndex = 2;
            this.domainUpDownPartialOnLvl.Text = "50%";
            this.domainUpDownPartialOnLvl.TextChanged += new System.EventHandler(this.domainUpDownPartialOnLvl_TextChanged);
            this.domainUpDownPartialOnLvl.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPartialOnLvl_Validating);
            this.domainUpDownPartialOnLvl.Leave += new System.EventHandler(this.domainUpDownPartialOnLvl_Leave);
            this.domainUpDownPartialOnLvl.Enter += new System.EventHandler(this.domainUpDownPartialOnLvl_Enter);
            // 
            // domainUpDownPartialOffLvl
            // 
            this.domainUpDownPartialOffLvl.Location = new System.Drawing.Point(114, 230);
            this.domainUpDownPartialOffLvl.Name = "domainUpDownPartialOffLvl";
            this.domainUpDownPartialOffLvl.Size = new System.Drawing.Size(67, 20);
            this.domainUpDownPartialOffLvl.TabIndex = 4;
            this.domainUpDownPartialOffLvl.Text = "50%";
            this.domainUpDownPartialOffLvl.TextChanged += new System.EventHandler(this.domainUpDownPartialOffLvl_TextChanged);
            this.domainUpDownPartialOffLvl.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPartialOffLvl_Validating);
            this.domainUpDownPartialOffLvl.Leave += new System.EventHandler(this.domainUpDownPartialOffLvl_Leave);
            this.domainUpDownPartialOffLvl.Enter += new System.EventHandler(this.domainUpDownPartialOffLvl_Enter);
            // 
            // lblPartialOnLvl
            // 
            this.lblPartialOnLvl.Location = new System.Drawing.Point(20, 208);
            this.lblPartialOnLvl.Name = "lblPartialOnLvl";
            this.lblPartialOnLvl.Size = new System.Drawing.Size(87, 18);
            this.lblPartialOnLvl.TabIndex = 18;
            this.lblPartialOnLvl.Text = "Partial On Level";
            // 
            // lblPartialOffLvl
            // 
            this.lblPartialOffLvl.Location = new System.Drawing.Point(20, 232);
            this.lblPartialOffLvl.Name = "lblPartialOffLvl";
            this.lblPartialOffLvl.Size = new System.Drawing.Size(87, 18);
            this.lblPartialOffLvl.TabIndex = 19;
            this.lblPartialOffLvl.Text = "Partial Off Level";
            // 
            // AreaOccSensorDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblPartialOffLvl);
            this.Controls.Add(this.lblPartialOnLvl);
            this.Controls.Add(this.domainUpDownPartialOffLvl);
            this.Controls.Add(this.domainUpDownPartialOnLvl);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.numericUpDownId);
            this.Controls.Add(this.lblDelay);
            this.Controls.Add(this.domainUpDownInitialLevel);
            this.Controls.Add(this.btnLocate);
            this.Controls.Add(this.lblInitialDimLevel);
            this.Controls.Add(this.lblId);
            this.Controls.Add(this.dgRelays);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.domainUpDownDelay);
            this.Controls.Add(this.lblOccsensorDetail);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.btnSave);
            this.Font = new System.Drawing.Font("Arial", 8F);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaOccSensorDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaOccSensorDetailForm_Load);
            this.Activated += new System.EventHandler(this.AreaOccSensorDetailForm_Activated);
            this.GotFocus += new System.EventHandler(this.AreaOccSensorDetailForm_GotFocus);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AreaOccSensorDetailForm_FormClosing);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.lblOccsensorDetail, 0);
            this.Controls.SetChildIndex(this.domainUpDownDelay, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.dgRelays, 0);
            this.Controls.SetChildIndex(this.lblId, 0);
            this.Controls.SetChildIndex(this.lblInitialDimLevel, 0);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.domainUpDownInitialLevel, 0);
            this.Controls.SetChildIndex(this.lblDelay, 0);
            this.Controls.SetChildIndex(this.numericUpDownId, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.lblMessage, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.domainUpDownPartialOnLvl, 0);
            this.Controls.SetChildIndex(this.domainUpDownPartialOffLvl, 0);
            this.Controls.SetChildIndex(this.lblPartialOnLvl, 0);
            this.Controls.SetChildIndex(this.lblPartialOffLvl, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysGroups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        /// <summary>
        /// Keeps the description column fitted when the anchored grid grows or shrinks with the
        /// form.
        /// </summary>
        private void dgRelays_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(this.dgRelays, false);
        }

        private void AreaOccSensorDetailForm_Activated(object sender, EventArgs e)
        {
            // Fires again each time the form returns to the front, for example after the
            // assignment form closes, and refreshes the relay and group list.
            PopulateData();
        }

        private void AreaOccSensorDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Clears any cancel request so closing always goes ahead.
            e.Cancel = false;
        }

        private void domainUpDownInitialLevel_Validating(object sender, CancelEventArgs e)
        {
            // Checks only text changed since the last success. Setting SelectedIndex in
            // PopulateData can also raise TextChanged and set the flag.
            if (this.isdomainUpDownInitialLevelChanged)
            {
                // A false result cancels validation and keeps focus in the control. The message
                // ends with 100, the upper bound of this list.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown((DomainUpDown)sender,
                    StringResources.ConfigResources.InvalidPercentage + " 100");
                // The flag is cleared only on success, so a rejected entry is checked again on the
                // next attempt to leave.
                if (e.Cancel == false)
                {
                    this.isdomainUpDownInitialLevelChanged = false;
                }
            }
        }

        private void domainUpDownInitialLevel_TextChanged(object sender, EventArgs e)
        {
            this.isdomainUpDownInitialLevelChanged = true;
        }

        private void domainUpDownDelay_Validating(object sender, CancelEventArgs e)
        {
            if (this.isDomainUpDownDelayChanged)
            {
                // Same pattern as the initial level, with 127 appended to the invalid-value
                // message.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown((DomainUpDown)sender,
                    StringResources.ConfigResources.InvalidValue + " 127");
                if (e.Cancel == false)
                {
                    this.isDomainUpDownDelayChanged = false;
                }
            }
        }

        private void domainUpDownDelay_TextChanged(object sender, EventArgs e)
        {
            this.isDomainUpDownDelayChanged = true;
        }

        private void domainUpDownInitialLevel_GotFocus(object sender, EventArgs e)
        {
            // The message label is shared as a hint line by the initial-level and both
            // partial-level controls. Each control shows its own text on entry and hides the label
            // on exit.
            this.lblMessage.Text = StringResources.ConfigResources.InitialDimmingLevelInstruct;
            this.lblMessage.Visible = true;
        }
        private void domainUpDownInitialLevel_LostFocus(object sender, EventArgs e)
        {
            this.lblMessage.Visible = false;
        }

        private void domainUpDownPartialOnLvl_Enter(object sender, EventArgs e)
        {
            // The two partial-level controls use Enter and Leave, while the initial level uses
            // GotFocus and LostFocus. Both pairs show and hide the same label.
            this.lblMessage.Text = "Percent of max level";
            this.lblMessage.Visible = true;
        }

        private void domainUpDownPartialOnLvl_Leave(object sender, EventArgs e)
        {
            this.lblMessage.Visible = false;
        }

        private void domainUpDownPartialOffLvl_Enter(object sender, EventArgs e)
        {
            this.lblMessage.Text = "Percent of max level";
            this.lblMessage.Visible = true;
        }

        private void domainUpDownPartialOffLvl_Leave(object sender, EventArgs e)
        {
            this.lblMessage.Visible = false;
        }

        private void domainUpDownPartialOnLvl_TextChanged(object sender, EventArgs e)
        {
            this.isdomainUpDownPartialOnLvlChanged = true;
        }

        private void domainUpDownPartialOffLvl_TextChanged(object sender, EventArgs e)
        {
            this.isdomainUpDownPartialOffLvlChanged = true;
        }

        private void domainUpDownPartialOffLvl_Validating(object sender, CancelEventArgs e)
        {
            if (this.isdomainUpDownPartialOffLvlChanged)
            {
                // Both partial-level checks append 50, matching the 50-minus-level index mapping
                // in PopulateData.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown((DomainUpDown)sender,
                    StringResources.ConfigResources.InvalidPercentage + " 50");
                if (e.Cancel == false)
                {
                    this.isdomainUpDownPartialOffLvlChanged = false;
                }
            }
        }

        private void domainUpDownPartialOnLvl_Validating(object sender, CancelEventArgs e)
        {
            if (this.isdomainUpDownPartialOnLvlChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown((DomainUpDown)sender,
                    StringResources.ConfigResources.InvalidPercentage + " 50");
                if (e.Cancel == false)
                {
                    // Cleared after a successful check, so leaving the control again without new
                    // typing skips validation.
                    this.isdomainUpDownPartialOnLvlChanged = false;
                }
            }
        }
    }
    #endregion
}
