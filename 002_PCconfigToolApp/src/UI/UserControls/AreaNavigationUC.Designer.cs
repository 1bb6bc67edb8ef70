using System.Windows.Forms;

namespace PCconfigToolApp.UI.UserControls
{
    public partial class AreaNavigationUC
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
            this.btnDetails = new System.Windows.Forms.Button();
            this.btnRelays = new System.Windows.Forms.Button();
            this.btnSwitches = new System.Windows.Forms.Button();
            this.btnOccSensors = new System.Windows.Forms.Button();
            this.btnPhotocells = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnDetails
            // 
            this.btnDetails.Location = new System.Drawing.Point(5, 2);
            this.btnDetails.Name = "btnDetails";
            this.btnDetails.Size = new System.Drawing.Size(56, 20);
            this.btnDetails.TabIndex = 0;
            this.btnDetails.Text = "Details";
            this.btnDetails.Click += new System.EventHandler(this.BtnDetails_Click);
            // 
            // btnRelays
            // 
            this.btnRelays.Location = new System.Drawing.Point(61, 2);
            this.btnRelays.Name = "btnRelays";
            this.btnRelays.Size = new System.Drawing.Size(56, 20);
            this.btnRelays.TabIndex = 1;
            this.btnRelays.Text = "Relays";
            this.btnRelays.Click += new System.EventHandler(this.BtnRelays_Click);
            // 
            // btnSwitches
            // 
            this.btnSwitches.Location = new System.Drawing.Point(117, 2);
            this.btnSwitches.Name = "btnSwitches";
            this.btnSwitches.Size = new System.Drawing.Size(60, 20);
            this.btnSwitches.TabIndex = 2;
            this.btnSwitches.Text = "Switches";
            this.btnSwitches.Click += new System.EventHandler(this.BtnSwitches_Click);
            // 
            // btnOccSensors
            // 
            this.btnOccSensors.Location = new System.Drawing.Point(177, 2);
            this.btnOccSensors.Name = "btnOccSensors";
            this.btnOccSensors.Size = new System.Drawing.Size(48, 20);
            this.btnOccSensors.TabIndex = 3;
            this.btnOccSensors.Text = "OCC";
            this.btnOccSensors.Click += new System.EventHandler(this.BtnOccSensors_Click);
            // 
            // btnPhotocells
            // 
            this.btnPhotocells.Location = new System.Drawing.Point(225, 2);
            this.btnPhotocells.Name = "btnPhotocells";
            this.btnPhotocells.Size = new System.Drawing.Size(74, 20);
            this.btnPhotocells.TabIndex = 4;
            this.btnPhotocells.Text = "Photocells";
            this.btnPhotocells.Click += new System.EventHandler(this.BtnPhotocells_Click);
            // 
            // AreaNavigationUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.btnDetails);
            this.Controls.Add(this.btnRelays);
            this.Controls.Add(this.btnSwitches);
            this.Controls.Add(this.btnOccSensors);
            this.Controls.Add(this.btnPhotocells);
            this.Name = "AreaNavigationUC";
            this.Size = new System.Drawing.Size(320, 25);
            this.ParentChanged += new System.EventHandler(this.AreaNavigationUC_ParentChanged);
            this.ResumeLayout(false);

        }

        #endregion

        private Button btnDetails;
        private Button btnRelays;
        private Button btnSwitches;
        private Button btnOccSensors;
        private Button btnPhotocells;
        private Form parentForm;
    }
}
