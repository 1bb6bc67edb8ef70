namespace PCconfigToolApp.UI.Configuring
{
    partial class RelayPanelListForm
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
            this.lblRelayPanels = new System.Windows.Forms.Label();
            this.bindingSourceRelayPanels = new System.Windows.Forms.BindingSource(this.components);
            this.dgRelayPanels = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnEdit = new System.Windows.Forms.Button();
            this.configNavigationUC1 = new PCconfigToolApp.UI.UserControls.ConfigNavigationUC();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblChannelWarning = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelayPanels)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelayPanels)).BeginInit();
            this.SuspendLayout();
            // 
            // lblRelayPanels
            // 
            this.lblRelayPanels.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblRelayPanels.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblRelayPanels.Location = new System.Drawing.Point(126, 157);
            this.lblRelayPanels.Name = "lblRelayPanels";
            this.lblRelayPanels.Size = new System.Drawing.Size(300, 20);
            this.lblRelayPanels.TabIndex = 9;
            this.lblRelayPanels.Text = "Relay Panels";
            this.lblRelayPanels.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // dgRelayPanels
            // 
            this.dgRelayPanels.AllowNavigation = false;
            this.dgRelayPanels.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgRelayPanels.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgRelayPanels.CaptionVisible = false;
            this.dgRelayPanels.DataMember = "";
            this.dgRelayPanels.DataSource = this.bindingSourceRelayPanels;
            this.dgRelayPanels.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgRelayPanels.Location = new System.Drawing.Point(82, 196);
            this.dgRelayPanels.Name = "dgRelayPanels";
            this.dgRelayPanels.ReadOnly = true;
            this.dgRelayPanels.Size = new System.Drawing.Size(394, 184);
            this.dgRelayPanels.TabIndex = 1;
            this.dgRelayPanels.DoubleClick += new System.EventHandler(this.DgRelayPanels_Click);
            this.dgRelayPanels.Resize += new System.EventHandler(this.dgRelayPanels_Resize);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnEdit.Location = new System.Drawing.Point(254, 443);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(50, 20);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.Text = "Edit";
            this.btnEdit.Click += new System.EventHandler(this.DgRelayPanels_Click);
            // 
            // configNavigationUC1
            // 
            this.configNavigationUC1.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.configNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.configNavigationUC1.Location = new System.Drawing.Point(126, 469);
            this.configNavigationUC1.Name = "configNavigationUC1";
            this.configNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.configNavigationUC1.TabIndex = 4;
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(310, 443);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(50, 20);
            this.btnDelete.TabIndex = 10;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(198, 443);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(50, 20);
            this.btnAdd.TabIndex = 11;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // lblChannelWarning
            // 
            this.lblChannelWarning.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.lblChannelWarning.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblChannelWarning.ForeColor = System.Drawing.Color.Red;
            this.lblChannelWarning.Location = new System.Drawing.Point(82, 398);
            this.lblChannelWarning.Name = "lblChannelWarning";
            this.lblChannelWarning.Size = new System.Drawing.Size(394, 33);
            this.lblChannelWarning.TabIndex = 12;
            this.lblChannelWarning.Text = "Warning! Channels are not ordered by panel address. A HDU Network Inventory will" +
                " renumber the channels.";
            this.lblChannelWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblChannelWarning.Visible = false;
            // 
            // RelayPanelListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblChannelWarning);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.configNavigationUC1);
            this.Controls.Add(this.dgRelayPanels);
            this.Controls.Add(this.lblRelayPanels);
            this.Controls.Add(this.btnEdit);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RelayPanelListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.RelayPanelListForm_Load);
            this.Activated += new System.EventHandler(this.RelayPanelListForm_Activated);
            this.Controls.SetChildIndex(this.btnEdit, 0);
            this.Controls.SetChildIndex(this.lblRelayPanels, 0);
            this.Controls.SetChildIndex(this.dgRelayPanels, 0);
            this.Controls.SetChildIndex(this.configNavigationUC1, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.lblChannelWarning, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRelayPanels)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgRelayPanels)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblRelayPanels;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgRelayPanels;
        private System.Windows.Forms.BindingSource bindingSourceRelayPanels;
        private System.Windows.Forms.Button btnEdit;
        private PCconfigToolApp.UI.UserControls.ConfigNavigationUC configNavigationUC1;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Label lblChannelWarning;
    }
}
