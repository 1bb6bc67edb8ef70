namespace PCconfigToolApp.UI.Configuring
{
    partial class InputDetailForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblAIBoardDetail;
        private System.Windows.Forms.TabControl tabControlAIBoard;
        private System.Windows.Forms.TabPage tabPageAIBoard;
        private System.Windows.Forms.TabPage tabPageDevices;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Label lblDescription;
        private System.Windows.Forms.BindingSource bindingSourceInputDevices;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgDevices;
        private System.Windows.Forms.Label lblSize;
        private bool isNodeIdChanged;
        private System.Windows.Forms.Button btnLocate;

        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnUpdate;
        private System.Windows.Forms.DomainUpDown domainUpDownNodeId;
        private System.Windows.Forms.Label lblAddNodeId;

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
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblAIBoardDetail = new System.Windows.Forms.Label();
            this.tabControlAIBoard = new System.Windows.Forms.TabControl();
            this.tabPageAIBoard = new System.Windows.Forms.TabPage();
            this.domainUpDownNodeId = new System.Windows.Forms.DomainUpDown();
            this.lblAddNodeId = new System.Windows.Forms.Label();
            this.lblSize = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tabPageDevices = new System.Windows.Forms.TabPage();
            this.btnUpdate = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.dgDevices = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.bindingSourceInputDevices = new System.Windows.Forms.BindingSource(this.components);
            this.btnLocate = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.tabControlAIBoard.SuspendLayout();
            this.tabPageAIBoard.SuspendLayout();
            this.tabPageDevices.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgDevices)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceInputDevices)).BeginInit();
            this.SuspendLayout();
            // 
            // panelIndeterminateProgress
            // 
            this.panelIndeterminateProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
            this.panelIndeterminateProgress.Location = new System.Drawing.Point(0, 0);
            this.panelIndeterminateProgress.Size = new System.Drawing.Size(373, 32);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(399, 482);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 2;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(459, 482);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblAIBoardDetail
            // 
            this.lblAIBoardDetail.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top)));
            this.lblAIBoardDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblAIBoardDetail.Location = new System.Drawing.Point(79, 92);
            this.lblAIBoardDetail.Name = "lblAIBoardDetail";
            this.lblAIBoardDetail.Size = new System.Drawing.Size(373, 20);
            this.lblAIBoardDetail.TabIndex = 9;
            this.lblAIBoardDetail.Text = "Input Board Detail";
            this.lblAIBoardDetail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // tabControlAIBoard
            // 
            this.tabControlAIBoard.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControlAIBoard.Controls.Add(this.tabPageAIBoard);
            this.tabControlAIBoard.Controls.Add(this.tabPageDevices);
            this.tabControlAIBoard.Location = new System.Drawing.Point(12, 141);
            this.tabControlAIBoard.Name = "tabControlAIBoard";
            this.tabControlAIBoard.SelectedIndex = 0;
            this.tabControlAIBoard.Size = new System.Drawing.Size(540, 323);
            this.tabControlAIBoard.TabIndex = 0;
            // 
            // tabPageAIBoard
            // 
            this.tabPageAIBoard.Controls.Add(this.domainUpDownNodeId);
            this.tabPageAIBoard.Controls.Add(this.lblAddNodeId);
            this.tabPageAIBoard.Controls.Add(this.lblSize);
            this.tabPageAIBoard.Controls.Add(this.tbDescription);
            this.tabPageAIBoard.Controls.Add(this.lblDescription);
            this.tabPageAIBoard.Location = new System.Drawing.Point(4, 22);
            this.tabPageAIBoard.Name = "tabPageAIBoard";
            this.tabPageAIBoard.Size = new System.Drawing.Size(532, 297);
            this.tabPageAIBoard.TabIndex = 0;
            this.tabPageAIBoard.Text = "Input Board";
            // 
            // domainUpDownNodeId
            // 
            this.domainUpDownNodeId.Location = new System.Drawing.Point(130, 127);
            this.domainUpDownNodeId.Name = "domainUpDownNodeId";
            this.domainUpDownNodeId.Size = new System.Drawing.Size(53, 20);
            this.domainUpDownNodeId.TabIndex = 20;
            this.domainUpDownNodeId.TextChanged += new System.EventHandler(this.domainUpDownNodeId_TextChanged);
            this.domainUpDownNodeId.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownNodeId_Validating);
            // 
            // lblAddNodeId
            // 
            this.lblAddNodeId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAddNodeId.Location = new System.Drawing.Point(3, 127);
            this.lblAddNodeId.Name = "lblAddNodeId";
            this.lblAddNodeId.Size = new System.Drawing.Size(121, 30);
            this.lblAddNodeId.TabIndex = 19;
            this.lblAddNodeId.Text = "LumaCAN Node Id:";
            this.lblAddNodeId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblSize
            // 
            this.lblSize.Location = new System.Drawing.Point(19, 157);
            this.lblSize.Name = "lblSize";
            this.lblSize.Size = new System.Drawing.Size(265, 20);
            this.lblSize.TabIndex = 0;
            this.lblSize.Text = "Size: 16";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(99, 29);
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbDescription.Size = new System.Drawing.Size(357, 50);
            this.tbDescription.TabIndex = 0;
            // 
            // lblDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(19, 29);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(74, 20);
            this.lblDescription.TabIndex = 1;
            this.lblDescription.Text = "Description";
            // 
            // tabPageDevices
            // 
            this.tabPageDevices.Controls.Add(this.btnUpdate);
            this.tabPageDevices.Controls.Add(this.btnDelete);
            this.tabPageDevices.Controls.Add(this.dgDevices);
            this.tabPageDevices.Location = new System.Drawing.Point(4, 22);
            this.tabPageDevices.Name = "tabPageDevices";
            this.tabPageDevices.Size = new System.Drawing.Size(532, 297);
            this.tabPageDevices.TabIndex = 1;
            this.tabPageDevices.Text = "Devices";
            // 
            // btnUpdate
            // 
            this.btnUpdate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnUpdate.Location = new System.Drawing.Point(323, 272);
            this.btnUpdate.Name = "btnUpdate";
            this.btnUpdate.Size = new System.Drawing.Size(60, 20);
            this.btnUpdate.TabIndex = 11;
            this.btnUpdate.Text = "Update";
            this.btnUpdate.Click += new System.EventHandler(this.btnUpdate_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDelete.Location = new System.Drawing.Point(383, 272);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(60, 20);
            this.btnDelete.TabIndex = 10;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // dgDevices
            // 
            this.dgDevices.AllowNavigation = false;
            this.dgDevices.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgDevices.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgDevices.CaptionVisible = false;
            this.dgDevices.DataMember = "";
            this.dgDevices.DataSource = this.bindingSourceInputDevices;
            this.dgDevices.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgDevices.Location = new System.Drawing.Point(6, 6);
            this.dgDevices.Name = "dgDevices";
            this.dgDevices.ReadOnly = true;
            this.dgDevices.Size = new System.Drawing.Size(523, 260);
            this.dgDevices.TabIndex = 5;
            this.dgDevices.Resize += new System.EventHandler(this.dgDevices_Resize);
            this.dgDevices.DoubleClick += new System.EventHandler(this.DgDevices_Click);
            // 
            // btnLocate
            // 
            this.btnLocate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLocate.Enabled = false;
            this.btnLocate.Location = new System.Drawing.Point(339, 482);
            this.btnLocate.Name = "btnLocate";
            this.btnLocate.Size = new System.Drawing.Size(60, 20);
            this.btnLocate.TabIndex = 1;
            this.btnLocate.Text = "Locate";
            this.btnLocate.Visible = false;
            this.btnLocate.Click += new System.EventHandler(this.BtnLocate_Click);
            // 
            // InputDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblAIBoardDetail);
            this.Controls.Add(this.btnLocate);
            this.Controls.Add(this.tabControlAIBoard);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.MaximizeBox = false; 
            this.MinimizeBox = false;
            this.Name = "InputDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.InputDetailForm_Load);
            this.Activated += new System.EventHandler(this.InputDetailForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.InputDetailForm_FormClosing);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.tabControlAIBoard, 0);
            this.Controls.SetChildIndex(this.btnLocate, 0);
            this.Controls.SetChildIndex(this.lblAIBoardDetail, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.tabControlAIBoard.ResumeLayout(false);
            this.tabPageAIBoard.ResumeLayout(false);
            this.tabPageAIBoard.PerformLayout();
            this.tabPageDevices.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgDevices)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceInputDevices)).EndInit();
            this.ResumeLayout(false);

        }// InitializeComponent()

        #endregion Windows Form Designer generated code

    }// partial class InputDetailForm
}//namespace PCconfigToolApp.UI.Configuring
