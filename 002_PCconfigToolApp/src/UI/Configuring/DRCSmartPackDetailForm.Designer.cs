namespace PCconfigToolApp.UI.Configuring
{
    partial class DRCSmartPackDetailForm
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
            this.lblSmartPackDetail = new System.Windows.Forms.Label();
            this.lblSize = new System.Windows.Forms.Label();
            this.lblChannels = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.lblRelays = new System.Windows.Forms.Label();
            this.bindingSourceRelays = new System.Windows.Forms.BindingSource(this.components);
            this.dgRelays = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelays)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSmartPackDetail
            // 
            this.lblSmartPackDetail.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSmartPackDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSmartPackDetail.Location = new System.Drawing.Point(89, 93);
            this.lblSmartPackDetail.Name = "lblSmartPackDetail";
            this.lblSmartPackDetail.Size = new System.Drawing.Size(400, 20);
            this.lblSmartPackDetail.TabIndex = 10;
            this.lblSmartPackDetail.Text = "DRC Smart Pack Details";
            this.lblSmartPackDetail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblSize
            // 
            this.lblSize.Location = new System.Drawing.Point(26, 150);
            this.lblSize.Name = "lblSize";
            this.lblSize.Size = new System.Drawing.Size(200, 20);
            this.lblSize.TabIndex = 1;
            this.lblSize.Text = "Size: ";
            // 
            // lblChannels
            // 
            this.lblChannels.Location = new System.Drawing.Point(26, 174);
            this.lblChannels.Name = "lblChannels";
            this.lblChannels.Size = new System.Drawing.Size(200, 20);
            this.lblChannels.TabIndex = 2;
            this.lblChannels.Text = "Channels: ";
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(26, 202);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(75, 20);
            this.lblDescription.TabIndex = 3;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(106, 200);
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(260, 20);
            this.tbDescription.TabIndex = 0;
            // 
            // lblRelays
            // 
            this.lblRelays.Location = new System.Drawing.Point(26, 232);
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
            this.dgRelays.Location = new System.Drawing.Point(26, 252);
            this.dgRelays.Name = "dgRelays";
            this.dgRelays.ReadOnly = true;
            this.dgRelays.Size = new System.Drawing.Size(536, 220);
            this.dgRelays.TabIndex = 5;
            this.dgRelays.DoubleClick += new System.EventHandler(this.DgRelays_Click);
            this.dgRelays.Resize += new System.EventHandler(this.dgRelays_Resize);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.Location = new System.Drawing.Point(226, 490);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(60, 20);
            this.btnOK.TabIndex = 6;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(292, 490);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // DRCSmartPackDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblSmartPackDetail);
            this.Controls.Add(this.lblSize);
            this.Controls.Add(this.lblChannels);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.lblRelays);
            this.Controls.Add(this.dgRelays);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DRCSmartPackDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.DRCSmartPackDetailForm_Load);
            this.Activated += new System.EventHandler(this.DRCSmartPackDetailForm_Activated);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.dgRelays, 0);
            this.Controls.SetChildIndex(this.lblRelays, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.lblChannels, 0);
            this.Controls.SetChildIndex(this.lblSize, 0);
            this.Controls.SetChildIndex(this.lblSmartPackDetail, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelays)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelays)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblSmartPackDetail;
        private System.Windows.Forms.Label lblSize;
        private System.Windows.Forms.Label lblChannels;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Label lblRelays;
        private System.Windows.Forms.BindingSource bindingSourceRelays;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgRelays;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
    }
}
