/*
 * Serves as the main project screen. It shows the current project's name and turns the control and
 * Export buttons on or off depending on communication readiness, the time master's database id and
 * whether a Permanent Time Master is set. It also opens the configuration, schedule and export
 * forms. Network-change events are marshalled to the UI thread, where HandleNetworkChange loads
 * the project whose id matches the detected network GUID, importing it first if no project exists.
 * Load sets the buttons once, and Activated re-applies the export state each time the form regains
 * focus.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Configuring;
using PCconfigToolApp.Exceptions;

namespace PCconfigToolApp.UI
{
	public partial class ProjectMainForm : PCconfigToolBaseForm
	{

		/// <summary>
		/// While true, HandleNetworkChange ignores network changes entirely.
		/// </summary>
		public static bool IsNoNetworkFormShowing;

		public ProjectMainForm()
		{
			InitializeComponent();

			// Overwrites the designer's placeholder texts with localized strings, so the control
			// button shows the Control resource rather than "Timing". This must follow
			// InitializeComponent, which creates the controls.
			this.btnMonitor.Text = StringResources.CommonResources.Monitor;
			this.btnControl.Text = StringResources.CommonResources.Control;
			this.btnConfigure.Text = StringResources.CommonResources.Configure;
			lblPTMWarning.Text = StringResources.ConfigResources.PTMNeededForExport;
		}

        public void CommunicationMgr_NetworkChanged(object sender, EventArgs e)
        {
            // Skipping a disposed form avoids calling Invoke on a handle that no longer exists,
            // which would fail.
            if (!this.IsDisposed)
            {
                if (this.InvokeRequired)
                {
                    // Invoke runs HandleNetworkChange synchronously on the UI thread, which it
                    // needs because it can show a modal import dialog and message boxes.
                    this.Invoke(new EventHandler(
                    delegate(object o, EventArgs ea)
                    {
                        // LumaCAN has changed, do we have a database for this network?
                        HandleNetworkChange();
                    }));
                }
                else
                {
                    // LumaCAN has changed, do we have a database for this network? 
                    HandleNetworkChange();
                }
            }
        }

        private void MainForm_Load(object sender, EventArgs e)
        {
            // This can be undone by Activated, which runs after Load and disables Export when no
            // Permanent Time Master is set.
            if (CommReady && Project.Current != null)
            {
                btnExport.Enabled = true;
            }
            if (Project.Current != null)
            {
                lblCurrentProject.Text = StringResources.CommonResources.Project + ": " + Project.Current.Name;
            }
            if (CommReady)
            {
                byte[] val = null;
                Guid UUIDVal = System.Guid.Empty;
                if (Project.Current != null && Project.Current.PermanentTimeMaster != null)
                {
                    try
                    {
                        // Queries the time master node for its database UUID, using the multicast
                        // address as the first argument. The Guid constructor needs the returned
                        // array to be exactly 16 bytes.
                        val = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), Convert.ToByte(Project.Current.PermanentTimeMaster.NodeId), PrinoNo.LumaCANTranslate.SystemDBManagementSubProps.SYS_DB_MGMT_UUID, lumacan);
                        UUIDVal = new System.Guid(val);
                    }
                    catch (LumaCANMessageLostException)
                    {
                        // After the error box, UUIDVal stays Guid.Empty, so the check below treats
                        // a lost message like a missing UUID.
                        MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    }
                }
                // An empty id covers three cases: no project, no time master, or a failed query.
                // In each case Export is enabled and the control button is disabled.
                if ((UUIDVal.Equals(Guid.Empty)) || (UUIDVal.ToString().Equals("00000000-0000-0000-0000-000000000000")))
                {

                    btnExport.Enabled = true;
                    btnControl.Enabled = false;
                }
            }
            // Runs on every load, whether or not communication is ready.
            CommunicationMgr.AutoAssignLumaCANAddress();
        }

		private void Project_ProjectNameChanged(object sender, EventArgs e)
		{
		}

		private void BtnMonitor_Click(object sender, EventArgs e)
		{
		}

		private void BtnControl_Click(object sender, EventArgs e)
		{
            Controlling.ScheduleListForm tempMenu = new PCconfigToolApp.UI.Controlling.ScheduleListForm();

			this.openNewForm(this, tempMenu);
		}

		private void BtnConfigure_Click(object sender, EventArgs e)
		{
			PCconfigToolApp.UI.Configuring.ProjectToolsForm tempMenu = new ProjectToolsForm();
			openNewForm(this, tempMenu);
		}

        /// <summary>
        /// Does nothing when the detected GUID is empty or already matches the current project's
        /// id; otherwise it loads that project and resets the configuration state.
        /// </summary>
        private static void HandleNetworkChange()
        {
            if (!IsNoNetworkFormShowing)
            {
                if (CommunicationMgr.DetectedGuid == Guid.Empty)
                {
                    return;
                }
                try
                {
                    if (Project.Current == null || CommunicationMgr.DetectedGuid != Project.Current.Id)
                    {
                        Project.LoadProject(CommunicationMgr.DetectedGuid);
                        ConfigurationMgr.Reset();
                        ConfigurationMgr.clearPreviousConfig();
                    }
                }
                catch (ProjectNotFoundException) //new network with no existing project
                {
                    // Lets the user import a project under the detected network id. The project is
                    // then loaded a second time, and the imported time master is preferred over
                    // the project's own when it is re-applied.
                    ImportProjectForm tempMenu = new ImportProjectForm();
                    tempMenu.ProjectId = CommunicationMgr.DetectedGuid;
                    tempMenu.ShowDialog();
                    tempMenu.Dispose();

                    Project.LoadProject(CommunicationMgr.DetectedGuid);

                    if (Project.ImportedPermanentTimeMaster != null)
                    {
                        Project.ImportedPermanentTimeMaster.SetAsPermanentTimeMaster();
                    }
                    else if (Project.Current.PermanentTimeMaster != null)
                    {
                        Project.Current.PermanentTimeMaster.SetAsPermanentTimeMaster();
                    }
                    ConfigurationMgr.Reset();
                    ConfigurationMgr.clearPreviousConfig();
                }
                catch (CannotUpgradeDBException) //DB version doesnt work, leave app
                {
                    //Always show the attention message first;
                    MessageBox.Show(StringResources.CommonResources.DatabaseTooOld);
                    Logger.LogMessage("Database version is too old to upgrade...shutting down.");
                    // An undeliverable database version ends the application after the message and
                    // log entry.
                    Application.Exit();
                }
            }    
        }

        private void ProjectMainForm_Activated(object sender, EventArgs e)
        {
            // With no current project, the Export button and warning label keep whatever state
            // they already had.
            if (Project.Current != null)
            {
                if (Project.Current.PermanentTimeMaster != null)
                {
                    lblPTMWarning.Visible = false;
                    btnExport.Enabled = true;
                }
                else
                {
                    lblPTMWarning.Visible = true;
                    btnExport.Enabled = false;
                }
            }
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            ExportProjectForm tempMenu = new ExportProjectForm();
            // Hands the export form whichever project is current at the moment of the click.
            tempMenu.projectToExport = Project.Current;
            openNewForm(this, tempMenu);
        }
    }
}
