namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaPhotocellZoneListForm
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
            this.lblZones = new System.Windows.Forms.Label();
            this.lblPhotocell = new System.Windows.Forms.Label();
            this.bindingSourceZones = new System.Windows.Forms.BindingSource(this.components);
            this.dgZones = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceZones)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgZones)).BeginInit();
            this.SuspendLayout();
            // 
            // lblZones
            // 
            this.lblZones.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblZones.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblZones.Location = new System.Drawing.Point(128, 141);
            this.lblZones.Name = "lblZones";
            this.lblZones.Size = new System.Drawing.Size(300, 27);
            this.lblZones.TabIndex = 10;
            this.lblZones.Text = "Photocell Zones";
            this.lblZones.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblPhotocell
            // 
            this.lblPhotocell.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPhotocell.Location = new System.Drawing.Point(10, 185);
            this.lblPhotocell.Name = "lblPhotocell";
            this.lblPhotocell.Size = new System.Drawing.Size(300, 14);
            this.lblPhotocell.TabIndex = 9;
            this.lblPhotocell.Text = "Photocell: ";
            // 
            // dgZones
            // 
            this.dgZones.AllowNavigation = false;
            this.dgZones.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgZones.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgZones.CaptionVisible = false;
            this.dgZones.DataMember = "";
            this.dgZones.DataSource = this.bindingSourceZones;
            this.dgZones.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgZones.Location = new System.Drawing.Point(122, 235);
            this.dgZones.Name = "dgZones";
            this.dgZones.ReadOnly = true;
            this.dgZones.Size = new System.Drawing.Size(306, 112);
            this.dgZones.TabIndex = 0;
            this.dgZones.DoubleClick += new System.EventHandler(this.DgZones_Click);
            this.dgZones.Resize += new System.EventHandler(this.dgZones_Resize);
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
            this.btnEdit.Click += new System.EventHandler(this.DgZones_Click);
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
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.Location = new System.Drawing.Point(242, 420);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(65, 20);
            this.btnOK.TabIndex = 5;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // AreaPhotocellZoneListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lblPhotocell);
            this.Controls.Add(this.lblZones);
            this.Controls.Add(this.dgZones);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnDelete);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaPhotocellZoneListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaPhotocellZoneListForm_Load);
            this.Activated += new System.EventHandler(this.AreaPhotocellZoneListForm_Activated);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnEdit, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.dgZones, 0);
            this.Controls.SetChildIndex(this.lblZones, 0);
            this.Controls.SetChildIndex(this.lblPhotocell, 0);
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceZones)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgZones)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblZones;
        private System.Windows.Forms.Label lblPhotocell;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgZones;
        private System.Windows.Forms.BindingSource bindingSourceZones;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnOK;
    }
}
