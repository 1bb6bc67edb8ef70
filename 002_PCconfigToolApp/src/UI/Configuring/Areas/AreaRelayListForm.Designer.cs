namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaRelayListForm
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
            this.lblRelays = new System.Windows.Forms.Label();
            this.bindingSourceAreaRelays = new System.Windows.Forms.BindingSource(this.components);
            this.dgAreaRelays = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.areaNavigationUC1 = new PCconfigToolApp.UI.UserControls.AreaNavigationUC();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblArea = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceAreaRelays)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgAreaRelays)).BeginInit();
            this.SuspendLayout();
            // 
            // lblRelays
            // 
            this.lblRelays.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblRelays.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblRelays.Location = new System.Drawing.Point(122, 152);
            this.lblRelays.Name = "lblRelays";
            this.lblRelays.Size = new System.Drawing.Size(300, 20);
            this.lblRelays.TabIndex = 10;
            this.lblRelays.Text = "Assigned Relays";
            this.lblRelays.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // dgAreaRelays
            // 
            this.dgAreaRelays.AllowNavigation = false;
            this.dgAreaRelays.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgAreaRelays.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgAreaRelays.CaptionVisible = false;
            this.dgAreaRelays.DataMember = "";
            this.dgAreaRelays.DataSource = this.bindingSourceAreaRelays;
            this.dgAreaRelays.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgAreaRelays.Location = new System.Drawing.Point(130, 235);
            this.dgAreaRelays.Name = "dgAreaRelays";
            this.dgAreaRelays.ReadOnly = true;
            this.dgAreaRelays.Size = new System.Drawing.Size(276, 112);
            this.dgAreaRelays.TabIndex = 0;
            this.dgAreaRelays.Resize += new System.EventHandler(this.dgAreaRelays_Resize);
            this.dgAreaRelays.DoubleClick += new System.EventHandler(this.DgAreaRelays_Click);
            // 
            // areaNavigationUC1
            // 
            this.areaNavigationUC1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
            this.areaNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.areaNavigationUC1.Location = new System.Drawing.Point(122, 399);
            this.areaNavigationUC1.Name = "areaNavigationUC1";
            this.areaNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.areaNavigationUC1.TabIndex = 3;
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
            this.btnAdd.Location = new System.Drawing.Point(221, 375);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(125, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add/Delete...";
            this.btnAdd.Click += new System.EventHandler(this.BtnAddDel_Click);
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblArea.Location = new System.Drawing.Point(10, 185);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(232, 13);
            this.lblArea.TabIndex = 9;
            this.lblArea.Text = "Area: ";
            // 
            // AreaRelayListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.lblRelays);
            this.Controls.Add(this.dgAreaRelays);
            this.Controls.Add(this.areaNavigationUC1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaRelayListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaRelayListForm_Load);
            this.Activated += new System.EventHandler(this.AreaRelayListForm_Activated);
            this.Controls.SetChildIndex(this.areaNavigationUC1, 0);
            this.Controls.SetChildIndex(this.dgAreaRelays, 0);
            this.Controls.SetChildIndex(this.lblRelays, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceAreaRelays)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgAreaRelays)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
