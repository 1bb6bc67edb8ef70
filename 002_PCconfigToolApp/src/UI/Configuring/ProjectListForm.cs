/*
 * Lists the project database files in a chosen folder and lets the user create, copy, rename,
 * delete, load, import or back up projects. The folder typed or browsed into the path box is saved
 * to user settings and passed to Project.GetProjects. The result feeds a BindingSource bound to
 * the grid, and the current row of that source is the project each row action works on. The public
 * formActions string decides the button captions and what the main action button does. Create,
 * copy and rename share one embedded user control, and the isCreatingProject and isCopyingProject
 * flags tell BtnCreate_Click which of the three to run.
 */
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using GSBackend;
using PCconfigToolApp.DataAccess;
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Configuring
{
    public class ProjectListForm : PCconfigToolBaseForm
    {

        private System.ComponentModel.IContainer components;
        private Button btnDone;
        BindingSource bindingSourceProjects;

        Label lblProjects;
        private Button btnDelete;
        private Button btnRename;
        private Button btnCopyToUSBorExportorLoad;
        private PCconfigToolBaseDataGrid dgProjectList;
        private FolderBrowserDialog folderBrowserDialog1;
        private PCconfigToolBaseTextBox tbDBFilePath;
        private Button btnBrowseDBpath;
        private Button btnListProjects;
        private Label lblFilePath;
        private Button btnCreateNewProject;
        private UI.UserControls.CreateRenameProjectUC createRenameProjectUC;
        private Panel pnlCreating;
        private ProgressBar progressBarCreating;
        private Label lblCreatingProject;
        private Button btnCopy;
        private Button btnImportProject;
        private Button btnCommCheck;
        /// <summary>
        /// Compared against "editCopyToUSBdelete", "exportProject" and "loadProject" in
        /// ProjectListForm_Load and in btnCopyToUSBorExportorLoad_Click. With any other value the
        /// designer captions stay and the main action button does nothing.
        /// </summary>
        public string formActions;
        /// <summary>
        /// Both grid-style objects are rebuilt from scratch on every PopulateProjects call.
        /// </summary>
        DataGridTableStyle dGridStyle;
        DataGridTextBoxColumn dGridcol1;
        /// <summary>
        /// Row actions refresh this from bindingSourceProjects.Current. BtnCreate_Click reads it
        /// for copy or rename, and the grid is hidden while the name panel is open, so it still
        /// holds the row chosen when that panel opened.
        /// </summary>
        private Project selectedProject;

        /// <summary>
        /// Set by Create New Project and cleared by Rename, Copy and Cancel. When it is false,
        /// isCopyingProject chooses between copy and rename in BtnCreate_Click.
        /// </summary>
        private bool isCreatingProject;
        private bool isCopyingProject;
        /// <summary>
        /// bindingSourceProjects is created inside the components container, so disposing the
        /// container also disposes it before base disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {           
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The path box's TextChanged event is routed to btnListProjects_Click, so
        /// every edit of the path saves it and re-lists the projects. The import button starts
        /// disabled and Comm Check starts hidden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.bindingSourceProjects = new System.Windows.Forms.BindingSource(this.components);
            this.dgProjectList = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnDone = new System.Windows.Forms.Button();
            this.lblProjects = new System.Windows.Forms.Label();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnRename = new System.Windows.Forms.Button();
            this.btnCopyToUSBorExportorLoad = new System.Windows.Forms.Button();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.tbDBFilePath = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.btnBrowseDBpath = new System.Windows.Forms.Button();
            this.btnListProjects = new System.Windows.Forms.Button();
            this.lblFilePath = new System.Windows.Forms.Label();
            this.btnCreateNewProject = new System.Windows.Forms.Button();
            this.createRenameProjectUC = new UI.UserControls.CreateRenameProjectUC();
            this.pnlCreating = new System.Windows.Forms.Panel();
            this.progressBarCreating = new System.Windows.Forms.ProgressBar();
            this.lblCreatingProject = new System.Windows.Forms.Label();
            this.btnCopy = new System.Windows.Forms.Button();
            this.btnImportProject = new System.Windows.Forms.Button();
            this.btnCommCheck = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceProjects)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgProjectList)).BeginInit();
            this.pnlCreating.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgProjectList
            // 
            this.dgProjectList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgProjectList.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgProjectList.CaptionVisible = false;
            this.dgProjectList.DataMember = "";
            this.dgProjectList.DataSource = this.bindingSourceProjects;
            this.dgProjectList.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgProjectList.Location = new System.Drawing.Point(99, 258);
            this.dgProjectList.Name = "dgProjectList";
            this.dgProjectList.ReadOnly = true;
            this.dgProjectList.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.dgProjectList.RowHeaderWidth = 15;
            this.dgProjectList.Size = new System.Drawing.Size(394, 184);
            this.dgProjectList.TabIndex = 0;
            this.dgProjectList.Resize += new System.EventHandler(this.dgProjectList_Resize);
            this.dgProjectList.DoubleClick += new System.EventHandler(this.dgProjectList_DoubleClick);
            // 
            // btnDone
            // 
            this.btnDone.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDone.Location = new System.Drawing.Point(250, 501);
            this.btnDone.Name = "btnDone";
            this.btnDone.Size = new System.Drawing.Size(65, 20);
            this.btnDone.TabIndex = 4;
            this.btnDone.Text = "Done";
            this.btnDone.Click += new System.EventHandler(this.BtnDone_Click);
            // 
            // lblProjects
            // 
            this.lblProjects.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblProjects.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblProjects.Location = new System.Drawing.Point(0, 142);
            this.lblProjects.Name = "lblProjects";
            this.lblProjects.Size = new System.Drawing.Size(578, 20);
            this.lblProjects.TabIndex = 4;
            this.lblProjects.Text = "Projects";
            this.lblProjects.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnDelete.Location = new System.Drawing.Point(281, 480);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(65, 20);
            this.btnDelete.TabIndex = 2;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.BtnDelete_Click);
            // 
            // btnRename
            // 
            this.btnRename.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnRename.Location = new System.Drawing.Point(209, 480);
            this.btnRename.Name = "btnRename";
            this.btnRename.Size = new System.Drawing.Size(65, 20);
            this.btnRename.TabIndex = 1;
            this.btnRename.Text = "Rename";
            this.btnRename.Click += new System.EventHandler(this.BtnRename_Click);
            // 
            // btnCopyToUSBorExportorLoad
            // 
            this.btnCopyToUSBorExportorLoad.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCopyToUSBorExportorLoad.Location = new System.Drawing.Point(352, 480);
            this.btnCopyToUSBorExportorLoad.Name = "btnCopyToUSBorExportorLoad";
            this.btnCopyToUSBorExportorLoad.Size = new System.Drawing.Size(86, 20);
            this.btnCopyToUSBorExportorLoad.TabIndex = 3;
            this.btnCopyToUSBorExportorLoad.Text = "Copy To USB";
            this.btnCopyToUSBorExportorLoad.Click += new System.EventHandler(this.btnCopyToUSBorExportorLoad_Click);
            // 
            // tbDBFilePath
            // 
            this.tbDBFilePath.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.tbDBFilePath.Location = new System.Drawing.Point(80, 201);
            this.tbDBFilePath.Name = "tbDBFilePath";
            this.tbDBFilePath.NumericEntryOnly = false;
            this.tbDBFilePath.Size = new System.Drawing.Size(392, 20);
            this.tbDBFilePath.TabIndex = 9;
            this.tbDBFilePath.TextChanged += new System.EventHandler(this.btnListProjects_Click);
            this.tbDBFilePath.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tbDBFilePath_KeyDown);
            // 
            // btnBrowseDBpath
            // 
            this.btnBrowseDBpath.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnBrowseDBpath.Location = new System.Drawing.Point(475, 198);
            this.btnBrowseDBpath.Name = "btnBrowseDBpath";
            this.btnBrowseDBpath.Size = new System.Drawing.Size(78, 23);
            this.btnBrowseDBpath.TabIndex = 10;
            this.btnBrowseDBpath.Text = "Browse";
            this.btnBrowseDBpath.UseVisualStyleBackColor = true;
            this.btnBrowseDBpath.Click += new System.EventHandler(this.btnBrowseDBpath_Click);
            // 
            // btnListProjects
            // 
            this.btnListProjects.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnListProjects.Location = new System.Drawing.Point(123, 229);
            this.btnListProjects.Name = "btnListProjects";
            this.btnListProjects.Size = new System.Drawing.Size(75, 23);
            this.btnListProjects.TabIndex = 11;
            this.btnListProjects.Text = "List Projects";
            this.btnListProjects.UseVisualStyleBackColor = true;
            this.btnListProjects.Click += new System.EventHandler(this.btnListProjects_Click);
            // 
            // lblFilePath
            // 
            this.lblFilePath.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblFilePath.Font = new System.Drawing.Font("Tahoma", 10F);
            this.lblFilePath.Location = new System.Drawing.Point(10, 201);
            this.lblFilePath.Name = "lblFilePath";
            this.lblFilePath.Size = new System.Drawing.Size(64, 20);
            this.lblFilePath.TabIndex = 12;
            this.lblFilePath.Text = "File Path";
            this.lblFilePath.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnCreateNewProject
            // 
            this.btnCreateNewProject.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnCreateNewProject.Location = new System.Drawing.Point(231, 229);
            this.btnCreateNewProject.Name = "btnCreateNewProject";
            this.btnCreateNewProject.Size = new System.Drawing.Size(111, 23);
            this.btnCreateNewProject.TabIndex = 13;
            this.btnCreateNewProject.Text = "Create New Project";
            this.btnCreateNewProject.UseVisualStyleBackColor = true;
            this.btnCreateNewProject.Click += new System.EventHandler(this.btnCreateNewProject_Click);
            // 
            // createRenameProjectUC
            // 
            this.createRenameProjectUC.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.createRenameProjectUC.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.createRenameProjectUC.Location = new System.Drawing.Point(80, 258);
            this.createRenameProjectUC.Name = "createRenameProjectUC";
            this.createRenameProjectUC.Size = new System.Drawing.Size(407, 124);
            this.createRenameProjectUC.TabIndex = 14;
            // 
            // pnlCreating
            // 
            this.pnlCreating.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.pnlCreating.Controls.Add(this.progressBarCreating);
            this.pnlCreating.Controls.Add(this.lblCreatingProject);
            this.pnlCreating.Location = new System.Drawing.Point(149, 359);
            this.pnlCreating.Name = "pnlCreating";
            this.pnlCreating.Size = new System.Drawing.Size(285, 115);
            this.pnlCreating.TabIndex = 16;
            // 
            // progressBarCreating
            // 
            this.progressBarCreating.Location = new System.Drawing.Point(58, 59);
            this.progressBarCreating.Name = "progressBarCreating";
            this.progressBarCreating.Size = new System.Drawing.Size(169, 20);
            this.progressBarCreating.TabIndex = 0;
            // 
            // lblCreatingProject
            // 
            this.lblCreatingProject.Location = new System.Drawing.Point(58, 36);
            this.lblCreatingProject.Name = "lblCreatingProject";
            this.lblCreatingProject.Size = new System.Drawing.Size(169, 20);
            this.lblCreatingProject.TabIndex = 1;
            this.lblCreatingProject.Text = "Creating Project...";
            // 
            // btnCopy
            // 
            this.btnCopy.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCopy.Location = new System.Drawing.Point(138, 480);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(65, 20);
            this.btnCopy.TabIndex = 17;
            this.btnCopy.Text = "Copy";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // btnImportProject
            // 
            this.btnImportProject.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnImportProject.Enabled = false;
            this.btnImportProject.Location = new System.Drawing.Point(369, 229);
            this.btnImportProject.Name = "btnImportProject";
            this.btnImportProject.Size = new System.Drawing.Size(111, 23);
            this.btnImportProject.TabIndex = 18;
            this.btnImportProject.Text = "import Project";
            this.btnImportProject.UseVisualStyleBackColor = true;
            this.btnImportProject.Click += new System.EventHandler(this.btnImportProject_Click);
            // 
            // btnCommCheck
            // 
            this.btnCommCheck.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnCommCheck.Location = new System.Drawing.Point(4, 95);
            this.btnCommCheck.Name = "btnCommCheck";
            this.btnCommCheck.Size = new System.Drawing.Size(78, 23);
            this.btnCommCheck.TabIndex = 19;
            this.btnCommCheck.Text = "Comm Check";
            this.btnCommCheck.UseVisualStyleBackColor = true;
            this.btnCommCheck.Visible = false;
            this.btnCommCheck.Click += new System.EventHandler(this.btnCommCheck_Click);
            // 
            // ProjectListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = false;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 533);
            this.ControlBox = false;
            this.Controls.Add(this.btnCommCheck);
            this.Controls.Add(this.btnImportProject);
            this.Controls.Add(this.btnCopy);
            this.Controls.Add(this.pnlCreating);
            this.Controls.Add(this.createRenameProjectUC);
            this.Controls.Add(this.btnCreateNewProject);
            this.Controls.Add(this.lblFilePath);
            this.Controls.Add(this.btnListProjects);
            this.Controls.Add(this.btnBrowseDBpath);
            this.Controls.Add(this.tbDBFilePath);
            this.Controls.Add(this.btnRename);
            this.Controls.Add(this.btnCopyToUSBorExportorLoad);
            this.Controls.Add(this.lblProjects);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.dgProjectList);
            this.Controls.Add(this.btnDone);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProjectListForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.TopMost = false;
            this.Load += new System.EventHandler(this.ProjectListForm_Load);
            this.Activated += new System.EventHandler(this.ProjectListForm_Activated);
            this.Controls.SetChildIndex(this.btnDone, 0);
            this.Controls.SetChildIndex(this.dgProjectList, 0);
            this.Controls.SetChildIndex(this.btnDelete, 0);
            this.Controls.SetChildIndex(this.lblProjects, 0);
            this.Controls.SetChildIndex(this.btnCopyToUSBorExportorLoad, 0);
            this.Controls.SetChildIndex(this.btnRename, 0);
            this.Controls.SetChildIndex(this.tbDBFilePath, 0);
            this.Controls.SetChildIndex(this.btnBrowseDBpath, 0);
            this.Controls.SetChildIndex(this.btnListProjects, 0);
            this.Controls.SetChildIndex(this.lblFilePath, 0);
            this.Controls.SetChildIndex(this.btnCreateNewProject, 0);
            this.Controls.SetChildIndex(this.createRenameProjectUC, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.pnlCreating, 0);
            this.Controls.SetChildIndex(this.btnCopy, 0);
            this.Controls.SetChildIndex(this.btnImportProject, 0);
            this.Controls.SetChildIndex(this.btnCommCheck, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceProjects)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgProjectList)).EndInit();
            this.pnlCreating.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        /// <summary>
        /// Initializes a new instance of the ProjectListForm class.
        /// </summary>
        public ProjectListForm()
        {
            InitializeComponent();
            // Hooked after InitializeComponent has built the user control, so that one pair of
            // handlers serves create, copy and rename.
            createRenameProjectUC.btnCreate.Click += new EventHandler(this.BtnCreate_Click);
            createRenameProjectUC.btnCancel.Click += new EventHandler(this.BtnCancel_Click);

        }

        private void ProjectListForm_Load(object sender, EventArgs e)
        {
            // Import is enabled only when CommReady is true at load time; otherwise it stays
            // disabled as set in the designer.
            if (CommReady)
            {
                btnImportProject.Enabled = true;
            }

            // The form opens showing the grid, with the name panel and the progress panel hidden.
            this.createRenameProjectUC.Visible = false;
            this.pnlCreating.Visible = false;
            this.lblProjects.Text = ConfigResources.Projects;
            // When the saved path is non-empty, this assignment raises TextChanged and lists that
            // folder's projects right away.
            this.tbDBFilePath.Text = global::PCconfigToolApp.user.Default.ProjectFilePath;

            if (this.formActions == "editCopyToUSBdelete")
            {
                this.btnCopyToUSBorExportorLoad.Text = ConfigResources.CopyToUSB;
                this.btnRename.Text = CommonResources.Rename;
                this.btnDelete.Text = CommonResources.Delete;
                this.btnDone.Text = CommonResources.OK;
            }
            else if (this.formActions == "exportProject" || this.formActions == "loadProject")
            {
                // In export and load modes Rename and Delete stay visible, while Done gets the
                // Cancel caption but is hidden.
                this.btnRename.Visible = true;
                this.btnDelete.Visible = true;
                this.btnRename.Text = CommonResources.Rename;
                this.btnDone.Text = CommonResources.Cancel;
                this.btnDone.Visible = false;
            }

            if (this.formActions == "exportProject")
            {
                this.btnCopyToUSBorExportorLoad.Text = ConfigResources.ExportProject;
            }

            if (this.formActions == "loadProject")
            {
                this.btnCopyToUSBorExportorLoad.Text = "Load Project";
            }

            // Attached here rather than in the designer; Load runs once per form instance, so
            // there is a single subscription.
            this.dgProjectList.KeyDown += new KeyEventHandler(this.DgProjectList_KeyDown);
            
            
        }
        

        private void DgProjectList_KeyDown(object sender, KeyEventArgs e)
        {
            // Key value 8 runs the same confirm-and-delete path as the Delete button.
            const int DELETE = 8;

            if (e.KeyValue == DELETE)
            {
                this.BtnDelete_Click(this, new EventArgs());
            }
        }

        /// <summary>
        /// Binds the project list for a folder, or null when the folder is missing so that the grid
        /// empties. It then rebuilds the table style with one Name column and refits the column
        /// widths.
        /// </summary>
        private void PopulateProjects(string filePath)
        {
            if (Directory.Exists(filePath))
            {
                this.bindingSourceProjects.DataSource = Project.GetProjects(filePath);
            }
            else
            {
                this.bindingSourceProjects.DataSource = null;
            }
            this.dGridStyle = new DataGridTableStyle();
            // The style applies only when this name matches the mapping name of the bound list.
            this.dGridStyle.MappingName = "Project";

            this.dGridcol1 = new DataGridTextBoxColumn();
            this.dGridcol1.MappingName = "Name";
            this.dGridcol1.HeaderText = CommonResources.Name;
            this.dGridStyle.GridColumnStyles.Add(this.dGridcol1);


            // Clearing first keeps the collection to this single style, because a style with the
            // same mapping name is never added twice.
            this.dgProjectList.TableStyles.Clear();
            this.dgProjectList.TableStyles.Add(dGridStyle);

            ConfigurationMgrLocal.resizeDataGridCols(this.dgProjectList);
        }

        private void BtnDone_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Commit handler for the shared name panel: it creates a project when isCreatingProject is
        /// set, and otherwise copies or renames selectedProject. Network discovery runs first, and
        /// unless the detected id's text equals the all-zero form, the handler stops with a message
        /// before any validation.
        /// </summary>
        private void BtnCreate_Click(object sender, EventArgs e)
        {
            #region - Check if its an online project

            CommunicationMgr.DiscoverNetwork(lumacan);   
            Guid id = CommunicationMgr.DetectedGuid;

            if (!CommunicationMgr.DetectedGuid.ToString().Equals("00000000-0000-0000-0000-000000000000"))
            {
                System.Windows.Forms.MessageBox.Show("A project exists on the panels. If you wish to create an offline project please disconnect the kvaser and restart the Visual Programmer.");
                return;
            }
            #endregion
            
            string filePath = tbDBFilePath.Text;
            ConfigurationMgr.isCreateProcessing = true;

            // The name is trimmed before the check, so whitespace alone counts as empty. Copy
            // pre-fills " ", so a real name must be typed before the copy can go ahead.
            if (this.createRenameProjectUC.txtProjName.Text.Trim().Length == 0)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigResources.ProjectNameRequired, CommonResources.Required,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            if (!Directory.Exists(filePath))
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show("Please enter a valid file path", CommonResources.Required,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                tbDBFilePath.Focus();
                return;
            }

            // Adds a trailing backslash so later concatenation works; for example "D:\Proj"
            // becomes "D:\Proj\", giving "D:\Proj\System.sdf". The change also raises TextChanged,
            // which re-lists the projects.
            if (this.tbDBFilePath.Text.LastIndexOf("\\") != (this.tbDBFilePath.Text.Length - 1))
            {
                this.tbDBFilePath.Text = this.tbDBFilePath.Text + "\\";
            }
            user.Default.ProjectFilePath = tbDBFilePath.Text;
            user.Default.Save();
            createRenameProjectUC.Visible = false;
            // Only the create path shows progress; copy and rename run in the else branch below.
            if (isCreatingProject)
            {
                this.pnlCreating.Visible = true;
                // Refresh paints the progress panel before the synchronous creation work blocks
                // the UI thread.
                this.Refresh();
                try
                {
                    // DBMgr's progress events drive progressBarCreating through
                    // DBMgr_ProjectCreationProgressChanged while the project is being built.
                    DBMgr.ProjectCreationProgressChanged += new DBMgr.ProjectCreationProgressChangedHandler (this.DBMgr_ProjectCreationProgressChanged);
                    DBMgr.DatabaseConnectionPath = tbDBFilePath.Text;
                    // A System.sdf is created in the folder only if it is missing; it is then
                    // initialized in either case.
                    if (!File.Exists(this.tbDBFilePath.Text + "System.sdf"))
                        DBMgr.CreateSystemDatabase();
                    DBMgr.InitializeSystemDB();

                    DBMgr.ConnectionString = "Data Source=" + tbDBFilePath.Text;
                    // Project.Create returns the new id. LoadProject, DetectedGuid and
                    // currentProject all take that id, so they point to the same project.
                    Guid newProjectId = Project.Create(this.createRenameProjectUC.txtProjName.Text.Trim(), createRenameProjectUC.LumicanVersion);
                    Project.EnsureProjectDBUpToDate();
                    Project.currentProject = new Project();
                    Project.LoadProject(newProjectId);
                    CommunicationMgr.DetectedGuid = newProjectId;
                    Project.currentProject.Id = newProjectId;
                    Project.currentProject.Name = createRenameProjectUC.txtProjName.Text.Trim();
                    // With communications ready, the network inventory form opens next; otherwise
                    // the project main form opens and the parent title gets the project name.
                    if (CommReady)
                    {
                        this.pnlCreating.Visible = false;
                        NetworkInventoryForm networkInventoryForm = new NetworkInventoryForm();
                        openNewForm(this, networkInventoryForm);
                    }
                    else
                    {
                        ProjectMainForm projectMainForm = new ProjectMainForm();
                        this.ParentForm.Text = this.ParentForm.Text + " - Project " + Project.currentProject.Name;
                        openNewForm(this, projectMainForm);
                    }
                }
                catch (Exception ex)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(
                    "Error Creating New Project" + '\n' + ex.Message,
                    string.Empty,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1);
                    // The finally block runs after this return as well, so its
                    // createRenameProjectUCDisplay(false) is the last visibility change on this
                    // path.
                    createRenameProjectUC.Visible = true;
                    this.pnlCreating.Visible = false;
                    this.Refresh();
                    return;
                }
                finally
                {
                    this.createRenameProjectUCDisplay(false);
                    this.pnlCreating.Visible = false;
                }
            }
            else
            {
                // If the selected file no longer exists, nothing happens and the name panel stays
                // open.
                if (selectedProject != null && File.Exists(selectedProject.FilePath))
                {
                    if (isCopyingProject)//Copy
                    {
                        // The "copy" and "rename" strings choose the operation inside
                        // CopyOrRename, which also receives the target folder.
                        selectedProject.CopyOrRename(this.createRenameProjectUC.txtProjName.Text.Trim(), "copy", tbDBFilePath.Text);
                    }
                    else
                    {
                        selectedProject.CopyOrRename(this.createRenameProjectUC.txtProjName.Text.Trim(), "rename", tbDBFilePath.Text);
                    }
                    // The list is reloaded before the grid is shown again, so it reflects the new
                    // or renamed file.
                    PopulateProjects(tbDBFilePath.Text);
                    this.createRenameProjectUCDisplay(false);
                }
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            selectedProject = (Project)bindingSourceProjects.Current;

            if (selectedProject != null)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                // Button2 makes No the default answer, so pressing Enter does not delete.
                DialogResult result = MessageBox.Show(
                    CommonResources.ConfirmQuestion,
                    string.Empty,
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question,
                    MessageBoxDefaultButton.Button2);
                if (result == DialogResult.Yes)
                {
                    // The shared DBMgr connection is closed before the project is deleted, and the
                    // list is then reloaded from the folder.
                    DBMgr.closeConnection();
                    selectedProject.Delete();
                    PopulateProjects(tbDBFilePath.Text);
                }
            }
        }

        /// <summary>
        /// Performs the mode-dependent main action on the current row: a backup copy in edit mode,
        /// or opening the project in load mode.
        /// </summary>
        private void btnCopyToUSBorExportorLoad_Click(object sender, EventArgs e)
        {
            selectedProject = (Project)bindingSourceProjects.Current;

            if (this.formActions == "editCopyToUSBdelete")
            {
                if (selectedProject == null)
                {
                    return;
                }

                string normalBackupPath = @"\Hard Disk";
                // The backup name joins id and name; for example, a project named "Demo" becomes
                // "\Hard Disk\<id>-Demo.sdf".
                string backupFilePath = normalBackupPath + @"\" + selectedProject.Id + "-" + selectedProject.Name + ".sdf";


                if (Directory.Exists(normalBackupPath))
                {
                    try
                    {

                        // Existing backups are overwritten. A ".temp" file beside the project is
                        // copied only when it exists.
                        File.Copy(selectedProject.FilePath, backupFilePath, true);
                        if (File.Exists(selectedProject.FilePath + ".temp"))
                        {
                            File.Copy(selectedProject.FilePath + ".temp", backupFilePath + ".temp", true);

                        }
                    }
                    catch (DirectoryNotFoundException)                    
                    {
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        MessageBox.Show(ConfigResources.InsertUSBForDBCopy);
                        return;
                    }

                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigResources.DBSuccessfullyCopiedToUSB);
                }
                else
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigResources.InsertUSBForDBCopy);
                }

                return;
                
            }
            else if (this.formActions == "exportProject")
            {
                
            }
            else if (this.formActions == "loadProject")
            {
                if (selectedProject != null)
                {
                    // A file that has vanished since listing just triggers a re-list.
                    if (!File.Exists(selectedProject.FilePath))
                    {
                        PopulateProjects(tbDBFilePath.Text);
                        return;
                    }

                    #region - LOAD PROJECT

                    DBMgr.closeConnection();
                    Project.currentProject = selectedProject;
                    // The folder is everything up to and including the last backslash; for
                    // example, "D:\Proj\A.sdf" gives "D:\Proj\".
                    DBMgr.DatabaseConnectionPath = selectedProject.FilePath.Substring(0, selectedProject.FilePath.LastIndexOf("\\") + 1);

                    if (!File.Exists(DBMgr.DatabaseConnectionPath+"System.sdf"))
                        DBMgr.CreateSystemDatabase();

                    // With communications ready, a different id on the panels aborts the load.
                    // When the detected id is the all-zero form, a message is shown but loading
                    // continues.
                    if (CommReady)
                    {
                        CommunicationMgr.DiscoverNetwork(lumacan);
                        if (!CommunicationMgr.DetectedGuid.ToString().Equals("00000000-0000-0000-0000-000000000000") &&
                            CommunicationMgr.DetectedGuid != Project.Current.Id)
                        {
                            System.Windows.Forms.MessageBox.Show("A project exists on the panels. If you wish to create/edit an offline project please disconnect the kvaser and restart the Visual Programmer.");
                            return;
                        }
                        if (CommunicationMgr.DetectedGuid.ToString().Equals("00000000-0000-0000-0000-000000000000"))
                        {
                            System.Windows.Forms.MessageBox.Show("There is existing project on the panels. Please export the project before making any changes.");
                        }
                    }

                    DBMgr.InitializeSystemDB();
                    // Here the connection string names the project file itself, not the folder as
                    // in creation.
                    DBMgr.ConnectionString = "Data Source=" + selectedProject.FilePath;
                    Project.LoadProject(selectedProject.Id);
                    ProjectMainForm projectMainForm = new ProjectMainForm();
                    this.ParentForm.Text = this.ParentForm.Text + " - Project: " + Project.currentProject.Name;
                    openNewForm(this, projectMainForm);
                    #endregion
                    
                }
            }
        }

        private void dgProjectList_Resize(object sender, EventArgs e)
        {
            // Refits the columns whenever the grid's size changes.
            ConfigurationMgrLocal.resizeDataGridCols(dgProjectList);
        }

        private void btnBrowseDBpath_Click(object sender, EventArgs e)
        {
            // The dialog opens at the current path. Accepting writes the path box, which re-lists
            // through TextChanged.
            folderBrowserDialog1.SelectedPath = tbDBFilePath.Text;
            if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
            {
                tbDBFilePath.Text = folderBrowserDialog1.SelectedPath;

            }

        }

        /// <summary>
        /// An empty path is ignored. Because TextChanged also lands here, every keystroke in the
        /// path box saves the settings.
        /// </summary>
        private void btnListProjects_Click(object sender, EventArgs e)
        {
            if (tbDBFilePath.Text != "")
            {
                user.Default.ProjectFilePath = tbDBFilePath.Text;
                user.Default.Save();
                PopulateProjects(tbDBFilePath.Text);
            }
        }

        /// <summary>
        /// Sets currentProject and runs the network check in every mode, but loads the project only
        /// in loadProject mode.
        /// </summary>
        private void dgProjectList_DoubleClick(object sender, EventArgs e)
        {
            selectedProject = (Project)bindingSourceProjects.Current;
            Project.currentProject = selectedProject;
            
            #region - Check if its an online project
            if (CommReady)
            {
                CommunicationMgr.DiscoverNetwork(lumacan);
                Guid id = CommunicationMgr.DetectedGuid;
                if (!CommunicationMgr.DetectedGuid.ToString().Equals("00000000-0000-0000-0000-000000000000") &&
                    CommunicationMgr.DetectedGuid != Project.Current.Id)
                {
                    System.Windows.Forms.MessageBox.Show("A different project exists on the panels. If you wish to create/edit an offline project please disconnect the kvaser and restart the Visual Programmer.");
                    return;
                }
            }

            #endregion

            if (this.formActions == "loadProject")
            {
                if (selectedProject != null)
                {
                    if (!File.Exists(selectedProject.FilePath))
                    {
                        PopulateProjects(tbDBFilePath.Text);
                        return;
                    }

                    // Same folder derivation as the Load Project button, but InitializeSystemDB
                    // runs here before the connection is closed.
                    DBMgr.DatabaseConnectionPath = selectedProject.FilePath.Substring(0, selectedProject.FilePath.LastIndexOf("\\") + 1);

                    if (!File.Exists(DBMgr.DatabaseConnectionPath+"System.sdf"))
                        DBMgr.CreateSystemDatabase();
              
                    DBMgr.InitializeSystemDB();
                    DBMgr.closeConnection();
                    DBMgr.ConnectionString = "Data Source=" + selectedProject.FilePath;
              
                    Project.LoadProject(selectedProject.Id);
                    ProjectMainForm projectMainForm = new ProjectMainForm();
                    this.ParentForm.Text = this.ParentForm.Text + " - Project: " + Project.currentProject.Name;
                    openNewForm(this, projectMainForm);
                }
            }
        }

        /// <summary>
        /// Prepares the name panel for a new project: it clears the name and shows the LumaCAN
        /// version choices that creation uses.
        /// </summary>
        private void btnCreateNewProject_Click(object sender, EventArgs e)
        {
            createRenameProjectUCDisplay(true);
            createRenameProjectUC.btnCreate.Text = CommonResources.Create;
            createRenameProjectUC.txtProjName.Text = "";
            createRenameProjectUC.rbLumaCAN2.Visible = true;
            createRenameProjectUC.rbLumaCAN3.Visible = true;
            createRenameProjectUC.lblProjectToCopy.Visible = false;
            createRenameProjectUC.lblProjectName.Text = ConfigResources.ProjectName;
            isCreatingProject = true;
        }

        void DBMgr_ProjectCreationProgressChanged(int percentage)
        {
            // Progress updates that arrive after the form is disposed are ignored. The value must
            // lie within the bar's Minimum to Maximum range, 0 to 100 by default.
            if (!this.IsDisposed)
            {
                this.progressBarCreating.Value = percentage;
            }
        }
        /// <summary>
        /// Only the create flag is cleared; isCopyingProject is left as it was.
        /// </summary>
        void BtnCancel_Click(object sender, EventArgs e)
        {
            if (isCreatingProject)
            {
                isCreatingProject = false;
            }

            this.createRenameProjectUCDisplay(false);
        }

        void ProjectListForm_Activated(object sender, EventArgs e)
        {
            // Runs on every activation: it clears the current area, disables the MDI parent's main
            // menu, and re-lists the projects so returning from another form shows any changes.
            ConfigurationMgr.CurrentArea = null;
            this.MdiParent.MainMenuStrip.Enabled = false;
            if (this.tbDBFilePath != null)
                PopulateProjects(this.tbDBFilePath.Text);
        }

        void BtnRename_Click(object sender, EventArgs e)
        {
            selectedProject = (Project)bindingSourceProjects.Current;

            // Rename requires a current row whose file still exists and an existing folder in the
            // path box; otherwise the click does nothing.
            if (selectedProject != null && File.Exists(selectedProject.FilePath) && Directory.Exists(this.tbDBFilePath.Text))
            {
                isCreatingProject = false;
                isCopyingProject = false;
                this.createRenameProjectUCDisplay(true);
                this.createRenameProjectUC.btnCreate.Text = CommonResources.Rename;
                this.createRenameProjectUC.txtProjName.Text = selectedProject.Name;
                this.createRenameProjectUC.rbLumaCAN2.Visible = false;
                this.createRenameProjectUC.rbLumaCAN3.Visible = false;
                this.createRenameProjectUC.lblProjectToCopy.Visible = false;
                this.createRenameProjectUC.lblProjectName.Text = ConfigResources.ProjectName;
            }
        }

        #region Private Methods
        /// <summary>
        /// Toggles between the name panel and the grid with its row buttons. Done, the path box,
        /// Browse and Import are left untouched.
        /// </summary>
        void createRenameProjectUCDisplay(bool display)
        {
            createRenameProjectUC.Visible = display;
            dgProjectList.Visible = (!display);
            btnListProjects.Visible = (!display);
            btnCreateNewProject.Visible = (!display);
            btnCopyToUSBorExportorLoad.Visible = (!display);
            btnDelete.Visible = (!display);
            btnRename.Visible = (!display);
            btnCopy.Visible = (!display);
        }
        #endregion

        private void tbDBFilePath_KeyDown(object sender, KeyEventArgs e)
        {
            // Key value 13 saves the path and lists the projects, as the List Projects button
            // does.
            const int ENTER = 13;

            if (e.KeyValue == ENTER)
            {
                if (this.tbDBFilePath.Text != "")
                {
                    user.Default.ProjectFilePath = tbDBFilePath.Text;
                    user.Default.Save();
                    PopulateProjects(tbDBFilePath.Text);
                }
            }

        }

        private void btnCopy_Click(object sender, EventArgs e)
        {
            selectedProject = (Project)bindingSourceProjects.Current;
            if (selectedProject != null && File.Exists(selectedProject.FilePath) && Directory.Exists(this.tbDBFilePath.Text))
            {
                isCreatingProject = false;
                isCopyingProject = true;
                this.createRenameProjectUC.lblProjectToCopy.Visible = true;
                this.createRenameProjectUC.lblProjectToCopy.Text = "Copy Project " + selectedProject.Name;
                this.createRenameProjectUC.lblProjectName.Text = "To";
                // The single space trims to empty, so BtnCreate_Click rejects the copy until the
                // user types a target name.
                this.createRenameProjectUC.txtProjName.Text = " ";
                this.createRenameProjectUCDisplay(true);
                this.createRenameProjectUC.btnCreate.Text = "Copy";
                this.createRenameProjectUC.rbLumaCAN2.Visible = false;
                this.createRenameProjectUC.rbLumaCAN3.Visible = false;
            }
        }

        private void btnImportProject_Click(object sender, EventArgs e)
        {
            // Same trailing-backslash rule as creation, so that "System.sdf" can be appended
            // directly.
            if (this.tbDBFilePath.Text.LastIndexOf("\\") != (this.tbDBFilePath.Text.Length - 1))
            {
                this.tbDBFilePath.Text = this.tbDBFilePath.Text + "\\";
            }
            user.Default.ProjectFilePath = tbDBFilePath.Text;
            user.Default.Save();
            // The import reads the time zones of the system database in that folder, as creation does.
            DBMgr.DatabaseConnectionPath = tbDBFilePath.Text;
            if (!File.Exists(this.tbDBFilePath.Text + "System.sdf"))
                DBMgr.CreateSystemDatabase();
            DBMgr.InitializeSystemDB();
            // A fresh, empty currentProject is set before the import form opens.
            PCconfigToolApp.Entities.Project.currentProject = new PCconfigToolApp.Entities.Project();
            ImportProjectForm importProjectForm = new ImportProjectForm();
            openNewForm(this, importProjectForm);

        }
        private void btnCommCheck_Click(object sender, EventArgs e)
        {
            // Clears CommChecked and repaints; the button that triggers this is hidden by default.
            CommChecked = false;
            this.Refresh();
        }
    }
}
