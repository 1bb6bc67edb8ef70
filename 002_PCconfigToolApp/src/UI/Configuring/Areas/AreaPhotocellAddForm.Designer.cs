namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaPhotocellAddForm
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
            this.bindingSourcePhotocells = new System.Windows.Forms.BindingSource(this.components);
            this.dgPhotocells = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.lblAddPhotocell = new System.Windows.Forms.Label();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourcePhotocells)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgPhotocells)).BeginInit();
            this.SuspendLayout();
            // 
            // dgPhotocells
            // 
            this.dgPhotocells.AllowNavigation = false;
            this.dgPhotocells.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgPhotocells.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgPhotocells.CaptionVisible = false;
            this.dgPhotocells.DataMember = "";
            this.dgPhotocells.DataSource = this.bindingSourcePhotocells;
            this.dgPhotocells.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgPhotocells.Location = new System.Drawing.Point(104, 178);
            this.dgPhotocells.Name = "dgPhotocells";
            this.dgPhotocells.ReadOnly = true;
            this.dgPhotocells.Size = new System.Drawing.Size(353, 240);
            this.dgPhotocells.TabIndex = 0;
            this.dgPhotocells.DoubleClick += new System.EventHandler(this.dgPhotocells_DoubleClick);
            this.dgPhotocells.Resize += new System.EventHandler(this.dgPhotocells_Resize);
            // 
            // lblAddPhotocell
            // 
            this.lblAddPhotocell.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAddPhotocell.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblAddPhotocell.Location = new System.Drawing.Point(120, 117);
            this.lblAddPhotocell.Name = "lblAddPhotocell";
            this.lblAddPhotocell.Size = new System.Drawing.Size(320, 20);
            this.lblAddPhotocell.TabIndex = 9;
            this.lblAddPhotocell.Text = "Add Photocell to Area";
            this.lblAddPhotocell.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(297, 438);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(60, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.dgPhotocells_DoubleClick);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(357, 438);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // AreaPhotocellAddForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lblAddPhotocell);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.dgPhotocells);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaPhotocellAddForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaPhotocellAddForm_Load);
            this.Controls.SetChildIndex(this.dgPhotocells, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblAddPhotocell, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourcePhotocells)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgPhotocells)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.BindingSource bindingSourcePhotocells;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgPhotocells;
        private System.Windows.Forms.Label lblAddPhotocell;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnCancel;
    }
}
