namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaSwitchAddForm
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
            this.lblAddSwitch = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dgSwitches = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGridView();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblShiftCntrl = new System.Windows.Forms.Label();
            this.Id = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Input = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Button = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitches)).BeginInit();
            this.SuspendLayout();
            // 
            // lblAddSwitch
            // 
            this.lblAddSwitch.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAddSwitch.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblAddSwitch.Location = new System.Drawing.Point(181, 117);
            this.lblAddSwitch.Name = "lblAddSwitch";
            this.lblAddSwitch.Size = new System.Drawing.Size(235, 20);
            this.lblAddSwitch.TabIndex = 9;
            this.lblAddSwitch.Text = "Add Switch to Area";
            this.lblAddSwitch.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(381, 410);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // dgSwitches
            // 
            this.dgSwitches.AllowUserToAddRows = false;
            this.dgSwitches.AllowUserToDeleteRows = false;
            this.dgSwitches.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgSwitches.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgSwitches.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Id,
            this.Input,
            this.Button});
            this.dgSwitches.Location = new System.Drawing.Point(123, 198);
            this.dgSwitches.Name = "dgSwitches";
            this.dgSwitches.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgSwitches.Size = new System.Drawing.Size(337, 195);
            this.dgSwitches.TabIndex = 0;
            this.dgSwitches.DoubleClick += new System.EventHandler(this.dgSwitches_DoubleClick);
            this.dgSwitches.Resize += new System.EventHandler(this.dgSwitches_Resize);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAdd.Location = new System.Drawing.Point(321, 410);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(60, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);
            // 
            // lblShiftCntrl
            // 
            this.lblShiftCntrl.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblShiftCntrl.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblShiftCntrl.Location = new System.Drawing.Point(149, 175);
            this.lblShiftCntrl.Name = "lblShiftCntrl";
            this.lblShiftCntrl.Size = new System.Drawing.Size(292, 20);
            this.lblShiftCntrl.TabIndex = 10;
            this.lblShiftCntrl.Text = "Use Shift or Ctrl key for multi select";
            this.lblShiftCntrl.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // Id
            // 
            this.Id.HeaderText = "No.";
            this.Id.Name = "Id";
            this.Id.ReadOnly = true;
            // 
            // Input
            // 
            this.Input.HeaderText = "Input";
            this.Input.Name = "Input";
            this.Input.ReadOnly = true;
            // 
            // Button
            // 
            this.Button.HeaderText = "Button";
            this.Button.Name = "Button";
            this.Button.ReadOnly = true;
            // 
            // AreaSwitchAddForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblShiftCntrl);
            this.Controls.Add(this.lblAddSwitch);
            this.Controls.Add(this.dgSwitches);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaSwitchAddForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaSwitchAddForm_Load);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.dgSwitches, 0);
            this.Controls.SetChildIndex(this.lblAddSwitch, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.lblShiftCntrl, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitches)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblAddSwitch;
        private System.Windows.Forms.Button btnCancel;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGridView dgSwitches;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Label lblShiftCntrl;
        private System.Windows.Forms.DataGridViewTextBoxColumn Id;
        private System.Windows.Forms.DataGridViewTextBoxColumn Input;
        private System.Windows.Forms.DataGridViewTextBoxColumn Button;
    }
}
