using System;
using System.Windows.Forms;
using System.Drawing;
using PCconfigToolApp.UI.UserControls;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Controlling
{
    partial class SetClockForm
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
            this.controllingNavigationUC1 = new PCconfigToolApp.UI.UserControls.ControllingNavigationUC();
            this.lblClock = new System.Windows.Forms.Label();
            this.clockUC1 = new PCconfigToolApp.UI.UserControls.ClockUC();
            this.pnlClockSetup = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.pnlClockSetup.SuspendLayout();
            this.SuspendLayout();
            // 
            // controllingNavigationUC1
            // 
            this.controllingNavigationUC1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
            this.controllingNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.controllingNavigationUC1.Location = new System.Drawing.Point(160, 469);
            this.controllingNavigationUC1.Name = "controllingNavigationUC1";
            this.controllingNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.controllingNavigationUC1.TabIndex = 14;
            // 
            // lblClock
            // 
            this.lblClock.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top)));
            this.lblClock.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblClock.Location = new System.Drawing.Point(135, 192);
            this.lblClock.Name = "lblClock";
            this.lblClock.Size = new System.Drawing.Size(300, 20);
            this.lblClock.TabIndex = 10;
            this.lblClock.Text = "Clock";
            this.lblClock.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // clockUC1
            // 
            this.clockUC1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.clockUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.clockUC1.Location = new System.Drawing.Point(3, 3);
            this.clockUC1.Name = "clockUC1";
            this.clockUC1.Size = new System.Drawing.Size(300, 245);
            this.clockUC1.TabIndex = 0;
            // 
            // pnlClockSetup
            // 
            this.pnlClockSetup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlClockSetup.Controls.Add(this.clockUC1);
            this.pnlClockSetup.Location = new System.Drawing.Point(139, 215);
            this.pnlClockSetup.Name = "pnlClockSetup";
            this.pnlClockSetup.Size = new System.Drawing.Size(296, 237);
            this.pnlClockSetup.TabIndex = 9;
            // 
            // SetClockForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.controllingNavigationUC1);
            this.Controls.Add(this.lblClock);
            this.Controls.Add(this.pnlClockSetup);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetClockForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.ControllingMainForm_Load);
            this.Closed += new System.EventHandler(this.ControllingMainForm_Closed);
            this.Controls.SetChildIndex(this.pnlClockSetup, 0);
            this.Controls.SetChildIndex(this.lblClock, 0);
            this.Controls.SetChildIndex(this.controllingNavigationUC1, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.pnlClockSetup.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private ControllingNavigationUC controllingNavigationUC1;
        private Label lblClock;
        private ClockUC clockUC1;
        private Panel pnlClockSetup;
    }
}
