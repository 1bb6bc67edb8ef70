namespace PCconfigToolApp.UI.Controlling
{
    partial class ScheduleListForm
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
            this.lblSchedules = new System.Windows.Forms.Label();
            this.bindingSourceSchedules = new System.Windows.Forms.BindingSource(this.components);
            this.dgSchedules = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.controllingNavigationUC1 = new PCconfigToolApp.UI.UserControls.ControllingNavigationUC();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSchedules)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSchedules)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSchedules
            // 
            this.lblSchedules.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSchedules.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSchedules.Location = new System.Drawing.Point(126, 157);
            this.lblSchedules.Name = "lblSchedules";
            this.lblSchedules.Size = new System.Drawing.Size(300, 20);
            this.lblSchedules.TabIndex = 9;
            this.lblSchedules.Text = "Schedules";
            this.lblSchedules.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // dgSchedules
            // 
            this.dgSchedules.AllowNavigation = false;
            this.dgSchedules.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgSchedules.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgSchedules.CaptionVisible = false;
            this.dgSchedules.DataMember = "";
            this.dgSchedules.DataSource = this.bindingSourceSchedules;
            this.dgSchedules.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgSchedules.Location = new System.Drawing.Point(82, 196);
            this.dgSchedules.Name = "dgSchedules";
            this.dgSchedules.ReadOnly = true;
            this.dgSchedules.Size = new System.Drawing.Size(394, 224);
            this.dgSchedules.TabIndex = 0;
            this.dgSchedules.DoubleClick += new System.EventHandler(this.DgSchedules_Click);
            this.dgSchedules.Resize += new System.EventHandler(this.dgSchedules_Resize);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(180, 443);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(65, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnEdit.Location = new System.Drawing.Point(245, 443);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(65, 20);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.Text = "Edit";
            this.btnEdit.Click += new System.EventHandler(this.DgSchedules_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(310, 443);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(65, 20);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.BtnDelete_Click);
            // 
            // controllingNavigationUC1
            // 
            this.controllingNavigationUC1.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.controllingNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.controllingNavigationUC1.Location = new System.Drawing.Point(126, 469);
            this.controllingNavigationUC1.Name = "controllingNavigationUC1";
            this.controllingNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.controllingNavigationUC1.TabIndex = 4;
            // 
            // ScheduleListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.controllingNavigationUC1);
            this.Controls.Add(this.lblSchedules);
            this.Controls.Add(this.dgSchedules);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnDelete);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScheduleListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Activated += new System.EventHandler(this.ScheduleListForm_Activated);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnEdit, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.dgSchedules, 0);
            this.Controls.SetChildIndex(this.lblSchedules, 0);
            this.Controls.SetChildIndex(this.controllingNavigationUC1, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSchedules)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgSchedules)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblSchedules;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgSchedules;
        private System.Windows.Forms.BindingSource bindingSourceSchedules;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnDelete;
        private PCconfigToolApp.UI.UserControls.ControllingNavigationUC controllingNavigationUC1;
    }
}
