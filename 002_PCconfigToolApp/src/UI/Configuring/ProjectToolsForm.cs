/*
 * Shows the project tools screen: Save Configuration, System Defaults, Network Inventory and
 * Temporary PTM buttons grouped in a panel, plus a password control and navigation bar. On load it
 * checks CommReady and, if a permanent time master is set, asks that node for its source MAC over
 * LumaCAN; without a non-empty MAC the three network-dependent buttons stay disabled. Submitting
 * the password control shows the tools and adds the Configure security flag. The save and
 * time-master handlers create the shared lumacan network object on first use and reuse it
 * afterwards.
 */
#region Using Directives

using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using System;
using System.Windows.Forms;

#endregion

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Displays various tools for the current project.
    /// </summary>
    public class ProjectToolsForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Replaced with a new container by the save and time-master handlers and disposed in
        /// Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Label lblCurrentProject;
        internal Button btnSystemDefaults;
        internal Button btnNetworkInventory;
        private UserControls.ConfigNavigationUC configNavigationUC1;
        private Button btnSaveConfig;
        private Button btnSettings;
        private Panel pnlTools;
        private UserControls.EnterPasswordUC enterPasswordUC;
        public Button btnChangeTimeMaster;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// The four tool buttons live inside pnlTools, and btnSettings starts hidden; each
        /// SetChildIndex(…, 0) moves a control to the front, so the last one called ends up
        /// topmost.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblCurrentProject = new System.Windows.Forms.Label();
            this.btnSystemDefaults = new System.Windows.Forms.Button();
            this.btnNetworkInventory = new System.Windows.Forms.Button();
            this.configNavigationUC1 = new PCconfigToolApp.UI.UserControls.ConfigNavigationUC();
            this.btnSaveConfig = new System.Windows.Forms.Button();
            this.btnSettings = new System.Windows.Forms.Button();
            this.pnlTools = new System.Windows.Forms.Panel();
            this.btnChangeTimeMaster = new System.Windows.Forms.Button();
            this.enterPasswordUC = new PCconfigToolApp.UI.UserControls.EnterPasswordUC();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.pnlTools.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblCurrentProject
            // 
            this.lblCurrentProject.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top));
            this.lblCurrentProject.Location = new System.Drawing.Point(107, 163);
            this.lblCurrentProject.Name = "lblCurrentProject";
            this.lblCurrentProject.Size = new System.Drawing.Size(342, 20);
            this.lblCurrentProject.TabIndex = 2;
            this.lblCurrentProject.Text = "Project:";
            this.lblCurrentProject.Font = new System.Drawing.Font("Tahoma", 12, System.Drawing.FontStyle.Bold);
            this.lblCurrentProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnSystemDefaults
            // 
            this.btnSystemDefaults.Location = new System.Drawing.Point(70, 8);
            this.btnSystemDefaults.Name = "btnSystemDefaults";
            this.btnSystemDefaults.Size = new System.Drawing.Size(150, 20);
            this.btnSystemDefaults.TabIndex = 1;
            this.btnSystemDefaults.Text = "System Defaults";
            this.btnSystemDefaults.Click += new System.EventHandler(this.BtnSystemDefaults_Click);
            // 
            // btnNetworkInventory
            // 
            this.btnNetworkInventory.Location = new System.Drawing.Point(70, 77);
            this.btnNetworkInventory.Name = "btnNetworkInventory";
            this.btnNetworkInventory.Size = new System.Drawing.Size(150, 20);
            this.btnNetworkInventory.TabIndex = 2;
            this.btnNetworkInventory.Text = "Network Inventory";
            this.btnNetworkInventory.Click += new System.EventHandler(this.BtnNetworkInventory_Click);
            // 
            // configNavigationUC1
            // 
            this.configNavigationUC1.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom));
            this.configNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.configNavigationUC1.Location = new System.Drawing.Point(126, 469);
            this.configNavigationUC1.Name = "configNavigationUC1";
            this.configNavigationUC1.Size = new System.Drawing.Size(320, 25);
            this.configNavigationUC1.TabIndex = 1;
            // 
            // btnSaveConfig
            // 
            this.btnSaveConfig.Location = new System.Drawing.Point(70, 110);
            this.btnSaveConfig.Name = "btnSaveConfig";
            this.btnSaveConfig.Size = new System.Drawing.Size(150, 20);
            this.btnSaveConfig.TabIndex = 0;
            this.btnSaveConfig.Text = "Save Configuration";
            this.btnSaveConfig.Click += new System.EventHandler(this.BtnSaveConfig_Click);
            // 
            // btnSettings
            // 
            this.btnSettings.Location = new System.Drawing.Point(428, 469);
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.Size = new System.Drawing.Size(150, 20);
            this.btnSettings.TabIndex = 5;
            this.btnSettings.Text = "HDU Settings";
            this.btnSettings.Visible = false;
            this.btnSettings.Click += new System.EventHandler(this.BtnSettings_Click);
            // 
            // pnlTools
            // 
            this.pnlTools.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top));
            this.pnlTools.Controls.Add(this.btnChangeTimeMaster);
            this.pnlTools.Controls.Add(this.btnSystemDefaults);
            this.pnlTools.Controls.Add(this.btnNetworkInventory);
            this.pnlTools.Controls.Add(this.btnSaveConfig);
            this.pnlTools.Location = new System.Drawing.Point(135, 239);
            this.pnlTools.Name = "pnlTools";
            this.pnlTools.Size = new System.Drawing.Size(314, 130);
            this.pnlTools.TabIndex = 1;
            // 
            // btnChangeTimeMaster
            // 
            this.btnChangeTimeMaster.Location = new System.Drawing.Point(70, 42);
            this.btnChangeTimeMaster.Name = "btnChangeTimeMaster";
            this.btnChangeTimeMaster.Size = new System.Drawing.Size(150, 20);
            this.btnChangeTimeMaster.TabIndex = 4;
            this.btnChangeTimeMaster.Text = "Temporary PTM";
            this.btnChangeTimeMaster.Click += new System.EventHandler(this.btnChangeTimeMaster_Click);
            // 
            // enterPasswordUC
            // 
            this.enterPasswordUC.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top));
            this.enterPasswordUC.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.enterPasswordUC.Location = new System.Drawing.Point(176, 133);
            this.enterPasswordUC.Name = "enterPasswordUC";
            this.enterPasswordUC.Size = new System.Drawing.Size(225, 100);
            this.enterPasswordUC.TabIndex = 0;
            // 
            // ProjectToolsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = false;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnSettings);
            this.Controls.Add(this.pnlTools);
            this.Controls.Add(this.lblCurrentProject);
            this.Controls.Add(this.configNavigationUC1);
            this.Controls.Add(this.enterPasswordUC);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProjectToolsForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.TopMost = false;
            this.Load += new System.EventHandler(this.ProjectToolsForm_Load);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.enterPasswordUC, 0);
            this.Controls.SetChildIndex(this.configNavigationUC1, 0);
            this.Controls.SetChildIndex(this.lblCurrentProject, 0);
            this.Controls.SetChildIndex(this.pnlTools, 0);
            this.Controls.SetChildIndex(this.btnSettings, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.pnlTools.ResumeLayout(false);
            this.ResumeLayout(false);
        }


        #region Constructors

        public ProjectToolsForm()
        {
            this.InitializeComponent();

            // Designer texts are replaced with localized strings; btnChangeTimeMaster keeps its
            // designer text, and the label text is replaced again in Load when a project exists.
            lblCurrentProject.Text = ConfigResources.SystemTools;

            btnSaveConfig.Text = ConfigResources.SaveConfiguration;
            btnSystemDefaults.Text = ConfigResources.SystemDefaults;
            btnNetworkInventory.Text = ConfigResources.NetworkInventory;
            btnSettings.Text = CommonResources.HDUSettings;
        }

        #endregion


        #region Event handling

        private void ProjectToolsForm_Load(object sender, EventArgs e)
        {

            byte[] srcMac = null;
            Guid PTMmac = Guid.Empty;

            // Without a ready connection, every button that needs the network is disabled up
            // front.
            if (!CommReady)
            {
                btnChangeTimeMaster.Enabled = false;
                btnNetworkInventory.Enabled = false;
                btnSaveConfig.Enabled = false;
            }
            else
            {
                if (Project.Current.PermanentTimeMaster != null)
                {
                    try
                    {
                        // Reads the SrcMAC property of the permanent time master's node, passing
                        // the multicast node id as the source address.
                        srcMac = CommunicationMgr.SystemDatabaseManagementPropertyQuery( 
                            Convert.ToByte(CommunicationMgr.multicastAddress.NodeId), 
                            Convert.ToByte(Project.Current.PermanentTimeMaster.NodeId), 
                            PrinoNo.LumaCANTranslate.SystemDBManagementSubProps.SrcMAC,
                            lumacan);

                        // The Guid constructor needs exactly 16 bytes in the reply.
                        PTMmac = new Guid(srcMac);
                    }
                    catch (Exceptions.LumaCANMessageLostException)
                    {
                        // After a lost message PTMmac remains empty, so the check below disables
                        // the buttons.
                        MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    }
                }
            }

            // Runs in both branches, so the buttons are also disabled when the connection is ready
            // but no time master is set or the query failed.
            if (PTMmac.Equals(Guid.Empty) ||
                PTMmac.ToString().Equals("00000000-0000-0000-0000-000000000000"))
            {
                btnChangeTimeMaster.Enabled = false;
                btnNetworkInventory.Enabled = false;
                btnSaveConfig.Enabled = false;
            }

            this.pnlTools.BackColor = ShadeBackcolor;
            // Clicking Submit and pressing Enter in the textbox both go to the same handler.
            enterPasswordUC.btnSubmit.Click += new EventHandler(this.EnterPasswordUC_BtnSubmit_Click);
            enterPasswordUC.EnterKeyPressedInTextbox += new EventHandler(this.EnterPasswordUC_BtnSubmit_Click);

            if (Project.Current != null) { lblCurrentProject.Text = CommonResources.Project + ": " + Project.Current.Name; }

            pnlTools.Visible = true;
            lblCurrentProject.Visible = true;
            // The password control starts hidden, so the tools are shown without entering a
            // password.
            enterPasswordUC.Visible = false;
            configNavigationUC1.Visible = true;
            btnSaveConfig.Focus();
        }


        private void EnterPasswordUC_BtnSubmit_Click(object sender, EventArgs e)
        {
            lblCurrentProject.Visible = true;
            enterPasswordUC.Visible = false;
            pnlTools.Visible = true;
            configNavigationUC1.Visible = true;

            // The bitwise OR adds Configure and keeps every flag already held.
            Project.Current.CurrentSecurityLevel = Project.Current.CurrentSecurityLevel | Project.SecurityLevel.Configure;

            btnSaveConfig.Focus();
        }

        private void BtnSaveConfig_Click(object sender, EventArgs e)
        {
            // lumacan is built only when null, so later clicks reuse the existing network; isLC3
            // is static and affects all packets.
            components = new System.ComponentModel.Container();

            if (lumacan == null)
            {
                lumacan = new PacketSniffer.LumaCanNetwork(components, "LumaCan");
                lumacan.Parent = this;
                PacketSniffer.LumaCanPacket.isLC3 = true;
                lumacan.usingnetwork = false;
                lumacan.usingkvasser = true;
                lumacan.InitializeNetwork();
            }

            // The form is passed so the save routine has the current window as its owner context.
            CommunicationMgr.saveConfiguration(this, lumacan);
        }

        private void BtnSystemDefaults_Click(object sender, EventArgs e)
        {
            SystemDefaultsForm systemDefaultsForm = new SystemDefaultsForm();
            // Navigates from this form to the new one through the shared openNewForm helper.
            openNewForm(this, systemDefaultsForm);
        }

        private void BtnNetworkInventory_Click(object sender, EventArgs e)
        {
            NetworkInventoryForm networkInventoryForm = new NetworkInventoryForm();
            openNewForm(this, networkInventoryForm);
        }

        private void BtnSettings_Click(object sender, EventArgs e)
        {
        }

        #endregion

        private void btnChangeTimeMaster_Click(object sender, EventArgs e)
        {
            // Same lazy network setup as the save handler, so the time-master form has a network
            // available when it opens.
            components = new System.ComponentModel.Container();

            if (lumacan == null)
            {
                lumacan = new PacketSniffer.LumaCanNetwork(components, "LumaCan");
                lumacan.Parent = this;
                PacketSniffer.LumaCanPacket.isLC3 = true;
                lumacan.usingnetwork = false;
                lumacan.usingkvasser = true;
                lumacan.InitializeNetwork();
            }

            ChangeTimeMasterForm changeTimeMasterForm = new ChangeTimeMasterForm();
            openNewForm(this, changeTimeMasterForm);
        }
    }
}
