namespace PCconfigToolApp.UI.Configuring
{
    public partial class ImportProjectForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblImportingProject;
        private System.Windows.Forms.Button btnImport;
        private System.Windows.Forms.Label lblProjectInfo;
        private System.Windows.Forms.Label lblProjectDatabase;
        private System.Windows.Forms.Label lblNodeQuery;
        private System.Windows.Forms.Label lblScheduling;
        private System.Windows.Forms.Label lblGroups;
        private System.Windows.Forms.Label lblNodeConfiguration;
        private System.Windows.Forms.ProgressBar progressBarDatabase;
        private System.Windows.Forms.ProgressBar progressBarScheduling;
        private System.Windows.Forms.ProgressBar progressBarGroups;
        private System.Windows.Forms.ProgressBar progressBarNodeConfig;
        private System.Windows.Forms.PictureBox pictureBoxChk1;
        private System.Windows.Forms.PictureBox pictureBoxChk2;
        private System.Windows.Forms.PictureBox pictureBoxChk3;
        private System.Windows.Forms.PictureBox pictureBoxChk4;
        private System.Windows.Forms.PictureBox pictureBoxChk7;
        private System.Windows.Forms.PictureBox pictureBoxChk5;
        private System.Windows.Forms.Label lblAreas;
        private System.Windows.Forms.ProgressBar progressBarAreas;
        private System.Windows.Forms.PictureBox pictureBoxChk6;
        private System.Windows.Forms.ProgressBar progressBarInfo;
        private System.Windows.Forms.Label lblWarn;
        private System.Windows.Forms.Button btnHDUSettings;
        private System.Windows.Forms.Button btnCopyFromUSB;
        private System.Windows.Forms.Button btnContinue;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.ProgressBar progressBarInventory;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImportProjectForm));
            this.lblImportingProject = new System.Windows.Forms.Label();
            this.btnImport = new System.Windows.Forms.Button();
            this.lblProjectInfo = new System.Windows.Forms.Label();
            this.lblProjectDatabase = new System.Windows.Forms.Label();
            this.lblNodeQuery = new System.Windows.Forms.Label();
            this.lblScheduling = new System.Windows.Forms.Label();
            this.lblGroups = new System.Windows.Forms.Label();
            this.lblNodeConfiguration = new System.Windows.Forms.Label();
            this.progressBarDatabase = new System.Windows.Forms.ProgressBar();
            this.progressBarScheduling = new System.Windows.Forms.ProgressBar();
            this.progressBarGroups = new System.Windows.Forms.ProgressBar();
            this.progressBarNodeConfig = new System.Windows.Forms.ProgressBar();
            this.pictureBoxChk1 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk2 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk3 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk4 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk7 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk5 = new System.Windows.Forms.PictureBox();
            this.lblAreas = new System.Windows.Forms.Label();
            this.progressBarAreas = new System.Windows.Forms.ProgressBar();
            this.pictureBoxChk6 = new System.Windows.Forms.PictureBox();
            this.progressBarInfo = new System.Windows.Forms.ProgressBar();
            this.lblWarn = new System.Windows.Forms.Label();
            this.btnHDUSettings = new System.Windows.Forms.Button();
            this.btnCopyFromUSB = new System.Windows.Forms.Button();
            this.btnContinue = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.progressBarInventory = new System.Windows.Forms.ProgressBar();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk6)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.Size = new System.Drawing.Size(603, 89);
            // 
            // lblImportingProject
            // 
            this.lblImportingProject.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblImportingProject.Location = new System.Drawing.Point(161, 183);
            this.lblImportingProject.Name = "lblImportingProject";
            this.lblImportingProject.Size = new System.Drawing.Size(265, 38);
            this.lblImportingProject.TabIndex = 30;
            this.lblImportingProject.Text = "Existing project detected.";
            this.lblImportingProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnImport
            // 
            this.btnImport.Location = new System.Drawing.Point(242, 437);
            this.btnImport.Name = "btnImport";
            this.btnImport.Size = new System.Drawing.Size(102, 20);
            this.btnImport.TabIndex = 0;
            this.btnImport.Text = "Import";
            this.btnImport.Click += new System.EventHandler(this.BtnImport_Click);
            // 
            // lblProjectInfo
            // 
            this.lblProjectInfo.Location = new System.Drawing.Point(174, 236);
            this.lblProjectInfo.Name = "lblProjectInfo";
            this.lblProjectInfo.Size = new System.Drawing.Size(116, 20);
            this.lblProjectInfo.TabIndex = 29;
            this.lblProjectInfo.Text = "Project Info";
            this.lblProjectInfo.Visible = false;
            // 
            // lblProjectDatabase
            // 
            this.lblProjectDatabase.Location = new System.Drawing.Point(174, 262);
            this.lblProjectDatabase.Name = "lblProjectDatabase";
            this.lblProjectDatabase.Size = new System.Drawing.Size(116, 20);
            this.lblProjectDatabase.TabIndex = 28;
            this.lblProjectDatabase.Text = "Project Creation";
            this.lblProjectDatabase.Visible = false;
            // 
            // lblNodeQuery
            // 
            this.lblNodeQuery.Location = new System.Drawing.Point(174, 288);
            this.lblNodeQuery.Name = "lblNodeQuery";
            this.lblNodeQuery.Size = new System.Drawing.Size(116, 20);
            this.lblNodeQuery.TabIndex = 27;
            this.lblNodeQuery.Text = "Network Inventory";
            this.lblNodeQuery.Visible = false;
            // 
            // lblScheduling
            // 
            this.lblScheduling.Location = new System.Drawing.Point(175, 314);
            this.lblScheduling.Name = "lblScheduling";
            this.lblScheduling.Size = new System.Drawing.Size(101, 20);
            this.lblScheduling.TabIndex = 26;
            this.lblScheduling.Text = "Scheduling";
            this.lblScheduling.Visible = false;
            // 
            // lblGroups
            // 
            this.lblGroups.Location = new System.Drawing.Point(176, 340);
            this.lblGroups.Name = "lblGroups";
            this.lblGroups.Size = new System.Drawing.Size(100, 20);
            this.lblGroups.TabIndex = 25;
            this.lblGroups.Text = "Groups";
            this.lblGroups.Visible = false;
            // 
            // lblNodeConfiguration
            // 
            this.lblNodeConfiguration.Location = new System.Drawing.Point(174, 366);
            this.lblNodeConfiguration.Name = "lblNodeConfiguration";
            this.lblNodeConfiguration.Size = new System.Drawing.Size(117, 20);
            this.lblNodeConfiguration.TabIndex = 24;
            this.lblNodeConfiguration.Text = "Node Configuration";
            this.lblNodeConfiguration.Visible = false;
            // 
            // progressBarDatabase
            // 
            this.progressBarDatabase.Location = new System.Drawing.Point(297, 262);
            this.progressBarDatabase.Name = "progressBarDatabase";
            this.progressBarDatabase.Size = new System.Drawing.Size(138, 20);
            this.progressBarDatabase.TabIndex = 23;
            this.progressBarDatabase.Visible = false;
            // 
            // progressBarScheduling
            // 
            this.progressBarScheduling.Location = new System.Drawing.Point(297, 314);
            this.progressBarScheduling.Name = "progressBarScheduling";
            this.progressBarScheduling.Size = new System.Drawing.Size(138, 20);
            this.progressBarScheduling.TabIndex = 22;
            this.progressBarScheduling.Visible = false;
            // 
            // progressBarGroups
            // 
            this.progressBarGroups.Location = new System.Drawing.Point(297, 340);
            this.progressBarGroups.Name = "progressBarGroups";
            this.progressBarGroups.Size = new System.Drawing.Size(138, 20);
            this.progressBarGroups.TabIndex = 21;
            this.progressBarGroups.Visible = false;
            // 
            // progressBarNodeConfig
            // 
            this.progressBarNodeConfig.Location = new System.Drawing.Point(297, 366);
            this.progressBarNodeConfig.Name = "progressBarNodeConfig";
            this.progressBarNodeConfig.Size = new System.Drawing.Size(138, 20);
            this.progressBarNodeConfig.TabIndex = 20;
            this.progressBarNodeConfig.Visible = false;
            // 
            // pictureBoxChk1
            // 
            this.pictureBoxChk1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk1.Image")));
            this.pictureBoxChk1.Location = new System.Drawing.Point(150, 236);
            this.pictureBoxChk1.Name = "pictureBoxChk1";
            this.pictureBoxChk1.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk1.TabIndex = 19;
            this.pictureBoxChk1.TabStop = false;
            this.pictureBoxChk1.Visible = false;
            // 
            // pictureBoxChk2
            // 
            this.pictureBoxChk2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk2.Image")));
            this.pictureBoxChk2.Location = new System.Drawing.Point(150, 262);
            this.pictureBoxChk2.Name = "pictureBoxChk2";
            this.pictureBoxChk2.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk2.TabIndex = 18;
            this.pictureBoxChk2.TabStop = false;
            this.pictureBoxChk2.Visible = false;
            // 
            // pictureBoxChk3
            // 
            this.pictureBoxChk3.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk3.Image")));
            this.pictureBoxChk3.Location = new System.Drawing.Point(150, 288);
            this.pictureBoxChk3.Name = "pictureBoxChk3";
            this.pictureBoxChk3.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk3.TabIndex = 17;
            this.pictureBoxChk3.TabStop = false;
            this.pictureBoxChk3.Visible = false;
            // 
            // pictureBoxChk4
            // 
            this.pictureBoxChk4.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk4.Image")));
            this.pictureBoxChk4.Location = new System.Drawing.Point(150, 314);
            this.pictureBoxChk4.Name = "pictureBoxChk4";
            this.pictureBoxChk4.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk4.TabIndex = 16;
            this.pictureBoxChk4.TabStop = false;
            this.pictureBoxChk4.Visible = false;
            // 
            // pictureBoxChk7
            // 
            this.pictureBoxChk7.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk7.Image")));
            this.pictureBoxChk7.Location = new System.Drawing.Point(150, 392);
            this.pictureBoxChk7.Name = "pictureBoxChk7";
            this.pictureBoxChk7.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk7.TabIndex = 15;
            this.pictureBoxChk7.TabStop = false;
            this.pictureBoxChk7.Visible = false;
            // 
            // pictureBoxChk5
            // 
            this.pictureBoxChk5.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk5.Image")));
            this.pictureBoxChk5.Location = new System.Drawing.Point(150, 340);
            this.pictureBoxChk5.Name = "pictureBoxChk5";
            this.pictureBoxChk5.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk5.TabIndex = 14;
            this.pictureBoxChk5.TabStop = false;
            this.pictureBoxChk5.Visible = false;
            // 
            // lblAreas
            // 
            this.lblAreas.Location = new System.Drawing.Point(176, 392);
            this.lblAreas.Name = "lblAreas";
            this.lblAreas.Size = new System.Drawing.Size(100, 20);
            this.lblAreas.TabIndex = 13;
            this.lblAreas.Text = "Areas";
            this.lblAreas.Visible = false;
            // 
            // progressBarAreas
            // 
            this.progressBarAreas.Location = new System.Drawing.Point(297, 392);
            this.progressBarAreas.Name = "progressBarAreas";
            this.progressBarAreas.Size = new System.Drawing.Size(138, 20);
            this.progressBarAreas.TabIndex = 12;
            this.progressBarAreas.Visible = false;
            // 
            // pictureBoxChk6
            // 
            this.pictureBoxChk6.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk6.Image")));
            this.pictureBoxChk6.Location = new System.Drawing.Point(150, 366);
            this.pictureBoxChk6.Name = "pictureBoxChk6";
            this.pictureBoxChk6.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk6.TabIndex = 11;
            this.pictureBoxChk6.TabStop = false;
            this.pictureBoxChk6.Visible = false;
            // 
            // progressBarInfo
            // 
            this.progressBarInfo.Location = new System.Drawing.Point(297, 236);
            this.progressBarInfo.Name = "progressBarInfo";
            this.progressBarInfo.Size = new System.Drawing.Size(138, 20);
            this.progressBarInfo.TabIndex = 10;
            this.progressBarInfo.Visible = false;
            // 
            // lblWarn
            // 
            this.lblWarn.Location = new System.Drawing.Point(188, 294);
            this.lblWarn.Name = "lblWarn";
            this.lblWarn.Size = new System.Drawing.Size(211, 61);
            this.lblWarn.TabIndex = 9;
            this.lblWarn.Text = "Importing the project will enable this Visual Programmer to configure the system.  Press Import to confirm.";
            // 
            // btnHDUSettings
            // 
            this.btnHDUSettings.Location = new System.Drawing.Point(352, 437);
            this.btnHDUSettings.Name = "btnHDUSettings";
            this.btnHDUSettings.Size = new System.Drawing.Size(90, 20);
            this.btnHDUSettings.TabIndex = 2;
            this.btnHDUSettings.Text = "HDU Settings";
            this.btnHDUSettings.Visible = false;
            this.btnHDUSettings.Click += new System.EventHandler(this.BtnHDUSettings_Click);
            // 
            // btnCopyFromUSB
            // 
            this.btnCopyFromUSB.Location = new System.Drawing.Point(131, 437);
            this.btnCopyFromUSB.Name = "btnCopyFromUSB";
            this.btnCopyFromUSB.Size = new System.Drawing.Size(102, 20);
            this.btnCopyFromUSB.TabIndex = 1;
            this.btnCopyFromUSB.Text = "Copy From USB";
            this.btnCopyFromUSB.Visible = false;
            this.btnCopyFromUSB.Click += new System.EventHandler(this.btnCopyFromUSB_Click);
            // 
            // btnContinue
            // 
            this.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnContinue.Location = new System.Drawing.Point(242, 463);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new System.Drawing.Size(102, 20);
            this.btnContinue.TabIndex = 32;
            this.btnContinue.Text = "Continue";
            this.btnContinue.Visible = false;
            this.btnContinue.Click += new System.EventHandler(this.btnContinue_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(242, 489);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(102, 20);
            this.btnCancel.TabIndex = 33;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnContinue_Click);
            // 
            // progressBarInventory
            // 
            this.progressBarInventory.Location = new System.Drawing.Point(297, 288);
            this.progressBarInventory.Name = "progressBarInventory";
            this.progressBarInventory.Size = new System.Drawing.Size(138, 20);
            this.progressBarInventory.TabIndex = 34;
            this.progressBarInventory.Visible = false;
            // 
            // ImportProjectForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnContinue;
            this.ClientSize = new System.Drawing.Size(603, 558);
            this.ControlBox = false;
            this.Controls.Add(this.lblWarn);
            this.Controls.Add(this.progressBarInventory);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnContinue);
            this.Controls.Add(this.lblProjectInfo);
            this.Controls.Add(this.btnCopyFromUSB);
            this.Controls.Add(this.btnHDUSettings);
            this.Controls.Add(this.progressBarInfo);
            this.Controls.Add(this.pictureBoxChk6);
            this.Controls.Add(this.progressBarAreas);
            this.Controls.Add(this.lblAreas);
            this.Controls.Add(this.pictureBoxChk5);
            this.Controls.Add(this.pictureBoxChk7);
            this.Controls.Add(this.pictureBoxChk4);
            this.Controls.Add(this.pictureBoxChk3);
            this.Controls.Add(this.pictureBoxChk2);
            this.Controls.Add(this.pictureBoxChk1);
            this.Controls.Add(this.progressBarNodeConfig);
            this.Controls.Add(this.progressBarGroups);
            this.Controls.Add(this.progressBarScheduling);
            this.Controls.Add(this.progressBarDatabase);
            this.Controls.Add(this.lblNodeConfiguration);
            this.Controls.Add(this.lblGroups);
            this.Controls.Add(this.lblScheduling);
            this.Controls.Add(this.lblNodeQuery);
            this.Controls.Add(this.lblProjectDatabase);
            this.Controls.Add(this.lblImportingProject);
            this.Controls.Add(this.btnImport);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "ImportProjectForm";
            this.Text = "ImportProjectForm";
            this.Load += new System.EventHandler(this.ImportProject_Load);
            this.Controls.SetChildIndex(this.btnImport, 0);
            this.Controls.SetChildIndex(this.lblImportingProject, 0);
            this.Controls.SetChildIndex(this.lblProjectDatabase, 0);
            this.Controls.SetChildIndex(this.lblNodeQuery, 0);
            this.Controls.SetChildIndex(this.lblScheduling, 0);
            this.Controls.SetChildIndex(this.lblGroups, 0);
            this.Controls.SetChildIndex(this.lblNodeConfiguration, 0);
            this.Controls.SetChildIndex(this.progressBarDatabase, 0);
            this.Controls.SetChildIndex(this.progressBarScheduling, 0);
            this.Controls.SetChildIndex(this.progressBarGroups, 0);
            this.Controls.SetChildIndex(this.progressBarNodeConfig, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk1, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk2, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk3, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk4, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk7, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk5, 0);
            this.Controls.SetChildIndex(this.lblAreas, 0);
            this.Controls.SetChildIndex(this.progressBarAreas, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk6, 0);
            this.Controls.SetChildIndex(this.progressBarInfo, 0);
            this.Controls.SetChildIndex(this.btnHDUSettings, 0);
            this.Controls.SetChildIndex(this.btnCopyFromUSB, 0);
            this.Controls.SetChildIndex(this.lblProjectInfo, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.btnContinue, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.progressBarInventory, 0);
            this.Controls.SetChildIndex(this.lblWarn, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk6)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
