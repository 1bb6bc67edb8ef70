/*
 * Looks on the CAN network for an existing project and, when the user confirms, reads the
 * project's settings from the panels and builds a local project database from them. On load it
 * creates the shared network object if none exists yet and reads the detected project Guid. The
 * Import click then queries the project-level values, creates the database, stores the load shed
 * strategies, and runs the inventory, scheduling, group, node configuration and area imports in
 * that order on the UI thread. Each stage's progress bar is fed by a static progress event, and
 * ConfigurationMgr.isImportProcessing marks an import as running.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using static PrinoNo.LumaCANTranslate;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using TimeZone = PCconfigToolApp.Entities.TimeZone;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.UI.Configuring
{
    public partial class ImportProjectForm : PCconfigToolBaseForm
    {
        #region Threads

        /// <summary>
        /// Times the half-second waits in the loop that polls the network inventory flag during an
        /// import.
        /// </summary>
        private readonly Stopwatch threadWaitStopwatch = new Stopwatch();

        #endregion Threads

        public ImportProjectForm()
        {
            // InitializeComponent has to run first because it creates the labels and buttons whose
            // designer text is replaced here by resource strings.
            this.InitializeComponent();

            this.lblImportingProject.Text = ConfigResources.ExistingProjectDetected;
            this.lblProjectInfo.Text = ConfigResources.ProjectInfo;
            this.lblProjectDatabase.Text = ConfigResources.ProjectCreation;
            this.lblNodeQuery.Text = ConfigResources.NetworkInventory;
            this.lblScheduling.Text = ConfigResources.Scheduling;
            this.lblGroups.Text = ConfigResources.Groups;
            this.lblNodeConfiguration.Text = ConfigResources.NodeConfiguration;
            this.lblAreas.Text = ConfigResources.Areas;
            this.btnImport.Text = ConfigResources.Import;
            this.btnCopyFromUSB.Text = ConfigResources.CopyFromUSB;
        }

        #region Properties

        /// <summary>
        /// Gets or sets the project id.
        /// </summary>
        /// <value>The project id.</value>
        public Guid ProjectId { get; set; }

        #endregion Properties

        //----------------------------------------------------------------------
        //----------------------------------------------------------------------

        private void ImportProject_Load(object sender, EventArgs e)
        {
            // The container is created on load rather than in the designer and is handed to the
            // network object; the designer's Dispose override disposes this container when the
            // form is disposed.
            this.components = new System.ComponentModel.Container();

            // The network object is a static field on the base form, shared by every form derived
            // from it, so it is built and initialised only when no earlier form has done so; later
            // loads reuse it.
            if (PCconfigToolBaseForm.lumacan == null)
            {
                PCconfigToolBaseForm.lumacan = new PacketSniffer.LumaCanNetwork(this.components, "LumaCan");

                ((PacketSniffer.GenericNetwork)PCconfigToolBaseForm.lumacan).Parent = this;
                PacketSniffer.LumaCanPacket.isLC3 = true;
                PCconfigToolBaseForm.lumacan.usingnetwork = false;
                PCconfigToolBaseForm.lumacan.usingkvasser = true;
                PCconfigToolBaseForm.lumacan.InitializeNetwork();
            }

            // Discovery sets CommunicationMgr.DetectedGuid, which is copied here. An empty Guid
            // means no project was found, so the label says so and Import is hidden, leaving
            // Cancel as the only visible button.
            CommunicationMgr.DiscoverNetwork(PCconfigToolBaseForm.lumacan);
            this.ProjectId = CommunicationMgr.DetectedGuid;
            if (this.ProjectId == Guid.Empty)
            {
                this.lblImportingProject.Text = ConfigResources.NoProjectDetected;
                this.btnImport.Visible = false;
            }
        }

        /// <summary>
        /// Runs the whole import synchronously on the UI thread, with Refresh and DoEvents between
        /// stages so the labels and bars repaint. Only the project-level queries sit inside the try
        /// block, so a lost message there stops the import before any database is created.
        /// </summary>
        private void BtnImport_Click(object sender, EventArgs e)
        {
            // Hiding Import and Cancel keeps a second import from starting and keeps the form from
            // being closed while this handler runs.
            this.btnImport.Visible = false;
            this.btnHDUSettings.Enabled = false;
            this.lblWarn.Visible = false;
            this.btnCancel.Visible = false;
            // This flag is set for the duration of the import. It is cleared on the already-exists
            // path, on a lost-message error and on completion.
            ConfigurationMgr.isImportProcessing = true;

            this.lblImportingProject.Text = ConfigResources.ImportingProject;
            this.lblProjectInfo.Visible = true;
            this.progressBarInfo.Visible = true;
            this.Refresh();

            // These are the values written by UpdateProjectInfo whenever a reply has an unexpected
            // length, because each query below only overwrites its local on a well-formed reply.
            string projectName = string.Empty;
            bool enableBlinkAlarm = false;
            byte blinkOverride = 0;
            byte blinkTime = 0;
            byte emergencyPrecountRealTime = 0;
            byte blinkDelay = 0;
            short staticPressureAdapter = 0;
            short staticPressureLimit = 0;
            bool isSIAEnabled = false;
            byte loadShedStrategyType = 0;
            byte loadShedStrategyTypeOccupied = 0;
            // This is the fallback time zone, kept when the device time zone query returns null or
            // when no TimeZoneId matches the first byte of its reply.
            string timeZoneName = "Pacific Standard Time";
            var timeZone = TimeZone.GetTimeZone(timeZoneName);

            // currentPTM[0] supplies the target node for several queries below, so it is populated
            // before the first of them if it is not already set.
            if (ConfigurationMgr.currentPTM == null)
            {
                ConfigurationMgr.setCurrentPTM();
            }

            byte[] data;

            try
            {
                // The building name is asked of the first currentPTM node. If that reply is null
                // or empty, each detected MPU is asked in turn, stopping at the first non-empty
                // name.
                data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(0), Convert.ToByte(ConfigurationMgr.currentPTM[0].NodeId),
                    SystemDBManagementSubProps.BuildingName, PCconfigToolBaseForm.lumacan);
                projectName = CommunicationMgr.GetStringFromMPUBytes(data);
                if (projectName == null || projectName.Equals(string.Empty))
                {
                    foreach (var node in ConfigurationMgr.allDetectedMpus)
                    {
                        data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(0), Convert.ToByte(node.NodeId), SystemDBManagementSubProps.BuildingName, PCconfigToolBaseForm.lumacan);
                        projectName = CommunicationMgr.GetStringFromMPUBytes(data);
                        if (projectName != null && !projectName.Equals(string.Empty))
                        {
                            break;
                        }
                    }

                    // This is logged whenever the first node gave no name, whether or not a later
                    // MPU supplied one.
                    Logger.LogMessage("Couldnt get the project name using this panel");
                }

                data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), Convert.ToByte(ConfigurationMgr.currentPTM[0].NodeId), SystemDBManagementSubProps.DBGuid, PCconfigToolBaseForm.lumacan);
                // new Guid(byte[]) takes a 16-byte array. The Guid read from the device replaces
                // the one set on load and is used for the file name and the database.
                this.ProjectId = new Guid(data);
                
                // string.Concat joins the parts with no separator, so ProjectFilePath is used
                // exactly as stored. For example, with a stored path ending in a backslash and the
                // name "Tower", the file becomes that path followed by "<guid>-Tower.sdf".
                var projectLocation = string.Concat(user.Default.ProjectFilePath, this.ProjectId, "-", projectName,
                                                    ".sdf");

                // When the file exists, the import stops before any further device values are
                // read. Cancel is shown again and the flag is cleared, but Import stays hidden.
                if (System.IO.File.Exists(projectLocation))
                {
                    MessageBox.Show("Project file already exists in this location.\n" +
                        "Delete existing project or change directory and retry.", "PROJECT ALREADY EXISTS");
                    this.btnCancel.Visible = true;
                    ConfigurationMgr.isImportProcessing = false;
                    this.lblImportingProject.Text = "Import Aborted.\n" + "Project '" + projectName
                                                    + "' already exists.";
                    this.lblProjectInfo.Visible = false;
                    this.progressBarInfo.Visible = false;
                    this.Refresh();
                    return;
                }

                #region BlinkWarnEnabled
                ////////////////////////////////////
                /// BlinkWarnEnabled
                this.progressBarInfo.Value = 10;
                // Each config database query sends a two-byte sub-property pair, and only a
                // one-byte reply is accepted. Here a byte of 1 means enabled and any other byte
                // disabled. The Project static is set only when the reply has the right length.
                data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 1, 1 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    if (data[0] == 1)
                    {
                        enableBlinkAlarm = true;
                        PCconfigToolApp.Entities.Project.ImportedBlinkWarnEnabledDefault = 1;
                    }
                    else
                    {
                        enableBlinkAlarm = false;
                        PCconfigToolApp.Entities.Project.ImportedBlinkWarnEnabledDefault = 0;
                    }
                }
                else
                {
                    enableBlinkAlarm = false;
                }
                ////////////////////////////////////
                #endregion

                #region BlinkOverride
                ////////////////////////////////////
                /// BlinkOverride
                this.progressBarInfo.Value = 20;
                // The reply byte is stored unchanged, both in the local value and as the Project
                // default, with no range check.
                data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 1, 4 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    blinkOverride = data[0];
                    PCconfigToolApp.Entities.Project.ImportedBlinkOverrideDefault = blinkOverride;
                }
                ////////////////////////////////////
                #endregion

                #region BlinkTime
                ////////////////////////////////////
                /// BlinkTime
                this.progressBarInfo.Value = 30;
                data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 1, 2 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    blinkTime = data[0];
                    PCconfigToolApp.Entities.Project.ImportedBlinkTimeDefault = blinkTime;
                }
                ////////////////////////////////////
                #endregion

                #region BlinkDelay
                ////////////////////////////////////
                /// BlinkDelay
                this.progressBarInfo.Value = 40;
                data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 1, 3 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    blinkDelay = data[0];
                    PCconfigToolApp.Entities.Project.ImportedBlinkDelayDefault = blinkDelay;
                }
                ////////////////////////////////////
                #endregion
                this.progressBarInfo.Value = 50;


                // These two zero bytes fill the same first two arguments that the other config
                // queries pass as literal 0x00.
                byte unoccupiedPrecountEnabledValue = 0;
                byte occupiedPrecountEnabledValue = 0;

                ////////////////////////////////////
                /// EmergencyPrecountRealTime
                data = CommunicationMgr.QueryConfigDatabaseProperty(Convert.ToByte(unoccupiedPrecountEnabledValue), Convert.ToByte(occupiedPrecountEnabledValue), new byte[] { 2, 0 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    emergencyPrecountRealTime = data[0];
                    PCconfigToolApp.Entities.Project.ImportedEmergencyDefault = emergencyPrecountRealTime;
                }
                ////////////////////////////////////
                this.progressBarInfo.Value = 60;

                ////////////////////////////////////
                /// BACnetStaticPressureDeviceInstance
                data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), Convert.ToByte(ConfigurationMgr.currentPTM[0].NodeId), SystemDBManagementSubProps.StaticPressureObjectAdapterID, PCconfigToolBaseForm.lumacan);
                // A two-byte reply is read high byte first: the bytes are swapped before
                // BitConverter.ToInt16, which reads little-endian on a little-endian machine. For
                // example, {0x01, 0x2C} becomes {0x2C, 0x01}, which is 0x012C, or 300.
                if (data.Length == 2)
                {
                    staticPressureAdapter = BitConverter.ToInt16(new[] { data[1], data[0] }, 0);
                }
                ////////////////////////////////////
                this.progressBarInfo.Value = 70;

                ////////////////////////////////////
                /// Maximum Airflow
                data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 3, 3 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
                // Only a 13-byte reply is accepted. Just its first two bytes are read, in the same
                // high-byte-first order as above, and any other length leaves 0.
                if (data.Length == 13)
                {
                    staticPressureLimit = BitConverter.ToInt16(new[] { data[1], data[0] }, 0);
                }
                ////////////////////////////////////
                this.progressBarInfo.Value = 80;

                ////////////////////////////////////
                /// IsSIAEnabled
                data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), Convert.ToByte(ConfigurationMgr.currentPTM[0].NodeId), SystemDBManagementSubProps.EnableSIAMessaging, PCconfigToolBaseForm.lumacan);
                if (data.Length == 1)
                {
                    // Any byte other than 1 leaves SIA messaging off.
                    isSIAEnabled = data[0] == 1 ? true : false;
                }
                ////////////////////////////////////
                this.progressBarInfo.Value = 90;

                ////////////////////////////////////
                // Device time zone
                data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), Convert.ToByte(ConfigurationMgr.currentPTM[0].NodeId), SystemDBManagementSubProps.HandleTimeZone, PCconfigToolBaseForm.lumacan);
                // Only the first reply byte is compared with each TimeZoneId, and the first match
                // wins.
                if (data != null)
                {
                    var allTimeZones = TimeZone.GetAllTimeZones();
                    foreach(var timeZoneObj in allTimeZones)
                    {
                        if(timeZoneObj.TimeZoneId == data[0])
                        {
                            timeZone = timeZoneObj;
                            break;
                        }
                    }
                }
                ////////////////////////////////////
                this.progressBarInfo.Value = 100;
            }
            catch (LumaCANMessageLostException)
            {
                // On a lost message Import and Cancel are shown again and isImportProcessing is
                // cleared, so the user can retry or leave.
                this.btnImport.Visible = true;
                this.btnCancel.Visible = true;
                ConfigurationMgr.isImportProcessing = false;
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }

            // From here on the database creation and stage imports run outside the try block
            // above.
            this.pictureBoxChk1.Visible = true;
            this.lblProjectDatabase.Visible = true;
            this.progressBarDatabase.Visible = true;
            this.Refresh();

            ////////////////////////////////////
            /// Create Database
            PCconfigToolApp.DataAccess.DBMgr.ProjectCreationProgressChanged += this.DBMgr_ProjectCreationProgressChanged;

            short searchInterval = 3;
            // The progress handler is subscribed just before creation so the database bar can
            // follow it. searchInterval is passed to the creation call as a fixed value.
            PCconfigToolApp.DataAccess.DBMgr.CreateProjectDatabase(this.ProjectId, projectName, searchInterval);

            // UpdateProjectInfo runs after EnsureProjectDBUpToDate and writes the values gathered
            // in the try block, with the time zone passed by its StandardName.
            PCconfigToolApp.Entities.Project.EnsureProjectDBUpToDate();
            PCconfigToolApp.Entities.Project.UpdateProjectInfo(enableBlinkAlarm, blinkOverride, blinkTime, emergencyPrecountRealTime, blinkDelay, staticPressureAdapter, staticPressureLimit, isSIAEnabled, timeZone.StandardName);

            #region Load Shed Mode
            // Convert.ToBoolean turns the type byte into false for 0 and true for any other value.
            // This type is stored under 0x00, and the occupied type further down is stored under
            // 0x01.
            data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 5, 1 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
            if (data.Length == 1)
            {
                loadShedStrategyType = data[0];
            }
            PCconfigToolApp.Entities.LoadShed.updateLoadShedStrategyType(Convert.ToBoolean(loadShedStrategyType), 0x00);

            data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 5, 3 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
            // Index 0 of the reply is the count, and element i is stored under strategy number i,
            // as System Defaults writes them. For example, data = {2, 7, 9} stores 7 as strategy 1
            // and 9 as strategy 2, with 0x00 as the second argument. An empty or one-byte reply
            // inserts nothing.
            for (int i = 1; i < data.Length; i++)
            {
                PCconfigToolApp.Entities.LoadShed.insertProjectLoadShedStrategy(Convert.ToByte(i), 0x00, data[i]);
            }

            data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 5, 2 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
            if (data.Length == 1)
            {
                loadShedStrategyTypeOccupied = data[0];
            }
            PCconfigToolApp.Entities.LoadShed.updateLoadShedStrategyType(Convert.ToBoolean(loadShedStrategyTypeOccupied), 0x01);

            data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 5, 4 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
            // These are the same count-prefixed strategy lists as above, stored under 0x01 here
            // and under 0x02 by the next loop.
            for (int i = 1; i < data.Length; i++)
            {
                PCconfigToolApp.Entities.LoadShed.insertProjectLoadShedStrategy(Convert.ToByte(i), 0x01, data[i]);
            }

            data = CommunicationMgr.QueryConfigDatabaseProperty(0x00, 0x00, new byte[] { 5, 5 }, new SystemConfigDBSubProps[0], PCconfigToolBaseForm.lumacan);
            for (int i = 1; i < data.Length; i++)
            {
                PCconfigToolApp.Entities.LoadShed.insertProjectLoadShedStrategy(Convert.ToByte(i), 0x02, data[i]);
            }
            #endregion
            
            // The bar is set to 100 directly, whatever value the last progress event reported.
            this.progressBarDatabase.Value = 100;

            ////////////////////////////////////
            /// Update nodes
            this.pictureBoxChk2.Visible = true;
            this.lblNodeQuery.Visible = true;
            this.progressBarInventory.Visible = true;
            this.Refresh();

            // The inventory form is shown and then disposed at once. This method waits on
            // ConfigurationMgr.isNetworkInventoryProcessing, not on the form.
            var networkInventoryForm = new NetworkInventoryForm();
            networkInventoryForm.Dock = DockStyle.Fill;
            networkInventoryForm.Show();
            networkInventoryForm.Dispose();

            this.threadWaitStopwatch.Reset();
            this.threadWaitStopwatch.Start();

            var time = 500;

            // The inner loop spins until 500 ms have passed, then messages are pumped and the bar
            // is nudged by 1 up to 90. For example, starting from 0 the bar reaches 90 after 90
            // passes, about 45 s, and stays there until the flag clears.
            while (ConfigurationMgr.isNetworkInventoryProcessing)
            {
                while (threadWaitStopwatch.ElapsedMilliseconds <= time)
                {
                }

                Application.DoEvents();

                this.threadWaitStopwatch.Reset();
                this.threadWaitStopwatch.Start();

                if (progressBarInventory.Value < 90)
                {
                    this.progressBarInventory.Value = this.progressBarInventory.Value + 1;
                }
            }

            this.progressBarInventory.Value = 100;

            ////////////////////////////////////
            /// Scheduling
            this.pictureBoxChk3.Visible = true;
            this.lblScheduling.Visible = true;
            this.progressBarScheduling.Visible = true;
            // Every stage follows the same pattern: show its check box, label and bar, repaint,
            // subscribe its static progress event, then run its import with the shared network
            // object. The stages run in the order scheduling, groups, node configuration, then
            // areas.
            System.Windows.Forms.Application.DoEvents();
            this.Refresh();
            // Retrieve property data for a schedule and the list of nodes with
            // a schedule preference from the site controller in Network image
            PCconfigToolApp.Entities.Project.SchedulingImportProgressChanged += this.Project_SchedulingImportProgressChanged;
            PCconfigToolApp.Entities.Project.ImportProjectSchedulingData(PCconfigToolBaseForm.lumacan);

            ////////////////////////////////////
            /// Groups
            this.pictureBoxChk4.Visible = true;
            this.lblGroups.Visible = true;
            this.progressBarGroups.Visible = true;
            System.Windows.Forms.Application.DoEvents();
            this.Refresh();
            PCconfigToolApp.Entities.Project.GroupImportProgressChanged += this.Project_GroupImportProgressChanged;
            PCconfigToolApp.Entities.Project.ImportProjectGroupData(PCconfigToolBaseForm.lumacan);

            ////////////////////////////////////
            /// Node Configuration
            this.pictureBoxChk5.Visible = true;
            this.lblNodeConfiguration.Visible = true;
            this.progressBarNodeConfig.Visible = true;
            System.Windows.Forms.Application.DoEvents();
            this.Refresh();
            PCconfigToolApp.Entities.Project.NodeConfigImportProgressChanged += this.Project_NodeConfigImportProgressChanged;
            PCconfigToolApp.Entities.Project.ImportProjectNodeConfigData(PCconfigToolBaseForm.lumacan);

            ////////////////////////////////////
            /// Areas
            this.pictureBoxChk6.Visible = true;
            this.lblAreas.Visible = true;
            this.progressBarAreas.Visible = true;
            System.Windows.Forms.Application.DoEvents();
            this.Refresh();
            PCconfigToolApp.Entities.Project.AreaImportProgressChanged += this.Project_AreaImportProgressChanged;
            
            PCconfigToolApp.Entities.Project.ImportProjectAreaData(PCconfigToolBaseForm.lumacan);

            // Continue appears only after the area import returns, and Cancel stays hidden, so
            // Continue is the only way out of a finished import.
            this.btnContinue.Visible = true;
            // Completed
            this.pictureBoxChk7.Visible = true;

            this.lblImportingProject.Text = "Import Complete";
            System.Windows.Forms.Application.DoEvents();
            this.Refresh();

            ConfigurationMgr.isImportProcessing = false;
        }

        /// <summary>
        /// The static progress subscriptions are not removed in this file, so these handlers can
        /// still fire after the form is closed. Each one therefore checks IsDisposed before
        /// touching its bar.
        /// </summary>
        private void Project_AreaImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                this.progressBarAreas.Value = percentage;
            }
        }

        private void Project_NodeConfigImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                this.progressBarNodeConfig.Value = percentage;
            }
        }

        private void Project_GroupImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                this.progressBarGroups.Value = percentage;
            }
        }

        private void DBMgr_ProjectCreationProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                this.progressBarDatabase.Value = percentage;
            }
        }

        private void Project_SchedulingImportProgressChanged(int percentage)
        {
            if (!this.IsDisposed)
            {
                this.progressBarScheduling.Value = percentage;
            }
        }

        private void BtnHDUSettings_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The root of TARGETLOCATION is searched for the first file whose path contains the
        /// detected Guid and ends in .sdf. Guid.ToString gives the same hyphenated form that
        /// string.Concat writes into the project file names. On a match the file is copied with
        /// overwrite and the form closes.
        /// </summary>
        private void btnCopyFromUSB_Click(object sender, EventArgs e)
        {
            const string TARGETLOCATION = @"\Hard Disk";
            string sdfFilename = string.Empty;
            const string DESTINATIONLOCATION = @"\Storage Card\Data\";
            bool isFileAvailableOnUSB = false;
            if (System.IO.Directory.Exists(TARGETLOCATION))
            {
                try
                {
                    var files = System.IO.Directory.GetFiles(TARGETLOCATION);

                    foreach (var file in files)
                    {
                        if (file.Contains(CommunicationMgr.DetectedGuid.ToString()) && file.EndsWith(".sdf"))
                        {
                            sdfFilename = file;
                            isFileAvailableOnUSB = true;
                            break;
                        }
                    }

                    if (isFileAvailableOnUSB)
                    {
                        // Remove cuts the ten characters of TARGETLOCATION off the full path, and
                        // the rest is appended to DESTINATIONLOCATION. For example, the file
                        // "\Hard Disk\x.sdf" leaves "\x.sdf".
                        System.IO.File.Copy(sdfFilename, DESTINATIONLOCATION + sdfFilename.Remove(0, TARGETLOCATION.Length), true);
                        MessageBox.Show(ConfigResources.DBSuccessfullyCopiedFromUSB);
                        this.Close();
                    }
                    else
                    {
                        // When no file matches, the building name is read so the message can name
                        // the project that was not found.
                        var data = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(CommunicationMgr.multicastAddress.Subnet), Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), SystemDBManagementSubProps.BuildingName, PCconfigToolBaseForm.lumacan);
                        MessageBox.Show(CommunicationMgr.GetStringFromMPUBytes(data) + " " + ConfigResources.DBNotFoundOnUSB);
                    }
                }
                catch (System.IO.DirectoryNotFoundException)
                {
                    // This covers the directory going away between the Exists check and GetFiles.
                    MessageBox.Show(ConfigResources.InsertUSBForDBCopy);
                }
            }
            else
            {
                MessageBox.Show(ConfigResources.InsertUSBForDBCopy);
            }
        }

        /// <summary>
        /// Both Continue and Cancel are wired to this handler, and both set DialogResult to Cancel,
        /// so a modal caller gets Cancel either way. The notice appears only when GetAllSmartPacks
        /// returns a non-empty list.
        /// </summary>
        private void btnContinue_Click(object sender, EventArgs e)
        {
            ////////////////////////////////////
            /// Data for HDU
            if (PCconfigToolApp.Entities.DRCSmartPack.GetAllSmartPacks().Count > 0)
            {
                MessageBox.Show("If the project is created in HDU there might be missing information of DRC SmartPacks in the areas. Please copy the project from HDU to Visual Programmer via USB.");
            }

            this.Close();
        }
    }
}
