namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaPhotocellZoneForm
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
            this.bindingSourceRelaysAndGroups = new System.Windows.Forms.BindingSource(this.components);
            this.dgRelaysAndGroups = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.numericUpDownZoneValOne = new System.Windows.Forms.NumericUpDown();
            this.lblZoneValOne = new System.Windows.Forms.Label();
            this.numericUpDownZoneValTwo = new System.Windows.Forms.NumericUpDown();
            this.lblZoneValTwo = new System.Windows.Forms.Label();
            this.lblPhotocellZone = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysAndGroups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelaysAndGroups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownZoneValOne)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownZoneValTwo)).BeginInit();
            this.SuspendLayout();
            // 
            // dgRelaysAndGroups
            // 
            this.dgRelaysAndGroups.AllowNavigation = false;
            this.dgRelaysAndGroups.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.dgRelaysAndGroups.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgRelaysAndGroups.CaptionVisible = false;
            this.dgRelaysAndGroups.DataMember = "";
            this.dgRelaysAndGroups.DataSource = this.bindingSourceRelaysAndGroups;
            this.dgRelaysAndGroups.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgRelaysAndGroups.Location = new System.Drawing.Point(154, 304);
            this.dgRelaysAndGroups.Name = "dgRelaysAndGroups";
            this.dgRelaysAndGroups.ReadOnly = true;
            this.dgRelaysAndGroups.Size = new System.Drawing.Size(292, 148);
            this.dgRelaysAndGroups.TabIndex = 3;
            this.dgRelaysAndGroups.Resize += new System.EventHandler(this.dgRelaysAndGroups_Resize);
            this.dgRelaysAndGroups.Click += new System.EventHandler(this.DgRelaysAndGroups_Click);
            // 
            // numericUpDownZoneValOne
            // 
            this.numericUpDownZoneValOne.Location = new System.Drawing.Point(285, 251);
            this.numericUpDownZoneValOne.Name = "numericUpDownZoneValOne";
            this.numericUpDownZoneValOne.Size = new System.Drawing.Size(50, 20);
            this.numericUpDownZoneValOne.TabIndex = 1;
            this.numericUpDownZoneValOne.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            // 
            // lblZoneValOne
            // 
            this.lblZoneValOne.Location = new System.Drawing.Point(153, 255);
            this.lblZoneValOne.Name = "lblZoneValOne";
            this.lblZoneValOne.Size = new System.Drawing.Size(125, 20);
            this.lblZoneValOne.TabIndex = 11;
            this.lblZoneValOne.Text = "Gain Numerator";
            // 
            // numericUpDownZoneValTwo
            // 
            this.numericUpDownZoneValTwo.Location = new System.Drawing.Point(285, 277);
            this.numericUpDownZoneValTwo.Name = "numericUpDownZoneValTwo";
            this.numericUpDownZoneValTwo.Size = new System.Drawing.Size(50, 20);
            this.numericUpDownZoneValTwo.TabIndex = 2;
            this.numericUpDownZoneValTwo.Value = new decimal(new int[] {
            20,
            0,
            0,
            0});
            // 
            // lblZoneValTwo
            // 
            this.lblZoneValTwo.Location = new System.Drawing.Point(153, 281);
            this.lblZoneValTwo.Name = "lblZoneValTwo";
            this.lblZoneValTwo.Size = new System.Drawing.Size(124, 20);
            this.lblZoneValTwo.TabIndex = 12;
            this.lblZoneValTwo.Text = "Gain Denominator";
            // 
            // lblPhotocellZone
            // 
            this.lblPhotocellZone.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblPhotocellZone.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPhotocellZone.Location = new System.Drawing.Point(141, 118);
            this.lblPhotocellZone.Name = "lblPhotocellZone";
            this.lblPhotocellZone.Size = new System.Drawing.Size(314, 20);
            this.lblPhotocellZone.TabIndex = 10;
            this.lblPhotocellZone.Text = "Photocell Zone";
            this.lblPhotocellZone.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(386, 458);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(326, 458);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(60, 20);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(154, 207);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(123, 20);
            this.lblDescription.TabIndex = 9;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(285, 207);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(191, 40);
            this.tbDescription.TabIndex = 0;
            this.tbDescription.Text = "Zone 1";
            // 
            // AreaPhotocellZoneForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblZoneValTwo);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.dgRelaysAndGroups);
            this.Controls.Add(this.lblPhotocellZone);
            this.Controls.Add(this.numericUpDownZoneValOne);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.numericUpDownZoneValTwo);
            this.Controls.Add(this.lblZoneValOne);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaPhotocellZoneForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaPhotocellZoneForm_Load);
            this.Activated += new System.EventHandler(this.AreaPhotocellZoneForm_Activated);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblZoneValOne, 0);
            this.Controls.SetChildIndex(this.numericUpDownZoneValTwo, 0);
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.numericUpDownZoneValOne, 0);
            this.Controls.SetChildIndex(this.lblPhotocellZone, 0);
            this.Controls.SetChildIndex(this.dgRelaysAndGroups, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.lblZoneValTwo, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelaysAndGroups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelaysAndGroups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownZoneValOne)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownZoneValTwo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.NumericUpDown numericUpDownZoneValOne;
        private System.Windows.Forms.Label lblZoneValOne;
        private System.Windows.Forms.NumericUpDown numericUpDownZoneValTwo;
        private System.Windows.Forms.Label lblZoneValTwo;
        private System.Windows.Forms.Label lblPhotocellZone;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgRelaysAndGroups;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.BindingSource bindingSourceRelaysAndGroups;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
    }
}
