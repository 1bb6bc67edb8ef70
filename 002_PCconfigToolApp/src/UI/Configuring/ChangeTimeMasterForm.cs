/*
 * Lets the user choose a temporary time master from the relay panels found on the CAN network,
 * then writes that choice to the devices and to the current project. The Discover handler fills
 * the spinner and the static MPUNodeIdList from ConfigurationMgr.allDetectedMpus. The Set handler
 * accepts only a node id from that list, sends the time-master property write, marks the chosen
 * node as time master and every other listed node as not, then records it in
 * Project.Current.PermanentTimeMaster and sets Project.IsTempPTMSet. The Load handler shows the
 * recorded node when that flag is set. The spinner and the Set button start disabled, so Discover
 * must run before a node can be set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using PrinoNo;
using PCconfigToolApp.Entities;

using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;


namespace PCconfigToolApp.UI.Configuring
{
    public class ChangeTimeMasterForm : PCconfigToolBaseForm
    {
        #region Fields

        private IContainer components;
        private DomainUpDown cbRealyCabinates;
        private Button btnDiscover;
        private Label lblPTM;
        private Button btnSetPTM;
        private Label lblTempPTM;
        private Label lblExportingProject;
        private Label lblTempPTMVal;
        /// <summary>
        /// Static, so it outlives each form instance and stays shared between them. It holds node
        /// ids as strings, in the same form the spinner shows them, so the Set handler can check
        /// typed text against it.
        /// </summary>
        public static List<string> MPUNodeIdList = new List<string>();
        #endregion

        #region constructor
        public ChangeTimeMasterForm()
        {
            InitializeComponent();
        }
        #endregion

        #region event Handlers
        private void ChangeTimeMaster_Load(object sender, EventArgs e)
        {
            if (Project.IsTempPTMSet)
            {
                lblTempPTMVal.Text = Project.Current.PermanentTimeMaster.NodeId.ToString();
            }
            else
            {
                lblTempPTMVal.Text = "";
            }
        }

        private void btnSetPTM_Click_1(object sender, EventArgs e)
        {
            if (cbRealyCabinates.Text.ToString().Trim() == "")
            {
                MessageBox.Show(ConfigResources.EnterOrSelectTempPTM);
                return;
            }

            // This is an exact string match with NodeId.ToString() values. For example, "07" is
            // rejected when "7" was discovered. Passing this check also means Convert.ToByte below
            // gets a value that fits in a byte.
            if (!MPUNodeIdList.Contains(cbRealyCabinates.Text))
            {
                MessageBox.Show(ConfigResources.EnterOrSelectTempPTMonNetwork);
                return;
            }
            btnSetPTM.Enabled = false;

            LumaCanAddress targetAddress = new LumaCanAddress();
            targetAddress.NodeId = Convert.ToByte(cbRealyCabinates.Text.ToString());
            targetAddress.Subnet = 0;

            // There is one sub-property here, so the loop below yields a one-byte payload.
            LumaCANTranslate.SystemDBManagementSubProps[] destinationSubProps = { LumaCANTranslate.SystemDBManagementSubProps.TimeMaster };

            //Convert to List to convert to array
            List<byte> listcnfg = new List<byte>();
            foreach (LumaCANTranslate.SystemDBManagementSubProps t in destinationSubProps)
            {
                listcnfg.Add((byte)t);
            }

            //First set new Time Master
            CommunicationMgr.ConfigurationPropertyWrite(targetAddress, targetAddress, 0xFFFE, listcnfg.ToArray(),
                    CommunicationMgr.DetectedGuid.ToByteArray(), lumacan);
            CommunicationMgr.lumacan_local = lumacan;

            // Cleared before the writes, with its flag. If one of them throws, the project keeps no
            // time master and the dialog shows none.
            Project.Current.PermanentTimeMaster = null;
            Project.IsTempPTMSet = false;

            //First to be set time master
            CommunicationMgr.WriteDeviceConfigValue(0x00,
                Convert.ToByte(cbRealyCabinates.Text.ToString()),
                0x00,
                0x64,
                LumaCANTranslate.SystemConfigDBSubProps.IsTimeMaster,
                new byte[] { 1 });

            // Items hold the NodeId bytes added by Discover, so ToString matches the spinner text
            // and Convert.ToByte(obj) converts each item back. For example, with items 3, 5 and 9
            // and "5" selected, node 5 gets 1 above and nodes 3 and 9 get 0 here.
            foreach (var obj in cbRealyCabinates.Items)
            {
                if (obj.ToString() != cbRealyCabinates.Text.ToString())
                {
                    CommunicationMgr.WriteDeviceConfigValue(0x00,
                        Convert.ToByte(obj),
                        0x00,
                        0x64,
                        LumaCANTranslate.SystemConfigDBSubProps.IsTimeMaster,
                        new byte[] { 0 });
                }
            }

            //set the value in Config. 
            Project.Current.PermanentTimeMaster = new RelayPanel();
            Project.Current.PermanentTimeMaster.Subnet = 0;
            Project.Current.PermanentTimeMaster.NodeId = Convert.ToByte(cbRealyCabinates.Text.ToString());
            Project.IsTempPTMSet = true;
            lblTempPTMVal.Text = Project.Current.PermanentTimeMaster.NodeId.ToString();
            // The button is enabled again only here, after every write has returned.
            btnSetPTM.Enabled = true;
        }

        private void btnDiscover_Click(object sender, EventArgs e)
        {
            cbRealyCabinates.Enabled = false;
            MPUNodeIdList.Clear();
            int listboxItemCount = cbRealyCabinates.Items.Count;
            // The count is read before the loop because each removal shrinks Items, so index 0 is
            // always the next item left.
            for (int i = 0; i < listboxItemCount; i++)
            {
                cbRealyCabinates.Items.Remove(cbRealyCabinates.Items[0]);
            }
            cbRealyCabinates.Text = "";
            btnDiscover.Enabled = false;
            cbRealyCabinates.Enabled = false;
            btnSetPTM.Enabled = false;
            // The finally block runs on failure too, so the spinner is still filled from whatever
            // allDetectedMpus holds. After a duplicate-address error, Set stays disabled. Any
            // other exception is thrown on once the finally block has finished.
            try
            {
                ConfigurationMgr.discoverNodes(lumacan);
                // Set is enabled only when discovery returns normally.
                btnSetPTM.Enabled = true;
            }
            catch (LumaCANAddressInUseException)
            {
                MessageBox.Show("Unable to set a Temporary PTM, one or more Relay Panel addresses are duplicated across the network.",
                            CommonResources.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                foreach (LumaCanAddress lcAddress in ConfigurationMgr.allDetectedMpus)
                {
                    cbRealyCabinates.Items.Add(lcAddress.NodeId);
                    MPUNodeIdList.Add(lcAddress.NodeId.ToString());
                }
                cbRealyCabinates.Enabled = true;
                cbRealyCabinates.Focus();
                btnDiscover.Enabled = true;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
        #region Windows Form Designer generated code
        /// <summary>
        /// Both the spinner and the Set button are created disabled. Load does not enable them, so
        /// only Discover can.
        /// </summary>
        private void InitializeComponent()
        {
            cbRealyCabinates = new System.Windows.Forms.DomainUpDown();
            btnDiscover = new System.Windows.Forms.Button();
            lblPTM = new System.Windows.Forms.Label();
            btnSetPTM = new System.Windows.Forms.Button();
            lblTempPTM = new System.Windows.Forms.Label();
            lblExportingProject = new System.Windows.Forms.Label();
            lblTempPTMVal = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.Size = new System.Drawing.Size(586, 89);
            // 
            // cbRealyCabinates
            // 
            this.cbRealyCabinates.Enabled = false;
            this.cbRealyCabinates.Location = new System.Drawing.Point(246, 305);
            this.cbRealyCabinates.Name = "cbRealyCabinates";
            this.cbRealyCabinates.Size = new System.Drawing.Size(100, 20);
            this.cbRealyCabinates.TabIndex = 1;
            // 
            // btnDiscover
            // 
            this.btnDiscover.Location = new System.Drawing.Point(129, 268);
            this.btnDiscover.Name = "btnDiscover";
            this.btnDiscover.Size = new System.Drawing.Size(77, 20);
            this.btnDiscover.TabIndex = 0;
            this.btnDiscover.Text = "Discover";
            this.btnDiscover.Click += new System.EventHandler(this.btnDiscover_Click);
            // 
            // lblPTM
            // 
            this.lblPTM.Location = new System.Drawing.Point(126, 307);
            this.lblPTM.Name = "lblPTM";
            this.lblPTM.Size = new System.Drawing.Size(114, 20);
            this.lblPTM.TabIndex = 12;
            this.lblPTM.Text = "Temporary PTM:";
            // 
            // btnSetPTM
            // 
            this.btnSetPTM.Enabled = false;
            this.btnSetPTM.Location = new System.Drawing.Point(371, 303);
            this.btnSetPTM.Name = "btnSetPTM";
            this.btnSetPTM.Size = new System.Drawing.Size(51, 20);
            this.btnSetPTM.TabIndex = 2;
            this.btnSetPTM.Text = "Set";
            this.btnSetPTM.Click += new System.EventHandler(this.btnSetPTM_Click_1);
            // 
            // lblTempPTM
            // 
            this.lblTempPTM.Location = new System.Drawing.Point(6, 45);
            this.lblTempPTM.Name = "lblTempPTM";
            this.lblTempPTM.Size = new System.Drawing.Size(106, 20);
            this.lblTempPTM.TabIndex = 11;
            this.lblTempPTM.Text = "Temporary PTM:";
            // 
            // lblExportingProject
            // 
            this.lblExportingProject.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblExportingProject.Location = new System.Drawing.Point(24, 11);
            this.lblExportingProject.Name = "lblExportingProject";
            this.lblExportingProject.Size = new System.Drawing.Size(265, 22);
            this.lblExportingProject.TabIndex = 10;
            this.lblExportingProject.Text = "Set Temporary PTM";
            this.lblExportingProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblTempPTMVal
            // 
            this.lblTempPTMVal.Location = new System.Drawing.Point(118, 45);
            this.lblTempPTMVal.Name = "lblTempPTMVal";
            this.lblTempPTMVal.Size = new System.Drawing.Size(27, 20);
            this.lblTempPTMVal.TabIndex = 9;
            // 
            // ChangeTimeMasterForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(586, 558);
            this.Controls.Add(this.lblTempPTMVal);
            this.Controls.Add(this.lblExportingProject);
            this.Controls.Add(this.lblTempPTM);
            this.Controls.Add(this.lblPTM);
            this.Controls.Add(this.btnDiscover);
            this.Controls.Add(this.cbRealyCabinates);
            this.Controls.Add(this.btnSetPTM);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ChangeTimeMasterForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.ChangeTimeMaster_Load);
            this.Controls.SetChildIndex(this.btnSetPTM, 0);
            this.Controls.SetChildIndex(this.cbRealyCabinates, 0);
            this.Controls.SetChildIndex(this.btnDiscover, 0);
            this.Controls.SetChildIndex(this.lblPTM, 0);
            this.Controls.SetChildIndex(this.lblTempPTM, 0);
            this.Controls.SetChildIndex(this.lblExportingProject, 0);
            this.Controls.SetChildIndex(this.lblTempPTMVal, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
