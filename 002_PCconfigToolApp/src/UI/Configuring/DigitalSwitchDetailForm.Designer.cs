namespace PCconfigToolApp.UI.Configuring
{
    partial class DigitalSwitchDetailForm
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
            this.lblDigitalSwitchDetail = new System.Windows.Forms.Label();
            this.lblId = new System.Windows.Forms.Label();
            this.numericUpDownId = new System.Windows.Forms.NumericUpDown();
            this.bindingSourceButtons = new System.Windows.Forms.BindingSource(this.components);
            this.dgSwitchButtons = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.btnLocate = new System.Windows.Forms.Button();
            this.domainUpDownNodeId = new System.Windows.Forms.DomainUpDown();
            this.lblAddNodeId = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceButtons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitchButtons)).BeginInit();
            this.SuspendLayout();
            // 
            // lblDigitalSwitchDetail
            // 
            this.lblDigitalSwitchDetail.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblDigitalSwitchDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblDigitalSwitchDetail.Location = new System.Drawing.Point(123, 118);
            this.lblDigitalSwitchDetail.Name = "lblDigitalSwitchDetail";
            this.lblDigitalSwitchDetail.Size = new System.Drawing.Size(305, 20);
            this.lblDigitalSwitchDetail.TabIndex = 12;
            this.lblDigitalSwitchDetail.Text = "Digital Switch Detail";
            this.lblDigitalSwitchDetail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblId
            // 
            this.lblId.Location = new System.Drawing.Point(308, 186);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(53, 20);
            this.lblId.TabIndex = 10;
            this.lblId.Text = "Id";
            this.lblId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // numericUpDownId
            // 
            this.numericUpDownId.Location = new System.Drawing.Point(370, 182);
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
            this.numericUpDownId.Size = new System.Drawing.Size(59, 20);
            this.numericUpDownId.TabIndex = 0;
            this.numericUpDownId.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // dgSwitchButtons
            // 
            this.dgSwitchButtons.AllowNavigation = false;
            this.dgSwitchButtons.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgSwitchButtons.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgSwitchButtons.CaptionVisible = false;
            this.dgSwitchButtons.DataMember = "";
            this.dgSwitchButtons.DataSource = this.bindingSourceButtons;
            this.dgSwitchButtons.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgSwitchButtons.Location = new System.Drawing.Point(104, 276);
            this.dgSwitchButtons.Name = "dgSwitchButtons";
            this.dgSwitchButtons.ReadOnly = true;
            this.dgSwitchButtons.Size = new System.Drawing.Size(325, 71);
            this.dgSwitchButtons.TabIndex = 2;
            this.dgSwitchButtons.Resize += new System.EventHandler(this.dgSwitchButtons_Resize);
            this.dgSwitchButtons.DoubleClick += new System.EventHandler(this.DgSwitchButtons_Click);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(308, 373);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 4;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(368, 373);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(101, 212);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(76, 20);
            this.lblDescription.TabIndex = 9;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(170, 212);
            this.tbDescription.MaxLength = 50;
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(259, 58);
            this.tbDescription.TabIndex = 1;
            // 
            // btnLocate
            // 
            this.btnLocate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLocate.Enabled = false;
            this.btnLocate.Location = new System.Drawing.Point(248, 373);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(60, 20);
            this.btnLocate.TabIndex = 3;
            this.btnLocate.Text = "Locate";
            this.btnLocate.Visible = false;
            this.btnLocate.Click += new System.EventHandler(this.BtnLocate_Click);
            // 
            // domainUpDownNodeId
            // 
            this.domainUpDownNodeId.Location = new System.Drawing.Point(228, 183);
            this.domainUpDownNodeId.Name = "domainUpDownNodeId";
            this.domainUpDownNodeId.Size = new System.Drawing.Size(53, 20);
            this.domainUpDownNodeId.TabIndex = 22;
            this.domainUpDownNodeId.TextChanged += new System.EventHandler(this.domainUpDownNodeId_TextChanged);
            this.domainUpDownNodeId.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownNodeId_Validating);
            // 
            // lblAddNodeId
            // 
            this.lblAddNodeId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAddNodeId.Location = new System.Drawing.Point(101, 183);
            this.lblAddNodeId.Name = "lblAddNodeId";
            this.lblAddNodeId.Size = new System.Drawing.Size(121, 19);
            this.lblAddNodeId.TabIndex = 21;
            this.lblAddNodeId.Text = "LumaCAN Node Id:";
            this.lblAddNodeId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // DigitalSwitchDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.domainUpDownNodeId);
            this.Controls.Add(this.lblAddNodeId);
            this.Controls.Add(this.lblDigitalSwitchDetail);
            this.Controls.Add(this.btnLocate);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.dgSwitchButtons);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.numericUpDownId);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblId);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DigitalSwitchDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.DigitalSwitchDetailForm_Load);
            this.Activated += new System.EventHandler(this.DigitalSwitchDetailForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DigitalSwitchDetailForm_FormClosing);
            this.Controls.SetChildIndex(this.lblId, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.numericUpDownId, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.dgSwitchButtons, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.lblDigitalSwitchDetail, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.lblAddNodeId, 0);
            this.Controls.SetChildIndex(this.domainUpDownNodeId, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceButtons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitchButtons)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblDigitalSwitchDetail;
        private System.Windows.Forms.Label lblId;
        private System.Windows.Forms.NumericUpDown numericUpDownId;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgSwitchButtons;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.BindingSource bindingSourceButtons;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Button btnLocate;
        private System.Windows.Forms.DomainUpDown domainUpDownNodeId;
        private System.Windows.Forms.Label lblAddNodeId;
    }
}
