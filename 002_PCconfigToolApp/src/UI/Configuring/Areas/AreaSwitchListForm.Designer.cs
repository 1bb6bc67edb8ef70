namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaSwitchListForm
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblSwitches = new System.Windows.Forms.Label();
            this.bindingSourceSwitches = new System.Windows.Forms.BindingSource(this.components);
            this.dgSwitches = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.areaNavigationUC1 = new PCconfigToolApp.UI.UserControls.AreaNavigationUC();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.lblArea = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSwitches)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitches)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSwitches
            // 
            this.lblSwitches.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSwitches.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSwitches.Location = new System.Drawing.Point(122, 141);
            this.lblSwitches.Name = "lblSwitches";
            this.lblSwitches.Size = new System.Drawing.Size(300, 27);
            this.lblSwitches.TabIndex = 10;
            this.lblSwitches.Text = "Assigned Switch Buttons";
            this.lblSwitches.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // dgSwitches
            // 
            this.dgSwitches.AllowNavigation = false;
            this.dgSwitches.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgSwitches.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgSwitches.CaptionVisible = false;
            this.dgSwitches.DataMember = "";
            this.dgSwitches.DataSource = this.bindingSourceSwitches;
            this.dgSwitches.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgSwitches.Location = new System.Drawing.Point(130, 235);
            this.dgSwitches.Name = "dgSwitches";
            this.dgSwitches.ReadOnly = true;
            this.dgSwitches.Size = new System.Drawing.Size(292, 112);
            this.dgSwitches.TabIndex = 0;
            this.dgSwitches.Resize += new System.EventHandler(this.dgSwitches_Resize);
            this.dgSwitches.DoubleClick += new System.EventHandler(this.dgSwitches_DoubleClick);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(177, 376);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(65, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // areaNavigationUC1
            // 
            this.areaNavigationUC1.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.areaNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.areaNavigationUC1.Location = new System.Drawing.Point(122, 399);
            this.areaNavigationUC1.Name = "areaNavigationUC1";
            this.areaNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.areaNavigationUC1.TabIndex = 5;
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(307, 376);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(65, 20);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnEdit.Location = new System.Drawing.Point(242, 376);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(65, 20);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.Text = "Edit";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblArea.Location = new System.Drawing.Point(10, 185);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(300, 14);
            this.lblArea.TabIndex = 9;
            this.lblArea.Text = "Area: ";
            // 
            // AreaSwitchListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblSwitches);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.areaNavigationUC1);
            this.Controls.Add(this.dgSwitches);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnDelete);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaSwitchListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaSwitchListForm_Load);
            this.Activated += new System.EventHandler(this.AreaSwitchListForm_Activated);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.btnEdit, 0);
            this.Controls.SetChildIndex(this.dgSwitches, 0);
            this.Controls.SetChildIndex(this.areaNavigationUC1, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.lblSwitches, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSwitches)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSwitches)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Label lblSwitches;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgSwitches;
        private System.Windows.Forms.BindingSource bindingSourceSwitches;
        private System.Windows.Forms.Button btnAdd;
        private PCconfigToolApp.UI.UserControls.AreaNavigationUC areaNavigationUC1;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Label lblArea;
    }
}
