/*
 * Discovers the devices on the connected network, shows them in a tree grouped by subnet, and
 * reconciles them with the current project. Load sets two global flags, subscribes the
 * device-detected handlers, prepares the `lumacan` network object and starts
 * CompleteNetworkInventory on a separate foreground thread. That worker sends a network query and
 * waits until ten seconds pass with no node reply. It then replays the captured packets into
 * ConfigurationMgr and stops the run if any addresses are duplicated. After that it creates
 * project entities, checks database GUIDs, assigns channel numbers and queries every relay port.
 * The Closing handler refuses to close while ConfigurationMgr.isNetworkInventoryProcessing is set,
 * and the worker clears that flag in its finally block.
 */
using PacketSniffer;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.UserControls;
using System;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using PrinoNo;
using System.Runtime.CompilerServices;
using PInvokeLayer;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// The methods run on two threads. Load, the button handlers and Closing run on the UI thread.
    /// CompleteNetworkInventory, and the device handlers when it calls them, run on the worker. The
    /// worker wraps its tree, status-label and timer changes in Invoke, which blocks it until the
    /// UI thread has run the delegate. Its later steps therefore see those controls already
    /// updated. Plain fields such as the animation text and the relay counters are written by the
    /// worker and read by the tick without a lock.
    /// </summary>
    public class NetworkInventoryForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Base text for the status label, to which AnimationTimer_Tick adds dots or a relay
        /// counter. Setting it to ConfigResources.QueryingRelays switches the tick into counter
        /// mode. The DRC paths overwrite it with a fixed literal, which keeps dot mode.
        /// </summary>
        private string ellipsisAnimationString;
        /// <summary>
        /// Timer that the worker disables through Invoke on completion, on a duplicate-node stop
        /// and on a discovery error. Disabling it leaves the status label on whatever text was last
        /// written.
        /// </summary>
        private System.Windows.Forms.Timer ellipsisAnimationTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Dot counter for the animation: it goes 1, 2, 3 and is set back to 0 on the third step.
        /// The label therefore cycles through one, two and three trailing dots.
        /// </summary>
        private int ellipsisAnimationCount;
        /// <summary>
        /// Sum of Size over the stored relay panels that matched a detected MPU, computed by the
        /// worker just before GUID validation. While it is 0, counter mode shows only the base
        /// text.
        /// </summary>
        private int totalRelaysToQueryCount = 0;
        /// <summary>
        /// Number of relay ports whose type query returned without a lost-message exception. It
        /// grows across all panels in a run and is only reset to 0 in Load.
        /// </summary>
        private int relaysQueriedCount = 0;

        /// <summary>
        /// Holds the time since last Node ID reply
        /// </summary>
        private Stopwatch lastNodeIdReplyStopwatch = new Stopwatch();

        /// <summary>
        /// Backing delegate for NewPacketArrival. The worker invokes it directly for each replayed
        /// packet, so it must have a subscriber by then. The worker subscribes
        /// ConfigurationMgr.PacketEvent before the replay for that reason.
        /// </summary>
        private GenericNetwork.eL3_rxpacketEventHandler newPacketArrival;
        /// <summary>
        /// The add and remove accessors are marked Synchronized, so each subscription change takes
        /// the lock on this form instance. Changes made from the UI thread and the worker therefore
        /// cannot interleave.
        /// </summary>
        public event GenericNetwork.eL3_rxpacketEventHandler NewPacketArrival { [MethodImpl(MethodImplOptions.Synchronized)] add { newPacketArrival += value; } [MethodImpl(MethodImplOptions.Synchronized)] remove { newPacketArrival -= value; } }
        /// <summary>
        /// Snapshot of the packets captured during discovery, copied from GenericNetwork.testque
        /// once the reply window closes. Each run replaces it with a new queue.
        /// </summary>
        public Queue<GenericPacket> pktque;

        /// <summary>
        /// Container disposed in Dispose. Load replaces it with a new Container each time and
        /// passes it to the LumaCanNetwork constructor when the network object is first created.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnContinue;
        private System.Windows.Forms.TreeView treeViewInventory;
        private System.Windows.Forms.Label lblNetworkInventoryStatus;

        /// <summary>
        /// Sets the first animation text and hides Continue. The worker shows Continue again only
        /// when the inventory completes outside an import, or when a lost-message error ends the
        /// run. Until then the user has no button to move on while a run is in progress.
        /// </summary>
        public NetworkInventoryForm()
        {
            InitializeComponent();
            ellipsisAnimationString = ConfigResources.QueryingDevices;

            btnContinue.Text = CommonResources.Continue;
            btnContinue.Visible = false;
        }

        /// <summary>
        /// Updates the status label once per tick, skipping the update when the form is already
        /// disposed. In counter mode, with 12 of 48 ports queried, the label shows the base text,
        /// then ' - 12 ', then the ControlResources.Of text, then ' 48'. In dot mode the counter
        /// goes 1, 2, 3 and the label shows '.', '..' and '...' in turn before starting over.
        /// </summary>
        private void AnimationTimer_Tick(object sender, EventArgs e)
        {
            if (!this.IsDisposed)
            {
                ellipsisAnimationCount++;

                // Counter mode is chosen by string comparison with the resource text. Any other
                // base text, including the DRC literal, therefore falls back to dot mode. The dot
                // counter still advances in counter mode but is not used there.
                if (ellipsisAnimationString == ConfigResources.QueryingRelays)
                {
                    string relayQueryString = string.Empty;

                    // When no stored panel matched a detected MPU the total stays 0, so no ' - x
                    // of y' suffix is added.
                    if (totalRelaysToQueryCount != 0)
                    {
                        relayQueryString = " - " + relaysQueriedCount + " " + ControlResources.Of + " " + totalRelaysToQueryCount;
                    }

                    lblNetworkInventoryStatus.Text = ellipsisAnimationString + relayQueryString;
                }
                else
                {
                    if (ellipsisAnimationCount == 1)
                    {
                        lblNetworkInventoryStatus.Text = ellipsisAnimationString + ".";
                    }
                    else if (ellipsisAnimationCount == 2)
                    {
                        lblNetworkInventoryStatus.Text = ellipsisAnimationString + "..";
                    }
                    else
                    {
                        lblNetworkInventoryStatus.Text = ellipsisAnimationString + "...";
                        // Resetting to 0 here makes the next tick start again with a single dot.
                        ellipsisAnimationCount = 0;
                    }
                }
            }
        }

        /// <summary>
        /// Starts an inventory run. The relay counters are zeroed so the progress suffix starts
        /// fresh. Refresh forces the now-visible status label to paint before the network setup
        /// below, which blocks the UI thread until it returns.
        /// </summary>
        private void NetworkInventory_Load(object sender, EventArgs e)
        {
            totalRelaysToQueryCount = 0;
            relaysQueriedCount = 0;
            lblNetworkInventoryStatus.Visible = true;

            this.Refresh();
            
            
            // These handlers format a device entry and add it to the tree. The worker also calls
            // them directly for every device in the detected lists once discovery has finished.
            ConfigurationMgr.MPUDetected +=new ConfigurationMgr.DeviceDetectedHandler(ConfigurationMgr_MPUAdded);
            ConfigurationMgr.AIBoardDetected += new ConfigurationMgr.DeviceDetectedHandler(ConfigurationMgr_AIBoardDetected);
            ConfigurationMgr.DigitalSwitchDetected +=new ConfigurationMgr.DeviceDetectedHandler(ConfigurationMgr_DigitalSwitchDetected);
            ConfigurationMgr.DRCSmartPackDetected += new ConfigurationMgr.DeviceDetectedHandler(ConfigurationMgr_DRCSmartPackDetected);

            // A fresh container is made on every Load, before the null check. It is only handed to
            // the network object on the run that creates that object.
            components = new System.ComponentModel.Container();


            Logger.LogMessage("Network inventory initiated");
            // Both flags are set before the worker starts. The processing flag makes the Closing
            // handler cancel any close until the worker's finally clears it. turnOffNetworkAcks
            // stays on for the whole run and is also cleared in that finally.
            ConfigurationMgr.isNetworkInventoryProcessing = true;
            PrinoNo.NetworkInteraction.turnOffNetworkAcks = true;

            // Performance: first check if this was already done
            if (lumacan == null)
            {
                // The network object is built and initialised only on the first run. Later runs
                // reuse it with the settings chosen here: isLC3 on, usingnetwork off and
                // usingkvasser on, all applied before InitializeNetwork.
                lumacan = new PacketSniffer.LumaCanNetwork(components, "LumaCan");
                lumacan.Parent = this;
                PacketSniffer.LumaCanPacket.isLC3 = true;

                lumacan.usingnetwork = false;
                lumacan.usingkvasser = true;

                lumacan.InitializeNetwork();
            }
            
            // IsBackground is false, so the process stays alive until the worker returns even
            // after every window has closed. The worker holds
            // ConfigurationMgr.discoverSubnetDevicesLock only during discovery and the duplicate
            // check, so overlapping runs wait for each other only there.
            Thread completeNetworkInventoryThread = new Thread(CompleteNetworkInventory);
            completeNetworkInventoryThread.IsBackground = false;
            completeNetworkInventoryThread.Name = "Network Inventory completion thread";
            completeNetworkInventoryThread.Start();
        }

        private void btnProcess_Click(object sender, EventArgs e)
        {
            components = new System.ComponentModel.Container();

            // Performance: first check if this was already done
            if (lumacan == null)
            {
                lumacan = new PacketSniffer.LumaCanNetwork(components, "LumaCan");
                lumacan.Parent = this;
            }
            PacketSniffer.LumaCanPacket.isLC3 = true;

            lumacan.usingnetwork = false;
            lumacan.usingkvasser = true;

            lumacan.InitializeNetwork();

            ConfigurationMgr.isNetworkInventoryProcessing = true;
            PrinoNo.NetworkInteraction.turnOffNetworkAcks = true;

            Thread completeNetworkInventoryThread = new Thread(CompleteNetworkInventory);
            completeNetworkInventoryThread.IsBackground = false;
            completeNetworkInventoryThread.Name = "Network Inventory completion thread";
            completeNetworkInventoryThread.Start();
        }

        /// <summary>
        /// Restarts the reply window. The worker's wait loop ends only once ten seconds pass with
        /// no call here, so every node reply extends discovery. This handler is subscribed only for
        /// the discovery phase.
        /// </summary>
        private void ConfigurationMgr_NodeDetected(object sender, EventArgs e)
        {
            lastNodeIdReplyStopwatch.Reset();
            lastNodeIdReplyStopwatch.Start();
        }

        /// <summary>
        /// Builds the tree text for a digital switch and adds it under its subnet. A size of 3 uses
        /// the key-switch description with 1 as its argument; any other size goes into the
        /// digital-switch description. A runningAppCode of 0 appends '(BL)' after the version.
        /// </summary>
        private void ConfigurationMgr_DigitalSwitchDetected(int subnet, int nodeId, int size, int majorVer, int minorVer, int maintVer, 
                            int runningAppCode)
        {
            string inBootLoader = string.Empty;

            if (runningAppCode == 0)
            {
                inBootLoader = "(BL)";
            }
            
            string data;
            if (size == 3)
            {
                data = String.Format(ConfigResources.KeySwitchNetworkInventoryDescription, 1);
            }
            else
            {
                data = String.Format(ConfigResources.DSNetworkInventoryDescription, size);
            }            

            // Minor and maintenance parts are zero-padded to two digits, so 2, 5 and 12 give
            // '2.05.12' and 2, 10 and 3 give '2.10.03'. Values of 100 or more are printed in full.
            // The same padding is used in each device handler.
            data += majorVer + "." + (minorVer < 10 ? "0" + minorVer : minorVer.ToString())
                + "." + (maintVer < 10 ? "0" + maintVer : maintVer.ToString());

            data += inBootLoader;
            AddTreeNode(subnet, nodeId, data);
        }

        /// <summary>
        /// Uses the same version and '(BL)' scheme as the other handlers, with the fixed 'DRC
        /// SmartPack' prefix followed directly by the version. For example, 1, 2 and 3 give 'DRC
        /// SmartPack1.02.03'. It also replaces the animation text, which keeps the tick in dot
        /// mode.
        /// </summary>
        private void ConfigurationMgr_DRCSmartPackDetected(int subnet, int nodeId, int size, int majorVer, int minorVer, int maintVer, 
                                int runningAppCode)
        {
            Logger.LogMessage("NetworkInventory.ConfigurationMgr_DRCSmartPackDetected");
            ellipsisAnimationString = "DRC SmartPack Detected";

            string inBootLoader = string.Empty;

            if (runningAppCode == 0)
            {
                inBootLoader = "(BL)";
            }

            string data = "DRC SmartPack";

            // version link here
            data += majorVer + "." + (minorVer < 10 ? "0" + minorVer : minorVer.ToString())
                + "." + (maintVer < 10 ? "0" + maintVer : maintVer.ToString());
            data += inBootLoader;

            AddTreeNode(subnet, nodeId, data);
        }

        /// <summary>
        /// For an AI board the size fills the AI description format, and the padded version and
        /// optional '(BL)' follow.
        /// </summary>
        private void ConfigurationMgr_AIBoardDetected(int subnet, int nodeId, int size, int majorVer, int minorVer, int maintVer, 
                            int runningAppCode)
        {
            string inBootLoader = string.Empty;

            if (runningAppCode == 0)
            {
                inBootLoader = "(BL)";
            }

            string data = String.Format(ConfigResources.AINetworkInventoryDescription, size);

            // version link here
            data += majorVer + "." + (minorVer < 10 ? "0" + minorVer : minorVer.ToString())
                + "." + (maintVer < 10 ? "0" + maintVer : maintVer.ToString());
            data += inBootLoader;

            AddTreeNode(subnet, nodeId, data);
        }

        /// <summary>
        /// Called both through the MPU-detected event and directly from the worker's MPU loop. It
        /// only formats the text and hands it to AddTreeNode; it creates no entities.
        /// </summary>
        private void ConfigurationMgr_MPUAdded(int subnet, int nodeId, int size, int majorVer, int minorVer, int maintVer, 
                            int runningAppCode)
        {
            string inBootLoader = string.Empty;

            if (runningAppCode == 0)
            {
                inBootLoader = "(BL)";
            }

            string data = String.Format(ConfigResources.MPUNetworkInventoryDescription, size);

            // version link here
            data += majorVer + "." + (minorVer < 10 ? "0" + minorVer : minorVer.ToString())
                + "." + (maintVer < 10 ? "0" + maintVer : maintVer.ToString());
            data += inBootLoader;

            AddTreeNode(subnet, nodeId, data);
        }

        /// <summary>
        /// Adds ConfigResources.NodeId, then the node number padded to three digits (5 becomes '
        /// 005: '), then the description. The entry goes under the subnet node whose text matches,
        /// and that subnet node is created first if none matches. Subnet nodes are found by exact
        /// text comparison with ConfigResources.Subnet plus the number. The work runs through
        /// Invoke, so the caller waits until the UI thread has added the node. If the form is
        /// already disposed, the entry is dropped.
        /// </summary>
        private void AddTreeNode(int subnet, int nodeId, string description)
        {
            if (!this.IsDisposed)
            {
                this.Invoke((EventHandler)delegate(object o, EventArgs e)
                {
                    // An empty tree skips the search and starts the first subnet group directly.
                    if (treeViewInventory.Nodes.Count == 0)
                    {
                        TreeNode subnetNode = treeViewInventory.Nodes.Add(ConfigResources.Subnet + " " + subnet);
                        TreeNode mpuNode = subnetNode.Nodes.Add(ConfigResources.NodeId + string.Format(" {0:d3}: ", nodeId) + description);
                        // EnsureVisible expands the parent subnet node and scrolls the tree so the
                        // newest entry is in view.
                        mpuNode.EnsureVisible();
                    }
                    else
                    {
                        bool isAdded = false;

                        // Only root nodes are scanned, and the first match wins. Entries are
                        // appended in arrival order, not sorted by node number.
                        foreach (TreeNode node in treeViewInventory.Nodes)
                        {
                            if (node.Text == ConfigResources.Subnet + " " + subnet)
                            {
                                TreeNode mpuNode = node.Nodes.Add(ConfigResources.NodeId + string.Format(" {0:d3}: ", nodeId) + description);
                                mpuNode.EnsureVisible();
                                isAdded = true;
                                break;
                            }
                        }

                        // No root node matched this subnet, so a new subnet group is appended at
                        // the end of the root list.
                        if (!isAdded)
                        {
                            TreeNode subnetNode = treeViewInventory.Nodes.Add(ConfigResources.Subnet + " " + subnet);
                            TreeNode mpuNode = subnetNode.Nodes.Add(ConfigResources.NodeId + string.Format(" {0:d3}: ", nodeId) + description);
                            mpuNode.EnsureVisible();
                        }
                    }
                });
            }
        }

        /// <summary>
        /// Make sure all relay entity array addresses match the controls giving
        /// them to us.
        /// </summary>
        /// <param name="ActiveRelayPanels"></param>
        public void ValidateNetworkGUIDS(List<RelayPanel> ActiveRelayPanels)
        {
            // One catch surrounds the whole loop. Any exception from a query, a write or Guid
            // construction is logged, and the panels after that point are not checked.
            try
            {

                // The GUID to write is read once from CommunicationMgr.DetectedGuid before the
                // loop, so every panel in this call is compared against the same value.
                Guid guidToBeSet = CommunicationMgr.DetectedGuid;
                bool wasChangeDone = false;

                foreach (RelayPanel relayPanel in ActiveRelayPanels)
                {
                    LumaCanAddress devAdd = new LumaCanAddress();
                    devAdd.Subnet = relayPanel.Subnet;
                    devAdd.NodeId = relayPanel.NodeId;

                    // Reads the DBGuid sub-property from the relay over the `lumacan` network. A
                    // null reply, or one that is not exactly 16 bytes (the size of a Guid), is
                    // treated as a relay with no usable GUID.
                    byte[] propertyValue = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(devAdd.Subnet), Convert.ToByte(devAdd.NodeId), LumaCANTranslate.SystemDBManagementSubProps.DBGuid, lumacan);
                    LumaCANTranslate.SystemDBManagementSubProps[] subProp = new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid };
                    List<byte> guidConfig = new List<byte>();

                    foreach (LumaCANTranslate.SystemDBManagementSubProps item in subProp)
                    {
                        guidConfig.Add((byte)item);
                    }

                    // Make sure we write the same GUID to [the system] and [the db].
                    if (propertyValue == null || propertyValue.Length != (int)16)
                    {
                        // Missing-GUID path: guidToBeSet is written, then the property is read
                        // back from the same relay to see whether the write took.
                        Logger.LogMessage("No rely on GUID check, trying to assign on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);

                        wasChangeDone = true;
                        // No subnet or node is passed to WriteSysDBMgmtProperty, unlike the query.
                        // Which device receives the write is therefore decided inside
                        // CommunicationMgr.
                        CommunicationMgr.WriteSysDBMgmtProperty(new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid }, guidToBeSet.ToByteArray());

                        Logger.LogMessage("GUID assignment has been resolved on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);
                        propertyValue = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(devAdd.Subnet), Convert.ToByte(devAdd.NodeId), LumaCANTranslate.SystemDBManagementSubProps.DBGuid, lumacan);
                        subProp = new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid };

                        foreach (LumaCANTranslate.SystemDBManagementSubProps item in subProp)
                        {
                            guidConfig.Add((byte)item);
                        }

                        // A null or empty read-back gives Guid.Empty. Any other reply goes to new
                        // Guid(byte[]), which throws ArgumentException unless the array holds
                        // exactly 16 bytes. That exception ends the loop through the outer catch.
                        Guid detectedGuid = Guid.Empty;
                        if (propertyValue == null || propertyValue.Length == 0)
                        {
                            detectedGuid = Guid.Empty;
                        }
                        else
                        {
                            detectedGuid = new Guid(propertyValue);
                        }

                        if(((propertyValue == null || propertyValue.Length != (int)16) && detectedGuid != Guid.Empty))
                        {
                            Logger.LogMessage("GUID assignment has failed on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);
                        }
                    }
                    else
                    {
                        // Here the reply is exactly 16 bytes, so new Guid cannot throw. Only a
                        // value equal to Guid.Empty leads to a rewrite; any other GUID is left
                        // alone.
                        Guid detectedGuid = Guid.Empty;
                        if (propertyValue == null || propertyValue.Length == 0)
                        {
                            detectedGuid = Guid.Empty;
                        }
                        else
                        {
                            detectedGuid = new Guid(propertyValue);
                        }

                        if (detectedGuid == Guid.Empty)
                        {
                            wasChangeDone = true;

                            Logger.LogMessage("Empty GUId detected on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);
                            // When CommunicationMgr.DetectedGuid is itself Guid.Empty, the current
                            // project's Id is written instead. In both branches the GUID is
                            // written first and the project Name follows, converted by
                            // GetNullTerminatedBigEndianUnicodeBytes. Project.Current must be set
                            // for this path.
                            if (guidToBeSet.Equals(Guid.Empty))
                            {
                                CommunicationMgr.WriteSysDBMgmtProperty(new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid }, PCconfigToolApp.Entities.Project.Current.Id.ToByteArray());
                                CommunicationMgr.WriteSysDBMgmtProperty(new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.ProjectName }, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(PCconfigToolApp.Entities.Project.Current.Name));
                            }
                            else
                            {
                                CommunicationMgr.WriteSysDBMgmtProperty(new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid }, guidToBeSet.ToByteArray());
                                CommunicationMgr.WriteSysDBMgmtProperty(new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.ProjectName }, CommunicationMgr.GetNullTerminatedBigEndianUnicodeBytes(PCconfigToolApp.Entities.Project.Current.Name));
                            }

                            Logger.LogMessage("GUID assignment has been resolved on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);
                            // The value is read back after the write and turned into a Guid with
                            // the same empty-or-construct rule as above.
                            propertyValue = CommunicationMgr.SystemDatabaseManagementPropertyQuery(Convert.ToByte(devAdd.Subnet), Convert.ToByte(devAdd.NodeId), LumaCANTranslate.SystemDBManagementSubProps.DBGuid, lumacan);
                            subProp = new LumaCANTranslate.SystemDBManagementSubProps[] { LumaCANTranslate.SystemDBManagementSubProps.DBGuid };

                            foreach (LumaCANTranslate.SystemDBManagementSubProps item in subProp)
                            {
                                guidConfig.Add((byte)item);
                            }

                            if (propertyValue == null || propertyValue.Length == 0)
                            {
                                detectedGuid = Guid.Empty;
                            }
                            else
                            {
                                detectedGuid = new Guid(propertyValue);
                            }

                            if (propertyValue == null || propertyValue.Length != (int)16)
                            {
                                if (detectedGuid != Guid.Empty)
                                {
                                    MessageBox.Show("The System detected a missing property (GUID), and attempted to fix the issue. However, this has failed, please check the relay panel:" + devAdd.Subnet + "," + devAdd.NodeId);

                                    Logger.LogMessage("GUID assignment has failed on Relay ..." + devAdd.Subnet + "," + devAdd.NodeId);
                                }
                            }
                        }
                    }   
                }
            }
            catch (Exception ex)
            {
                Logger.LogMessage("ValidateNetworkGUIDS exception..." + ex.ToString());
            }
        }

        /// <summary>
        /// Worker body for one inventory run. Its phases are: discovery and duplicate check under
        /// the lock, then entity creation per device type, then GUID validation. The user prompts
        /// come next, then channel assignment with per-port relay queries, then the optional
        /// bridging upgrade export and clock push, and finally the completion message. A
        /// lost-message exception not caught by an inner catch skips the remaining phases. The
        /// finally clears both global flags on every exit.
        /// </summary>
        private void CompleteNetworkInventory()
        {
            try
            {
                
                // Makes sure ConfigurationMgr has a current PTM before discovery starts.
                if (ConfigurationMgr.currentPTM == null)
                {
                    ConfigurationMgr.setCurrentPTM();
                }
                // The lock covers only discovery and the duplicate check. Entity creation, channel
                // work and relay queries run after it is released.
                lock (ConfigurationMgr.discoverSubnetDevicesLock)
                {

                    List<NetworkInventoryDevice> duplicateNodes = new List<NetworkInventoryDevice>();

                    short timeoutCount = 0;
                    timeoutCount++;
                    #region Device Discovery Code
                    // Resets ConfigurationMgr and empties the four detected-device lists, so this
                    // run's results contain only devices that answer now. clearPreviousConfig is
                    // skipped when no project is open.
                    ConfigurationMgr.Reset();


                    if (PCconfigToolApp.Entities.Project.Current != null)
                    {
                        ConfigurationMgr.clearPreviousConfig();
                    }
                    
                    ConfigurationMgr.networkInventoryMPU.Clear();
                    ConfigurationMgr.networkInventoryAI.Clear();
                    ConfigurationMgr.networkInventoryDS.Clear();
                    ConfigurationMgr.networkInventoryDRC.Clear();

                    try
                    {
                        
                        // Subscribed before QueryNetwork so no reply is missed. The finally below
                        // removes it even when discovery throws.
                        ConfigurationMgr.NodeDetected += new EventHandler(ConfigurationMgr_NodeDetected);

                        Kvaser.GetObject();
                        // Gives NewPacketArrival a handler, ConfigurationMgr.PacketEvent, before
                        // the replay loop calls the delegate directly.
                        this.NewPacketArrival += new GenericNetwork.eL3_rxpacketEventHandler(ConfigurationMgr.PacketEvent);
                        
                        PacketSniffer.GenericNetwork.testque.Clear();

                        // Code moved here from above to avoid race condition on GenericNetwork.testque
                        lumacan.QueryNetwork();
                        // The reply window starts once the query has been sent.
                        lastNodeIdReplyStopwatch.Reset();
                        lastNodeIdReplyStopwatch.Start();




                        // Polls once per second until more than 10000 ms have passed since the
                        // last node reply. Discovery therefore ends 10 to 11 seconds after the
                        // final reply. With no replies at all, it ends 10 to 11 seconds after the
                        // query.
                        do
                        {
                            if (lastNodeIdReplyStopwatch.ElapsedMilliseconds > 10000)
                            {
                                // stop the stop watch and break out
                                lastNodeIdReplyStopwatch.Stop();
                                break;
                            }
                            Thread.Sleep(1000);
                        }
                        while (1 == 1);
                        

                        // The Queue copy constructor takes the packets that are in testque at this
                        // moment. Packets arriving later are not replayed.
                        pktque = new Queue<PacketSniffer.GenericPacket>(PacketSniffer.GenericNetwork.testque);

                        // need these as to emulate the above while loop.  
                        foreach (PacketSniffer.GenericPacket pkt in pktque)
                        {
                            newPacketArrival(pkt);
                        }

                        // Joins every thread in ConfigurationMgr.workingThreads before the
                        // detected lists are read. The count is re-read on each pass, so threads
                        // added to the list while joining are also waited for.
                        for (int x = 0; x < ConfigurationMgr.workingThreads.Count; x++)
                        {
                            ConfigurationMgr.workingThreads[x].Join();
                        }
                    }
                    catch (Exception e)
                    {
                        // Discovery failed, so the error is logged and shown. Inside the Invoke,
                        // the processing flag is cleared before Close; otherwise the Closing
                        // handler would cancel that close. The return skips everything after
                        // discovery, and the outer finally still clears both flags.
                        Logger.LogMessage("Network inventory discovery exception..." + e.ToString());
                        this.Invoke((EventHandler)delegate(object o, EventArgs args)
                        {
                            MessageBox.Show(e.Message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                            ellipsisAnimationTimer.Enabled = false;
                            ConfigurationMgr.isNetworkInventoryProcessing = false;
                            Close();
                        });
                        return;
                    }
                    finally
                    {
                        ConfigurationMgr.NodeDetected -= new EventHandler(ConfigurationMgr_NodeDetected);
                    }

                    // The four device lists are merged so getDuplicateNodes sees every device type
                    // in one pass.
                    List<NetworkInventoryDevice> allInventoryNodes = new List<NetworkInventoryDevice>();

                    allInventoryNodes.AddRange(ConfigurationMgr.networkInventoryMPU);
                    allInventoryNodes.AddRange(ConfigurationMgr.networkInventoryAI);
                    allInventoryNodes.AddRange(ConfigurationMgr.networkInventoryDS);
                    allInventoryNodes.AddRange(ConfigurationMgr.networkInventoryDRC);

                    Logger.LogMessage("DRC SmartPack List Count : " + ConfigurationMgr.networkInventoryDRC.Count);

                    List<NetworkInventoryDevice> dupNodes = ConfigurationMgr.getDuplicateNodes(allInventoryNodes);

                    duplicateNodes.Clear();
                    // Collapses runs of equal addresses into one entry by comparing each node with
                    // the one just before it. For [1:5, 1:5, 2:7, 2:7] the result is [1:5, 2:7].
                    // Equal addresses that are not next to each other are all kept.
                    if (dupNodes.Count > 0)
                    {
                        NetworkInventoryDevice firstNode = null;
                        foreach (NetworkInventoryDevice eachNode in dupNodes)
                        {
                            if (firstNode != null)
                            {
                                if (eachNode.Subnet != firstNode.Subnet || eachNode.NodeId != firstNode.NodeId)
                                {
                                    duplicateNodes.Add(eachNode);
                                }
                            }
                            else
                            {
                                duplicateNodes.Add(eachNode);
                            }
                            firstNode = eachNode;
                        }
                    }

                    int dupNodesCount = duplicateNodes.Count;

                    // Any duplicate ends the run. The addresses are joined as 'subnet:node' with
                    // ', ', for example 'Duplicate nodes 1:5, 2:7 detected.'. The message is
                    // logged and shown, and the form is closed with the same flag-before-Close
                    // order as the discovery error path.
                    if (duplicateNodes.Count > 0)
                    {
                        string dupNodesMessage = duplicateNodes[0].Subnet + ":" + duplicateNodes[0].NodeId;
                        for (int i = 1; i < duplicateNodes.Count; i++)
                        {
                            dupNodesMessage = dupNodesMessage + ", " + duplicateNodes[i].Subnet + ":" + duplicateNodes[i].NodeId;

                        }
                        Logger.LogMessage("Duplicate nodes " + dupNodesMessage + " detected during Network Inventory.");
                        dupNodesMessage = "Duplicate nodes " + dupNodesMessage + " detected.";

                        this.Invoke((EventHandler)delegate(object o, EventArgs e)
                        {
                            MessageBox.Show(dupNodesMessage, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                            ellipsisAnimationTimer.Enabled = false;
                            ConfigurationMgr.isNetworkInventoryProcessing = false;
                            Close();
                        });
                        return;
                    }
                }

                // set up initial project PTM
                List<LumaCanAddress> detectedMpus = new List<LumaCanAddress>();
                // Passes the address of every detected MPU, in list order, to
                // ConfigurationMgr.setActiveMpuList.
                foreach (NetworkInventoryDevice networkInventoryDevice in ConfigurationMgr.networkInventoryMPU)
                {
                    LumaCanAddress address = new LumaCanAddress();
                    address.Subnet = networkInventoryDevice.Subnet;
                    address.NodeId = networkInventoryDevice.NodeId;
                    detectedMpus.Add(address);
                }

                ConfigurationMgr.setActiveMpuList(detectedMpus);

                #endregion

                #region Device Detection IDValidation Code

                // Runs only when not importing, the project has no PermanentTimeMaster, and at
                // least one MPU was found. The first MPU in the list gets DEVICETIMEMASTERPRIMARY
                // written as 1 at DSP 0, relay 100. Every other MPU gets 0 at the same place, so
                // the first listed MPU is the only one written as 1. Subnet and node values are
                // cast to byte, keeping only their low 8 bits.
                if (ConfigurationMgr.isImportProcessing == false && PCconfigToolApp.Entities.Project.Current.PermanentTimeMaster == null
                    && ConfigurationMgr.networkInventoryMPU.Count > 0)
                {
                    // Set the first node detected as the Primary and remove the other primaries.
                    byte subnet = (byte)ConfigurationMgr.networkInventoryMPU[0].Subnet;
                    byte nodeId = (byte)ConfigurationMgr.networkInventoryMPU[0].NodeId;

                    byte primaryDspNum = 0;
                    byte primaryRelayNum = 100;
                    LumaCANTranslate.SystemConfigDBSubProps primaryConfigVal = LumaCANTranslate.SystemConfigDBSubProps.DEVICETIMEMASTERPRIMARY;
                    CommunicationMgr.WriteDeviceConfigValue(subnet, nodeId, primaryDspNum, primaryRelayNum, primaryConfigVal, 1);
                    // initNetworkInventoryPTM holds the chosen address only while the MPU loop
                    // below runs. It is set back to null right after that loop.
                    ConfigurationMgr.initNetworkInventoryPTM = new LumaCanAddress();
                    ConfigurationMgr.initNetworkInventoryPTM.Subnet = ConfigurationMgr.networkInventoryMPU[0].Subnet;
                    ConfigurationMgr.initNetworkInventoryPTM.NodeId = ConfigurationMgr.networkInventoryMPU[0].NodeId;

                    for (int i = 1; i < ConfigurationMgr.networkInventoryMPU.Count; i++)
                    {
                        byte secondarySubnet = (byte)ConfigurationMgr.networkInventoryMPU[i].Subnet;
                        byte secondaryNodeId = (byte)ConfigurationMgr.networkInventoryMPU[i].NodeId;

                        byte secondaryDspNum = 0;
                        byte secondaryRelayNum = 100;
                        LumaCANTranslate.SystemConfigDBSubProps secondaryConfigVal = LumaCANTranslate.SystemConfigDBSubProps.DEVICETIMEMASTERPRIMARY;
                        CommunicationMgr.WriteDeviceConfigValue(secondarySubnet, secondaryNodeId, secondaryDspNum, secondaryRelayNum, secondaryConfigVal, 0);
                    }
                }
                #endregion

                #region MPU Validation Code
                // A RelayPanel entity is created for each MPU not seen before. Each new panel
                // calls SetAsPermanentTimeMaster while the project's PermanentTimeMaster is still
                // null. Every MPU, new or known, is then added to the tree, but only new ones
                // raise newNodesDetectedCount.
                foreach (NetworkInventoryDevice networkInventoryDevice in ConfigurationMgr.networkInventoryMPU)
                {
                        if (networkInventoryDevice.PreviouslyDetected == false)
                        {
                            RelayPanel relayPanel = RelayPanel.Create((byte)networkInventoryDevice.Subnet, (byte)networkInventoryDevice.NodeId, (byte)networkInventoryDevice.Size, (byte)networkInventoryDevice.MajorVersion, (byte)networkInventoryDevice.MinorVersion, (byte)networkInventoryDevice.MaintVersion, lumacan);

                            // Sets the first panel as the default PTM
                            if(PCconfigToolApp.Entities.Project.Current.PermanentTimeMaster== null)
                            {
                                relayPanel.SetAsPermanentTimeMaster();
                            }

                            // During an import with no imported time master yet, each new panel is
                            // asked for its DEVICETIMEMASTERPRIMARY value at DSP 0, relay 100. A
                            // one-byte reply of 1 makes that panel the imported time master. Any
                            // other reply leaves the next new panel to be asked.
                            if (ConfigurationMgr.isImportProcessing && PCconfigToolApp.Entities.Project.ImportedPermanentTimeMaster == null)
                            {

                                byte subnet = relayPanel.Subnet;
                                byte nodeId = relayPanel.NodeId;

                                byte[] timeMaster = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new byte[] { 0x00, 100 },
                                    LumaCANTranslate.SystemConfigDBSubProps.DEVICETIMEMASTERPRIMARY, lumacan);

                                if (timeMaster.Length == 1 && timeMaster[0] == 1)
                                {
                                    PCconfigToolApp.Entities.Project.ImportedPermanentTimeMaster = relayPanel;
                                    PCconfigToolApp.Entities.Project.ImportedPermanentTimeMaster.SetAsPermanentTimeMaster();
                                }
                            }

                            ConfigurationMgr.newNodesDetectedCount++;
                        }

                        ConfigurationMgr_MPUAdded(networkInventoryDevice.Subnet, networkInventoryDevice.NodeId, networkInventoryDevice.Size,
                            networkInventoryDevice.MajorVersion, networkInventoryDevice.MinorVersion, networkInventoryDevice.MaintVersion, networkInventoryDevice.RunningAppCode);
                }

                if (ConfigurationMgr.initNetworkInventoryPTM != null)
                {
                    ConfigurationMgr.initNetworkInventoryPTM = null;
                }
                #endregion

                #region AI Config Validation Code
                // AI boards follow the MPU pattern: entities are created only for boards not seen
                // before, and every board is added to the tree.
                foreach (NetworkInventoryDevice networkInventoryDevice in ConfigurationMgr.networkInventoryAI)
                {
                        if (networkInventoryDevice.PreviouslyDetected == false)
                        {
                            AIBoard aiBoard = AIBoard.Create((byte)networkInventoryDevice.Subnet, (byte)networkInventoryDevice.NodeId, (byte)networkInventoryDevice.Size, (byte)networkInventoryDevice.MajorVersion, (byte)networkInventoryDevice.MinorVersion, (byte)networkInventoryDevice.MaintVersion);
                            ConfigurationMgr.newNodesDetectedCount++;
                        }
                        ConfigurationMgr_AIBoardDetected(networkInventoryDevice.Subnet, networkInventoryDevice.NodeId, networkInventoryDevice.Size,
                            networkInventoryDevice.MajorVersion, networkInventoryDevice.MinorVersion, networkInventoryDevice.MaintVersion, networkInventoryDevice.RunningAppCode);
                }
                #endregion

                #region DS Config Validation Code
                // Digital switches follow the same pattern. Their tree text depends on Size, as
                // the switch handler shows.
                foreach (NetworkInventoryDevice networkInventoryDevice in ConfigurationMgr.networkInventoryDS)
                {
                    if (networkInventoryDevice.PreviouslyDetected == false)
                    {
                        DigitalSwitch digitalSwitch = DigitalSwitch.Create((byte)networkInventoryDevice.Subnet,
                            (byte)networkInventoryDevice.NodeId, (byte)networkInventoryDevice.Size, null, (byte)networkInventoryDevice.MajorVersion, (byte)networkInventoryDevice.MinorVersion, (byte)networkInventoryDevice.MaintVersion);
                        ConfigurationMgr.newNodesDetectedCount++;
                    }
                    ConfigurationMgr_DigitalSwitchDetected(networkInventoryDevice.Subnet, networkInventoryDevice.NodeId, networkInventoryDevice.Size,
                        networkInventoryDevice.MajorVersion, networkInventoryDevice.MinorVersion, networkInventoryDevice.MaintVersion, networkInventoryDevice.RunningAppCode);
                }
                #endregion

                #region DRC SmartPack Validation Code
                // Every DRC SmartPack, new or already known, gets DEVICEDRCBDOUTPUT written as 9
                // at DSP 0, relay 1 before its entity check. The animation text switches to the
                // DRC literal.
                foreach (NetworkInventoryDevice networkInventoryDevice in ConfigurationMgr.networkInventoryDRC)
                {
                    Logger.LogMessage("DRC SmartPack Detected");
                    // Setting Bypass Switch of the DRC SmartPack to Off.
                    CommunicationMgr.WriteDeviceConfigValue((byte)networkInventoryDevice.Subnet, (byte)networkInventoryDevice.NodeId, (byte)0, 1, LumaCANTranslate.SystemConfigDBSubProps.DEVICEDRCBDOUTPUT, (byte)9);

                    ellipsisAnimationString = "DRC SmartPack Detected";
                    if (networkInventoryDevice.PreviouslyDetected == false)
                    {
                        using (DRCSmartPack drcSmartPackDevice = DRCSmartPack.Create((byte)networkInventoryDevice.Subnet, (byte)networkInventoryDevice.NodeId, (byte)networkInventoryDevice.Size, null, 0, (byte)networkInventoryDevice.MajorVersion, (byte)networkInventoryDevice.MinorVersion, (byte)networkInventoryDevice.MaintVersion))
                        {
                        }
                        ConfigurationMgr.newNodesDetectedCount++;
                    }
                    ConfigurationMgr_DRCSmartPackDetected(networkInventoryDevice.Subnet, networkInventoryDevice.NodeId, networkInventoryDevice.Size,
                        networkInventoryDevice.MajorVersion, networkInventoryDevice.MinorVersion, networkInventoryDevice.MaintVersion, networkInventoryDevice.RunningAppCode);
                }
                #endregion

                #region Create RelayBoards from RelayPanels
                

                // Validate Network GUIDS
                List<RelayPanel> TMPactiveRelayPanels = RelayPanel.GetAllRelayPanels();
                // A stored panel is active only if an entry in ConfigurationMgr.allDetectedMpus
                // matches both its NodeId and its Subnet. The inner while stops at the first
                // match. Active panel sizes are added up for the counter, so matched panels of 16
                // and 8 ports give 24.
                List<RelayPanel> activeRelayPanels = new List<RelayPanel>();

                // check detected node to see if isActive is true, then add the relay
                // panel matching it to activerelaypanels collection
                totalRelaysToQueryCount = 0;
                for (int i = 0; i < TMPactiveRelayPanels.Count; i++)
                {
                    bool isActive = false;
                    int j = 0;
                    while (!isActive && j < ConfigurationMgr.allDetectedMpus.Count)
                    {
                        if (TMPactiveRelayPanels[i].NodeId == ConfigurationMgr.allDetectedMpus[j].NodeId &&
                            TMPactiveRelayPanels[i].Subnet == ConfigurationMgr.allDetectedMpus[j].Subnet)
                        {
                            isActive = true;
                        }
                        else
                        {
                            j++;
                        }
                    }
                    if (isActive)
                    {
                        activeRelayPanels.Add(TMPactiveRelayPanels[i]);
                        totalRelaysToQueryCount += TMPactiveRelayPanels[i].Size;
                    }
                }

                // GUIDs are checked only on active panels, before any prompt or channel work.
                ValidateNetworkGUIDS(activeRelayPanels);

                int nextAvailableChannelNumber = 0;

                bool isUpgradeBridgingWithCardProcessInvoked = false;
                // Only query this if the user has a bridging to bridging with cards process started

                if (activeRelayPanels.Count > 1 && ConfigurationMgr.isImportProcessing == false &&
                    ConfigurationMgr.isCreateProcessing == false &&
                    Project.Current != null && Project.isBridgingOrRoutingProject())
                {
                    // The bridging upgrade question is asked only for an open bridging or routing
                    // project with more than one active panel, outside the import and create
                    // flows. No is the default button. Yes also sets the project's temp-DB-changed
                    // flag when it is not already set.
                    DialogResult upgradeQueryResult = MessageBox.Show(ConfigResources.CompleteBridgingInventory
                        , string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

                    if (upgradeQueryResult == DialogResult.Yes)
                    {
                        isUpgradeBridgingWithCardProcessInvoked = true;
                        if (Project.Current != null && Project.Current.IsTempDBChanged == false && activeRelayPanels.Count > 0)
                        {
                            Project.UpdateTempDbChangedFlag(true);
                        }
                    }
                    else
                    {
                        isUpgradeBridgingWithCardProcessInvoked = false;
                    }
                }

                // Skipping is offered only when no upgrade was chosen and ConfigurationMgr reports
                // no relay panel changes, and never during import. Yes is the default; it sets
                // runRelayInventoryQuery to false, which bypasses the whole channel and port phase
                // below.
                bool isNetworkInventoryWithNoPanelChange = false;
                if (!isUpgradeBridgingWithCardProcessInvoked)
                    if(!ConfigurationMgr.areThereRelayPanelChanges())
                        isNetworkInventoryWithNoPanelChange = true;

                bool runRelayInventoryQuery = true;
                if (isNetworkInventoryWithNoPanelChange && !ConfigurationMgr.isImportProcessing)
                {
                    DialogResult result = MessageBox.Show("No Relay Panel additions or deletions.  Would you like to skip the querying of relays?"
                        , string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                    if (result == DialogResult.Yes)
                    {
                        runRelayInventoryQuery = false;
                    }
                }

                // MPUs and DRCs are merged and sorted by NodeId alone, ignoring subnet. OrderBy is
                // stable, so devices with equal node IDs keep the MPU-before-DRC order. This order
                // decides which device receives the next channel numbers.
                List<NetworkInventoryDevice> allNodesDetected = new List<NetworkInventoryDevice>();
                allNodesDetected.AddRange(ConfigurationMgr.networkInventoryMPU);
                allNodesDetected.AddRange(ConfigurationMgr.networkInventoryDRC);
                allNodesDetected = allNodesDetected.OrderBy(NetworkInventoryDevice => NetworkInventoryDevice.NodeId).ToList();

                // On import, each device's stored starting channel is read back first. Panels are
                // read at NODESTARTINGPORT (DSP 0, relay 100); SmartPacks are read at
                // PORTNODECHANNEL through the multicast-address overload. An empty reply is only
                // logged and leaves the stored value unchanged.
                if (ConfigurationMgr.isImportProcessing)
                {
                    Logger.LogMessage("Network Inventory During Import");

                    // Set the import inserted channel numbers here.
                    foreach (RelayPanel panel in activeRelayPanels)
                    {
                        byte subnet = panel.Subnet;
                        byte nodeId = panel.NodeId;

                        byte[] channelBytes = CommunicationMgr.QueryConfigDatabaseProperty(subnet, nodeId, new byte[] { (byte)0, 100 },
                            LumaCANTranslate.SystemConfigDBSubProps.NODESTARTINGPORT, lumacan);

                        //avoided error due to exception raised
                        if (channelBytes.Length == 0)
                        {
                            Logger.LogMessage("channelBytes.Length is zero and panel.startingChannelNumber is : " + panel.StartingChannelNumber);
                        }
                        else
                        {
                            // The reply goes through ReverseEndianBytes before
                            // BitConverter.ToInt16 reads its first two bytes as the channel. A
                            // panel starting at 49 with 16 ports is then saved as the range 49 to
                            // 64.
                            Int16 channelNumber = BitConverter.ToInt16(CommunicationMgr.ReverseEndianBytes(channelBytes), 0);

                            Logger.LogMessage(panel.Description + "StartingChannelNumber : " + channelNumber);
                            panel.SetStartingChannelNumber(channelNumber);

                            (new ChannelInfo()).SaveChannelNumber(panel.NodeId, panel.StartingChannelNumber, panel.StartingChannelNumber + panel.Size - 1);
                        }
                    }

                    List<DRCSmartPack> allSmartPacks = DRCSmartPack.GetAllSmartPacks();
                    foreach (DRCSmartPack drcSP in allSmartPacks)
                    {
                        byte[] channelBytes = CommunicationMgr.QueryConfigDatabaseProperty(CommunicationMgr.multicastAddress, drcSP.Subnet, drcSP.NodeId,
                            0x00, 1, LumaCANTranslate.SystemConfigDBSubProps.PORTNODECHANNEL, lumacan);
                        //AvoidErrorOnException if channelBytes Length is zero
                        if (channelBytes.Length == 0)
                        {
                            Logger.LogMessage("channelBytes.Length is zero and drcSP.ChannelNumber is : " + drcSP.PortChannelNumber);
                        }
                        else
                        {
                            Int16 channelNumber = BitConverter.ToInt16(CommunicationMgr.ReverseEndianBytes(channelBytes), 0);

                            Logger.LogMessage(drcSP.Description + "ChannelNumber : " + channelNumber);
                            drcSP.NetworkInventoryUpdate(channelNumber);
                        }
                    }
                }

                if (runRelayInventoryQuery)
                {
                    // Building Query try here...
                    if (!ConfigurationMgr.isImportProcessing)
                    {
                        // Switching the animation text through Invoke puts the tick into counter
                        // mode. Imports keep their current text.
                        this.Invoke((EventHandler)delegate(object o, EventArgs e)
                        {
                            ellipsisAnimationString = ConfigResources.QueryingRelays;
                        });
                    }

                    // lastChannelNumber tracks the highest channel given out so far in this pass.
                    // It starts from ChannelInfo's stored last number and moves up as panels and
                    // SmartPacks are placed.
                    int lastChannelNumber = ChannelInfo.GetLastChannelNumber();

                    // Query Relays for RelayPanels and RelayBoards
                    foreach (NetworkInventoryDevice networkInventoryDevice in allNodesDetected)
                    {
                        // Only the GreenMPU and GreenDRC types have cases; devices of any other
                        // type in the list are passed over.
                        switch ((LumaCANTranslate.LumaCANDeviceType)networkInventoryDevice.Type)
                        {
                            case LumaCANTranslate.LumaCANDeviceType.GreenMPU:
                                {
                                    foreach (RelayPanel panel in activeRelayPanels)
                                    {
                                        // Panels are matched to the device by NodeId only. A panel
                                        // on another subnet with the same node ID is also
                                        // processed for this device.
                                        if (networkInventoryDevice.NodeId == panel.NodeId)
                                        {
                                            // When doing network inventory for the upgrading with cards use case,
                                            // query the relay panel existing and never before detected, so the stored DB for the
                                            // relay card mdl numbers are there before the loop queries the relays.
                                            // This does not need to happen for an import because the import cals this function
                                            // lower and below where the relay query happens...it creates the relay mdl numbers
                                            // in the database before the relays queriedugh.
                                            if (isUpgradeBridgingWithCardProcessInvoked)
                                            {
                                                panel.Export();
                                                panel.ExportNetworkSettings();
                                            }

                                            // A panel with no stored channel range is placed after
                                            // the current last number. When lastChannelNumber is
                                            // above 1 it is increased first, so 64 gives a start
                                            // of 65. When it is 0 or 1, the panel starts at that
                                            // value unchanged.
                                            if (!PCconfigToolApp.Entities.ChannelInfo.IsChannelNumberAssigned(panel.NodeId))
                                            {
                                                if (lastChannelNumber > 1)
                                                {
                                                    lastChannelNumber++;
                                                }
                                                Logger.LogMessage("panel.startingChannelNumber : " + lastChannelNumber);
                                                panel.SetStartingChannelNumber(lastChannelNumber);
                                            }

                                            try
                                            {
                                                // BitConverter.GetBytes uses the host's byte order,
                                                // little-endian on typical Windows machines, so
                                                // index 1 is sent first as the high byte. A start of
                                                // 300 (0x012C) goes out as 0x01, 0x2C.
                                                // NODECHANGEDFLAG is then set to 1 and Export runs.
                                                // A lost message here is only logged, and the port
                                                // queries still run.
                                                byte[] start_Channel = BitConverter.GetBytes(panel.StartingChannelNumber);

                                                CommunicationMgr.WriteDeviceConfigValue(panel.Subnet, panel.NodeId, (byte)0x00, (byte)100, LumaCANTranslate.SystemConfigDBSubProps.NODESTARTINGPORT, start_Channel[1], start_Channel[0]);
                                                CommunicationMgr.WriteDeviceConfigValue(panel.Subnet, panel.NodeId, (byte)0x00, (byte)100, LumaCANTranslate.SystemConfigDBSubProps.NODECHANGEDFLAG, 1);

                                                // Refresh Relay Board MDL numbers
                                                panel.Export();
                                            }
                                            catch (LumaCANMessageLostException ex)
                                            {
                                                Logger.LogMessage("LC message was lost during network inventory...set panel starting channel number process.");
                                            }

                                            // Existing relays are keyed by port number. Port
                                            // numbers must be unique within a panel, because
                                            // Dictionary.Add rejects a repeated key.
                                            Dictionary<int, Relay> dbRelays = new Dictionary<int, Relay>();

                                            // load up the existing relays
                                            foreach (Relay relay in panel.Relays)
                                            {
                                                dbRelays.Add((int)relay.PortNumber, relay);
                                            }

                                            // A stored range whose width differs from the panel's
                                            // current Size marks a resized panel. A range of 49 to
                                            // 64 has width 16, so a panel now reporting 8 ports
                                            // counts as changed.
                                            bool isPanelSizeChanged = false;
                                            if (PCconfigToolApp.Entities.ChannelInfo.IsChannelNumberAssigned(panel.NodeId))
                                            {
                                                int[] assignedChannelRange = PCconfigToolApp.Entities.ChannelInfo.GetAssignedChannelRange(panel.NodeId);

                                                int actualSize = assignedChannelRange[1] - assignedChannelRange[0] + 1;
                                                int modifiedSize = panel.Size;

                                                isPanelSizeChanged = (actualSize == modifiedSize) ? false : true;
                                                Logger.LogMessage("isPanelSizeChanged : " + isPanelSizeChanged + "actualSize: " + actualSize + "modifiedSize: " + modifiedSize);
                                            }

                                            // A resized panel loses its stored range and is moved
                                            // to the end. If lastChannelNumber is above 0 it is
                                            // increased first (80 becomes 81); otherwise the panel
                                            // starts at 0. The new start is written to the device
                                            // and the new range saved.
                                            if (isPanelSizeChanged)
                                            {
                                                PCconfigToolApp.Entities.ChannelInfo.DeleteEntry(panel.NodeId);

                                                Logger.LogMessage("if panel.StartingChannelNumber is zero, startingChannelNumber : " + lastChannelNumber);

                                                if (lastChannelNumber > 0)
                                                {
                                                    lastChannelNumber++;
                                                    panel.SetStartingChannelNumber(lastChannelNumber);
                                                }
                                                    
                                                else
                                                {
                                                    panel.SetStartingChannelNumber(lastChannelNumber);   
                                                }

                                                panel.SetStartingChannelNumber(lastChannelNumber);

                                                try
                                                {
                                                    // Sends the new start high byte first, as in the
                                                    // earlier write, and sets NODECHANGEDFLAG. A lost
                                                    // message is only logged.
                                                    byte[] start_Channel = BitConverter.GetBytes(lastChannelNumber);

                                                    CommunicationMgr.WriteDeviceConfigValue(panel.Subnet, panel.NodeId, (byte)0x00, (byte)100, LumaCANTranslate.SystemConfigDBSubProps.NODESTARTINGPORT, start_Channel[1], start_Channel[0]);
                                                    CommunicationMgr.WriteDeviceConfigValue(panel.Subnet, panel.NodeId, (byte)0x00, (byte)100, LumaCANTranslate.SystemConfigDBSubProps.NODECHANGEDFLAG, 1);
                                                }
                                                catch (LumaCANMessageLostException ex)
                                                {
                                                    Logger.LogMessage("LC message was lost during network inventory...set panel starting channel number process.");
                                                }

                                                ChannelInfo ch = new ChannelInfo();
                                                // The saved end is lastChannelNumber + Size - 1, so
                                                // a 16-port panel placed at 49 records 49..64. Later
                                                // panels are placed past this end.
                                                lastChannelNumber = lastChannelNumber + panel.Size - 1;
                                                ch.SaveChannelNumber(panel.NodeId, panel.StartingChannelNumber, lastChannelNumber);
                                            }

                                            // Program.IsRelayQueryGoing is true while this panel's
                                            // ports are queried. Ports run from 1 up to and
                                            // including Size.
                                            Program.IsRelayQueryGoing = true;
                                            for (int portNumber = 1; portNumber <= panel.Size; portNumber++)
                                            {
                                                byte[] typeBytes;
                                                try
                                                {
                                                    // Each port gets two queries whose payloads differ
                                                    // only in the last byte. Byte 3 is used for the
                                                    // type, taken from the first reply byte (0 for an
                                                    // empty reply); byte 5 is used for the version
                                                    // bytes. relaysQueriedCount goes up only when the
                                                    // type query returns.
                                                    typeBytes = CommunicationMgr.QueryProp(panel.Subnet, panel.NodeId, LumaCanPacket.t_cmd.LCCMD_QUERYSYSDBMGMTPROP, new byte[]
                                                                                                                            {
                                                                                                                                7, 0xFF, 0xFC, 0x00, panel.NodeId,
                                                                                                                                0x00, (byte)portNumber, 3
                                                                                                                            }, lumacan);
                                                    relaysQueriedCount++;
                                                }
                                                catch (LumaCANMessageLostException ex)
                                                {
                                                    // A lost type reply counts as no answer. A relay
                                                    // stored for this port is then deleted by the last
                                                    // branch of the port loop.
                                                    typeBytes = null;
                                                    Logger.LogMessage("LC message was lost during network inventory...relay type querying process.");
                                                }

                                                if (typeBytes != null)
                                                {
                                                    byte type = 0;
                                                    if (typeBytes.Length > 0)
                                                    {
                                                        type = typeBytes[0];
                                                    }

                                                    byte[] configBytes;
                                                    try
                                                    {
                                                        configBytes = CommunicationMgr.QueryProp(panel.Subnet, panel.NodeId, LumaCanPacket.t_cmd.LCCMD_QUERYSYSDBMGMTPROP, new byte[]
                                                                                                                {
                                                                                                                    7, 0xFF, 0xFC, 0x00, panel.NodeId,
                                                                                                                    0x00, (byte)portNumber, 5
                                                                                                                }, lumacan);
                                                    }
                                                    catch (LumaCANMessageLostException ex)
                                                    {
                                                        configBytes = null;
                                                        Logger.LogMessage("LC message was lost during network inventory...relay type querying process.");
                                                    }
                                                    // Version bytes are read by reply length. Two bytes
                                                    // give [major, minor]. Three bytes skip the first,
                                                    // so [1, 2, 3] gives major 2, minor 3. A single byte
                                                    // is used for both. Any other length, or no reply,
                                                    // leaves 0 and 0.
                                                    byte majorVer = 0, minorVer = 0;
                                                    if (configBytes != null)
                                                    {
                                                        if (configBytes.Length == 2)
                                                        {
                                                            majorVer = configBytes[0];
                                                            minorVer = configBytes[1];
                                                        }
                                                        else if (configBytes.Length == 3)
                                                        {
                                                            majorVer = configBytes[1];
                                                            minorVer = configBytes[2];
                                                        }
                                                        else if (configBytes.Length == 1)
                                                        {
                                                            majorVer = configBytes[0];
                                                            minorVer = configBytes[0];
                                                        }
                                                    }

                                                    // A port counts as occupied when its type, major or
                                                    // minor is non-zero. All three at zero counts as an
                                                    // empty port and deletes any relay stored for it.
                                                    if ((type != 0 || majorVer != 0 || minorVer != 0))
                                                    {
                                                        if (dbRelays.ContainsKey(portNumber))
                                                        {
                                                            // isUpdated records whether the stored relay
                                                            // changed, so a non-upgrade run re-sends that
                                                            // relay's settings to the device.
                                                            bool isUpdated = false;
                                                            // The stored relay channel is compared against
                                                            // StartingChannelNumber, and the area update passes
                                                            // the same start plus the port offset.
                                                            if (dbRelays[portNumber].Channel != panel.StartingChannelNumber + portNumber - 1)
                                                            {
                                                                // Only when the channel moved does the area holding
                                                                // this relay get the new channel. Start 49 and port
                                                                // 3 give 51. A relay in no area skips this step.
                                                                Area areaInRelayPanel = Area.GetAreaRelayAssignedTo(dbRelays[portNumber]);
                                                                if (areaInRelayPanel != null)
                                                                {
                                                                    CommunicationMgr.UpdateAreaChannel((Int16)areaInRelayPanel.Id, areaInRelayPanel.EntryNumber,
                                                                        Convert.ToInt16(panel.StartingChannelNumber + portNumber - 1));
                                                                }
                                                            }
                                                            // Any difference in channel, type, major or minor
                                                            // version rewrites the stored relay through
                                                            // NetworkInventoryUpdate.
                                                            if (dbRelays[portNumber].Channel != panel.StartingChannelNumber + portNumber - 1 ||
                                                                dbRelays[portNumber].Type != type ||
                                                                dbRelays[portNumber].FirmwareVersionMajor != majorVer ||
                                                                dbRelays[portNumber].FirmwareVersionMinor != minorVer)
                                                            {
                                                                dbRelays[portNumber].NetworkInventoryUpdate(panel.StartingChannelNumber + portNumber - 1, type, majorVer, minorVer);
                                                                isUpdated = true;
                                                            }
                                                            // In an upgrade run every existing relay is
                                                            // exported, whether or not it changed. Otherwise
                                                            // only changed relays get DEVICEDRCBDOUTPUT 10 and
                                                            // their DEVICETYPE written at their own port.
                                                            if (isUpgradeBridgingWithCardProcessInvoked)
                                                            {
                                                                dbRelays[portNumber].Export();
                                                            }
                                                            // Need to re-export active relay boards since cards may have been inserted out of the order they were in the project.
                                                            if (!isUpgradeBridgingWithCardProcessInvoked && isUpdated)
                                                            {
                                                                CommunicationMgr.WriteDeviceConfigValue(dbRelays[portNumber].Subnet, dbRelays[portNumber].NodeId, 0, dbRelays[portNumber].PortNumber, LumaCANTranslate.SystemConfigDBSubProps.DEVICEDRCBDOUTPUT, 10);
                                                                CommunicationMgr.WriteDeviceConfigValue(dbRelays[portNumber].Subnet, dbRelays[portNumber].NodeId, 0, dbRelays[portNumber].PortNumber, LumaCANTranslate.SystemConfigDBSubProps.DEVICETYPE, dbRelays[portNumber].Type);
                                                            }                                                            
                                                        }
                                                        else
                                                        {
                                                            try
                                                            {
                                                                // A new relay receives the panel's
                                                                // StartingChannelNumber, its port number, type and
                                                                // version. A lost message during creation is only
                                                                // logged, and the loop moves on to the next port.
                                                                Relay.Create(panel.Id, panel.Subnet, panel.NodeId, portNumber, panel.StartingChannelNumber, type, majorVer, minorVer);
                                                            }
                                                            catch (LumaCANMessageLostException ex)
                                                            {
                                                                Logger.LogMessage("LC message was lost during network inventory...relay create process.");
                                                            }
                                                        }
                                                    }
                                                    else if (dbRelays.ContainsKey(portNumber))
                                                    {
                                                        dbRelays[portNumber].Delete();
                                                    }
                                                }
                                                else if (dbRelays.ContainsKey(portNumber))
                                                {
                                                    dbRelays[portNumber].Delete();
                                                }
                                              
                                            }
                                            Program.IsRelayQueryGoing = false;

                                            // A panel that still has no stored range after the
                                            // port pass has its range saved now. Start 65 with 16
                                            // ports sets lastChannelNumber to 80 and saves 65 to
                                            // 80. nextAvailableChannelNumber then becomes one past
                                            // ChannelInfo's last number.
                                            if (!PCconfigToolApp.Entities.ChannelInfo.IsChannelNumberAssigned(panel.NodeId))
                                            {
                                                lastChannelNumber = lastChannelNumber + panel.Size - 1;

                                                ChannelInfo ch = new ChannelInfo();
                                                ch.SaveChannelNumber(panel.NodeId, panel.StartingChannelNumber, lastChannelNumber);

                                                nextAvailableChannelNumber = ChannelInfo.GetLastChannelNumber() + 1;

                                                Logger.LogMessage("NextAvailableChannelNumber:" + nextAvailableChannelNumber);
                                            }
                                        }
                                    }
                                    break;
                                }
                            case LumaCANTranslate.LumaCANDeviceType.GreenDRC:
                                {
                                    // SmartPacks are matched by NodeId only. One with no stored
                                    // channel takes the next number: a last number of 80 gives 81,
                                    // while 0 stays 0.
                                    List<DRCSmartPack> allSmartPacks = DRCSmartPack.GetAllSmartPacks();
                                    foreach (DRCSmartPack drcSP in allSmartPacks)
                                    {
                                        if (networkInventoryDevice.NodeId == drcSP.NodeId)
                                        {
                                            if (!PCconfigToolApp.Entities.ChannelInfo.IsChannelNumberAssigned(drcSP.NodeId))
                                            {
                                                nextAvailableChannelNumber = ChannelInfo.GetLastChannelNumber();
                                                nextAvailableChannelNumber = nextAvailableChannelNumber > 0 ? nextAvailableChannelNumber + 1 : nextAvailableChannelNumber;
                                                drcSP.NetworkInventoryUpdate(nextAvailableChannelNumber);
                                            }
                                            Logger.LogMessage("Creating DRCRelay");
                                            // manyrelays is set when at least one DRCRelay already
                                            // exists for the pack. Existing relays move to the
                                            // pack's PortChannelNumber minus 1. When none exist,
                                            // one is created at that channel and saved unless an
                                            // import is running.
                                            bool manyrelays = false;
                                            List<DRCRelay> lstdrc = DRCRelay.GetRelaysFromDRCSmartPack(drcSP.Id);
                                            foreach (DRCRelay drcRelay in lstdrc)
                                            {
                                                manyrelays = true;
                                                drcRelay.NetworkInventoryUpdate(drcSP.PortChannelNumber - 1);
                                                nextAvailableChannelNumber = ChannelInfo.GetLastChannelNumber() + 1;
                                            }
                                            if (!manyrelays)
                                            {
                                                DRCRelay drcRelay = DRCRelay.CREATE(drcSP.Id, drcSP.Subnet, drcSP.NodeId, drcSP.PortChannelNumber - 1);
                                                drcRelay.NetworkInventoryUpdate(drcSP.PortChannelNumber - 1);
                                                if (!ConfigurationMgr.isImportProcessing)
                                                {
                                                    drcRelay.Save();
                                                }
                                                nextAvailableChannelNumber = ChannelInfo.GetLastChannelNumber() + 1;
                                            }

                                            // Refreshes lastChannelNumber from ChannelInfo so
                                            // later panels are placed after the pack's channels. A
                                            // stored 0 is turned into 1.
                                            lastChannelNumber = ChannelInfo.GetLastChannelNumber() == 0 ? 1 : ChannelInfo.GetLastChannelNumber();
                                        }
                                        
                                    }

                                    break;
                                }
                        }
                    }
                }

                // If user has clicked yes to upgrade process when bridging, we need to send the cat 2 (65) prop to remove the insertion bits.
                if (isUpgradeBridgingWithCardProcessInvoked)
                {
                    // Update all AIBoard in the database
                    List<AIBoard> activeAIBoards = AIBoard.GetAllAIBoards();

                    // In an upgrade run every AI board and every digital switch, with all its
                    // buttons, is exported, not only those on active panels.
                    foreach (AIBoard actAiBoard in activeAIBoards)
                    {
                        actAiBoard.Export();
                    }

                    // Update all DSBoard in the database
                    List<DigitalSwitch> activeDigitalSwitches = DigitalSwitch.GetAllDigitalSwitches();

                    foreach (DigitalSwitch actDs in activeDigitalSwitches)
                    {
                        actDs.Export();
                        foreach(SwitchButton swi in actDs.Buttons)
                        {
                            SwitchButton.Export(swi);
                        }
                    }

                    // If we are doing a clock sync, that means, we are overriding new node added to the network
                    // with the new system time, thus the on times may shift if alot happen.
                    PInvokeLayer.PInvokeAPI.SYSTEMTIME newTime = new PInvokeLayer.PInvokeAPI.SYSTEMTIME();
                    // Only the date part of the PC's local time is kept. A selected city replaces
                    // it with the SRSSDate of the first city whose CityId matches.
                    PInvokeLayer.PInvokeAPI.GetLocalTime(ref newTime);
                    DateTime pcDate = new DateTime((int)newTime.WYear, (int)newTime.WMonth, (int)newTime.WDay);

                    if (Project.Current.SelectedCity != 0)
                    {
                        List<City> cities = City.GetAllCities();
                        foreach (City city in cities)
                        {
                            if (Project.Current.SelectedCity == city.CityId)
                            {
                                pcDate = city.SRSSDate;
                                break;
                            }
                        }
                    }

                    PCconfigToolApp.Entities.TimeZone currTimeZone = PCconfigToolApp.Entities.Project.Current.TimeZone;

                    // Work out the MPU style GMT Offset.
                    int totalOffsetHrs; int totalOffsetMins;
                    // Converts the time zone's Bias into the hour and minute pair that is sent
                    // below as a two-byte offset. Both values are cast to byte.
                    ClockUC.GetTimezoneOffsetMPUValues(currTimeZone.Bias, out totalOffsetHrs, out totalOffsetMins);

                    // Save to TP globals and DB values.
                    CommunicationMgr.SetProjectClockInfo(Project.Current.SelectedCity, Project.Current.Latitude, (byte)Project.Current.sunriseTime.Hour,
                        (byte)Project.Current.sunriseTime.Minute, (byte)Project.Current.sunsetTime.Hour, (byte)Project.Current.sunsetTime.Minute,
                        pcDate, true, new byte[] { (byte)totalOffsetHrs, (byte)totalOffsetMins }, currTimeZone, Project.Current.Is24HourClockUsed ? (byte)1 : (byte)0, Project.Current.IsDSTUsed ? (byte)1 : (byte)0);
                }
                #endregion

                // The completion UI runs only outside import. The timer stops, the label shows
                // completion, detected and stored nodes are synced, and the counts are shown as
                // total, new and deleted with their resource words. Continue is then shown and
                // focused.
                if (!ConfigurationMgr.isImportProcessing)
                {
                    this.Invoke((EventHandler)delegate(object o, EventArgs e)
                    {
                        ellipsisAnimationTimer.Enabled = false;
                        lblNetworkInventoryStatus.Text = ConfigResources.InventoryComplete;
                        ConfigurationMgr.SyncDetectedAndStoredNodes(true);
                        MessageBox.Show(ConfigurationMgr.totalNodesDetectedCount + " " + ConfigResources.NodesDetected + ". " + ConfigurationMgr.newNodesDetectedCount + " " + CommonResources.New + ", " + ConfigurationMgr.nodesDeletedCount + " " + CommonResources.Deleted);
                        btnContinue.Visible = true;
                        btnContinue.Focus();
                    });
                }

                Logger.LogMessage("Network Inventory completed");
            }
            catch (LumaCANMessageLostException luexc)
            {
                // A lost message not caught by an inner catch ends the run here. The error text
                // comes from ConfigurationMgr.GetLumaCanErrorMessage, and Continue is shown so the
                // user can leave the form.
                Logger.LogMessage("Dude I lost a LumaCAN Msg" + luexc.ToString());
                panelIndeterminateProgress.Visible = false;
                this.Invoke((EventHandler)delegate(object o, EventArgs e)
                {
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    btnContinue.Visible = true;
                    btnContinue.Focus();
                });
            }
            finally
            {
                // Runs on every exit from the try, including the early returns, so the Closing
                // handler stops cancelling closes and network acks are turned back on.
                ConfigurationMgr.isNetworkInventoryProcessing = false;
                PrinoNo.NetworkInteraction.turnOffNetworkAcks = false;
            }         
        }
        
        /// <summary>
        /// Close runs first. When a project is being created and at least one MPU was found,
        /// SystemDefaultsForm opens next through openNewForm with its Cancel button disabled.
        /// </summary>
        private void BtnContinue_Click(object sender, EventArgs e)
        {
            Close();
            
            if (ConfigurationMgr.isCreateProcessing && ConfigurationMgr.networkInventoryMPU.Count > 0)
            {
                SystemDefaultsForm systemDefaults = new SystemDefaultsForm();
                systemDefaults.btnCancel.Enabled = false;
                openNewForm(this, systemDefaults);
            }
        }

        /// <summary>
        /// Closing is held back while the worker is still running; otherwise both flags are
        /// cleared again on close.
        /// </summary>
        private void NetworkInventoryForm_Closing(object sender, CancelEventArgs e)
        {
            if (ConfigurationMgr.isNetworkInventoryProcessing)
            {
                e.Cancel = true;
                return;
            }
            ConfigurationMgr.isNetworkInventoryProcessing = false;
            PrinoNo.NetworkInteraction.turnOffNetworkAcks = false;
        }

        /// <summary>
        /// Disposes the current components container, which Load replaced and handed to the network
        /// object when it was first created, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer layout. The status label starts hidden until Load shows it, Continue's text is
        /// replaced from resources in the constructor, and the Load and Closing handlers are
        /// attached here. pictureBoxLogo is a base-form control whose child index is set together
        /// with this form's controls.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnContinue = new System.Windows.Forms.Button();
            this.treeViewInventory = new System.Windows.Forms.TreeView();
            this.lblNetworkInventoryStatus = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // btnContinue
            // 
            this.btnContinue.Location = new System.Drawing.Point(254, 462);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new System.Drawing.Size(72, 20);
            this.btnContinue.TabIndex = 8;
            this.btnContinue.Text = "Continue";
            this.btnContinue.Click += new System.EventHandler(this.BtnContinue_Click);
            // 
            // treeViewInventory
            // 
            this.treeViewInventory.Location = new System.Drawing.Point(137, 240);
            this.treeViewInventory.Name = "treeViewInventory";
            this.treeViewInventory.Size = new System.Drawing.Size(310, 200);
            this.treeViewInventory.TabIndex = 7;
            // 
            // lblNetworkInventoryStatus
            // 
            this.lblNetworkInventoryStatus.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblNetworkInventoryStatus.Location = new System.Drawing.Point(161, 201);
            this.lblNetworkInventoryStatus.Name = "lblNetworkInventoryStatus";
            this.lblNetworkInventoryStatus.Size = new System.Drawing.Size(262, 20);
            this.lblNetworkInventoryStatus.TabIndex = 9;
            this.lblNetworkInventoryStatus.Text = "Inventory Processing......Please Wait";
            this.lblNetworkInventoryStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblNetworkInventoryStatus.Visible = false;
            // 
            // NetworkInventoryForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = false;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.treeViewInventory);
            this.Controls.Add(this.btnContinue);
            this.Controls.Add(this.lblNetworkInventoryStatus);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NetworkInventoryForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.TopMost = false;
            this.Load += new System.EventHandler(this.NetworkInventory_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.NetworkInventoryForm_Closing);
            this.Controls.SetChildIndex(this.lblNetworkInventoryStatus, 0);
            this.Controls.SetChildIndex(this.btnContinue, 0);
            this.Controls.SetChildIndex(this.treeViewInventory, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
