namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaOccSensorListForm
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
            this.lblOccSensors = new System.Windows.Forms.Label();
            this.lblArea = new System.Windows.Forms.Label();
            this.bindingSourceOccSensors = new System.Windows.Forms.BindingSource(this.components);
            this.dgOccSensors = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.areaNavigationUC1 = new PCconfigToolApp.UI.UserControls.AreaNavigationUC();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceOccSensors)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgOccSensors)).BeginInit();
            this.SuspendLayout();
            // 
            // lblOccSensors
            // 
            this.lblOccSensors.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblOccSensors.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblOccSensors.Location = new System.Drawing.Point(128, 141);
            this.lblOccSensors.Name = "lblOccSensors";
            this.lblOccSensors.Size = new System.Drawing.Size(300, 27);
            this.lblOccSensors.TabIndex = 10;
            this.lblOccSensors.Text = "Assigned Occupancy Sensors";
            this.lblOccSensors.TextAlign = System.Drawing.ContentAlignment.TopCenter;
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
            // dgOccSensors
            // 
            this.dgOccSensors.AllowNavigation = false;
            this.dgOccSensors.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgOccSensors.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgOccSensors.CaptionVisible = false;
            this.dgOccSensors.DataMember = "";
            this.dgOccSensors.DataSource = this.bindingSourceOccSensors;
            this.dgOccSensors.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgOccSensors.Location = new System.Drawing.Point(122, 235);
            this.dgOccSensors.Name = "dgOccSensors";
            this.dgOccSensors.ReadOnly = true;
            this.dgOccSensors.Size = new System.Drawing.Size(306, 112);
            this.dgOccSensors.TabIndex = 0;
            this.dgOccSensors.DoubleClick += new System.EventHandler(this.DgOccSensors_Click);
            this.dgOccSensors.Resize += new System.EventHandler(this.dgOccSensors_Resize);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(177, 376);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(65, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnEdit.Location = new System.Drawing.Point(242, 376);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(65, 20);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.Text = "Edit";
            this.btnEdit.Click += new System.EventHandler(this.DgOccSensors_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(307, 376);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(65, 20);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.BtnDelete_Click);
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
            // AreaOccSensorListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.areaNavigationUC1);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.lblOccSensors);
            this.Controls.Add(this.dgOccSensors);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnDelete);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaOccSensorListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Activated += new System.EventHandler(this.AreaOccSensorListForm_Activated);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.btnEdit, 0);
            this.Controls.SetChildIndex(this.dgOccSensors, 0);
            this.Controls.SetChildIndex(this.lblOccSensors, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.areaNavigationUC1, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceOccSensors)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgOccSensors)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblOccSensors;
        private System.Windows.Forms.Label lblArea;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgOccSensors;
        private System.Windows.Forms.BindingSource bindingSourceOccSensors;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnDelete;
        private PCconfigToolApp.UI.UserControls.AreaNavigationUC areaNavigationUC1;
    }
}
