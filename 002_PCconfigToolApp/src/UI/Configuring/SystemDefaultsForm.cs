/*
 * Shows and edits project-wide system defaults: the permanent time master relay panel, the
 * blink-warn settings, the emergency action and, when demand response is available, the
 * per-strategy load-shed settings on a second tab. The constructor removes the demand response tab
 * when the feature is unavailable. Load then fills every spinner from Project.Current and the
 * stored LoadShed records. Save reads all selections on the UI thread and passes them to a
 * delegate. That delegate writes them to the devices through CommunicationMgr, then updates
 * Project.Current and the database. Paired TextChanged and Validating handlers share dirty flags,
 * so typed values are checked only after they change.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using PrinoNo;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.UI.Configuring
{
    public class SystemDefaultsForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// The three type codes are compared with the type field of load-shed records. They also
        /// match the fixed columns 0, 1 and 2 that BtnSave_Click uses in
        /// projectDemandResponseSetting, where a record's type cast to int is the column index.
        /// </summary>
        private const byte NonDimmingStrategyType = 0;
        private const byte DimmingStrategyType = 1;
        private const byte PhotocellTargetLevelStrategyType = 2;

        /// <summary>
        /// Disposed in Dispose only when it is non-null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblSystemDefaults;
        private System.Windows.Forms.Label lblBlinkWarnOvrdDefault;
        private System.Windows.Forms.DomainUpDown domainUpDownBlinkOvrd;
        private System.Windows.Forms.Label lblBlinkTimeDefault;
        private System.Windows.Forms.DomainUpDown domainUpDownBlinkTime;
        private System.Windows.Forms.Label lblBlinkDurationDefault;
        private System.Windows.Forms.DomainUpDown domainUpDownBlinkDuration;
        private System.Windows.Forms.Label lblEmergencyAction;
        private System.Windows.Forms.DomainUpDown domainUpDownEmergencyAction;
        private System.Windows.Forms.Button btnSave;
        private PCconfigToolBaseCheckBox chkBlinkWarnEnabled;
        private System.Windows.Forms.Label lblPermTimeMaster;
        private System.Windows.Forms.DomainUpDown domainUpDownTimeMaster;
        public System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPTMBWEmerg;
        private System.Windows.Forms.TabPage tabDemandResponse;
        private System.Windows.Forms.Label lblDRState;
        private System.Windows.Forms.Label lbl2S3;
        private System.Windows.Forms.Label lbl2S2;
        private System.Windows.Forms.DomainUpDown domainUpDownNonDimS3;
        private System.Windows.Forms.DomainUpDown domainUpDownNonDimS2;
        private System.Windows.Forms.Label lbl2S1;
        private System.Windows.Forms.Label lblNonDimming;
        private System.Windows.Forms.DomainUpDown domainUpDownNonDimS1;
        private System.Windows.Forms.Label lblDRMaxReduct;
        private System.Windows.Forms.Label lbl1S3;
        private System.Windows.Forms.Label lbl1S2;
        private System.Windows.Forms.Label lbl1S1;
        private System.Windows.Forms.DomainUpDown domainUpDownDimS3;
        private System.Windows.Forms.DomainUpDown domainUpDownDimS2;
        private System.Windows.Forms.Label lblDimming;
        private System.Windows.Forms.DomainUpDown domainUpDownDimS1;
        private System.Windows.Forms.Label lbl3S3;
        private System.Windows.Forms.Label lbl3S2;
        private System.Windows.Forms.DomainUpDown domainUpDownPhotoTargetS3;
        private System.Windows.Forms.DomainUpDown domainUpDownPhotoTargetS2;
        private System.Windows.Forms.Label lbl3S1;
        private System.Windows.Forms.Label lblPhotoTarget;
        private System.Windows.Forms.DomainUpDown domainUpDownPhotoTargetS1;
        private PCconfigToolBaseCheckBox chkDrDimmingEnabled;
        private PCconfigToolBaseCheckBox chkDrNonDimmingEnabled;

        /// <summary>
        /// Each flag is set by its spinner's TextChanged and checked and cleared by that spinner's
        /// Validating. Load resets all six to false after it writes values in code, so those writes
        /// do not trigger validation when focus first leaves a spinner.
        /// </summary>
        private bool isDimS1Changed;
        private bool isDimS2Changed;
        private bool isDimS3Changed;
        private bool isPhotoTargetS1Changed;
        private bool isPhotoTargetS2Changed;
        private bool isPhotoTargetS3Changed;

        #region Windows Form Designer generated code
        /// <summary>
        /// Disposes the component container only on an explicit dispose, then lets the base form
        /// release the remaining resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The non-dimming spinners are ReadOnly, so only listed items can be picked. The dimming
        /// and photocell target spinners accept typed text, which is why only they have TextChanged
        /// and Validating handlers. Dimming and non-dimming spinners start disabled until their
        /// checkbox enables them. Cancel has CausesValidation false, so clicking it does not run
        /// Validating on a spinner that holds invalid text. Label texts set here are replaced by
        /// resource strings in the constructor and Load.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblSystemDefaults = new System.Windows.Forms.Label();
            this.lblBlinkWarnOvrdDefault = new System.Windows.Forms.Label();
            this.domainUpDownBlinkOvrd = new System.Windows.Forms.DomainUpDown();
            this.lblBlinkTimeDefault = new System.Windows.Forms.Label();
            this.domainUpDownBlinkTime = new System.Windows.Forms.DomainUpDown();
            this.lblBlinkDurationDefault = new System.Windows.Forms.Label();
            this.domainUpDownBlinkDuration = new System.Windows.Forms.DomainUpDown();
            this.lblEmergencyAction = new System.Windows.Forms.Label();
            this.domainUpDownEmergencyAction = new System.Windows.Forms.DomainUpDown();
            this.btnSave = new System.Windows.Forms.Button();
            this.chkBlinkWarnEnabled = new PCconfigToolBaseCheckBox();
            this.lblPermTimeMaster = new System.Windows.Forms.Label();
            this.domainUpDownTimeMaster = new System.Windows.Forms.DomainUpDown();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPTMBWEmerg = new System.Windows.Forms.TabPage();
            this.tabDemandResponse = new System.Windows.Forms.TabPage();
            this.chkDrNonDimmingEnabled = new PCconfigToolBaseCheckBox();
            this.chkDrDimmingEnabled = new PCconfigToolBaseCheckBox();
            this.lbl3S3 = new System.Windows.Forms.Label();
            this.lbl3S2 = new System.Windows.Forms.Label();
            this.domainUpDownPhotoTargetS3 = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownPhotoTargetS2 = new System.Windows.Forms.DomainUpDown();
            this.lbl3S1 = new System.Windows.Forms.Label();
            this.lblPhotoTarget = new System.Windows.Forms.Label();
            this.domainUpDownPhotoTargetS1 = new System.Windows.Forms.DomainUpDown();
            this.lblDRState = new System.Windows.Forms.Label();
            this.lbl2S3 = new System.Windows.Forms.Label();
            this.lbl2S2 = new System.Windows.Forms.Label();
            this.domainUpDownNonDimS3 = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownNonDimS2 = new System.Windows.Forms.DomainUpDown();
            this.lbl2S1 = new System.Windows.Forms.Label();
            this.lblNonDimming = new System.Windows.Forms.Label();
            this.domainUpDownNonDimS1 = new System.Windows.Forms.DomainUpDown();
            this.lblDRMaxReduct = new System.Windows.Forms.Label();
            this.lbl1S3 = new System.Windows.Forms.Label();
            this.lbl1S2 = new System.Windows.Forms.Label();
            this.lbl1S1 = new System.Windows.Forms.Label();
            this.domainUpDownDimS3 = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownDimS2 = new System.Windows.Forms.DomainUpDown();
            this.lblDimming = new System.Windows.Forms.Label();
            this.domainUpDownDimS1 = new System.Windows.Forms.DomainUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabPTMBWEmerg.SuspendLayout();
            this.tabDemandResponse.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblSystemDefaults
            // 
            this.lblSystemDefaults.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSystemDefaults.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSystemDefaults.Location = new System.Drawing.Point(157, 142);
            this.lblSystemDefaults.Name = "lblSystemDefaults";
            this.lblSystemDefaults.Size = new System.Drawing.Size(282, 20);
            this.lblSystemDefaults.TabIndex = 18;
            this.lblSystemDefaults.Text = "Set System Defaults";
            this.lblSystemDefaults.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblBlinkWarnOvrdDefault
            // 
            this.lblBlinkWarnOvrdDefault.Location = new System.Drawing.Point(19, 172);
            this.lblBlinkWarnOvrdDefault.Name = "lblBlinkWarnOvrdDefault";
            this.lblBlinkWarnOvrdDefault.Size = new System.Drawing.Size(118, 20);
            this.lblBlinkWarnOvrdDefault.TabIndex = 17;
            this.lblBlinkWarnOvrdDefault.Text = "BW Ovrd";
            // 
            // domainUpDownBlinkOvrd
            // 
            this.domainUpDownBlinkOvrd.Location = new System.Drawing.Point(143, 168);
            this.domainUpDownBlinkOvrd.Name = "domainUpDownBlinkOvrd";
            this.domainUpDownBlinkOvrd.ReadOnly = true;
            this.domainUpDownBlinkOvrd.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownBlinkOvrd.TabIndex = 4;
            // 
            // lblBlinkTimeDefault
            // 
            this.lblBlinkTimeDefault.Location = new System.Drawing.Point(19, 118);
            this.lblBlinkTimeDefault.Name = "lblBlinkTimeDefault";
            this.lblBlinkTimeDefault.Size = new System.Drawing.Size(118, 20);
            this.lblBlinkTimeDefault.TabIndex = 16;
            this.lblBlinkTimeDefault.Text = "BW Time";
            // 
            // domainUpDownBlinkTime
            // 
            this.domainUpDownBlinkTime.Location = new System.Drawing.Point(143, 114);
            this.domainUpDownBlinkTime.Name = "domainUpDownBlinkTime";
            this.domainUpDownBlinkTime.ReadOnly = true;
            this.domainUpDownBlinkTime.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownBlinkTime.TabIndex = 2;
            // 
            // lblBlinkDurationDefault
            // 
            this.lblBlinkDurationDefault.Location = new System.Drawing.Point(19, 145);
            this.lblBlinkDurationDefault.Name = "lblBlinkDurationDefault";
            this.lblBlinkDurationDefault.Size = new System.Drawing.Size(118, 20);
            this.lblBlinkDurationDefault.TabIndex = 15;
            this.lblBlinkDurationDefault.Text = "BW Dur";
            // 
            // domainUpDownBlinkDuration
            // 
            this.domainUpDownBlinkDuration.Location = new System.Drawing.Point(143, 141);
            this.domainUpDownBlinkDuration.Name = "domainUpDownBlinkDuration";
            this.domainUpDownBlinkDuration.ReadOnly = true;
            this.domainUpDownBlinkDuration.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownBlinkDuration.TabIndex = 3;
            // 
            // lblEmergencyAction
            // 
            this.lblEmergencyAction.Location = new System.Drawing.Point(19, 199);
            this.lblEmergencyAction.Name = "lblEmergencyAction";
            this.lblEmergencyAction.Size = new System.Drawing.Size(118, 20);
            this.lblEmergencyAction.TabIndex = 14;
            this.lblEmergencyAction.Text = "Emergency Action";
            // 
            // domainUpDownEmergencyAction
            // 
            this.domainUpDownEmergencyAction.Location = new System.Drawing.Point(143, 195);
            this.domainUpDownEmergencyAction.Name = "domainUpDownEmergencyAction";
            this.domainUpDownEmergencyAction.ReadOnly = true;
            this.domainUpDownEmergencyAction.Size = new System.Drawing.Size(80, 20);
            this.domainUpDownEmergencyAction.TabIndex = 5;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSave.Location = new System.Drawing.Point(224, 479);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 6;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // chkBlinkWarnEnabled
            // 
            this.chkBlinkWarnEnabled.Location = new System.Drawing.Point(19, 87);
            this.chkBlinkWarnEnabled.Name = "chkBlinkWarnEnabled";
            this.chkBlinkWarnEnabled.Size = new System.Drawing.Size(250, 20);
            this.chkBlinkWarnEnabled.TabIndex = 1;
            this.chkBlinkWarnEnabled.Text = "chkBlinkWarnEnabled";
            // 
            // lblPermTimeMaster
            // 
            this.lblPermTimeMaster.Location = new System.Drawing.Point(16, 15);
            this.lblPermTimeMaster.Name = "lblPermTimeMaster";
            this.lblPermTimeMaster.Size = new System.Drawing.Size(160, 20);
            this.lblPermTimeMaster.TabIndex = 13;
            this.lblPermTimeMaster.Text = "Permanent Time Master";
            // 
            // domainUpDownTimeMaster
            // 
            this.domainUpDownTimeMaster.Location = new System.Drawing.Point(19, 38);
            this.domainUpDownTimeMaster.Name = "domainUpDownTimeMaster";
            this.domainUpDownTimeMaster.ReadOnly = true;
            this.domainUpDownTimeMaster.Size = new System.Drawing.Size(204, 20);
            this.domainUpDownTimeMaster.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(284, 479);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 12;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabPTMBWEmerg);
            this.tabControl1.Controls.Add(this.tabDemandResponse);
            this.tabControl1.Location = new System.Drawing.Point(44, 180);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(490, 276);
            this.tabControl1.TabIndex = 19;
            // 
            // tabPTMBWEmerg
            // 
            this.tabPTMBWEmerg.BackColor = System.Drawing.Color.White;
            this.tabPTMBWEmerg.Controls.Add(this.lblPermTimeMaster);
            this.tabPTMBWEmerg.Controls.Add(this.domainUpDownBlinkOvrd);
            this.tabPTMBWEmerg.Controls.Add(this.chkBlinkWarnEnabled);
            this.tabPTMBWEmerg.Controls.Add(this.lblBlinkTimeDefault);
            this.tabPTMBWEmerg.Controls.Add(this.domainUpDownTimeMaster);
            this.tabPTMBWEmerg.Controls.Add(this.domainUpDownBlinkTime);
            this.tabPTMBWEmerg.Controls.Add(this.lblBlinkDurationDefault);
            this.tabPTMBWEmerg.Controls.Add(this.domainUpDownBlinkDuration);
            this.tabPTMBWEmerg.Controls.Add(this.lblBlinkWarnOvrdDefault);
            this.tabPTMBWEmerg.Controls.Add(this.lblEmergencyAction);
            this.tabPTMBWEmerg.Controls.Add(this.domainUpDownEmergencyAction);
            this.tabPTMBWEmerg.Location = new System.Drawing.Point(4, 22);
            this.tabPTMBWEmerg.Name = "tabPTMBWEmerg";
            this.tabPTMBWEmerg.Padding = new System.Windows.Forms.Padding(3);
            this.tabPTMBWEmerg.Size = new System.Drawing.Size(482, 250);
            this.tabPTMBWEmerg.TabIndex = 0;
            this.tabPTMBWEmerg.Text = "PTM BW Emergency";
            // 
            // tabDemandResponse
            // 
            this.tabDemandResponse.BackColor = System.Drawing.Color.White;
            this.tabDemandResponse.Controls.Add(this.chkDrNonDimmingEnabled);
            this.tabDemandResponse.Controls.Add(this.chkDrDimmingEnabled);
            this.tabDemandResponse.Controls.Add(this.lbl3S3);
            this.tabDemandResponse.Controls.Add(this.lbl3S2);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS3);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS2);
            this.tabDemandResponse.Controls.Add(this.lbl3S1);
            this.tabDemandResponse.Controls.Add(this.lblPhotoTarget);
            this.tabDemandResponse.Controls.Add(this.domainUpDownPhotoTargetS1);
            this.tabDemandResponse.Controls.Add(this.lblDRState);
            this.tabDemandResponse.Controls.Add(this.lbl2S3);
            this.tabDemandResponse.Controls.Add(this.lbl2S2);
            this.tabDemandResponse.Controls.Add(this.domainUpDownNonDimS3);
            this.tabDemandResponse.Controls.Add(this.domainUpDownNonDimS2);
            this.tabDemandResponse.Controls.Add(this.lbl2S1);
            this.tabDemandResponse.Controls.Add(this.lblNonDimming);
            this.tabDemandResponse.Controls.Add(this.domainUpDownNonDimS1);
            this.tabDemandResponse.Controls.Add(this.lblDRMaxReduct);
            this.tabDemandResponse.Controls.Add(this.lbl1S3);
            this.tabDemandResponse.Controls.Add(this.lbl1S2);
            this.tabDemandResponse.Controls.Add(this.lbl1S1);
            this.tabDemandResponse.Controls.Add(this.domainUpDownDimS3);
            this.tabDemandResponse.Controls.Add(this.domainUpDownDimS2);
            this.tabDemandResponse.Controls.Add(this.lblDimming);
            this.tabDemandResponse.Controls.Add(this.domainUpDownDimS1);
            this.tabDemandResponse.Location = new System.Drawing.Point(4, 22);
            this.tabDemandResponse.Name = "tabDemandResponse";
            this.tabDemandResponse.Padding = new System.Windows.Forms.Padding(3);
            this.tabDemandResponse.Size = new System.Drawing.Size(482, 250);
            this.tabDemandResponse.TabIndex = 1;
            this.tabDemandResponse.Text = "Demand Response";
            // 
            // chkDrNonDimmingEnabled
            // 
            this.chkDrNonDimmingEnabled.AutoSize = true;
            this.chkDrNonDimmingEnabled.Location = new System.Drawing.Point(181, 54);
            this.chkDrNonDimmingEnabled.Name = "chkDrNonDimmingEnabled";
            this.chkDrNonDimmingEnabled.Size = new System.Drawing.Size(65, 17);
            this.chkDrNonDimmingEnabled.TabIndex = 4;
            this.chkDrNonDimmingEnabled.Text = "Enabled";
            this.chkDrNonDimmingEnabled.UseVisualStyleBackColor = true;
            this.chkDrNonDimmingEnabled.CheckStateChanged += new System.EventHandler(this.chkDrNonDimmingEnabled_CheckStateChanged);
            // 
            // chkDrDimmingEnabled
            // 
            this.chkDrDimmingEnabled.AutoSize = true;
            this.chkDrDimmingEnabled.Location = new System.Drawing.Point(18, 54);
            this.chkDrDimmingEnabled.Name = "chkDrDimmingEnabled";
            this.chkDrDimmingEnabled.Size = new System.Drawing.Size(65, 17);
            this.chkDrDimmingEnabled.TabIndex = 0;
            this.chkDrDimmingEnabled.Text = "Enabled";
            this.chkDrDimmingEnabled.UseVisualStyleBackColor = true;
            this.chkDrDimmingEnabled.CheckStateChanged += new System.EventHandler(this.chkDrDimmingEnabled_CheckStateChanged);
            // 
            // lbl3S3
            // 
            this.lbl3S3.Location = new System.Drawing.Point(328, 144);
            this.lbl3S3.Name = "lbl3S3";
            this.lbl3S3.Size = new System.Drawing.Size(24, 20);
            this.lbl3S3.TabIndex = 33;
            this.lbl3S3.Text = "S3";
            this.lbl3S3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lbl3S2
            // 
            this.lbl3S2.Location = new System.Drawing.Point(328, 114);
            this.lbl3S2.Name = "lbl3S2";
            this.lbl3S2.Size = new System.Drawing.Size(24, 20);
            this.lbl3S2.TabIndex = 34;
            this.lbl3S2.Text = "S2";
            this.lbl3S2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownPhotoTargetS3
            // 
            this.domainUpDownPhotoTargetS3.Location = new System.Drawing.Point(357, 140);
            this.domainUpDownPhotoTargetS3.Name = "domainUpDownPhotoTargetS3";
            this.domainUpDownPhotoTargetS3.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS3.TabIndex = 10;
            this.domainUpDownPhotoTargetS3.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS3_TextChanged);
            this.domainUpDownPhotoTargetS3.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS3_Validating);
            // 
            // domainUpDownPhotoTargetS2
            // 
            this.domainUpDownPhotoTargetS2.Location = new System.Drawing.Point(357, 110);
            this.domainUpDownPhotoTargetS2.Name = "domainUpDownPhotoTargetS2";
            this.domainUpDownPhotoTargetS2.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS2.TabIndex = 9;
            this.domainUpDownPhotoTargetS2.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS2_TextChanged);
            this.domainUpDownPhotoTargetS2.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS2_Validating);
            // 
            // lbl3S1
            // 
            this.lbl3S1.Location = new System.Drawing.Point(328, 84);
            this.lbl3S1.Name = "lbl3S1";
            this.lbl3S1.Size = new System.Drawing.Size(24, 20);
            this.lbl3S1.TabIndex = 35;
            this.lbl3S1.Text = "S1";
            this.lbl3S1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblPhotoTarget
            // 
            this.lblPhotoTarget.Location = new System.Drawing.Point(342, 39);
            this.lblPhotoTarget.Name = "lblPhotoTarget";
            this.lblPhotoTarget.Size = new System.Drawing.Size(82, 35);
            this.lblPhotoTarget.TabIndex = 36;
            this.lblPhotoTarget.Text = "Photocell Target Level";
            // 
            // domainUpDownPhotoTargetS1
            // 
            this.domainUpDownPhotoTargetS1.Location = new System.Drawing.Point(357, 80);
            this.domainUpDownPhotoTargetS1.Name = "domainUpDownPhotoTargetS1";
            this.domainUpDownPhotoTargetS1.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownPhotoTargetS1.TabIndex = 8;
            this.domainUpDownPhotoTargetS1.TextChanged += new System.EventHandler(this.domainUpDownPhotoTargetS1_TextChanged);
            this.domainUpDownPhotoTargetS1.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownPhotoTargetS1_Validating);
            // 
            // lblDRState
            // 
            this.lblDRState.Font = new System.Drawing.Font("Tahoma", 8F);
            this.lblDRState.Location = new System.Drawing.Point(202, 166);
            this.lblDRState.Name = "lblDRState";
            this.lblDRState.Size = new System.Drawing.Size(68, 17);
            this.lblDRState.TabIndex = 21;
            this.lblDRState.Text = "DR State";
            // 
            // lbl2S3
            // 
            this.lbl2S3.Location = new System.Drawing.Point(176, 143);
            this.lbl2S3.Name = "lbl2S3";
            this.lbl2S3.Size = new System.Drawing.Size(24, 20);
            this.lbl2S3.TabIndex = 22;
            this.lbl2S3.Text = "S3";
            this.lbl2S3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lbl2S2
            // 
            this.lbl2S2.Location = new System.Drawing.Point(176, 113);
            this.lbl2S2.Name = "lbl2S2";
            this.lbl2S2.Size = new System.Drawing.Size(24, 20);
            this.lbl2S2.TabIndex = 23;
            this.lbl2S2.Text = "S2";
            this.lbl2S2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownNonDimS3
            // 
            this.domainUpDownNonDimS3.Enabled = false;
            this.domainUpDownNonDimS3.Location = new System.Drawing.Point(206, 139);
            this.domainUpDownNonDimS3.Name = "domainUpDownNonDimS3";
            this.domainUpDownNonDimS3.ReadOnly = true;
            this.domainUpDownNonDimS3.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownNonDimS3.TabIndex = 7;
            // 
            // domainUpDownNonDimS2
            // 
            this.domainUpDownNonDimS2.Enabled = false;
            this.domainUpDownNonDimS2.Location = new System.Drawing.Point(206, 109);
            this.domainUpDownNonDimS2.Name = "domainUpDownNonDimS2";
            this.domainUpDownNonDimS2.ReadOnly = true;
            this.domainUpDownNonDimS2.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownNonDimS2.TabIndex = 6;
            // 
            // lbl2S1
            // 
            this.lbl2S1.Location = new System.Drawing.Point(176, 83);
            this.lbl2S1.Name = "lbl2S1";
            this.lbl2S1.Size = new System.Drawing.Size(24, 20);
            this.lbl2S1.TabIndex = 24;
            this.lbl2S1.Text = "S1";
            this.lbl2S1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblNonDimming
            // 
            this.lblNonDimming.Location = new System.Drawing.Point(178, 30);
            this.lblNonDimming.Name = "lblNonDimming";
            this.lblNonDimming.Size = new System.Drawing.Size(102, 20);
            this.lblNonDimming.TabIndex = 25;
            this.lblNonDimming.Text = "Non Dimming";
            // 
            // domainUpDownNonDimS1
            // 
            this.domainUpDownNonDimS1.Enabled = false;
            this.domainUpDownNonDimS1.Location = new System.Drawing.Point(206, 79);
            this.domainUpDownNonDimS1.Name = "domainUpDownNonDimS1";
            this.domainUpDownNonDimS1.ReadOnly = true;
            this.domainUpDownNonDimS1.Size = new System.Drawing.Size(57, 20);
            this.domainUpDownNonDimS1.TabIndex = 5;
            // 
            // lblDRMaxReduct
            // 
            this.lblDRMaxReduct.Font = new System.Drawing.Font("Tahoma", 8F);
            this.lblDRMaxReduct.Location = new System.Drawing.Point(22, 166);
            this.lblDRMaxReduct.Name = "lblDRMaxReduct";
            this.lblDRMaxReduct.Size = new System.Drawing.Size(90, 29);
            this.lblDRMaxReduct.TabIndex = 5;
            this.lblDRMaxReduct.Text = "DR Maximum Output reduction";
            // 
            // lbl1S3
            // 
            this.lbl1S3.Location = new System.Drawing.Point(15, 143);
            this.lbl1S3.Name = "lbl1S3";
            this.lbl1S3.Size = new System.Drawing.Size(24, 20);
            this.lbl1S3.TabIndex = 7;
            this.lbl1S3.Text = "S3";
            this.lbl1S3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lbl1S2
            // 
            this.lbl1S2.Location = new System.Drawing.Point(15, 113);
            this.lbl1S2.Name = "lbl1S2";
            this.lbl1S2.Size = new System.Drawing.Size(24, 20);
            this.lbl1S2.TabIndex = 9;
            this.lbl1S2.Text = "S2";
            this.lbl1S2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lbl1S1
            // 
            this.lbl1S1.Location = new System.Drawing.Point(15, 83);
            this.lbl1S1.Name = "lbl1S1";
            this.lbl1S1.Size = new System.Drawing.Size(24, 20);
            this.lbl1S1.TabIndex = 10;
            this.lbl1S1.Text = "S1";
            this.lbl1S1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // domainUpDownDimS3
            // 
            this.domainUpDownDimS3.Enabled = false;
            this.domainUpDownDimS3.Location = new System.Drawing.Point(45, 139);
            this.domainUpDownDimS3.Name = "domainUpDownDimS3";
            this.domainUpDownDimS3.Size = new System.Drawing.Size(60, 20);
            this.domainUpDownDimS3.TabIndex = 3;
            this.domainUpDownDimS3.TextChanged += new System.EventHandler(this.domainUpDownDimS3_TextChanged);
            this.domainUpDownDimS3.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownDimS3_Validating);
            // 
            // domainUpDownDimS2
            // 
            this.domainUpDownDimS2.Enabled = false;
            this.domainUpDownDimS2.Location = new System.Drawing.Point(45, 109);
            this.domainUpDownDimS2.Name = "domainUpDownDimS2";
            this.domainUpDownDimS2.Size = new System.Drawing.Size(60, 20);
            this.domainUpDownDimS2.TabIndex = 2;
            this.domainUpDownDimS2.TextChanged += new System.EventHandler(this.domainUpDownDimS2_TextChanged);
            this.domainUpDownDimS2.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownDimS2_Validating);
            // 
            // lblDimming
            // 
            this.lblDimming.Location = new System.Drawing.Point(27, 30);
            this.lblDimming.Name = "lblDimming";
            this.lblDimming.Size = new System.Drawing.Size(85, 20);
            this.lblDimming.TabIndex = 12;
            this.lblDimming.Text = "Dimming";
            // 
            // domainUpDownDimS1
            // 
            this.domainUpDownDimS1.Enabled = false;
            this.domainUpDownDimS1.Location = new System.Drawing.Point(45, 80);
            this.domainUpDownDimS1.Name = "domainUpDownDimS1";
            this.domainUpDownDimS1.Size = new System.Drawing.Size(60, 20);
            this.domainUpDownDimS1.TabIndex = 1;
            this.domainUpDownDimS1.TextChanged += new System.EventHandler(this.domainUpDownDimS1_TextChanged);
            this.domainUpDownDimS1.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownDimS1_Validating);
            // 
            // SystemDefaultsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblSystemDefaults);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.tabControl1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SystemDefaultsForm";
            this.ShowIcon = false;
            this.Text = "";
            this.Load += new System.EventHandler(this.SystemDefaultsForm_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SystemDefaultsForm_FormClosing);
            this.Controls.SetChildIndex(this.tabControl1, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.lblSystemDefaults, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabPTMBWEmerg.ResumeLayout(false);
            this.tabDemandResponse.ResumeLayout(false);
            this.tabDemandResponse.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Builds the controls first, because the tab and label fields must exist before the demand
        /// response branch uses them.
        /// </summary>
        public SystemDefaultsForm()
        {
            InitializeComponent();

            if (Project.currentProject.isDemandResponseAvailable)
            {
                // The demand response captions are localized only when the tab is kept.
                this.tabDemandResponse.Text = ConfigResources.DemandResponse;
                this.lblDRMaxReduct.Text = ConfigResources.DRMaximumOutReduct;
                this.lblDRState.Text = ConfigResources.DRState;
            }
            else
            {
                // Index 1 is tabDemandResponse, because InitializeComponent adds it to tabControl1
                // second. Removing it hides every demand response control, although the controls
                // still exist.
                this.tabControl1.TabPages.RemoveAt(1);
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Fills the controls when the form loads. The demand response records are read after
        /// PopulateDefaults, so stored ProjectLoadShedStrategy rows override the per-strategy
        /// values PopulateDefaults took from Project.Current.
        /// </summary>
        private void SystemDefaultsForm_Load(object sender, EventArgs e)
        {
            // When Project.Current is null, the labels keep their designer text and no lists are
            // filled. The demand response block below does not depend on this check.
            if (Project.Current != null)
            {
                lblSystemDefaults.Text = ConfigResources.SetSystemDefaults;
                lblPermTimeMaster.Text = ConfigResources.PermanentTimeMaster;
                chkBlinkWarnEnabled.Text = CommonResources.BlinkWarnEnabled;
                lblBlinkTimeDefault.Text = CommonResources.BlinkWarnBlinkTime;
                lblBlinkDurationDefault.Text = CommonResources.BlinkWarnDelay;
                lblBlinkWarnOvrdDefault.Text = CommonResources.BlinkWarnOverride;
                lblEmergencyAction.Text = CommonResources.EmergencyAction;
                btnSave.Text = CommonResources.OK;
                btnCancel.Text = CommonResources.Cancel;
                // Must run before the demand response loop below, because selecting by index or
                // text needs the spinner items to be present already.
                PopulateDefaults();
            }
            if (Project.currentProject.isDemandResponseAvailable)
            {
                // Only types 0 and 1 have an enable checkbox. Records of any other type, including
                // the photocell target type, are skipped here.
                List<LoadShed.LoadShedStrategyType> allLoadShedStrategyTypes = LoadShed.GetAllLoadShedStrategyTypes();
                foreach (LoadShed.LoadShedStrategyType aLoadShedStrategyType in allLoadShedStrategyTypes)
                {
                    if (aLoadShedStrategyType.type == NonDimmingStrategyType)
                    {
                        chkDrNonDimmingEnabled.Checked = aLoadShedStrategyType.enabled;
                    }
                    else if (aLoadShedStrategyType.type == DimmingStrategyType)
                    {
                        chkDrDimmingEnabled.Checked = aLoadShedStrategyType.enabled;
                    }
                }
                // Mono raises no CheckStateChanged when Checked is set in code.
                chkDrNonDimmingEnabled_CheckStateChanged(null, EventArgs.Empty);
                // Both handlers ignore sender, so null is passed. Each call sets its three
                // spinners' Enabled state to match the checkbox.
                chkDrDimmingEnabled_CheckStateChanged(null, EventArgs.Empty);

                // Each record carries a type, a strategy number and a shed setting. Strategy
                // numbers other than 1 to 3 fall through every branch and are ignored. Non-dimming
                // settings are used directly as a list position. Dimming and photocell settings
                // are turned into text and then matched to an item by
                // validateAndSelectDomainUpDown, with the given message for a mismatch. Example: a
                // dimming record with strategy 2 and setting 30 sets domainUpDownDimS2 text to
                // "30" before validation.
                List<LoadShed.ProjectLoadShedStrategy> allProjLoadShedStrategies = LoadShed.GetAllProjectLoadShedStrategies();
                foreach (LoadShed.ProjectLoadShedStrategy aProjLoadShedStrategy in allProjLoadShedStrategies)
                {
                    if (aProjLoadShedStrategy.type == NonDimmingStrategyType)
                    {
                        if (aProjLoadShedStrategy.strategyNumber == 1)
                        {
                            // The shed setting is taken as a position in the non-dimming action
                            // list, not as an item key.
                            this.domainUpDownNonDimS1.SelectedIndex = aProjLoadShedStrategy.shedSetting;
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 2)
                        {
                            this.domainUpDownNonDimS2.SelectedIndex = aProjLoadShedStrategy.shedSetting;
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 3)
                        {
                            this.domainUpDownNonDimS3.SelectedIndex = aProjLoadShedStrategy.shedSetting;
                        }
                    }
                    else if (aProjLoadShedStrategy.type == DimmingStrategyType)
                    {
                        if (aProjLoadShedStrategy.strategyNumber == 1)
                        {
                            // Setting Text fires TextChanged and sets isDimS1Changed, which the
                            // reset below clears.
                            this.domainUpDownDimS1.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS1, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Dimming Setting");
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 2)
                        {
                            this.domainUpDownDimS2.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS2, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Dimming Setting");
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 3)
                        {
                            this.domainUpDownDimS3.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS3, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Dimming Setting");
                        }
                    }
                    else if (aProjLoadShedStrategy.type == PhotocellTargetLevelStrategyType)
                    {
                        if (aProjLoadShedStrategy.strategyNumber == 1)
                        {
                            // Photocell targets are loaded by text here, while PopulateDefaults
                            // selects them by index from Project.Current.
                            this.domainUpDownPhotoTargetS1.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS1, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Photocell Target Level Setting");
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 2)
                        {
                            this.domainUpDownPhotoTargetS2.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS2, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Photocell Target Level Setting");
                        }
                        else if (aProjLoadShedStrategy.strategyNumber == 3)
                        {
                            this.domainUpDownPhotoTargetS3.Text = aProjLoadShedStrategy.shedSetting.ToString();
                            ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS3, "Invalid Strategy " + aProjLoadShedStrategy.strategyNumber + " Photocell Target Level Setting");
                        }
                    }
                }

                // The Text assignments above raised TextChanged and set these flags. Clearing them
                // means the first focus change does not show a validation message for values
                // loaded from storage.
                isDimS1Changed = false;
                isDimS2Changed = false;
                isDimS3Changed = false;
                isPhotoTargetS1Changed = false;
                isPhotoTargetS2Changed = false;
                isPhotoTargetS3Changed = false;
            }
        }

        /// <summary>
        /// Builds each spinner's item list and selects the stored default. Blink and emergency
        /// values are matched by ShortKey. Demand response lists are filled only when that feature
        /// is available.
        /// </summary>
        private void PopulateDefaults()
        {
            // Each item keeps its relay panel as ObjectKey, so BtnSave_Click can cast the
            // selection back to a RelayPanel.
            foreach (RelayPanel aRelayPanel in RelayPanel.GetAllRelayPanels())
            {
                domainUpDownTimeMaster.Items.Add(new HandheldUpDownItem(aRelayPanel, aRelayPanel.Description));
            }
            // Preselects the first panel, so that any existing panel gives a selection even when
            // none is flagged. The loop below then moves to the first panel flagged as permanent
            // time master. With no panels, SelectedIndex stays -1, which BtnSave_Click checks.
            if (domainUpDownTimeMaster.Items.Count > 0)
            {
                domainUpDownTimeMaster.SelectedIndex = 0;
            }
            foreach (HandheldUpDownItem aUIItem in domainUpDownTimeMaster.Items)
            {
                RelayPanel rlyPnl = (RelayPanel)aUIItem.ObjectKey;
                if (rlyPnl.IsPermanentTimeMaster)
                {
                    domainUpDownTimeMaster.SelectedIndex = domainUpDownTimeMaster.Items.IndexOf(aUIItem);
                    break;
                }
            }                        

            // These byte defaults are compared with each item's ShortKey in the loops below.
            byte blinkTimeDefault = Project.Current.BlinkTimeDefault;
            byte blinkDurationDefault = Project.Current.BlinkDelayDefault;
            byte blinkOvrdDefault = Project.Current.BlinkOvrdDefault;
            byte emergencyDefault = Project.Current.EmergencyDefault;
            chkBlinkWarnEnabled.Checked = Project.Current.BlinkWarnEnabledDefault;

            List<HandheldUpDownItem> allBlinkWarnTimes = ConfigurationMgrLocal.GetBlinkWarnTimes();
            // Items are appended in list order, so matchingIndex equals each item's position in
            // the spinner. If no ShortKey matches, no selection is made; if several match, the
            // last one wins. Example: ShortKeys 5, 10, 15 with a default of 10 select index 1.
            int matchingIndex = 0;
            foreach (HandheldUpDownItem aUIItem in allBlinkWarnTimes)
            {
                domainUpDownBlinkTime.Items.Add(aUIItem);
                if (aUIItem.ShortKey == blinkTimeDefault)
                {
                    domainUpDownBlinkTime.SelectedIndex = matchingIndex;
                }
                matchingIndex++;
            }

            // Reset for the next list, because matchingIndex is reused as the position counter.
            matchingIndex = 0;
            List<HandheldUpDownItem> allBlinkWarnDurations = ConfigurationMgrLocal.GetBlinkWarnDelays();
            foreach (HandheldUpDownItem aUIItem in allBlinkWarnDurations)
            {
                domainUpDownBlinkDuration.Items.Add(aUIItem);
                if (aUIItem.ShortKey == blinkDurationDefault)
                {
                    domainUpDownBlinkDuration.SelectedIndex = matchingIndex;
                }
                matchingIndex++;
            }

            matchingIndex = 0;
            List<HandheldUpDownItem> allBlinkWarnsOverrides = ConfigurationMgrLocal.GetBlinkWarnOverrides();
            foreach (HandheldUpDownItem aUIItem in allBlinkWarnsOverrides)
            {
                domainUpDownBlinkOvrd.Items.Add(aUIItem);
                if (aUIItem.ShortKey == blinkOvrdDefault)
                {
                    domainUpDownBlinkOvrd.SelectedIndex = matchingIndex;
                }
                matchingIndex++;
            }

            matchingIndex = 0;
            List<HandheldUpDownItem> allEmergOverrides = ConfigurationMgrLocal.GetEmergencyActions();
            foreach (HandheldUpDownItem aUIItem in allEmergOverrides)
            {
                domainUpDownEmergencyAction.Items.Add(aUIItem);
                if (aUIItem.ShortKey == emergencyDefault)
                {
                    domainUpDownEmergencyAction.SelectedIndex = matchingIndex;
                }
                matchingIndex++;
            }

            if (Project.currentProject.isDemandResponseAvailable)
            {
                // The same items are added to all three strategy spinners, so the three offer
                // identical choices.
                List<HandheldUpDownItem> allDemandResponseDimmingPercents = ConfigurationMgrLocal.GetLoadShedDimmingPercents();
                foreach (HandheldUpDownItem aUIItem in allDemandResponseDimmingPercents)
                {
                    domainUpDownDimS1.Items.Add(aUIItem);
                    domainUpDownDimS2.Items.Add(aUIItem);
                    domainUpDownDimS3.Items.Add(aUIItem);
                }
                // Dimming defaults are applied as text and then matched to an item. The message
                // passed is used when the stored value has no matching entry.
                domainUpDownDimS1.Text = Project.Current.DemandResponseDimmingStrategy1.ToString();
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS1, "Dimming Strategy 1 Bad Default Value");
                domainUpDownDimS2.Text = Project.Current.DemandResponseDimmingStrategy2.ToString();
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS2, "Dimming Strategy 2 Bad Default Value");
                domainUpDownDimS3.Text = Project.Current.DemandResponseDimmingStrategy3.ToString();
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS3, "Dimming Strategy 3 Bad Default Value");

                List<HandheldUpDownItem> allDemandResponseNonDimmingActions = ConfigurationMgrLocal.GetLoadShedNonDimmingActions();
                foreach (HandheldUpDownItem aUIItem in allDemandResponseNonDimmingActions)
                {
                    domainUpDownNonDimS1.Items.Add(aUIItem);
                    domainUpDownNonDimS2.Items.Add(aUIItem);
                    domainUpDownNonDimS3.Items.Add(aUIItem);
                }
                // Non-dimming defaults are stored as a position in the action list and are applied
                // as SelectedIndex.
                domainUpDownNonDimS1.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy1;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownNonDimS1, "NonDimming Strategy 1 Bad Default Value");
                domainUpDownNonDimS2.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy2;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownNonDimS2, "NonDimming Strategy 2 Bad Default Value");
                domainUpDownNonDimS3.SelectedIndex = Project.Current.DemandResponseNonDimmingStrategy3;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownNonDimS3, "NonDimming Strategy 3 Bad Default Value");

                List<HandheldUpDownItem> allDemandResponsePhotoTargetPercents = ConfigurationMgrLocal.GetLoadShedPhotoTargetPercents();
                foreach (HandheldUpDownItem aUIItem in allDemandResponsePhotoTargetPercents)
                {
                    domainUpDownPhotoTargetS1.Items.Add(aUIItem);
                    domainUpDownPhotoTargetS2.Items.Add(aUIItem);
                    domainUpDownPhotoTargetS3.Items.Add(aUIItem);
                }
                // Photocell target defaults are likewise applied as list positions here.
                domainUpDownPhotoTargetS1.SelectedIndex = Project.Current.DemandResponsePhotoTargetStrategy1;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS1, "Photocell Target Level Strategy 1 Bad Default Value");
                domainUpDownPhotoTargetS2.SelectedIndex = Project.Current.DemandResponsePhotoTargetStrategy2;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS2, "Photocell Target Level Strategy 2 Bad Default Value");
                domainUpDownPhotoTargetS3.SelectedIndex = Project.Current.DemandResponsePhotoTargetStrategy3;
                ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS3, "Photocell Target Level Strategy 3 Bad Default Value");
            }
        }

        /// <summary>
        /// Collects every selection on the UI thread, then runs all device writes and storage
        /// updates in one delegate under an indeterminate progress display. A lost-message
        /// exception that escapes shows an error and keeps the form open. On success, a project
        /// being created moves on to the main project form, and the form then closes.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            string sql = String.Empty;
            List<string> paramNames = new List<string>();
            List<object> paramVals = new List<object>();

            RelayPanel permTimeMaster = null;
            // -1 only when there are no relay panels. In that case permTimeMaster stays null, and
            // the delegate checks the same index before using it.
            if (domainUpDownTimeMaster.SelectedIndex != -1)
            {
                HandheldUpDownItem aSelectedRly = (HandheldUpDownItem)domainUpDownTimeMaster.Items[domainUpDownTimeMaster.SelectedIndex];
                permTimeMaster = (RelayPanel)aSelectedRly.ObjectKey;
            }
            // These reads index Items with SelectedIndex directly, so each blink and emergency
            // spinner needs a selection for Save to succeed.
            HandheldUpDownItem selectedBlinkTimeItem = (HandheldUpDownItem)this.domainUpDownBlinkTime.Items[this.domainUpDownBlinkTime.SelectedIndex];
            HandheldUpDownItem selectedBlinkDelayItem = (HandheldUpDownItem)this.domainUpDownBlinkDuration.Items[this.domainUpDownBlinkDuration.SelectedIndex];
            HandheldUpDownItem selectedBlinkOverrideItem = (HandheldUpDownItem)this.domainUpDownBlinkOvrd.Items[this.domainUpDownBlinkOvrd.SelectedIndex];
            HandheldUpDownItem selectedEmergencyAction = (HandheldUpDownItem)domainUpDownEmergencyAction.Items[domainUpDownEmergencyAction.SelectedIndex];
            // Convert.ToByte turns the checkbox state into 1 for checked or 0 for unchecked, which
            // is the single byte written to the device.
            byte blinkWarnEnabled = Convert.ToByte(chkBlinkWarnEnabled.Checked);

            //Save Demand Response Information
            bool isDrNonDimmingEnabled = false;
            bool isDrDimmingEnabled = false;
            List<LoadShed.LoadShedStrategy> allLoadShedStrategies = null;
            List<LoadShed.LoadShedStrategyType> allLoadShedStrategyTypes = null;
            short[,] projectDemandResponseSetting = null;

            // The demand response values are gathered only when the feature is available.
            // Otherwise the lists and array stay null, and every delegate block that uses them is
            // skipped by the same check.
            if (Project.currentProject.isDemandResponseAvailable)
            {
                isDrNonDimmingEnabled = chkDrNonDimmingEnabled.Checked;
                isDrDimmingEnabled = chkDrDimmingEnabled.Checked;

                // These lists will always return in order by ID. Therefore they are assumed to be in order below.
                allLoadShedStrategies = LoadShed.GetAllLoadShedStrategies();  // This List will always be in order by ID
                allLoadShedStrategyTypes = LoadShed.GetAllLoadShedStrategyTypes();  // This List will always be in order by ID

                HandheldUpDownItem selectedItem = new HandheldUpDownItem();

                // projectDemandResponseSetting[StrategyNumber - 1, (int) LoadStrategyType].
                projectDemandResponseSetting = new short[allLoadShedStrategies.Count, allLoadShedStrategyTypes.Count];

                // Get Non Dimming Values for this set of strategies
                selectedItem = (HandheldUpDownItem)this.domainUpDownNonDimS1.Items[this.domainUpDownNonDimS1.SelectedIndex];
                // Column 0 holds the non-dimming setting, the ShortKey of the selected action
                // item.
                projectDemandResponseSetting[0, 0] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownNonDimS2.Items[this.domainUpDownNonDimS2.SelectedIndex];
                projectDemandResponseSetting[1, 0] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownNonDimS3.Items[this.domainUpDownNonDimS3.SelectedIndex];
                projectDemandResponseSetting[2, 0] = selectedItem.ShortKey;

                // Get Dimming Values for this set of strategies
                selectedItem = (HandheldUpDownItem)this.domainUpDownDimS1.Items[this.domainUpDownDimS1.SelectedIndex];
                // Column 1 holds the dimming settings. They are read even while the dimming
                // spinners are disabled.
                projectDemandResponseSetting[0, 1] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownDimS2.Items[this.domainUpDownDimS2.SelectedIndex];
                projectDemandResponseSetting[1, 1] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownDimS3.Items[this.domainUpDownDimS3.SelectedIndex];
                projectDemandResponseSetting[2, 1] = selectedItem.ShortKey;

                // Get Photo Target Values for this set of strategies
                selectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS1.Items[this.domainUpDownPhotoTargetS1.SelectedIndex];
                // Column 2 holds the photocell target settings.
                projectDemandResponseSetting[0, 2] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS2.Items[this.domainUpDownPhotoTargetS2.SelectedIndex];
                projectDemandResponseSetting[1, 2] = selectedItem.ShortKey;
                selectedItem = (HandheldUpDownItem)this.domainUpDownPhotoTargetS3.Items[this.domainUpDownPhotoTargetS3.SelectedIndex];
                projectDemandResponseSetting[2, 2] = selectedItem.ShortKey;
            }

            // The delegate captures the values gathered above and runs inside
            // ProcessWithIndeterminateProgress. The device writes come first and the project and
            // database updates last. A write that rethrows therefore leaves Project.Current and
            // the database unchanged.
            PCconfigToolApp.UI.Base.PCconfigToolBaseForm.IndeterminateProgressDelegate delWriteSystemDefaultsToHW = new PCconfigToolApp.UI.Base.PCconfigToolBaseForm.IndeterminateProgressDelegate(delegate()
            {
                // Re-checks the same index, because permTimeMaster is null when no panel was
                // selected.
                if (domainUpDownTimeMaster.SelectedIndex != -1)
                {
                    permTimeMaster.SetAsPermanentTimeMaster();
                }
                // Each write has its own try block. While ConfigurationMgr.isCreateProcessing is
                // true, a lost message is swallowed and the remaining writes still run. Otherwise
                // the exception is rethrown and the rest of the delegate is skipped.
                try
                {
                    // Each setting has its own fixed four-byte key and is written as a single-byte
                    // value.
                    byte[] configValueIDWarningEnabled = new byte[4] { 0, 0, 1, 1 };
                    CommunicationMgr.WriteDeviceConfigValue(configValueIDWarningEnabled, new byte[] { blinkWarnEnabled });
                }
                catch (LumaCANMessageLostException e1)
                {
                    if (!ConfigurationMgr.isCreateProcessing)
                        throw;
                }
                try
                {
                    byte[] configValueIDWarningDelay = new byte[4] { 0, 0, 1, 3 };
                    // ShortKey is narrowed to a byte, so only its low eight bits are sent.
                    CommunicationMgr.WriteDeviceConfigValue(configValueIDWarningDelay, new byte[] { (byte)(selectedBlinkDelayItem.ShortKey) });
                }
                catch (LumaCANMessageLostException e2)
                {
                    if (!ConfigurationMgr.isCreateProcessing)
                        throw;
                }
                try
                {
                    byte[] configValueIDWarningTime = new byte[4] { 0, 0, 1, 2 };
                    CommunicationMgr.WriteDeviceConfigValue(configValueIDWarningTime, new byte[] { (byte)(selectedBlinkTimeItem.ShortKey) });
                }
                catch (LumaCANMessageLostException e3)
                {
                    if (!ConfigurationMgr.isCreateProcessing)
                        throw;
                }
                try
                {
                    byte[] configValueIDWarningOverride = new byte[4] { 0, 0, 1, 4 };
                    CommunicationMgr.WriteDeviceConfigValue(configValueIDWarningOverride, new byte[] { (byte)(selectedBlinkOverrideItem.ShortKey) });
                }
                catch (LumaCANMessageLostException e4)
                {
                    if (!ConfigurationMgr.isCreateProcessing)
                        throw;
                }
                if (Project.currentProject.isDemandResponseAvailable)
                {
                    // Both enable flags are written in one try block, so a lost message on the
                    // first write skips the second.
                    try
                    {
                        // Enable NonDimming and Dimming
                        byte[] configValueNonDimming = new byte[4] { 0, 0, 5, 1 };
                        CommunicationMgr.WriteDeviceConfigValue(configValueNonDimming, new byte[] { Convert.ToByte(isDrNonDimmingEnabled) });
                        byte[] configValueDimming = new byte[4] { 0, 0, 5, 2 };
                        CommunicationMgr.WriteDeviceConfigValue(configValueDimming, new byte[] { Convert.ToByte(isDrDimmingEnabled) });
                    }
                    catch (LumaCANMessageLostException e5)
                    {
                        if (!ConfigurationMgr.isCreateProcessing)
                            throw;
                    }

                    try
                    {
                        // Non Dimming Percentages
                        byte[] regulatorNonDimming = new byte[allLoadShedStrategies.Count + 1];
                        regulatorNonDimming[0] = (byte)allLoadShedStrategies.Count;
                        int regulatorIndex = 0;
                        for (int strategyNumber = 1; strategyNumber <= allLoadShedStrategies.Count; strategyNumber++)
                        {
                            regulatorIndex += 1;
                            regulatorNonDimming[regulatorIndex] = (byte)projectDemandResponseSetting[strategyNumber - 1, 0];
                        }

                        byte[] configValueNonDimming = { 0, 0, 5, 3 };
                        CommunicationMgr.WriteDeviceConfigValue(configValueNonDimming, regulatorNonDimming);

                        // Dimming Percentages
                        byte[] regulatorDimming = new byte[allLoadShedStrategies.Count + 1];
                        regulatorDimming[0] = (byte)allLoadShedStrategies.Count;
                        regulatorIndex = 0;
                        for (int strategyNumber = 1; strategyNumber <= allLoadShedStrategies.Count; strategyNumber++)
                        {
                            regulatorIndex += 1;
                            regulatorDimming[regulatorIndex] = (byte)projectDemandResponseSetting[strategyNumber - 1, 1];
                        }

                        byte[] configValueDimming = { 0, 0, 5, 4 };
                        CommunicationMgr.WriteDeviceConfigValue(configValueDimming, regulatorDimming);

                        // Photo Target Percentages
                        byte[] regulatorPhotoTarget = new byte[allLoadShedStrategies.Count + 1];
                        regulatorPhotoTarget[0] = (byte)allLoadShedStrategies.Count;
                        regulatorIndex = 0;
                        for (int strategyNumber = 1; strategyNumber <= allLoadShedStrategies.Count; strategyNumber++)
                        {
                            regulatorIndex += 1;
                            regulatorPhotoTarget[regulatorIndex] = (byte)projectDemandResponseSetting[strategyNumber - 1, 2];
                        }

                        byte[] configValuePhotoTarget = { 0, 0, 5, 5 };
                        CommunicationMgr.WriteDeviceConfigValue(configValuePhotoTarget, regulatorPhotoTarget);

                        // Only closed-loop photocells with no load-shed settings of their own
                        // receive the project-wide photocell target payload, at an address made
                        // from their subnet, node and port. Each such photocell also gets a
                        // closed-loop timeout value from CommunicationMgr.GetTimeBytes().
                        // Photocells with their own settings are left unchanged.
                        List<PCconfigToolApp.Entities.Area> allAreas = Area.GetAllAreas();
                        foreach (PCconfigToolApp.Entities.Area aArea in allAreas)
                        {
                            foreach (PCconfigToolApp.Entities.Photocell aPhotocell in aArea.Photocells.Values)
                            {
                                if (aPhotocell.Type == DeviceType.ClosedLoopPhotocell)
                                {
                                    List<PCconfigToolApp.Entities.Photocell.LoadShedStrategy> isConfigured = aPhotocell.LoadShedSettings;
                                    if (isConfigured.Count == 0)
                                    {
                                        byte[] regPhotocellRelayTO = { aPhotocell.Subnet, aPhotocell.NodeId, 0x00, aPhotocell.Port, 75, 0x01 };
                                        CommunicationMgr.WriteDeviceConfigValue(regPhotocellRelayTO, regulatorPhotoTarget);
                                        CommunicationMgr.WriteDeviceConfigValue(aPhotocell.Subnet, aPhotocell.NodeId, 0, aPhotocell.Port, LumaCANTranslate.SystemConfigDBSubProps.ClosedLoopTimeOutDelay, CommunicationMgr.GetTimeBytes());
                                    }
                                }
                            }
                        }
                    }
                    catch (LumaCANMessageLostException e6)
                    {
                        if (!ConfigurationMgr.isCreateProcessing)
                            throw;
                    }
                }

                try
                {
                    // Unlike the four-byte keys above, this key is three bytes long. It is written
                    // whether or not demand response is available.
                    byte[] configValueIDEmergency = new byte[3] { 0, 0, 2 };
                    CommunicationMgr.WriteDeviceConfigValue(configValueIDEmergency, new byte[] { (byte)(selectedEmergencyAction.ShortKey) });
                }
                catch (LumaCANMessageLostException e7)
                {
                    if (!ConfigurationMgr.isCreateProcessing)
                        throw;
                }

                // Project.Current is updated first, and UpdateProjectDefaults then stores those
                // same values.
                Project.Current.BlinkWarnEnabledDefault = ((blinkWarnEnabled == 1) ? true : false);
                Project.Current.BlinkOvrdDefault = (byte)selectedBlinkOverrideItem.ShortKey;
                Project.Current.BlinkTimeDefault = (byte)selectedBlinkTimeItem.ShortKey;
                Project.Current.EmergencyDefault = (byte)selectedEmergencyAction.ShortKey;
                Project.Current.BlinkDelayDefault = (byte)selectedBlinkDelayItem.ShortKey;

                //WriteProjectDefaults
                Project.UpdateProjectDefaults(Project.Current.BlinkWarnEnabledDefault, Project.Current.BlinkOvrdDefault, Project.Current.BlinkTimeDefault, Project.Current.EmergencyDefault, Project.Current.BlinkDelayDefault);

                if (Project.currentProject.isDemandResponseAvailable)
                {
                    // Populate the LoadShedStrategyType Table.
                    LoadShed.updateLoadShedStrategyType(isDrNonDimmingEnabled, NonDimmingStrategyType);
                    LoadShed.updateLoadShedStrategyType(isDrDimmingEnabled, DimmingStrategyType);

                    // The existing records are read once. Then, for each strategy and type pair, a
                    // matching record is updated or a new one is inserted. Example: for strategy 2
                    // and type 1, an existing row gets ShedSetting from
                    // projectDemandResponseSetting[1, 1]; without one,
                    // insertProjectLoadShedStrategy adds it. This indexing assumes strategy
                    // numbers start at 1 and type codes at 0.
                    List<LoadShed.ProjectLoadShedStrategy> allLoadShedStrategy = LoadShed.GetAllProjectLoadShedStrategies();
                    foreach (LoadShed.LoadShedStrategy loadShedStrategy in allLoadShedStrategies)
                    {
                        foreach (LoadShed.LoadShedStrategyType loadShedStrategyType in allLoadShedStrategyTypes)
                        {
                            bool isConfigured = false;
                            for (int i = 0; i < allLoadShedStrategy.Count; i++)
                            {
                                // Check to see if its a record we have to update
                                if (loadShedStrategy.strategyNumber == allLoadShedStrategy[i].strategyNumber && loadShedStrategyType.type == allLoadShedStrategy[i].type)
                                {
                                    isConfigured = true;
                                    sql = "UPDATE ProjectLoadShedStrategy \r\n                                               SET ShedSetting = @ShedSetting\r\n\t                                         WHERE StrategyNumber = @StrategyNumber\r\n                                               AND StrategyTypeId = @StrategyTypeId";
                                    paramNames = new List<string> { "@ShedSetting", "@StrategyNumber", "@StrategyTypeId" };
                                    paramVals = new List<object> { (byte)projectDemandResponseSetting[loadShedStrategy.strategyNumber - 1, (int)loadShedStrategyType.type], loadShedStrategy.strategyNumber, loadShedStrategyType.type };
                                    DBMgr.ExecNonQuery(sql, paramNames, paramVals);
                                    // Stops after the first matching record, so each pair is
                                    // updated at most once.
                                    break;
                                }
                            }
                            if (!isConfigured)
                            {
                                LoadShed.insertProjectLoadShedStrategy(loadShedStrategy.strategyNumber, loadShedStrategyType.type, (byte)projectDemandResponseSetting[loadShedStrategy.strategyNumber - 1, (int)loadShedStrategyType.type]);
                            }
                        }
                    }
                    // Mirrors the saved values into Project.Current, so PopulateDefaults shows
                    // them the next time the form opens.
                    Project.Current.DemandResponseDimmingEnabled = isDrDimmingEnabled;
                    Project.Current.DemandResponseNonDimmingEnabled = isDrNonDimmingEnabled;
                    Project.Current.DemandResponseNonDimmingStrategy1 = (byte)projectDemandResponseSetting[0, 0];
                    Project.Current.DemandResponseNonDimmingStrategy2 = (byte)projectDemandResponseSetting[1, 0];
                    Project.Current.DemandResponseNonDimmingStrategy3 = (byte)projectDemandResponseSetting[2, 0];
                    Project.Current.DemandResponseDimmingStrategy1 = (byte)projectDemandResponseSetting[0, 1];
                    Project.Current.DemandResponseDimmingStrategy2 = (byte)projectDemandResponseSetting[1, 1];
                    Project.Current.DemandResponseDimmingStrategy3 = (byte)projectDemandResponseSetting[2, 1];
                    Project.Current.DemandResponsePhotoTargetStrategy1 = (byte)projectDemandResponseSetting[0, 2];
                    Project.Current.DemandResponsePhotoTargetStrategy2 = (byte)projectDemandResponseSetting[1, 2];
                    Project.Current.DemandResponsePhotoTargetStrategy3 = (byte)projectDemandResponseSetting[2, 2];
                }
            });
            // A lost-message exception that leaves the delegate is caught here. The error is shown
            // and the method returns without closing, so the user can save again.
            try
            {
                ProcessWithIndeterminateProgress(delWriteSystemDefaultsToHW);
            }
            catch (LumaCANMessageLostException lummsx)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                return;
            }
            // During project creation, a successful save opens the main project form and appends
            // the project name to the parent form's title. It then clears the flag, so later saves
            // rethrow lost messages.
            if (ConfigurationMgr.isCreateProcessing == true)
            {
                ProjectMainForm theForm = new ProjectMainForm();
                this.ParentForm.Text = this.ParentForm.Text + " - Project " + Project.currentProject.Name;
                openNewForm(this, theForm);
                ConfigurationMgr.isCreateProcessing = false;
            }
            this.Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            // Closes without writing anything; settings edited on the form are discarded.
            this.Close();
        }

        /// <summary>
        /// Turns the three dimming spinners on or off to match the checkbox. BtnSave_Click still
        /// reads and saves their values while they are disabled.
        /// </summary>
        private void chkDrDimmingEnabled_CheckStateChanged(object sender, EventArgs e)
        {
            if (chkDrDimmingEnabled.Checked)
            {
                this.domainUpDownDimS1.Enabled = true;
                this.domainUpDownDimS2.Enabled = true;
                this.domainUpDownDimS3.Enabled = true;
            }
            else
            {
                this.domainUpDownDimS1.Enabled = false;
                this.domainUpDownDimS2.Enabled = false;
                this.domainUpDownDimS3.Enabled = false;
            }
        }

        private void chkDrNonDimmingEnabled_CheckStateChanged(object sender, EventArgs e)
        {
            // Same enabling rule as the dimming handler, applied to the three non-dimming
            // spinners.
            if (this.chkDrNonDimmingEnabled.Checked)
            {
                this.domainUpDownNonDimS1.Enabled = true;
                this.domainUpDownNonDimS2.Enabled = true;
                this.domainUpDownNonDimS3.Enabled = true;
            }
            else
            {
                this.domainUpDownNonDimS1.Enabled = false;
                this.domainUpDownNonDimS2.Enabled = false;
                this.domainUpDownNonDimS3.Enabled = false;
            }
        }

        /// <summary>
        /// Checks the typed text only if it changed since the last successful check. On failure,
        /// e.Cancel keeps focus on the spinner. On success, the flag is cleared so later focus
        /// changes skip the check.
        /// </summary>
        private void domainUpDownDimS1_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDimS1Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS1, "Please select or enter a valid dimming percentage for Strategy 1");
                if (!e.Cancel)
                {
                    isDimS1Changed = false;
                }
            }
        }

        /// <summary>
        /// Also fires on arrow clicks and on Text assignments made in code, so any change marks the
        /// value for checking.
        /// </summary>
        private void domainUpDownDimS1_TextChanged(object sender, EventArgs e)
        {
            isDimS1Changed = true;
        }

        /// <summary>
        /// Same rule as the Strategy 1 dimming validator, applied to Strategy 2.
        /// </summary>
        private void domainUpDownDimS2_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDimS2Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS2, "Please select or enter a valid dimming percentage for Strategy 2");
                if (!e.Cancel)
                {
                    isDimS2Changed = false;
                }
            }
        }

        private void domainUpDownDimS2_TextChanged(object sender, EventArgs e)
        {
            isDimS2Changed = true;
        }

        /// <summary>
        /// Same rule as the Strategy 1 dimming validator, applied to Strategy 3.
        /// </summary>
        private void domainUpDownDimS3_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDimS3Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownDimS3, "Please select or enter a valid dimming percentage for Strategy 3");
                if (!e.Cancel)
                {
                    isDimS3Changed = false;
                }
            }
        }

        private void domainUpDownDimS3_TextChanged(object sender, EventArgs e)
        {
            isDimS3Changed = true;
        }

        /// <summary>
        /// Same change-gated check for the photocell target of Strategy 1, with its own message.
        /// </summary>
        private void domainUpDownPhotoTargetS1_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isPhotoTargetS1Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS1, "Please select or enter a valid photocell target level percentage for Strategy 1");
                if (!e.Cancel)
                {
                    isPhotoTargetS1Changed = false;
                }
            }
        }

        private void domainUpDownPhotoTargetS1_TextChanged(object sender, EventArgs e)
        {
            isPhotoTargetS1Changed = true;
        }

        /// <summary>
        /// Same change-gated check for the photocell target of Strategy 2.
        /// </summary>
        private void domainUpDownPhotoTargetS2_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isPhotoTargetS2Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS2, "Please select or enter a valid photocell target level percentage for Strategy 2");
                if (!e.Cancel)
                {
                    isPhotoTargetS2Changed = false;
                }
            }
        }

        private void domainUpDownPhotoTargetS2_TextChanged(object sender, EventArgs e)
        {
            isPhotoTargetS2Changed = true;
        }

        /// <summary>
        /// Same change-gated check for the photocell target of Strategy 3.
        /// </summary>
        private void domainUpDownPhotoTargetS3_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isPhotoTargetS3Changed)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(this.domainUpDownPhotoTargetS3, "Please select or enter a valid photocell target level percentage for Strategy 3");
                if (!e.Cancel)
                {
                    isPhotoTargetS3Changed = false;
                }
            }
        }

        private void domainUpDownPhotoTargetS3_TextChanged(object sender, EventArgs e)
        {
            isPhotoTargetS3Changed = true;
        }

        private void SystemDefaultsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // WinForms can set Cancel when a control fails validation as the form closes. Clearing
            // it lets the form close even while a spinner holds invalid text.
            e.Cancel = false;
        }
        #endregion
    }
}
