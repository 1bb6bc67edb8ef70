/*
 * Runs the export of a project from the PC tool to the MPU controllers on the LumaCan network, as
 * a borderless form with one row per stage. The first OK click checks the network: it discovers
 * nodes, compares the project ID stored on each controller, claims the permanent time master and
 * checks each relay panel found. If that check reports problems, a separate system-check form
 * opens; otherwise continueExport runs Export, which writes project settings and then the
 * scheduling, group, node-config and area data. ConfigurationMgr.isExportProcessing and the
 * network-ack flag stay set while this runs, and the Closing handler clears both on any exit.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.DataAccess;


namespace PCconfigToolApp.UI
{
    public class ExportProjectForm : Base.PCconfigToolBaseForm
    {
        #region Designer code
        /// <summary>
        /// Container for disposable components; it is created in the Load handler rather than in
        /// InitializeComponent, and Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Each stage is one row: a check mark, a label and a progress bar at the same height. The
        /// rows are System Check, Project Info, Scheduling, Groups, Node Configuration and Areas,
        /// and all of them start hidden.
        /// </summary>
        private System.Windows.Forms.ProgressBar progressBarInfo;
        private System.Windows.Forms.PictureBox pictureBoxChk1;
        private System.Windows.Forms.Label lblProjectInfo;
        #region Designer code
        private System.Windows.Forms.Label lblExportingProject;
        private System.Windows.Forms.PictureBox pictureBoxChk4;
        private System.Windows.Forms.ProgressBar progressBarAreas;
        private System.Windows.Forms.Label lblAreas;
        private System.Windows.Forms.PictureBox pictureBoxChk3;
        private System.Windows.Forms.PictureBox pictureBoxChk5;
        private System.Windows.Forms.PictureBox pictureBoxChk2;
        private System.Windows.Forms.ProgressBar progressBarNodeConfig;
        private System.Windows.Forms.ProgressBar progressBarGroups;
        private System.Windows.Forms.ProgressBar progressBarScheduling;
        private System.Windows.Forms.Label lblNodeConfiguration;
        private System.Windows.Forms.Label lblGroups;
        private System.Windows.Forms.Label lblScheduling;
        private System.Windows.Forms.Button btnDone;
        private System.Windows.Forms.Label lblWarn;
        private System.Windows.Forms.Label lblProjectName;
        private System.Windows.Forms.ProgressBar progressBarSystem;
        private System.Windows.Forms.Label lblValidateSystem;
        private System.Windows.Forms.PictureBox pictureBoxChk0;
        private System.Windows.Forms.Button btnCancel;
        #endregion




        #endregion//Code: Abstract Vars
        /// <summary>
        /// Releases the components container, which Load also hands to the LumaCan network it
        /// creates, and then lets the base form dispose the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the form; only the title, project name, warning text, OK and Cancel start
        /// visible. The warning label overlaps the stage rows, so BtnDone_Click hides it before the
        /// rows appear.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExportProjectForm));
            this.progressBarInfo = new System.Windows.Forms.ProgressBar();
            this.pictureBoxChk1 = new System.Windows.Forms.PictureBox();
            this.lblProjectInfo = new System.Windows.Forms.Label();
            this.lblExportingProject = new System.Windows.Forms.Label();
            this.pictureBoxChk4 = new System.Windows.Forms.PictureBox();
            this.progressBarAreas = new System.Windows.Forms.ProgressBar();
            this.lblAreas = new System.Windows.Forms.Label();
            this.pictureBoxChk3 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk5 = new System.Windows.Forms.PictureBox();
            this.pictureBoxChk2 = new System.Windows.Forms.PictureBox();
            this.progressBarNodeConfig = new System.Windows.Forms.ProgressBar();
            this.progressBarGroups = new System.Windows.Forms.ProgressBar();
            this.progressBarScheduling = new System.Windows.Forms.ProgressBar();
            this.lblNodeConfiguration = new System.Windows.Forms.Label();
            this.lblGroups = new System.Windows.Forms.Label();
            this.lblScheduling = new System.Windows.Forms.Label();
            this.btnDone = new System.Windows.Forms.Button();
            this.lblWarn = new System.Windows.Forms.Label();
            this.lblProjectName = new System.Windows.Forms.Label();
            this.progressBarSystem = new System.Windows.Forms.ProgressBar();
            this.lblValidateSystem = new System.Windows.Forms.Label();
            this.pictureBoxChk0 = new System.Windows.Forms.PictureBox();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk0)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.Size = new System.Drawing.Size(603, 89);
            // 
            // progressBarInfo
            // 
            this.progressBarInfo.Location = new System.Drawing.Point(297, 291);
            this.progressBarInfo.Name = "progressBarInfo";
            this.progressBarInfo.Size = new System.Drawing.Size(138, 20);
            this.progressBarInfo.TabIndex = 46;
            this.progressBarInfo.Visible = false;
            // 
            // pictureBoxChk1
            // 
            this.pictureBoxChk1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk1.Image")));
            this.pictureBoxChk1.Location = new System.Drawing.Point(145, 292);
            this.pictureBoxChk1.Name = "pictureBoxChk1";
            this.pictureBoxChk1.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk1.TabIndex = 47;
            this.pictureBoxChk1.TabStop = false;
            this.pictureBoxChk1.Visible = false;
            // 
            // lblProjectInfo
            // 
            this.lblProjectInfo.Location = new System.Drawing.Point(169, 292);
            this.lblProjectInfo.Name = "lblProjectInfo";
            this.lblProjectInfo.Size = new System.Drawing.Size(121, 20);
            this.lblProjectInfo.TabIndex = 48;
            this.lblProjectInfo.Text = "Project Info";
            this.lblProjectInfo.Visible = false;
            // 
            // lblExportingProject
            // 
            this.lblExportingProject.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblExportingProject.Location = new System.Drawing.Point(169, 218);
            this.lblExportingProject.Name = "lblExportingProject";
            this.lblExportingProject.Size = new System.Drawing.Size(265, 18);
            this.lblExportingProject.TabIndex = 45;
            this.lblExportingProject.Text = "Export project";
            this.lblExportingProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // pictureBoxChk4
            // 
            this.pictureBoxChk4.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk4.Image")));
            this.pictureBoxChk4.Location = new System.Drawing.Point(145, 373);
            this.pictureBoxChk4.Name = "pictureBoxChk4";
            this.pictureBoxChk4.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk4.TabIndex = 33;
            this.pictureBoxChk4.TabStop = false;
            this.pictureBoxChk4.Visible = false;
            // 
            // progressBarAreas
            // 
            this.progressBarAreas.Location = new System.Drawing.Point(296, 399);
            this.progressBarAreas.Name = "progressBarAreas";
            this.progressBarAreas.Size = new System.Drawing.Size(138, 20);
            this.progressBarAreas.TabIndex = 34;
            this.progressBarAreas.Visible = false;
            // 
            // lblAreas
            // 
            this.lblAreas.Location = new System.Drawing.Point(170, 400);
            this.lblAreas.Name = "lblAreas";
            this.lblAreas.Size = new System.Drawing.Size(100, 20);
            this.lblAreas.TabIndex = 35;
            this.lblAreas.Text = "Areas";
            this.lblAreas.Visible = false;
            // 
            // pictureBoxChk3
            // 
            this.pictureBoxChk3.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk3.Image")));
            this.pictureBoxChk3.Location = new System.Drawing.Point(145, 346);
            this.pictureBoxChk3.Name = "pictureBoxChk3";
            this.pictureBoxChk3.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk3.TabIndex = 36;
            this.pictureBoxChk3.TabStop = false;
            this.pictureBoxChk3.Visible = false;
            // 
            // pictureBoxChk5
            // 
            this.pictureBoxChk5.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk5.Image")));
            this.pictureBoxChk5.Location = new System.Drawing.Point(145, 400);
            this.pictureBoxChk5.Name = "pictureBoxChk5";
            this.pictureBoxChk5.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk5.TabIndex = 37;
            this.pictureBoxChk5.TabStop = false;
            this.pictureBoxChk5.Visible = false;
            // 
            // pictureBoxChk2
            // 
            this.pictureBoxChk2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk2.Image")));
            this.pictureBoxChk2.Location = new System.Drawing.Point(145, 319);
            this.pictureBoxChk2.Name = "pictureBoxChk2";
            this.pictureBoxChk2.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk2.TabIndex = 38;
            this.pictureBoxChk2.TabStop = false;
            this.pictureBoxChk2.Visible = false;
            // 
            // progressBarNodeConfig
            // 
            this.progressBarNodeConfig.Location = new System.Drawing.Point(296, 372);
            this.progressBarNodeConfig.Name = "progressBarNodeConfig";
            this.progressBarNodeConfig.Size = new System.Drawing.Size(138, 20);
            this.progressBarNodeConfig.TabIndex = 39;
            this.progressBarNodeConfig.Visible = false;
            // 
            // progressBarGroups
            // 
            this.progressBarGroups.Location = new System.Drawing.Point(296, 345);
            this.progressBarGroups.Name = "progressBarGroups";
            this.progressBarGroups.Size = new System.Drawing.Size(138, 20);
            this.progressBarGroups.TabIndex = 40;
            this.progressBarGroups.Visible = false;
            // 
            // progressBarScheduling
            // 
            this.progressBarScheduling.Location = new System.Drawing.Point(296, 318);
            this.progressBarScheduling.Name = "progressBarScheduling";
            this.progressBarScheduling.Size = new System.Drawing.Size(138, 20);
            this.progressBarScheduling.TabIndex = 41;
            this.progressBarScheduling.Visible = false;
            // 
            // lblNodeConfiguration
            // 
            this.lblNodeConfiguration.Location = new System.Drawing.Point(168, 373);
            this.lblNodeConfiguration.Name = "lblNodeConfiguration";
            this.lblNodeConfiguration.Size = new System.Drawing.Size(122, 20);
            this.lblNodeConfiguration.TabIndex = 42;
            this.lblNodeConfiguration.Text = "Node Configuration";
            this.lblNodeConfiguration.Visible = false;
            // 
            // lblGroups
            // 
            this.lblGroups.Location = new System.Drawing.Point(169, 346);
            this.lblGroups.Name = "lblGroups";
            this.lblGroups.Size = new System.Drawing.Size(100, 20);
            this.lblGroups.TabIndex = 43;
            this.lblGroups.Text = "Groups";
            this.lblGroups.Visible = false;
            // 
            // lblScheduling
            // 
            this.lblScheduling.Location = new System.Drawing.Point(169, 319);
            this.lblScheduling.Name = "lblScheduling";
            this.lblScheduling.Size = new System.Drawing.Size(101, 20);
            this.lblScheduling.TabIndex = 44;
            this.lblScheduling.Text = "Scheduling";
            this.lblScheduling.Visible = false;
            // 
            // btnDone
            // 
            this.btnDone.Location = new System.Drawing.Point(308, 429);
            this.btnDone.Name = "btnDone";
            this.btnDone.Size = new System.Drawing.Size(60, 20);
            this.btnDone.TabIndex = 32;
            this.btnDone.Text = "OK";
            this.btnDone.Click += new System.EventHandler(this.BtnDone_Click);
            // 
            // lblWarn
            // 
            this.lblWarn.Location = new System.Drawing.Point(180, 326);
            this.lblWarn.Name = "lblWarn";
            this.lblWarn.Size = new System.Drawing.Size(218, 38);
            this.lblWarn.TabIndex = 13;
            this.lblWarn.Text = "Exporting the project will overwrite all existing data on the system.  Press OK to" +
    " confirm.";
            // 
            // lblProjectName
            // 
            this.lblProjectName.Location = new System.Drawing.Point(169, 236);
            this.lblProjectName.Name = "lblProjectName";
            this.lblProjectName.Size = new System.Drawing.Size(265, 18);
            this.lblProjectName.TabIndex = 12;
            this.lblProjectName.Text = "Project";
            this.lblProjectName.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // progressBarSystem
            // 
            this.progressBarSystem.Enabled = false;
            this.progressBarSystem.Location = new System.Drawing.Point(297, 264);
            this.progressBarSystem.Name = "progressBarSystem";
            this.progressBarSystem.Size = new System.Drawing.Size(138, 20);
            this.progressBarSystem.TabIndex = 10;
            this.progressBarSystem.Visible = false;
            // 
            // lblValidateSystem
            // 
            this.lblValidateSystem.Location = new System.Drawing.Point(169, 265);
            this.lblValidateSystem.Name = "lblValidateSystem";
            this.lblValidateSystem.Size = new System.Drawing.Size(121, 20);
            this.lblValidateSystem.TabIndex = 11;
            this.lblValidateSystem.Text = "System Check";
            this.lblValidateSystem.Visible = false;
            // 
            // pictureBoxChk0
            // 
            this.pictureBoxChk0.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxChk0.Image")));
            this.pictureBoxChk0.Location = new System.Drawing.Point(145, 264);
            this.pictureBoxChk0.Name = "pictureBoxChk0";
            this.pictureBoxChk0.Size = new System.Drawing.Size(18, 18);
            this.pictureBoxChk0.TabIndex = 9;
            this.pictureBoxChk0.TabStop = false;
            this.pictureBoxChk0.Visible = false;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(374, 429);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 49;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ExportProjectForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(603, 558);
            this.ControlBox = false;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblProjectInfo);
            this.Controls.Add(this.pictureBoxChk1);
            this.Controls.Add(this.pictureBoxChk0);
            this.Controls.Add(this.progressBarSystem);
            this.Controls.Add(this.lblValidateSystem);
            this.Controls.Add(this.lblProjectName);
            this.Controls.Add(this.lblWarn);
            this.Controls.Add(this.btnDone);
            this.Controls.Add(this.pictureBoxChk4);
            this.Controls.Add(this.progressBarAreas);
            this.Controls.Add(this.lblAreas);
            this.Controls.Add(this.pictureBoxChk3);
            this.Controls.Add(this.pictureBoxChk5);
            this.Controls.Add(this.pictureBoxChk2);
            this.Controls.Add(this.progressBarNodeConfig);
            this.Controls.Add(this.progressBarGroups);
            this.Controls.Add(this.progressBarScheduling);
            this.Controls.Add(this.lblNodeConfiguration);
            this.Controls.Add(this.lblGroups);
            this.Controls.Add(this.lblScheduling);
            this.Controls.Add(this.lblExportingProject);
            this.Controls.Add(this.progressBarInfo);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExportProjectForm";
            this.Text = "ExportProjectForm";
            this.Load += new System.EventHandler(this.ExportProjectForm_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ExportProjectForm_Closing);
            this.Controls.SetChildIndex(this.progressBarInfo, 0);
            this.Controls.SetChildIndex(this.lblExportingProject, 0);
            this.Controls.SetChildIndex(this.lblScheduling, 0);
            this.Controls.SetChildIndex(this.lblGroups, 0);
            this.Controls.SetChildIndex(this.lblNodeConfiguration, 0);
            this.Controls.SetChildIndex(this.progressBarScheduling, 0);
            this.Controls.SetChildIndex(this.progressBarGroups, 0);
            this.Controls.SetChildIndex(this.progressBarNodeConfig, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk2, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk5, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk3, 0);
            this.Controls.SetChildIndex(this.lblAreas, 0);
            this.Controls.SetChildIndex(this.progressBarAreas, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk4, 0);
            this.Controls.SetChildIndex(this.btnDone, 0);
            this.Controls.SetChildIndex(this.lblWarn, 0);
            this.Controls.SetChildIndex(this.lblProjectName, 0);
            this.Controls.SetChildIndex(this.lblValidateSystem, 0);
            this.Controls.SetChildIndex(this.progressBarSystem, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk0, 0);
            this.Controls.SetChildIndex(this.pictureBoxChk1, 0);
            this.Controls.SetChildIndex(this.lblProjectInfo, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxChk0)).EndInit();
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Static event for the system-check percentage; BtnDone_Click raises it with values from 5
        /// up to 95 and sets the bar to 100 itself at the end.
        /// </summary>
        public static event ExportProgressChangedHandler SystemCheckProgressChanged;
        public delegate void ExportProgressChangedHandler(int percentage);
        /// <summary>
        /// Set only after a successful export; it turns the next OK click from "start export" into
        /// "close".
        /// </summary>
        private bool isDone = false;
        /// <summary>
        /// Set by Export when a LumaCan message is lost, so continueExport cancels instead of
        /// saving the configuration.
        /// </summary>
        private bool exportFailed = false;

        /// <summary>
        /// Must be set before the form loads, since Load reads its Name; BtnDone_Click may replace
        /// it with Project.Current.
        /// </summary>
        public Project projectToExport;

        /// <summary>
        /// Read only by cancelExport, which reloads this project when it is non-null.
        /// </summary>
        private Project holdCurrentProject;

        public ExportProjectForm()
        { 
            InitializeComponent();
        }

        /// <summary>
        /// Creates the shared LumaCan network once, if the base form does not already have one. Its
        /// flags are set before InitializeNetwork so the network starts with them. The label texts
        /// are then replaced with localized resources.
        /// </summary>
        private void ExportProjectForm_Load(object sender, EventArgs e)
        {
            components = new System.ComponentModel.Container();
            if (lumacan == null)
            {
                lumacan = new PacketSniffer.LumaCanNetwork(this.components, "LumaCan");
                lumacan.Parent = this;
                PacketSniffer.LumaCanPacket.isLC3 = true;
                lumacan.usingnetwork = false;
                lumacan.usingkvasser = true;
                lumacan.InitializeNetwork();
            }

            lblExportingProject.Text = "Export project to MPU";
            lblProjectName.Text = ConfigResources.Project + ": " + projectToExport.Name;
            lblWarn.Visible = true;
            lblWarn.Text = ConfigResources.ExportProjectConfirm;
            lblProjectInfo.Text = ConfigResources.ProjectInfo;
            lblScheduling.Text = ConfigResources.Scheduling;
            lblGroups.Text = ConfigResources.Groups;
            lblNodeConfiguration.Text = ConfigResources.NodeConfiguration;
            lblAreas.Text = ConfigResources.Areas;
            btnDone.Text = CommonResources.OK;
        }

        /// <summary>
        /// Before the export has run, this does the whole system check, with every failure path
        /// either closing the form through cancelExport or putting the confirm screen back. On a
        /// clean check it continues straight into the export; after the export it only closes the
        /// form.
        /// </summary>
        private void BtnDone_Click(object sender, EventArgs e)
        {
            if (isDone)
            {
                Close();
            }
            else
            {
                btnCancel.Visible = false;
                lblExportingProject.Text = "Exporting Project.....";
                bool CANAddressSyncRequired = true;

                this.btnDone.Enabled = false;
                // Refresh is called right away so the disabled button and new title show before
                // the long blocking network calls that follow.
                this.Refresh();

                ConfigurationMgr.isExportProcessing = true;

                // The open project wins over the one passed in, so the ID compared below and the
                // data written are those of Project.Current.
                if (Project.Current != null && Project.Current.Id != projectToExport.Id)
                {
                    projectToExport = Project.Current;
                }

                DBMgr.closeConnection();


                if (Entities.Project.Current == null)
                {
                    MessageBox.Show(ConfigResources.ConnectToRunExport, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    cancelExport();
                    return;
                }
                if (Entities.Project.Current.PermanentTimeMaster == null)
                {
                    MessageBox.Show("Not able to export. This project does not have a Permanent Time Master.", string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    cancelExport();
                    return;
                }

                ExportProjectForm.SystemCheckProgressChanged += Project_SystemCheckProgressChanged;
                lblWarn.Visible = false;
                lblValidateSystem.Visible = true;
                progressBarSystem.Visible = true;
                this.Refresh();
                // The event is null-checked before each raise because it has no subscribers until
                // the line above runs.
                if (ExportProjectForm.SystemCheckProgressChanged != null)
                    ExportProjectForm.SystemCheckProgressChanged(5);
                try
                {
                    // A duplicated relay panel address does not close the form. It restores the
                    // confirm screen (warning, OK, Cancel) and clears the processing flag so the
                    // user can retry.
                    ConfigurationMgr.discoverNodes(lumacan);
                }
                catch (Exceptions.LumaCANAddressInUseException lcaiue)
                {
                    MessageBox.Show("Unable to Export, one or more Relay Panel addresses are duplicated across the network.", PCconfigToolApp.UI.StringResources.CommonResources.Error, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    lblWarn.Visible = true;
                    lblValidateSystem.Visible = false;
                    progressBarSystem.Visible = false;
                    btnDone.Enabled = true;
                    btnCancel.Visible = true;
                    ConfigurationMgr.isExportProcessing = false;
                    this.Refresh();
                    return;
                }

                // Reads the project ID stored on each detected MPU. Replies that are not 16 bytes,
                // and empty IDs, are skipped. Each remaining ID is compared with the previous
                // non-empty one, so IDs A, A, B flag multiple IDs when B arrives. Any ID equal to
                // the project's own ID marks the project as bridged onto these controllers.
                Guid holdGuid = System.Guid.Empty;
                Guid tempGuid = System.Guid.Empty;
                bool nodesContainMultipleGuids = false;
                bool currentProjectIsBridged = false;
                foreach (PrinoNo.LumaCanAddress address in ConfigurationMgr.allDetectedMpus)
                {
                    PrinoNo.LumaCanAddress destinationCANAddress = new PrinoNo.LumaCanAddress();
                    destinationCANAddress.Subnet = address.Subnet;
                    destinationCANAddress.NodeId = address.NodeId;
                    byte[] guidBytesFromNode = CommunicationMgr.SystemDatabaseManagementPropertyQuery((byte)destinationCANAddress.Subnet, (byte)destinationCANAddress.NodeId, PrinoNo.LumaCANTranslate.SystemDBManagementSubProps.ProjectID, Base.PCconfigToolBaseForm.lumacan);
                    if (guidBytesFromNode.Length == 16)
                    {
                        tempGuid = new Guid(guidBytesFromNode);
                        if (tempGuid != Guid.Empty)
                        {
                            if (holdGuid == System.Guid.Empty)
                            {
                                holdGuid = tempGuid;
                            }
                            else
                            {
                                if (tempGuid != holdGuid)
                                {
                                    nodesContainMultipleGuids = true;
                                }
                            }
                            if (tempGuid == projectToExport.Id)
                            {
                                currentProjectIsBridged = true;
                            }
                            holdGuid = tempGuid;
                        }
                    }
                }

                // With one ID or none, the export goes ahead. With several IDs that include this
                // project's, the user is asked and the default button is No; answering No aborts.
                // With several IDs that do not include this project's, the export aborts with no
                // question.
                if (nodesContainMultipleGuids)
                {
                    if (currentProjectIsBridged)
                    {
                        DialogResult dr = MessageBox.Show("Are you exporting a bridged system for the first time"
                                            , string.Empty
                                            , MessageBoxButtons.YesNo
                                            , MessageBoxIcon.Question
                                            , MessageBoxDefaultButton.Button2);
                        if (dr == DialogResult.No)
                        {
                            CANAddressSyncRequired = false;
                        }
                    }
                    else
                    {
                        CANAddressSyncRequired = false;
                    }
                }

                if (! CANAddressSyncRequired)
                {
                    MessageBox.Show(ConfigResources.ExportGUIDFailure, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    cancelExport();
                    return;
                }

                    // Network acks are off only around claiming the time master. If the message is
                    // lost, cancelExport closes the form and the Closing handler turns acks back
                    // on.
                    PrinoNo.NetworkInteraction.turnOffNetworkAcks = true;
                    try
                    {
                        Entities.Project.Current.PermanentTimeMaster.SetAsPermanentTimeMaster();
                    }
                    catch (Exceptions.LumaCANMessageLostException)
                    {
                        MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                        cancelExport();
                        return;
                    }
                    PrinoNo.NetworkInteraction.turnOffNetworkAcks = false;
                    if (ExportProjectForm.SystemCheckProgressChanged != null)
                        ExportProjectForm.SystemCheckProgressChanged(25);

                    // Cleared so the error count checked below reflects only the relay checks of
                    // this run.
                    ConfigurationMgr.relayErrors.Clear();

                    int relayCount = 0;
                    // Each relay panel in the project is checked at most once, and only if its
                    // subnet and node ID match a detected MPU. The break stops further matching
                    // for that panel. Progress spans 25 to 95: with 3 detected MPUs, the second
                    // match gives 25 + 70 × 2/3 = 71.67, truncated to 71.
                    foreach (Entities.RelayPanel rp in Entities.RelayPanel.GetAllRelayPanels())
                    {
                        foreach (PrinoNo.LumaCanAddress address in ConfigurationMgr.allDetectedMpus)
                        {
                            if (address.NodeId == rp.NodeId && address.Subnet == rp.Subnet)
                            {
                                ConfigurationMgr.relayCheckForExport(rp);
                                relayCount++;
                                
                                int percentage = (int)(25 + 70 * ((double)relayCount / (double)ConfigurationMgr.allDetectedMpus.Count));
                                if (ExportProjectForm.SystemCheckProgressChanged != null)
                                    ExportProjectForm.SystemCheckProgressChanged(percentage);
                                break;
                            }
                        }
                    }



                    ConfigurationMgr.getMissingAndMismatchedNodeDetails();

                    progressBarSystem.Value = 100;
                    pictureBoxChk0.Visible = true;
                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    // Any missing or mismatched node, or any relay error, hands the decision to
                    // ExportProjectSystemCheckForm; otherwise the export continues here without a
                    // prompt.
                    if (ConfigurationMgr.missingAndMismatchedNodes.Count != 0 || ConfigurationMgr.relayErrors.Count != 0)
                    {
                        ExportProjectSystemCheckForm epscf = new ExportProjectSystemCheckForm();
                        openNewForm(this, epscf);
                    }
                    else
                    {
                        continueExport();
                    }
            }
        }

        /// <summary>
        /// Runs every export step, then saves the configuration on the controllers and unlocks OK
        /// as the way to close. If Export returned early after a lost message, the export is
        /// cancelled instead.
        /// </summary>
        public void continueExport()
            {
                this.Refresh();
                Export();
                if (exportFailed)
                {
                    cancelExport();
                    return;
                }

            // Cleared before saving the configuration, so saveConfiguration runs with the export
            // flag already off.
            ConfigurationMgr.isExportProcessing = false;

            // Runs only after every write in Export has completed without a lost message.
            CommunicationMgr.saveConfiguration(this, lumacan);

            lblExportingProject.Text = "Export Complete";

            //Make some buttons available that were previously unavailable.
            btnDone.Enabled = true;
            btnDone.Text = CommonResources.OK;
            btnDone.Focus();
            // Set last, so OK is already enabled and focused when the next click closes the form.
            isDone = true;
        }

        /// <summary>
        /// Common abort path: it reloads the held project, if there is one, on a fresh database
        /// connection, clears the export flag and closes the form, which also fires the Closing
        /// reset.
        /// </summary>
        public void cancelExport()
        {
            if (holdCurrentProject != null)
            {
                DBMgr.closeConnection();

                Project.LoadProject(holdCurrentProject.Id);
            }

            ConfigurationMgr.isExportProcessing = false; 

            this.Close();
        }

        /// <summary>
        /// Writes the project settings first, moving the Project Info bar from 10 to 100, then the
        /// four data stages in order, each with its own row and bar. Only
        /// LumaCANMessageLostException is caught: it shows the LumaCan error and sets exportFailed.
        /// Other exceptions reach the caller.
        /// </summary>
        private void Export()
        {
            try
            {
                if (Project.Current == null)
                {
                    MessageBox.Show(ConfigResources.ConnectToRunExport, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    Close();
                    return;
                }

                
                byte[] guidByte;
                // Write the project ID
                guidByte = Project.Current.Id.ToByteArray();
                lblProjectInfo.Visible = true;
                progressBarInfo.Visible = true;
                this.Refresh();

                PrinoNo.LumaCANTranslate.SystemDBManagementSubProps[] sdmsp0 = new PrinoNo.LumaCANTranslate.SystemDBManagementSubProps[] 
                { 
                    PrinoNo.LumaCANTranslate.SystemDBManagementSubProps.ProjectID 
                };
                CommunicationMgr.WriteSysDBMgmtProperty(sdmsp0, guidByte);

                // The time master is claimed again here, this time with network acks on, right
                // after the new project ID is written.
                Project.Current.PermanentTimeMaster.SetAsPermanentTimeMaster();

                progressBarInfo.Value = 10;

                // Write the project name
                byte[] projectNameBytes = CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(Project.Current.Name);
                PrinoNo.LumaCANTranslate.SystemDBManagementSubProps[] sdmsp = new PrinoNo.LumaCANTranslate.SystemDBManagementSubProps[]{
                            PrinoNo.LumaCANTranslate.SystemDBManagementSubProps.ProjectName
                        };
                CommunicationMgr.WriteSysDBMgmtProperty(sdmsp, projectNameBytes);


                progressBarInfo.Value = 20;

                // Write the blink warning enabled default value
                byte[] blinkWarnIndex = new byte[4];
                blinkWarnIndex[2] = 1;
                blinkWarnIndex[3] = 1;
                // Convert.ToByte on a bool writes 1 for true and 0 for false.
                CommunicationMgr.WriteDeviceConfigValue(blinkWarnIndex, new byte[] { Convert.ToByte(Project.Current.BlinkWarnEnabledDefault) });

                progressBarInfo.Value = 30;

                // Write the blink delay default value
                byte[] blinkDelayIndex = new byte[4];
                blinkDelayIndex[2] = 1;
                blinkDelayIndex[3] = 3;
                CommunicationMgr.WriteDeviceConfigValue(blinkDelayIndex, new byte[] { Project.Current.BlinkDelayDefault });

                progressBarInfo.Value = 40;

                // Write the blink duration default value
                byte[] blinkTimeIndex = new byte[4];
                blinkTimeIndex[2] = 1;
                blinkTimeIndex[3] = 2;
                CommunicationMgr.WriteDeviceConfigValue(blinkTimeIndex, new byte[] { Project.Current.BlinkTimeDefault });

                progressBarInfo.Value = 50;

                // Write the blink override default value
                byte[] blinkOverrideIndex = new byte[4];
                blinkOverrideIndex[2] = 1;
                blinkOverrideIndex[3] = 4;
                CommunicationMgr.WriteDeviceConfigValue(blinkOverrideIndex, new byte[] { Project.Current.BlinkOvrdDefault });

                // Write the emergency default value
                byte[] emergencyIndex = new byte[4];
                emergencyIndex[2] = 2;
                CommunicationMgr.WriteDeviceConfigValue(emergencyIndex, new byte[] { Project.Current.EmergencyDefault });

                progressBarInfo.Value = 60;

                // Demand response: the enabled flags are written first
                byte[] nonDimmingEnabledIndex = new byte[4];
                nonDimmingEnabledIndex[2] = 5;
                nonDimmingEnabledIndex[3] = 1;
                CommunicationMgr.WriteDeviceConfigValue(nonDimmingEnabledIndex, new byte[] { Convert.ToByte(Project.Current.DemandResponseNonDimmingEnabled) });

                byte[] dimmingEnabledIndex = new byte[4];
                dimmingEnabledIndex[2] = 5;
                dimmingEnabledIndex[3] = 2;
                CommunicationMgr.WriteDeviceConfigValue(dimmingEnabledIndex, new byte[] { Convert.ToByte(Project.Current.DemandResponseDimmingEnabled) });

                // Load shed strategies next, preceded by the number of strategies
                List<LoadShed.LoadShedStrategy> LSlist = LoadShed.GetAllLoadShedStrategies();
                byte[] valueToWrite = new byte[LSlist.Count + 1];
                valueToWrite[0] = (byte)LSlist.Count;
                valueToWrite[1] = Project.Current.DemandResponseNonDimmingStrategy1;
                valueToWrite[2] = Project.Current.DemandResponseNonDimmingStrategy2;
                valueToWrite[3] = Project.Current.DemandResponseNonDimmingStrategy3;
                byte[] nonDimmingStrategyIndex = new byte[4];
                nonDimmingStrategyIndex[2] = 5;
                nonDimmingStrategyIndex[3] = 3;
                CommunicationMgr.WriteDeviceConfigValue(nonDimmingStrategyIndex, valueToWrite);

                valueToWrite[1] = Project.Current.DemandResponseDimmingStrategy1;
                valueToWrite[2] = Project.Current.DemandResponseDimmingStrategy2;
                valueToWrite[3] = Project.Current.DemandResponseDimmingStrategy3;
                byte[] dimmingStrategyIndex = new byte[4];
                dimmingStrategyIndex[2] = 5;
                dimmingStrategyIndex[3] = 4;
                CommunicationMgr.WriteDeviceConfigValue(dimmingStrategyIndex, valueToWrite);

                valueToWrite[1] = Project.Current.DemandResponsePhotoTargetStrategy1;
                valueToWrite[2] = Project.Current.DemandResponsePhotoTargetStrategy2;
                valueToWrite[3] = Project.Current.DemandResponsePhotoTargetStrategy3;
                byte[] photoTargetStrategyIndex = new byte[4];
                photoTargetStrategyIndex[2] = 5;
                photoTargetStrategyIndex[3] = 5;
                CommunicationMgr.WriteDeviceConfigValue(photoTargetStrategyIndex, valueToWrite);


                progressBarInfo.Value = 70;
                //Write timezone offset to the MPU
                Entities.TimeZone timeZone = Project.Current.TimeZone;
                int nextTransition_offsetHour;
                int nextTransition_offsetMinutes;
                // Splits the time zone bias into the hour and minute offsets sent to the MPU; both
                // are cast to single bytes further down.
                UserControls.ClockUC.GetTimezoneOffsetMPUValues(timeZone.Bias, out nextTransition_offsetHour, out nextTransition_offsetMinutes);

                progressBarInfo.Value = 90;

                // Formatting with "HH" and "mm" and parsing back gives 0–23 and 0–59, which fit in
                // a byte; a sunset of 18:45 becomes 18 and 45.
                int sunriseHour = Convert.ToInt32(Project.Current.sunriseTime.ToString("HH"));
                int sunriseMinute = Convert.ToInt32(Project.Current.sunriseTime.ToString("mm"));
                int sunsetHour = Convert.ToInt32(Project.Current.sunsetTime.ToString("HH"));
                int sunsetMinute = Convert.ToInt32(Project.Current.sunsetTime.ToString("mm"));
                short cityId = Project.Current.SelectedCity;
                short latitude = Project.Current.Latitude;
                byte sunriseH = (byte)sunriseHour;
                byte sunriseM = (byte)sunriseMinute;
                byte sunsetH = (byte)sunsetHour;
                byte sunsetM = (byte)sunsetMinute;
                // The current time is passed as the transition date. The clock format and DST use
                // are each sent as 1 or 0.
                DateTime transitionDate = DateTime.Now;
                bool adjustTransitionsBasedOnHour = true;
                byte[] transitionOffsets = new byte[] { (byte)nextTransition_offsetHour, (byte)nextTransition_offsetMinutes };
                CommunicationMgr.SetProjectClockInfo(cityId, latitude,sunriseH, sunriseM, sunsetH, sunsetM, transitionDate, adjustTransitionsBasedOnHour, transitionOffsets, timeZone, Project.Current.Is24HourClockUsed ? (byte)1 : (byte)0, Project.Current.IsDSTUsed ? (byte)1 : (byte)0);

                    progressBarInfo.Value = 100;

                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    pictureBoxChk1.Visible = true;
                    lblScheduling.Visible = true;
                    progressBarScheduling.Visible = true;
                    this.Refresh();
                    // Each stage subscribes its handler before the export call so the bar moves
                    // while the data is sent, then forces the bar to 100. Its check mark appears
                    // when the next stage starts.
                    Project.SchedulingImportProgressChanged += new Project.ImportProgressChangedHandler(Project_SchedulingImportProgressChanged);
                    Project.ExportSchedulingData();
                    progressBarScheduling.Value = 100;
                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    pictureBoxChk2.Visible = true;
                    lblGroups.Visible = true;
                    progressBarGroups.Visible = true;
                    this.Refresh();
                    Project.GroupImportProgressChanged += new Project.ImportProgressChangedHandler(Project_GroupImportProgressChanged);
                    Project.ExportProjectGroupData();
                    progressBarGroups.Value = 100;
                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    pictureBoxChk3.Visible = true;
                    lblNodeConfiguration.Visible = true;
                    progressBarNodeConfig.Visible = true;
                    this.Refresh();
                    Project.NodeConfigImportProgressChanged += new Project.ImportProgressChangedHandler(Project_NodeConfigImportProgressChanged);
                    Project.ExportNodeConfigData();
                    progressBarNodeConfig.Value = 100;
                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    pictureBoxChk4.Visible = true;
                    lblAreas.Visible = true;
                    progressBarAreas.Visible = true;
                    this.Refresh();
                    Project.AreaImportProgressChanged += new Project.ImportProgressChangedHandler(Project_AreaImportProgressChanged);
                    Project.ExportAreaData();
                    progressBarAreas.Value = 100;
                    System.Windows.Forms.Application.DoEvents();
                    this.Refresh();

                    // The last check mark marks the areas stage as done.
                    pictureBoxChk5.Visible = true;
                    
                }
            catch (Exceptions.LumaCANMessageLostException lcmle)
            {
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                exportFailed = true;
                return;
            }
            
        }

        /*
         * 
         * Handlers
         * 
         */

        private void Project_SchedulingImportProgressChanged(int percentage)
        {
            // These events are raised through the Project type, and nothing in this form detaches
            // the handler. The IsDisposed guard keeps a later raise from writing to a bar on a
            // closed form.
            if (!this.IsDisposed)
            {
                progressBarScheduling.Value = percentage;
            }
        }

        /// <summary>
        /// Subscribed in BtnDone_Click to this form's static SystemCheckProgressChanged event.
        /// </summary>
        private void Project_SystemCheckProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                progressBarSystem.Value = percentage;
            }
        }

        private void Project_GroupImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                progressBarGroups.Value = percentage;
            }
        }

        private void Project_NodeConfigImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                progressBarNodeConfig.Value = percentage;
            }
        }

        private void Project_AreaImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                progressBarAreas.Value = percentage;
            }
        }

        /// <summary>
        /// Every way out of the form passes through here, so the export flag and the network-ack
        /// switch set by BtnDone_Click are always restored, including after early returns.
        /// </summary>
        private void ExportProjectForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            ConfigurationMgr.isExportProcessing = false;
            PrinoNo.NetworkInteraction.turnOffNetworkAcks = false;
        }

        /// <summary>
        /// Closes the form before an export has started; BtnDone_Click hides this button once the
        /// export begins.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

    }

 

}
