using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Configuring;
using PCconfigToolApp.UI.Configuring.Areas;

namespace PCconfigToolApp.UI.UserControls
{
    public partial class ConfigNavigationUC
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnInputs = new System.Windows.Forms.Button();
            this.btnPanels = new System.Windows.Forms.Button();
            this.btnAreas = new System.Windows.Forms.Button();
            this.btnGroups = new System.Windows.Forms.Button();
            this.btnTools = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnInputs
            // 
            this.btnInputs.Location = new System.Drawing.Point(124, 2);
            this.btnInputs.Name = "btnInputs";
            this.btnInputs.Size = new System.Drawing.Size(58, 20);
            this.btnInputs.TabIndex = 2;
            this.btnInputs.Text = "Inputs";
            this.btnInputs.Click += new System.EventHandler(this.BtnInputs_Click);
            // 
            // btnPanels
            // 
            this.btnPanels.Location = new System.Drawing.Point(61, 2);
            this.btnPanels.Name = "btnPanels";
            this.btnPanels.Size = new System.Drawing.Size(63, 20);
            this.btnPanels.TabIndex = 1;
            this.btnPanels.Text = "Panels";
            this.btnPanels.Click += new System.EventHandler(this.BtnRelayPanels_Click);
            // 
            // btnAreas
            // 
            this.btnAreas.Location = new System.Drawing.Point(240, 2);
            this.btnAreas.Name = "btnAreas";
            this.btnAreas.Size = new System.Drawing.Size(58, 20);
            this.btnAreas.TabIndex = 4;
            this.btnAreas.Text = "Areas";
            this.btnAreas.Click += new System.EventHandler(this.BtnAreas_Click);
            // 
            // btnGroups
            // 
            this.btnGroups.Location = new System.Drawing.Point(182, 2);
            this.btnGroups.Name = "btnGroups";
            this.btnGroups.Size = new System.Drawing.Size(58, 20);
            this.btnGroups.TabIndex = 3;
            this.btnGroups.Text = "Groups";
            this.btnGroups.Click += new System.EventHandler(this.BtnGroups_Click);
            // 
            // btnTools
            // 
            this.btnTools.Location = new System.Drawing.Point(5, 2);
            this.btnTools.Name = "btnTools";
            this.btnTools.Size = new System.Drawing.Size(56, 20);
            this.btnTools.TabIndex = 0;
            this.btnTools.Text = "Tools";
            this.btnTools.Click += new System.EventHandler(this.BtnTools_Click);
            // 
            // ConfigNavigationUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.btnTools);
            this.Controls.Add(this.btnGroups);
            this.Controls.Add(this.btnAreas);
            this.Controls.Add(this.btnPanels);
            this.Controls.Add(this.btnInputs);
            this.Name = "ConfigNavigationUC";
            this.Size = new System.Drawing.Size(320, 25);
            this.ParentChanged += new System.EventHandler(this.MainNavigationUC_ParentChanged);
            this.ResumeLayout(false);

        }

        #endregion

        private Button btnInputs;
        private Button btnPanels;
        private Button btnAreas;
        private Button btnGroups;
        private Button btnTools;
        private Form parentForm;
    }
}
