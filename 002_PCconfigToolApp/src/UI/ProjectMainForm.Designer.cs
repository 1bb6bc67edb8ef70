namespace PCconfigToolApp.UI
{
	partial class ProjectMainForm
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button btnMonitor;
		private System.Windows.Forms.Button btnControl;
		private System.Windows.Forms.Label lblCurrentProject;
		private System.Windows.Forms.Button btnConfigure;
		private System.Windows.Forms.Label lblPTMWarning;
		private System.Windows.Forms.Button btnExport;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.btnMonitor = new System.Windows.Forms.Button();
			this.btnControl = new System.Windows.Forms.Button();
			this.lblCurrentProject = new System.Windows.Forms.Label();
			this.btnConfigure = new System.Windows.Forms.Button();
			this.lblPTMWarning = new System.Windows.Forms.Label();
			this.btnExport = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// panelIndeterminateProgress
			// 
			this.panelIndeterminateProgress.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.panelIndeterminateProgress.Location = new System.Drawing.Point(0, 3);
			this.panelIndeterminateProgress.Size = new System.Drawing.Size(389, 29);
			// 
			// btnMonitor
			// 
			this.btnMonitor.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnMonitor.Enabled = false;
			this.btnMonitor.Location = new System.Drawing.Point(362, 404);
			this.btnMonitor.Name = "btnMonitor";
			this.btnMonitor.Size = new System.Drawing.Size(70, 20);
			this.btnMonitor.TabIndex = 1;
			this.btnMonitor.Text = "Monitor";
			this.btnMonitor.Visible = false;
			this.btnMonitor.Click += new System.EventHandler(this.BtnMonitor_Click);
			// 
			// btnControl
			// 
			this.btnControl.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnControl.Location = new System.Drawing.Point(344, 355);
			this.btnControl.Name = "btnControl";
			this.btnControl.Size = new System.Drawing.Size(70, 20);
			this.btnControl.TabIndex = 2;
			this.btnControl.Text = "Timing";
			this.btnControl.Click += new System.EventHandler(this.BtnControl_Click);
			// 
			// lblCurrentProject
			// 
			this.lblCurrentProject.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblCurrentProject.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
			this.lblCurrentProject.Location = new System.Drawing.Point(134, 209);
			this.lblCurrentProject.Name = "lblCurrentProject";
			this.lblCurrentProject.Size = new System.Drawing.Size(320, 22);
			this.lblCurrentProject.TabIndex = 4;
			this.lblCurrentProject.Text = "Project: Sample Campus";
			this.lblCurrentProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// btnConfigure
			// 
			this.btnConfigure.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnConfigure.Location = new System.Drawing.Point(251, 355);
			this.btnConfigure.Name = "btnConfigure";
			this.btnConfigure.Size = new System.Drawing.Size(83, 20);
			this.btnConfigure.TabIndex = 3;
			this.btnConfigure.Text = "Configure";
			this.btnConfigure.Click += new System.EventHandler(this.BtnConfigure_Click);
			// 
			// lblPTMWarning
			// 
			this.lblPTMWarning.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.lblPTMWarning.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
			this.lblPTMWarning.ForeColor = System.Drawing.Color.Red;
			this.lblPTMWarning.Location = new System.Drawing.Point(134, 276);
			this.lblPTMWarning.Name = "lblPTMWarning";
			this.lblPTMWarning.Size = new System.Drawing.Size(320, 55);
			this.lblPTMWarning.TabIndex = 9;
			this.lblPTMWarning.Text = "The Permanent Time Master must be set before exporting the project";
			this.lblPTMWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// btnExport
			// 
			this.btnExport.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnExport.Enabled = false;
			this.btnExport.Location = new System.Drawing.Point(156, 355);
			this.btnExport.Name = "btnExport";
			this.btnExport.Size = new System.Drawing.Size(83, 20);
			this.btnExport.TabIndex = 10;
			this.btnExport.Text = "Export";
			this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
			// 
			// ProjectMainForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = false;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.ClientSize = new System.Drawing.Size(578, 514);
			this.Controls.Add(this.btnExport);
			this.Controls.Add(this.lblPTMWarning);
			this.Controls.Add(this.lblCurrentProject);
			this.Controls.Add(this.btnConfigure);
			this.Controls.Add(this.btnMonitor);
			this.Controls.Add(this.btnControl);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(450, 350);
			this.Name = "ProjectMainForm";
			this.ShowIcon = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "";
			this.TopMost = false;
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.Activated += new System.EventHandler(this.ProjectMainForm_Activated);
			this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			this.Controls.SetChildIndex(this.btnControl, 0);
			this.Controls.SetChildIndex(this.btnMonitor, 0);
			this.Controls.SetChildIndex(this.btnConfigure, 0);
			this.Controls.SetChildIndex(this.lblCurrentProject, 0);
			this.Controls.SetChildIndex(this.lblPTMWarning, 0);
			this.Controls.SetChildIndex(this.btnExport, 0);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
