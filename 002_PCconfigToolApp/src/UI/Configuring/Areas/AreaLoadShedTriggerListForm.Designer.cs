namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaLoadShedTriggerListForm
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
            this.lblLoadShedTriggers = new System.Windows.Forms.Label();
            this.lblArea = new System.Windows.Forms.Label();
            this.bindingSourceLoadShedTriggers = new System.Windows.Forms.BindingSource(this.components);
            this.dgLoadShedTriggers = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceLoadShedTriggers)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgLoadShedTriggers)).BeginInit();
            this.SuspendLayout();
            // 
            // lblLoadShedTriggers
            // 
            this.lblLoadShedTriggers.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblLoadShedTriggers.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblLoadShedTriggers.Location = new System.Drawing.Point(128, 141);
            this.lblLoadShedTriggers.Name = "lblLoadShedTriggers";
            this.lblLoadShedTriggers.Size = new System.Drawing.Size(300, 27);
            this.lblLoadShedTriggers.TabIndex = 10;
            this.lblLoadShedTriggers.Text = "Assigned Load-Shed Triggers";
            this.lblLoadShedTriggers.TextAlign = System.Drawing.ContentAlignment.TopCenter;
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
            // dgLoadShedTriggers
            // 
            this.dgLoadShedTriggers.AllowNavigation = false;
            this.dgLoadShedTriggers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgLoadShedTriggers.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgLoadShedTriggers.CaptionVisible = false;
            this.dgLoadShedTriggers.DataMember = "";
            this.dgLoadShedTriggers.DataSource = this.bindingSourceLoadShedTriggers;
            this.dgLoadShedTriggers.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgLoadShedTriggers.Location = new System.Drawing.Point(122, 235);
            this.dgLoadShedTriggers.Name = "dgLoadShedTriggers";
            this.dgLoadShedTriggers.ReadOnly = true;
            this.dgLoadShedTriggers.Size = new System.Drawing.Size(306, 112);
            this.dgLoadShedTriggers.TabIndex = 0;
                        this.dgLoadShedTriggers.Resize += new System.EventHandler(this.dgLoadShedTriggers_Resize);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(210, 376);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(65, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(275, 376);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(65, 20);
            this.btnDelete.TabIndex = 2;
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
            // AreaLoadShedTriggerListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.lblLoadShedTriggers);
            this.Controls.Add(this.dgLoadShedTriggers);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnDelete);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaLoadShedTriggerListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Activated += new System.EventHandler(this.AreaLoadShedTriggerListForm_Activated);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.dgLoadShedTriggers, 0);
            this.Controls.SetChildIndex(this.lblLoadShedTriggers, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceLoadShedTriggers)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgLoadShedTriggers)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblLoadShedTriggers;
        private System.Windows.Forms.Label lblArea;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgLoadShedTriggers;
        private System.Windows.Forms.BindingSource bindingSourceLoadShedTriggers;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnOK;
    }
}
