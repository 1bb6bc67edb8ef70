namespace PCconfigToolApp.UI.Configuring
{
    partial class RelayPanelDetailForm
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblRelayPanelDetail = new System.Windows.Forms.Label();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabDetails = new System.Windows.Forms.TabPage();
            this.tabNetwork = new System.Windows.Forms.TabPage();
            this.lblSize = new System.Windows.Forms.Label();
            this.lblChannels = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.lblRelays = new System.Windows.Forms.Label();
            this.bindingSourceRelays = new System.Windows.Forms.BindingSource(this.components);
            this.dgRelays = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.networkSettingsUC1 = new PCconfigToolApp.UI.UserControls.NetworkSettingsUC();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelays)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabDetails.SuspendLayout();
            this.tabNetwork.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblRelayPanelDetail
            // 
            this.lblRelayPanelDetail.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblRelayPanelDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblRelayPanelDetail.Location = new System.Drawing.Point(89, 93);
            this.lblRelayPanelDetail.Name = "lblRelayPanelDetail";
            this.lblRelayPanelDetail.Size = new System.Drawing.Size(400, 20);
            this.lblRelayPanelDetail.TabIndex = 10;
            this.lblRelayPanelDetail.Text = "Relay Panel Details";
            this.lblRelayPanelDetail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.Controls.Add(this.tabDetails);
            this.tabControl.Controls.Add(this.tabNetwork);
            this.tabControl.Location = new System.Drawing.Point(6, 116);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(566, 370);
            this.tabControl.TabIndex = 0;
            // 
            // tabDetails
            // 
            this.tabDetails.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.tabDetails.Controls.Add(this.lblSize);
            this.tabDetails.Controls.Add(this.lblChannels);
            this.tabDetails.Controls.Add(this.lblDescription);
            this.tabDetails.Controls.Add(this.tbDescription);
            this.tabDetails.Controls.Add(this.lblRelays);
            this.tabDetails.Controls.Add(this.dgRelays);
            this.tabDetails.Location = new System.Drawing.Point(4, 22);
            this.tabDetails.Name = "tabDetails";
            this.tabDetails.Size = new System.Drawing.Size(558, 344);
            this.tabDetails.TabIndex = 0;
            this.tabDetails.Text = "Details";
            // 
            // lblSize
            // 
            this.lblSize.Location = new System.Drawing.Point(10, 10);
            this.lblSize.Name = "lblSize";
            this.lblSize.Size = new System.Drawing.Size(200, 20);
            this.lblSize.TabIndex = 1;
            this.lblSize.Text = "Size: ";
            // 
            // lblChannels
            // 
            this.lblChannels.Location = new System.Drawing.Point(10, 34);
            this.lblChannels.Name = "lblChannels";
            this.lblChannels.Size = new System.Drawing.Size(200, 20);
            this.lblChannels.TabIndex = 2;
            this.lblChannels.Text = "Channels: ";
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(10, 62);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(75, 20);
            this.lblDescription.TabIndex = 3;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(90, 60);
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(260, 20);
            this.tbDescription.TabIndex = 0;
            // 
            // lblRelays
            // 
            this.lblRelays.Location = new System.Drawing.Point(10, 92);
            this.lblRelays.Name = "lblRelays";
            this.lblRelays.Size = new System.Drawing.Size(200, 20);
            this.lblRelays.TabIndex = 4;
            this.lblRelays.Text = "Relays";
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
            this.dgRelays.DataSource = this.bindingSourceRelays;
            this.dgRelays.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgRelays.Location = new System.Drawing.Point(10, 112);
            this.dgRelays.Name = "dgRelays";
            this.dgRelays.ReadOnly = true;
            this.dgRelays.Size = new System.Drawing.Size(536, 222);
            this.dgRelays.TabIndex = 5;
            this.dgRelays.DoubleClick += new System.EventHandler(this.DgRelays_Click);
            this.dgRelays.Resize += new System.EventHandler(this.dgRelays_Resize);
            // 
            // tabNetwork
            // 
            this.tabNetwork.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.tabNetwork.Controls.Add(this.networkSettingsUC1);
            this.tabNetwork.Location = new System.Drawing.Point(4, 22);
            this.tabNetwork.Name = "tabNetwork";
            this.tabNetwork.Size = new System.Drawing.Size(558, 344);
            this.tabNetwork.TabIndex = 1;
            this.tabNetwork.Text = "Network";
            // 
            // networkSettingsUC1
            // 
            this.networkSettingsUC1.Location = new System.Drawing.Point(0, 0);
            this.networkSettingsUC1.Name = "networkSettingsUC1";
            this.networkSettingsUC1.Size = new System.Drawing.Size(548, 344);
            this.networkSettingsUC1.TabIndex = 0;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.Location = new System.Drawing.Point(226, 490);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(60, 20);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(292, 490);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // RelayPanelDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblRelayPanelDetail);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RelayPanelDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.RelayPanelDetailForm_Load);
            this.Activated += new System.EventHandler(this.RelayPanelDetailForm_Activated);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.tabControl, 0);
            this.Controls.SetChildIndex(this.lblRelayPanelDetail, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.tabNetwork.ResumeLayout(false);
            this.tabDetails.ResumeLayout(false);
            this.tabDetails.PerformLayout();
            this.tabControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelays)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblRelayPanelDetail;
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage tabDetails;
        private System.Windows.Forms.TabPage tabNetwork;
        private System.Windows.Forms.Label lblSize;
        private System.Windows.Forms.Label lblChannels;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Label lblRelays;
        private System.Windows.Forms.BindingSource bindingSourceRelays;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgRelays;
        private PCconfigToolApp.UI.UserControls.NetworkSettingsUC networkSettingsUC1;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
    }
}
