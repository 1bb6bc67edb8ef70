/*
 * Shows and edits one Photocell's settings in a dialog. The caller must assign Photocell before
 * the form loads. Load fills the controls from it: trigger-point photocells get the off-delay
 * field, other types get the daylight-harvesting control, and closed-loop photocells also get a
 * Demand Response tab of three strategy targets when the current project supports it. Save copies
 * the selections back into the same Photocell, persists it under a progress indicator and closes.
 * Cancel, Escape or Home instead sends a time stamp to the device if the photocell is marked
 * modified.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.UserControls;
using System.Collections.Generic;

namespace PCconfigToolApp.UI.Configuring.Areas
{
	/// <summary>
	/// Photocell detail
	/// </summary>
	public class AreaPhotocellDetailForm : PCconfigToolBaseForm
	{
		#region vars and props

        private System.ComponentModel.IContainer components;
        private Label lblPhotocell;
        private Label lblId;
        private Label lblDescription;
        private UI.Base.PCconfigToolBaseTextBox tbDescription;
        private Button btnSave;
        private Button btnCancel;
        private System.Windows.Forms.DomainUpDown domainUpDownOffDelayTime;
        private Label lblOffDelayTime;
        private Button btnLocate;
        private Button btnZones;
        private Label lblType;
        private DaylightHarvestingSettingsUC daylightHarvestingSettingsUC;
        private Label lblArea;
        private TabPage tabDetails;
        private TabControl tabControl1;
        private TabPage tabDemandResponse;
        private Label lblPhotoTarget;
        private Label label1;
        private DomainUpDown domainUpDownPhotoTargetS3;
        private Label lbl3S3;
        private DomainUpDown domainUpDownPhotoTargetS2;
        private Label lbl3S2;
        private DomainUpDown domainUpDownPhotoTargetS1;
        private Label lbl3S1;
        private UI.Base.PCconfigToolBaseCheckBox chkUseSystemDefaults;
        
		#endregion

		protected override void Dispose(bool disposing)
		{
			// Releases the designer container's components only on an explicit dispose, then lets
			// the base form release its own resources.
			if (disposing && components != null) { components.Dispose(); }
            base.Dispose(disposing);
		}

        /// <summary>
        /// Lays out the dialog and wires every event handler. The Cancel button has
        /// CausesValidation off so it can be clicked while an up-down holds text that fails
        /// validation. Locate starts hidden and disabled.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPhotocell = new System.Windows.Forms.Label();
            this.lblId = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.domainUpDownOffDelayTime = new System.Windows.Forms.DomainUpDown();
            this.lblOffDelayTime = new System.Windows.Forms.Label();
            this.btnLocate = new System.Windows.Forms.Button();
            this.btnZones = new System.Windows.Forms.Button();
            this.lblType = new System.Windows.Forms.Label();
            this.daylightHarvestingSettingsUC = new PCconfigToolApp.UI.UserControls.DaylightHarvestingSettingsUC();
            this.lblArea = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabDetails = new System.Windows.Forms.TabPage();
            this.tabDemandResponse = new System.Windows.Forms.TabPage();
            this.chkUseSystemDefaults = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            this.domainUpDownPhotoTargetS3 = new System.Windows.Forms.DomainUpDown();
            this.lbl3S3 = new System.Windows.Forms.Label();
            this.domainUpDownPhotoTargetS2 = new System.Windows.Forms.DomainUpDown();
            this.lbl3S2 = new System.Windows.Forms.Label();
            this.domainUpDownPhotoTargetS1 = new System.Windows.Forms.DomainUpDown();
            this.lbl3S1 = new System.Windows.Forms.Label();
            this.lblPhotoTarget = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabDetails.SuspendLayout();
            this.tabDemandResponse.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblPhotocell
            // 
            this.lblPhotocell.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblPhotocell.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblPhotocell.Location = new System.Drawing.Point(146, 114);
            this.lblPhotocell.Name = "lblPhotocell";
            this.lblPhotocell.Size = new System.Drawing.Size(281, 23);
            this.lblPhotocell.TabIndex = 13;
            this.lblPhotocell.Text = "Photocell Detail";
            // 
            // lblId
            // 
            this.lblId.Location = new System.Drawing.Point(41, 140);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(86, 20);
            this.lblId.TabIndex = 12;
            this.lblId.Text = "Id: 23";
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(80, 53);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(81, 20);
            this.lblDescription.TabIndex = 11;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(166, 53);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(213, 40);
            this.tbDescription.TabIndex = 0;
            this.tbDescription.Text = "test photocell";
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSave.Location = new System.Drawing.Point(306, 482);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 5;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(366, 482);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // domainUpDownOffDelayTime
            // 
            this.domainUpDownOffDelayTime.Location = new System.Drawing.Point(166, 109);
            this.domainUpDownOffDelayTime.Name = "domainUpDownOffDelayTime";
            this.domainUpDownOffDelayTime.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownOffDelayTime.TabIndex = 2;
            this.domainUpDownOffDelayTime.TextChanged += new System.EventHandler(this.domainUpDownOffDelayTime_TextChanged);
            this.domainUpDownOffDelayTime.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownOffDelayTime_Validating);
            // 
            // lblOffDelayTime
            // 
            this.lblOffDelayTime.Location = new System.Drawing.Point(102, 109);
            this.lblOffDelayTime.Name = "lblOffDelayTime";
            this.lblOffDelayTime.Size = new System.Drawing.Size(52, 20);
            this.lblOffDelayTime.TabIndex = 14;
            this.lblOffDelayTime.Text = "Delay";
            // 
            // btnLocate
            // 
            this.btnLocate.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnLocate.Enabled = false;
            this.btnLocate.Location = new System.Drawing.Point(246, 482);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(60, 20);
            this.btnLocate.TabIndex = 4;
            this.btnLocate.Text = "Locate";
            this.btnLocate.Visible = false;
            this.btnLocate.Click += new System.EventHandler(this.BtnLocate_Click);
            // 
            // btnZones
            // 
            this.btnZones.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnZones.Location = new System.Drawing.Point(186, 482);
            this.btnZones.Name = "btnZones";
            this.btnZones.Size = new System.Drawing.Size(60, 20);
            this.btnZones.TabIndex = 3;
            this.btnZones.Text = "Zones";
            this.btnZones.Click += new System.EventHandler(this.BtnZones_Click);
            // 
            // lblType
            // 
            this.lblType.Location = new System.Drawing.Point(6, 37);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(299, 16);
            this.lblType.TabIndex = 10;
            this.lblType.Text = "Type: Closed Loop Photocell";
            // 
            // daylightHarvestingSettingsUC
            // 
            this.daylightHarvestingSettingsUC.BackColor = System.Drawing.Color.Silver;
            this.daylightHarvestingSettingsUC.guardChanged = false;
            this.daylightHarvestingSettingsUC.Location = new System.Drawing.Point(82, 119);
            this.daylightHarvestingSettingsUC.Name = "daylightHarvestingSettingsUC";
            this.daylightHarvestingSettingsUC.Size = new System.Drawing.Size(300, 120);
            this.daylightHarvestingSettingsUC.TabIndex = 1;
            this.daylightHarvestingSettingsUC.TargetLevelChanged = false;
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblArea.Location = new System.Drawing.Point(3, 14);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(299, 14);
            this.lblArea.TabIndex = 9;
            this.lblArea.Text = "Area: ";
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabDetails);
            this.tabControl1.Controls.Add(this.tabDemandResponse);
            this.tabControl1.Location = new System.Drawing.Point(40, 164);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(473, 299);
            this.tabControl1.TabIndex = 15;
            // 
            // tabDetails
            // 
            this.tabDetails.Controls.Add(this.lblArea);
            this.tabDetails.Controls.Add(this.lblType);
            this.tabDetails.Controls.Add(this.lblDescription);
            this.tabDetails.Controls.Add(this.domainUpDownOffDelayTime);
            this.tabDetails.Controls.Add(this.tbDescription);
            this.tabDetails.Controls.Add(this.lblOffDelayTime);
            this.tabDetails.Controls.Add(this.daylightHarvestingSettingsUC);
            this.tabDetails.Location = new System.Drawing.Point(4, 22);
            this.tabDetails.Name = "tabDetails";
            this.tabDetails.Padding = new System.Windows.Forms.Padding(3);
            this.tabDetails.Size = new System.Drawing.Size(465, 273);
            this.tabDetails.TabIndex = 0;
            this.tabDetails.Text = "Details";
            this.tabDetails.UseVisualStyleBackColor = true;
            // 
            // tabDemandResponse
            // 
            this.tabDemandResponse.Controls.Add(this.chkUseSystemDefaults);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS3);
            this.tabDemandResponse.Controls.Add(this.lbl3S3);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS2);
            this.tabDemandResponse.Controls.Add(this.lbl3S2);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS1);
            this.tabDemandResponse.Controls.Add(this.lbl3S1);
            this.tabDemandResponse.Controls.Add(this.lblPhotoTarget);
            this.tabDemandResponse.Location = new System.Drawing.Point(4, 22);
            this.tabDemandResponse.Name = "tabDemandResponse";
            this.tabDemandResponse.Padding = new System.Windows.Forms.Padding(3);
            this.tabDemandResponse.Size = new System.Drawing.Size(465, 273);
            this.tabDemandResponse.TabIndex = 1;
            this.tabDemandResponse.Text = "Demand Response";
            this.tabDemandResponse.UseVisualStyleBackColor = true;
            // 
            // chkUseSystemDefaults
            // 
            this.chkUseSystemDefaults.AutoSize = true;
            this.chkUseSystemDefaults.Location = new System.Drawing.Point(92, 79);
            this.chkUseSystemDefaults.Name = "chkUseSystemDefaults";
            this.chkUseSystemDefaults.Size = new System.Drawing.Size(124, 17);
            this.chkUseSystemDefaults.TabIndex = 1;
            this.chkUseSystemDefaults.Text = "Use System Defaults";
            this.chkUseSystemDefaults.UseVisualStyleBackColor = true;
            this.chkUseSystemDefaults.CheckedChanged += new System.EventHandler(this.chkUseSystemDefaults_CheckedChanged);
            // 
            // domainUpDownPhotoTargetS3
            // 
            this.domainUpDownPhotoTargetS3.Location = new System.Drawing.Point(134, 174);
            this.domainUpDownPhotoTargetS3.Name = "domainUpDownPhotoTargetS3";
            this.domainUpDownPhotoTargetS3.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS3.TabIndex = 4;
            this.domainUpDownPhotoTargetS3.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS3_TextChanged);
            this.domainUpDownPhotoTargetS3.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS3_Validating);
            // 
            // lbl3S3
            // 
            this.lbl3S3.Location = new System.Drawing.Point(103, 176);
            this.lbl3S3.Name = "lbl3S3";
            this.lbl3S3.Size = new System.Drawing.Size(24, 20);
            this.lbl3S3.TabIndex = 27;
            this.lbl3S3.Text = "S3";
            this.lbl3S3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownPhotoTargetS2
            // 
            this.domainUpDownPhotoTargetS2.Location = new System.Drawing.Point(134, 142);
            this.domainUpDownPhotoTargetS2.Name = "domainUpDownPhotoTargetS2";
            this.domainUpDownPhotoTargetS2.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS2.TabIndex = 3;
            this.domainUpDownPhotoTargetS2.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS2_TextChanged);
            this.domainUpDownPhotoTargetS2.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS2_Validating);
            // 
            // lbl3S2
            // 
            this.lbl3S2.Location = new System.Drawing.Point(103, 144);
            this.lbl3S2.Name = "lbl3S2";
            this.lbl3S2.Size = new System.Drawing.Size(24, 20);
            this.lbl3S2.TabIndex = 24;
            this.lbl3S2.Text = "S2";
            this.lbl3S2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownPhotoTargetS1
            // 
            this.domainUpDownPhotoTargetS1.Location = new System.Drawing.Point(134, 111);
            this.domainUpDownPhotoTargetS1.Name = "domainUpDownPhotoTargetS1";
            this.domainUpDownPhotoTargetS1.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS1.TabIndex = 2;
            this.domainUpDownPhotoTargetS1.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS1_TextChanged);
            this.domainUpDownPhotoTargetS1.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS1_Validating);
            // 
            // lbl3S1
            // 
            this.lbl3S1.Location = new System.Drawing.Point(103, 113);
            this.lbl3S1.Name = "lbl3S1";
            this.lbl3S1.Size = new System.Drawing.Size(24, 20);
            this.lbl3S1.TabIndex = 3;
            this.lbl3S1.Text = "S1";
            this.lbl3S1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblPhotoTarget
            // 
            this.lblPhotoTarget.Location = new System.Drawing.Point(89, 47);
            this.lblPhotoTarget.Name = "lblPhotoTarget";
            this.lblPhotoTarget.Size = new System.Drawing.Size(216, 23);
            this.lblPhotoTarget.TabIndex = 0;
            this.lblPhotoTarget.Text = "Demand Response Target Level";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(59, 25);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(216, 23);
            this.label1.TabIndex = 25;
            this.label1.Text = "Demand Response Target Level";
            // 
            // AreaPhotocellDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblPhotocell);
            this.Controls.Add(this.btnZones);
            this.Controls.Add(this.lblId);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnLocate);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaPhotocellDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaPhotocellDetailForm_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AreaPhotocellDetailForm_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.AreaPhotocellDetailForm_KeyDown);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.tabControl1, 0);
            this.Controls.SetChildIndex(this.lblId, 0);
            this.Controls.SetChildIndex(this.btnZones, 0);
            this.Controls.SetChildIndex(this.lblPhotocell, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabDetails.ResumeLayout(false);
            this.tabDetails.PerformLayout();
            this.tabDemandResponse.ResumeLayout(false);
            this.tabDemandResponse.PerformLayout();
            this.ResumeLayout(false);
        }

        #region constructor / load

        /// <summary>
        /// Photocell detail
        /// </summary>
        public AreaPhotocellDetailForm()
		{
			// Localized texts are assigned after InitializeComponent so they replace the
			// placeholder texts set there.
			InitializeComponent();
			
			lblId.Text =  UI.StringResources.ConfigResources.Id;
			lblType.Text = UI.StringResources.CommonResources.Type;
			lblDescription.Text = UI.StringResources.CommonResources.Description;
            lblOffDelayTime.Text = UI.StringResources.ConfigResources.Delay;
            btnZones.Text = UI.StringResources.ConfigResources.Zones;
			btnLocate.Text = UI.StringResources.ConfigResources.Locate;
			btnSave.Text = UI.StringResources.CommonResources.OK;
			btnCancel.Text = UI.StringResources.CommonResources.Cancel;
            tabDetails.Text = UI.StringResources.ConfigResources.Details;
            tabDemandResponse.Text = UI.StringResources.ConfigResources.DemandResponse;

			// Caps the description at 50 characters.
			tbDescription.MaxLength = 50;

            lblArea.Text = UI.StringResources.ConfigResources.Area + ": ";
			// The area name is read once here, so the label shows whichever area is current when
			// the form is constructed.
			if (ConfigurationMgr.CurrentArea != null) { lblArea.Text += ConfigurationMgr.CurrentArea.Description; }
        }

        /// <summary>
        /// Must be set before Load runs, since Load and every handler dereference it without a null
        /// check.
        /// </summary>
        public Photocell Photocell { get; set; }

        /// <summary>
        /// Stays false during Load so that setting chkUseSystemDefaults.Checked there does not
        /// trigger populateLoadShedSettings through CheckedChanged; Load makes that call itself
        /// right after.
        /// </summary>
        private bool isLoaded = false;
		private void AreaPhotocellDetailForm_Load(object sender, EventArgs e)
		{
			// Builds a header such as "0:5 Port 2 ..." for NodeId 5 and Port 2.
			lblPhotocell.Text = "0:" + Photocell.NodeId + " Port " + Photocell.Port + " " + UI.StringResources.ConfigResources.PhotocellDetails;
            lblType.Text = UI.StringResources.CommonResources.Type + ": " + ConfigurationMgr.GetDeviceTypeDescription(Photocell.Type);
            
			PopulatePhotocell();

            // Tab index 1 is Demand Response, removed when the project lacks demand response or
            // the photocell is not closed-loop.
            if (!PCconfigToolApp.Entities.Project.currentProject.isDemandResponseAvailable
                || this.Photocell.Type != DeviceType.ClosedLoopPhotocell)
            {
                tabControl1.TabPages.RemoveAt(1);
            }
            else
            {
                //populate combobox
                List<HandheldUpDownItem> loadShedPhotoTargetPercents = ConfigurationMgrLocal.GetLoadShedPhotoTargetPercents();
                // The same item list feeds all three up-downs, so an index means the same
                // percentage in each.
                foreach (HandheldUpDownItem item in loadShedPhotoTargetPercents)
                {
                    domainUpDownPhotoTargetS1.Items.Add(item);
                    domainUpDownPhotoTargetS2.Items.Add(item);
                    domainUpDownPhotoTargetS3.Items.Add(item);
                }
                //populate usesystem checkbox
                bool useSystem = Photocell.globalPhotoTargetSettingsAreBeingUsed();
                chkUseSystemDefaults.Checked = useSystem;
                populateLoadShedSettings(useSystem);
            }

            isLoaded = true;
        }

        private void PopulatePhotocell()
		{
			// A null UserDefinedId leaves nothing after "Id:".
			lblId.Text = UI.StringResources.ConfigResources.Id + ":" + (Photocell.UserDefinedId != null ? Photocell.UserDefinedId.ToString() : string.Empty);
			tbDescription.Text = Photocell.Description;

			if (Photocell.Type == DeviceType.TriggerPointPhotocell)
			{
                this.daylightHarvestingSettingsUC.Visible = false;

                // Selects the delay whose ShortKey equals the stored OffDelay. If none matches, no
                // index is set here.
                int i = 0;
                foreach(HandheldUpDownItem delay in ConfigurationMgrLocal.GetDelays())
                {
                    this.domainUpDownOffDelayTime.Items.Add(delay);
                    if (delay.ShortKey == Photocell.OffDelay) 
                    { 
                        this.domainUpDownOffDelayTime.SelectedIndex = i;
                        // Setting SelectedIndex raises TextChanged, which sets the changed flag;
                        // clearing it keeps Validating from re-checking a value the code chose
                        // itself.
                        this.isDudOffDelayTimeChanged = false;
                    }
                    ++i;
                }
			}
			else
			{
                this.lblOffDelayTime.Visible = false;
                this.domainUpDownOffDelayTime.Visible = false;

                // Items run from speed 2 down, so index = 2 - speed; speed 2 gives index 0, speed
                // 0 gives index 2. With no stored speed, index 0 is used.
                daylightHarvestingSettingsUC.domainUpDownDHSpeed.SelectedIndex = Photocell.DaylightHarvestingSpeed.HasValue ? 2 - Photocell.DaylightHarvestingSpeed.Value : 0;
                // Index = 200 - guard band size; a size of 10 gives index 190, which is also the
                // index used when no size is stored.
                daylightHarvestingSettingsUC.domainUpDownGuard.SelectedIndex = Photocell.GuardBandSize.HasValue ? 200 - Photocell.GuardBandSize.Value : 190;
                daylightHarvestingSettingsUC.guardChanged = false;
                // Index 0 stands for avoid-flash on; off or no stored value selects index 1.
                daylightHarvestingSettingsUC.domainUpDownNoBlink.SelectedIndex = Photocell.AvoidFlashMode.HasValue ? (Photocell.AvoidFlashMode.Value ? 0 : 1) : 1;

                if (Photocell.Type == DeviceType.ClosedLoopPhotocell)
                {
                    daylightHarvestingSettingsUC.lblTargetLevel.Visible = true;
                    daylightHarvestingSettingsUC.domainUpDownTargetLevel.Visible = true;
                    btnZones.Text = UI.StringResources.ConfigResources.Relays;
                    // Index = 100 - target level; level 80 gives index 20, and no stored level
                    // selects index 0, the same slot as level 100.
                    daylightHarvestingSettingsUC.domainUpDownTargetLevel.SelectedIndex = Photocell.ClosedLoopTargetLevel.HasValue ? 100 - Photocell.ClosedLoopTargetLevel.Value : 0;
                    daylightHarvestingSettingsUC.TargetLevelChanged = false;
                }
            }
		}

		private void BtnSave_Click(object sender, EventArgs e)
		{
            // Every value read below comes from the current SelectedIndex of its up-down and is
            // cast to a byte from the item's ShortKey.
            Photocell.Description = this.tbDescription.Text;

            if (Photocell.Type == DeviceType.TriggerPointPhotocell)
            {
                HandheldUpDownItem offDelaySelectedItem = (HandheldUpDownItem)this.domainUpDownOffDelayTime.Items[this.domainUpDownOffDelayTime.SelectedIndex];
                Photocell.OffDelay = (Byte)offDelaySelectedItem.ShortKey;
            }
            else
            {
                HandheldUpDownItem dhSpeedSelectedItem = (HandheldUpDownItem)this.daylightHarvestingSettingsUC.domainUpDownDHSpeed.Items[this.daylightHarvestingSettingsUC.domainUpDownDHSpeed.SelectedIndex];
                Photocell.DaylightHarvestingSpeed = (Byte)dhSpeedSelectedItem.ShortKey;

                HandheldUpDownItem guardBandSelectedItem = (HandheldUpDownItem)this.daylightHarvestingSettingsUC.domainUpDownGuard.Items[this.daylightHarvestingSettingsUC.domainUpDownGuard.SelectedIndex];
                Photocell.GuardBandSize = (Byte)guardBandSelectedItem.ShortKey;

                HandheldUpDownItem daylightHarvestModeSelectedItem = (HandheldUpDownItem)this.daylightHarvestingSettingsUC.domainUpDownNoBlink.Items[this.daylightHarvestingSettingsUC.domainUpDownNoBlink.SelectedIndex];
                // Any non-zero ShortKey turns avoid-flash on, mirroring index 0 = on in
                // PopulatePhotocell.
                Photocell.AvoidFlashMode = daylightHarvestModeSelectedItem.ShortKey == 0 ? false : true;

                if (Photocell.Type == DeviceType.ClosedLoopPhotocell)
                {
                    HandheldUpDownItem closedLoopTargetLevelSelectedItem = (HandheldUpDownItem)this.daylightHarvestingSettingsUC.domainUpDownTargetLevel.Items[this.daylightHarvestingSettingsUC.domainUpDownTargetLevel.SelectedIndex];
                    Photocell.ClosedLoopTargetLevel = ((byte)closedLoopTargetLevelSelectedItem.ShortKey);
                    if (PCconfigToolApp.Entities.Project.currentProject.isDemandResponseAvailable)
                    {
                        HandheldUpDownItem dudPhotoTargetS1SelectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS1.Items[this.domainUpDownPhotoTargetS1.SelectedIndex];
                        Photocell.DemandResponsePhotoTargetStrategy1 = ((byte)dudPhotoTargetS1SelectedItem.ShortKey);
                        HandheldUpDownItem dudPhotoTargetS2SelectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS2.Items[this.domainUpDownPhotoTargetS2.SelectedIndex];
                        Photocell.DemandResponsePhotoTargetStrategy2 = ((byte)dudPhotoTargetS2SelectedItem.ShortKey);
                        HandheldUpDownItem dudPhotoTargetS3SelectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS3.Items[this.domainUpDownPhotoTargetS3.SelectedIndex];
                        Photocell.DemandResponsePhotoTargetStrategy3 = ((byte)dudPhotoTargetS3SelectedItem.ShortKey);
                        //settings
                        Photocell.useLocalSettings = !chkUseSystemDefaults.Checked;
                    }
                }

            }
            try
            {
                // Save and clearing IsModified run together inside the progress helper, so
                // IsModified stays set if Save throws.
                ProcessWithIndeterminateProgress(delegate()
                {
                    Photocell.Save();
                    Photocell.IsModified = false;
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                // A lost bus message shows an error and returns without closing, so the edited
                // values stay on screen for another try; other exceptions are not caught here.
                System.Windows.Forms.MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                return;
            }
            this.Close();
		}
		private void BtnCancel_Click(object sender, EventArgs e)
		{
            // A photocell flagged modified gets a time value written to its PhotocellDetails
            // config property before closing, and the flag is cleared so the write is sent once.
            if (Photocell.IsModified) 
            { 
                CommunicationMgr.WriteDeviceConfigValue(Photocell.Subnet, Photocell.NodeId, 0, Photocell.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.PhotocellDetails, CommunicationMgr.GetTimeBytes());  
                Photocell.IsModified = false; 
            }
			this.Close();
		}

		private void AreaPhotocellDetailForm_KeyDown(object sender, KeyEventArgs e)
		{
			// Escape or Home performs the same device write as Cancel but does not close the form
			// itself.
			if (e.KeyCode == Keys.Escape || e.KeyCode == Keys.Home)
			{
				// dismiss
                if (Photocell.IsModified) 
                { 
                    CommunicationMgr.WriteDeviceConfigValue(Photocell.Subnet, Photocell.NodeId, 0, Photocell.Port, PrinoNo.LumaCANTranslate.SystemConfigDBSubProps.PhotocellDetails, CommunicationMgr.GetTimeBytes());  
                    Photocell.IsModified = false; 
                }
			}
		}

		private void BtnLocate_Click(object sender, EventArgs e)
		{

		}

		private void BtnZones_Click(object sender, EventArgs e)
		{
            // The zone list form gets the same Photocell instance, so changes it makes are visible
            // here.
            AreaPhotocellZoneListForm form = new AreaPhotocellZoneListForm();
            form.Photocell = this.Photocell;
            openNewForm(this, form);
		}
        /// <summary>
        /// Set by TextChanged and cleared after a successful check, so only user-edited text is
        /// validated.
        /// </summary>
        bool isDudOffDelayTimeChanged = false;
        private void domainUpDownOffDelayTime_Validating(object sender, CancelEventArgs e)
        {
            if (this.isDudOffDelayTimeChanged)
            {
                // A failed check sets e.Cancel, which holds focus in the up-down until a valid
                // value is entered; the message appends 127 as the limit.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownOffDelayTime, UI.StringResources.ConfigResources.InvalidValue + " 127");
                if (!e.Cancel)
                    this.isDudOffDelayTimeChanged = false;
            }
        }

        private void domainUpDownOffDelayTime_TextChanged(object sender, EventArgs e)
        {
            this.isDudOffDelayTimeChanged = true;
        }
        private void domainUpDownPhotoTargetS3_TextChanged(object sender, EventArgs e)
        {
            this.isDudPhotoTargetS3Changed = true;
        }
        bool isDudPhotoTargetS3Changed = false;
        private void domainUpDownPhotoTargetS3_Validating(object sender, CancelEventArgs e)
        {
            if (this.isDudPhotoTargetS3Changed)
            {
                // Same pattern as the off-delay check, with 100 as the stated limit; the S2 and S1
                // handlers below repeat it for their own up-downs.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS3, UI.StringResources.ConfigResources.InvalidValue + " 100");
                if (!e.Cancel)
                    this.isDudPhotoTargetS3Changed = false;
            }
        }
        private void domainUpDownPhotoTargetS2_TextChanged(object sender, EventArgs e)
        {
            this.isDudPhotoTargetS2Changed = true;
        }
        bool isDudPhotoTargetS2Changed = false;
        private void domainUpDownPhotoTargetS2_Validating(object sender, CancelEventArgs e)
        {
            if (this.isDudPhotoTargetS2Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS2, UI.StringResources.ConfigResources.InvalidValue + " 100");
                if (!e.Cancel)
                    this.isDudPhotoTargetS2Changed = false;
            }
        }
        private void domainUpDownPhotoTargetS1_TextChanged(object sender, EventArgs e)
        {
            this.isDudPhotoTargetS1Changed = true;
        }
       bool isDudPhotoTargetS1Changed = false;
        private void domainUpDownPhotoTargetS1_Validating(object sender, CancelEventArgs e)
        {
            if (this.isDudPhotoTargetS1Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS1, UI.StringResources.ConfigResources.InvalidValue + " 100");
                if (!e.Cancel)
                    this.isDudPhotoTargetS1Changed = false;
            }
        }

        private void AreaPhotocellDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Clearing Cancel lets the form close even when a control's validation failed and
            // WinForms marked the closing as cancelled.
            e.Cancel = false;
        }
        /// <summary>
        /// With useGlobals, shows the project's three targets as index = 100 - target, for example
        /// target 30 at index 70, and disables editing.
        /// </summary>
        private void populateLoadShedSettings(bool useGlobals)
        {
            if (useGlobals)
            {
                this.domainUpDownPhotoTargetS1.SelectedIndex = 100 - Project.Current.DemandResponsePhotoTargetStrategy1;
                this.domainUpDownPhotoTargetS2.SelectedIndex = 100 - Project.Current.DemandResponsePhotoTargetStrategy2;
                this.domainUpDownPhotoTargetS3.SelectedIndex = 100 - Project.Current.DemandResponsePhotoTargetStrategy3;
                domainUpDownPhotoTargetS1.Enabled = false;
                domainUpDownPhotoTargetS2.Enabled = false;
                domainUpDownPhotoTargetS3.Enabled = false;
            }
            else
            {
                domainUpDownPhotoTargetS1.Enabled = true;
                domainUpDownPhotoTargetS2.Enabled = true;
                domainUpDownPhotoTargetS3.Enabled = true;
                // Entries in LoadShedSettings overwrite the photocell's strategy 1, 2 or 3 target
                // by strategyNumber; other numbers are ignored. This changes the Photocell itself
                // even if the dialog is later cancelled.
                List<Photocell.LoadShedStrategy> loadShedStrategies = Photocell.LoadShedSettings;
                if (loadShedStrategies.Count > 0)
                {
                    //update photocell settings
                    foreach (Photocell.LoadShedStrategy strategy in loadShedStrategies)
                    {
                        if (strategy.strategyNumber == 1)
                            Photocell.DemandResponsePhotoTargetStrategy1 = strategy.targetLevel;
                        else
                            if (strategy.strategyNumber == 2)
                                Photocell.DemandResponsePhotoTargetStrategy2 = strategy.targetLevel;
                            else
                                if (strategy.strategyNumber == 3)
                                    Photocell.DemandResponsePhotoTargetStrategy3 = strategy.targetLevel;
                    }
                }
                // A photocell target that is still null falls back to the project's value for that
                // strategy.
                domainUpDownPhotoTargetS1.SelectedIndex = 100 - (Photocell.DemandResponsePhotoTargetStrategy1 ?? PCconfigToolApp.Entities.Project.Current.DemandResponsePhotoTargetStrategy1);
                domainUpDownPhotoTargetS2.SelectedIndex = 100 - (Photocell.DemandResponsePhotoTargetStrategy2 ?? PCconfigToolApp.Entities.Project.Current.DemandResponsePhotoTargetStrategy2);
                domainUpDownPhotoTargetS3.SelectedIndex = 100 - (Photocell.DemandResponsePhotoTargetStrategy3 ?? PCconfigToolApp.Entities.Project.Current.DemandResponsePhotoTargetStrategy3);
                
            }
        }
        private void chkUseSystemDefaults_CheckedChanged(object sender, EventArgs e)
        {
            // Ignores the change made while Load is still running; afterwards each toggle reloads
            // the three targets and switches their enabled state.
            if (isLoaded)
            {
                populateLoadShedSettings(chkUseSystemDefaults.Checked);
            }
        }
    }
        
        #endregion
}
