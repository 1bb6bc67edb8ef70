using System;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        ///    Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        ///    Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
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
            this.lblAreaDetails = new System.Windows.Forms.Label();
            this.areaNavigationUC1 = new PCconfigToolApp.UI.UserControls.AreaNavigationUC();
            this.lblDescription = new System.Windows.Forms.Label();
            this.tbDescription = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblSchedule = new System.Windows.Forms.Label();
            this.btnBackToAreas = new System.Windows.Forms.Button();
            this.domainUpDownSchedule = new System.Windows.Forms.DomainUpDown();
            this.btnTriggers = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // lblAreaDetails
            // 
            this.lblAreaDetails.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAreaDetails.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAreaDetails.Location = new System.Drawing.Point(119, 196);
            this.lblAreaDetails.Name = "lblAreaDetails";
            this.lblAreaDetails.Size = new System.Drawing.Size(298, 20);
            this.lblAreaDetails.TabIndex = 11;
            this.lblAreaDetails.Text = "Area Details";
            this.lblAreaDetails.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // areaNavigationUC1
            // 
            this.areaNavigationUC1.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.areaNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.areaNavigationUC1.Location = new System.Drawing.Point(122, 399);
            this.areaNavigationUC1.Name = "areaNavigationUC1";
            this.areaNavigationUC1.Size = new System.Drawing.Size(309, 25);
            this.areaNavigationUC1.TabIndex = 5;
            // 
            // lblDescription
            // 
            this.lblDescription.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblDescription.Location = new System.Drawing.Point(119, 246);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(68, 20);
            this.lblDescription.TabIndex = 9;
            this.lblDescription.Text = "Description";
            // 
            // tbDescription
            // 
            this.tbDescription.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.tbDescription.Location = new System.Drawing.Point(196, 246);
            this.tbDescription.MaxLength = 32657;
            this.tbDescription.Multiline = true;
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.NumericEntryOnly = false;
            this.tbDescription.Size = new System.Drawing.Size(196, 34);
            this.tbDescription.TabIndex = 0;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSave.Location = new System.Drawing.Point(283, 387);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(60, 20);
            this.btnSave.TabIndex = 3;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(347, 387);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblSchedule
            // 
            this.lblSchedule.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSchedule.Location = new System.Drawing.Point(118, 286);
            this.lblSchedule.Name = "lblSchedule";
            this.lblSchedule.Size = new System.Drawing.Size(74, 22);
            this.lblSchedule.TabIndex = 10;
            this.lblSchedule.Text = "Schedule";
            // 
            // btnBackToAreas
            // 
            this.btnBackToAreas.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnBackToAreas.Location = new System.Drawing.Point(356, 373);
            this.btnBackToAreas.Name = "btnBackToAreas";
            this.btnBackToAreas.Size = new System.Drawing.Size(60, 20);
            this.btnBackToAreas.TabIndex = 2;
            this.btnBackToAreas.Text = "OK";
            this.btnBackToAreas.Click += new System.EventHandler(this.BtnBackToAreas_Click);
            // 
            // domainUpDownSchedule
            // 
            this.domainUpDownSchedule.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownSchedule.Location = new System.Drawing.Point(196, 286);
            this.domainUpDownSchedule.Name = "domainUpDownSchedule";
            this.domainUpDownSchedule.ReadOnly = true;
            this.domainUpDownSchedule.Size = new System.Drawing.Size(219, 20);
            this.domainUpDownSchedule.TabIndex = 1;
            // 
            // btnTriggers
            // 
            this.btnTriggers.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnTriggers.Location = new System.Drawing.Point(217, 373);
            this.btnTriggers.Name = "btnTriggers";
            this.btnTriggers.Size = new System.Drawing.Size(60, 20);
            this.btnTriggers.TabIndex = 8;
            this.btnTriggers.Text = "Triggers";
            this.btnTriggers.Click += new System.EventHandler(this.btnTriggers_Click);
            // 
            // AreaDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblAreaDetails);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.domainUpDownSchedule);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.tbDescription);
            this.Controls.Add(this.areaNavigationUC1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblSchedule);
            this.Controls.Add(this.btnBackToAreas);
            this.Controls.Add(this.btnTriggers);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaDetailForm_Load);
            this.Controls.SetChildIndex(this.btnTriggers, 0);
            this.Controls.SetChildIndex(this.btnBackToAreas, 0);
            this.Controls.SetChildIndex(this.lblSchedule, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.areaNavigationUC1, 0);
            this.Controls.SetChildIndex(this.tbDescription, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.domainUpDownSchedule, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.lblAreaDetails, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblAreaDetails;
        private PCconfigToolApp.UI.UserControls.AreaNavigationUC areaNavigationUC1;
        private System.Windows.Forms.Label lblDescription;
        private PCconfigToolBaseTextBox tbDescription;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblSchedule;
        private System.Windows.Forms.Button btnBackToAreas;
        private System.Windows.Forms.DomainUpDown domainUpDownSchedule;
        private System.Windows.Forms.Button btnTriggers;
    }
}
