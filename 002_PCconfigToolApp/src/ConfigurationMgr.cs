/*
 * Holds static state for finding nodes on a LumaCAN network and reconciling them with the relay
 * panels, AI boards, digital switches and DRC SmartPacks stored in the project. It also offers
 * password hashing, relay checks and dropdown item lists. Discovery fills size-bucketed detected
 * lists in one of two ways: discoverNodes replays captured reply packets into local handlers, and
 * the Process...NodeReply methods record replies while isNetworkInventoryProcessing is set.
 * clearPreviousConfig buckets stored devices the same way, and the two Sync methods compare both
 * sides by subnet and node ID to build to-delete and to-add lists. So clearPreviousConfig and a
 * discovery must run before those lists are read, and Reset clears detected results between runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using PrinoNo;
using System.Text.RegularExpressions;
using System.Collections;
using System.Security.Cryptography;
using PCconfigToolApp.UI;
using StringResources = PCconfigToolApp.UI.StringResources;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Configuring.Areas;
using PacketSniffer;
using System.Collections.Concurrent;
using PCconfigToolApp.UI.Base;


namespace PCconfigToolApp
{      /// <summary>
    /// Provides the ability to manage configurations.
    /// </summary>
    public static class ConfigurationMgr
    {
        /// <summary>
        /// Lockout for multiple threads to avoid accidental instandiation of objects ConfigurationMgr
        /// </summary>
        public static bool isCreateProcessing = false;

        /// <summary>
        /// Lockout for multiple threads to avoid the search network process
        /// </summary>
        public static bool isNetworkInventoryProcessing = false;

        /// <summary>
        /// Lockout for multiple threads to avoid the save and load process
        /// </summary>
        public static bool isSavingConfiguration = false;

        /// <summary>
        /// Lockout for multiple threads to avoid duplicate import process
        /// </summary>
        public static bool isImportProcessing = false;

        /// <summary>
        /// Lockout for multiple threads to avoid duplicate export process
        /// </summary>
        public static bool isExportProcessing = false;

        /// <summary>
        /// Stores the list of detected network node IDs.
        /// </summary>
        private static List<LumaCanAddress> detectedMpus_8Port = new List<LumaCanAddress>();
        /// <summary>
        /// Each detected-MPU list holds the addresses whose replies carried the matching size
        /// subtype. The discoverNodes handlers and ProcessMPUNodeReply append to them, Reset
        /// empties them, and both Sync methods compare them with the stored panels of the same
        /// size.
        /// </summary>
        private static List<LumaCanAddress> detectedMpus_16Port = new List<LumaCanAddress>();
        private static List<LumaCanAddress> detectedMpus_32Port = new List<LumaCanAddress>();
        private static List<LumaCanAddress> detectedMpus_48Port = new List<LumaCanAddress>();
        /// <summary>
        /// Every detected MPU in reply order, whatever its size. discoverNodes copies it into a
        /// fresh list for setActiveMpuList, so later clears of this list do not empty the active
        /// list.
        /// </summary>
        public static List<LumaCanAddress> allDetectedMpus = new List<LumaCanAddress>();

        public const short MaxAreas = 2048;
        public const byte MaxAreaRelays = 32;
        public const byte MaxAreaDevices = 16;
        public const byte MaxDeviceRelays = 8;
        public const byte MaxDeviceGroups = 1;

        /// <summary>
        /// The dimming relay types, numbered after the types GetRelayTypeDescription names.
        /// </summary>
        public enum relayType : byte
        {
            /// <summary>
            /// With DimmmingDigital at 25, the following members take 26, 27 and 28 by the usual
            /// enum increment.
            /// </summary>
            DimmmingDigital = 25,
            DimmingRelayDigital_1_to_10Volt,
            DefaultToDimmingGreenPower,
            DefaultToDimmingGreenGlobes
        }

        /// <summary>
        /// Progress counters. The Process...NodeReply methods raise totalNodesDetectedCount, the
        /// confirmed delete path of SyncDetectedAndStoredNodes raises nodesDeletedCount, and Reset
        /// zeroes all three.
        /// </summary>
        public static int totalNodesDetectedCount = 0;
        public static int newNodesDetectedCount = 0;
        public static int nodesDeletedCount = 0;

        /// <summary>
        /// Threads currently inside a Process...NodeReply body; each adds itself on entry and
        /// removes itself before leaving, both while holding objSyncLock.
        /// </summary>
        public static List<Thread> workingThreads = new List<Thread>();
        /// <summary>
        /// Serializes the Process...NodeReply methods so their appends to the shared lists and
        /// counters do not interleave.
        /// </summary>
        private static object objSyncLock = new object();
        /// <summary>
        /// Held for the whole of discoverNodes, so two discoveries cannot clear and fill the shared
        /// detected lists at the same time.
        /// </summary>
        public static object discoverSubnetDevicesLock = new object();
        /// <summary>
        /// Network used for discovery and relay queries; setCurrentPTM takes it from
        /// PCconfigToolBaseForm when it is still null.
        /// </summary>
        public static LumaCanNetwork lumacan = null;
        /// <summary>
        /// Backing delegate for NewPacketArrival. discoverNodes calls it directly to replay
        /// captured packets, which reaches PacketEvent while that method is subscribed.
        /// </summary>
        private static GenericNetwork.eL3_rxpacketEventHandler _NewPacketArrival = null;
        /// <summary>
        /// Snapshot of GenericNetwork.testque taken by the last discoverNodes attempt after its
        /// wait ends.
        /// </summary>
        public static Queue<GenericPacket> pktque;

        //Network Inventory Lists for Duplicate application check
        public static List<NetworkInventoryDevice> networkInventoryMPU = new List<NetworkInventoryDevice>();
        /// <summary>
        /// The Process...NodeReply methods append one NetworkInventoryDevice per reply, holding the
        /// versions, the size and whether the address was already stored; Reset does not clear
        /// these lists.
        /// </summary>
        public static List<NetworkInventoryDevice> networkInventoryAI = new List<NetworkInventoryDevice>();
        public static List<NetworkInventoryDevice> networkInventoryDS = new List<NetworkInventoryDevice>();
        public static List<NetworkInventoryDevice> networkInventoryDRC = new List<NetworkInventoryDevice>();

        /// <summary>
        /// Fires on receipt of a response from a designated device.
        /// </summary>
        public static event GenericNetwork.eL3_rxpacketEventHandler NewPacketArrival
        {
            // Synchronized on a static accessor locks on the ConfigurationMgr type object, so
            // adding and removing handlers for all of these events shares one lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _NewPacketArrival += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _NewPacketArrival -= value;
            }
        }

        #region EnglishMappings

        /// <summary>
        /// Nineteen short labels; index 0 is empty and each other entry ends with a trailing space.
        /// </summary>
        public static string[] EnglishDeviceTypeDesc =
        {
                "",
                "OS ",
                "OL Photo ",
                "CL Photo ",
                "TP Photo ",
                "MCont LV ",
                "Maint LV ",
                "OnOff LV ",
                "On LV ",
                "Bright LV ",
                "Dim LV ",
                "Off LV ",
                "Moment DS ",
                "On at Target ",
                "Bright DS ",
                "Dim DS ",
                "Off DS ",
                "Key SW ",
                "LS Trigger "
            };
        #endregion

        #region Event Def and Handlers
        /// <summary>
        /// Defines the DeviceDetected event handler.
        /// </summary>
        public delegate void DeviceDetectedHandler(int subnet, int nodeId, int size, int majorVer, int minorVer, int maintVer, int runningAppCode);
        /// <summary>
        /// Backing delegates for the detection events; NetInteraction_NodeReplied invokes them
        /// directly when isNetworkInventoryProcessing is false.
        /// </summary>
        private static DeviceDetectedHandler _MPUDetected = null;
        private static DeviceDetectedHandler _AIBoardDetected = null;
        private static DeviceDetectedHandler _DigitalSwitchDetected = null;
        private static DeviceDetectedHandler _DRCSmartPackDetected = null;
        /// <summary>
        /// Fires when a MPU responds to an address query.
        /// </summary>
        public static event DeviceDetectedHandler MPUDetected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _MPUDetected += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _MPUDetected -= value;
            }
        }
        /// <summary>
        /// Fires when an AI Board responds to an address query.
        /// </summary>
        public static event DeviceDetectedHandler AIBoardDetected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _AIBoardDetected += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _AIBoardDetected -= value;
            }
        }
        /// <summary>
        /// Fires when a DS responds to an address query.
        /// </summary>
        public static event DeviceDetectedHandler DigitalSwitchDetected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _DigitalSwitchDetected += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _DigitalSwitchDetected -= value;
            }
        }
        /// <summary>
        /// Fires when a DRC SmartPack responds to an address query.
        /// </summary>
        public static event DeviceDetectedHandler DRCSmartPackDetected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _DRCSmartPackDetected += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _DRCSmartPackDetected -= value;
            }
        }

        /// <summary>
        /// Backing delegate for NodeDetected; the Process...NodeReply methods raise it with a null
        /// sender after counting each node, while still holding objSyncLock.
        /// </summary>
        private static EventHandler _NodeDetected = null;
        /// <summary>
        /// Fires when a node responds to a network inventory.
        /// </summary>
        public static event EventHandler NodeDetected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _NodeDetected += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _NodeDetected -= value;
            }
        }
        #endregion Event Def and Handlers

        /// <summary>
        /// Stores keys for old relay panels in current project
        /// </summary>
        private static Dictionary<LumaCanAddress, RelayPanel> previouslyStoredMpus_8Port = new Dictionary<LumaCanAddress, RelayPanel>();
        /// <summary>
        /// Filled by clearPreviousConfig from the stored panels, one dictionary per size, keyed by
        /// a new address built from each panel's subnet and node ID. The Sync methods and
        /// ProcessMPUNodeReply search only the keys of the matching size.
        /// </summary>
        private static Dictionary<LumaCanAddress, RelayPanel> previouslyStoredMpus_16Port = new Dictionary<LumaCanAddress, RelayPanel>();
        private static Dictionary<LumaCanAddress, RelayPanel> previouslyStoredMpus_32Port = new Dictionary<LumaCanAddress, RelayPanel>();
        private static Dictionary<LumaCanAddress, RelayPanel> previouslyStoredMpus_48Port = new Dictionary<LumaCanAddress, RelayPanel>();

        /// <summary>
        /// Stores keys for detected AI Boards
        /// </summary>
        private static List<LumaCanAddress> detectedAIBoards_8Port = new List<LumaCanAddress>();
        /// <summary>
        /// Filled from AI board replies by subtype; Reset clears them.
        /// </summary>
        private static List<LumaCanAddress> detectedAIBoards_16Port = new List<LumaCanAddress>();

        /// <summary>
        /// Stores keys for old AI Boards in current project
        /// </summary>
        private static Dictionary<LumaCanAddress, AIBoard> previouslyStoredAIBoards_8Port = new Dictionary<LumaCanAddress, AIBoard>();
        /// <summary>
        /// Stored AI boards of size 8 and 16 from clearPreviousConfig; boards of any other size are
        /// placed in neither dictionary.
        /// </summary>
        private static Dictionary<LumaCanAddress, AIBoard> previouslyStoredAIBoards_16Port = new Dictionary<LumaCanAddress, AIBoard>();

        /// <summary>
        /// Stores keys for detected Digital Switches
        /// </summary>
        private static List<LumaCanAddress> detectedDigitalSwitches_1Button = new List<LumaCanAddress>();
        /// <summary>
        /// Detected digital switches are bucketed by reply subtype, and the stored ones by the Size
        /// values 1, 2, 4, 3 and 8 in the same bucket order. A stored switch therefore matches a
        /// detected one only when its subtype leads to the same bucket.
        /// </summary>
        private static List<LumaCanAddress> detectedDigitalSwitches_2Button = new List<LumaCanAddress>();
        private static List<LumaCanAddress> detectedDigitalSwitches_4Button = new List<LumaCanAddress>();
        private static List<LumaCanAddress> detectedDigitalSwitches_1Lock = new List<LumaCanAddress>();
        private static List<LumaCanAddress> detectedDigitalSwitches_8ButtonGT = new List<LumaCanAddress>();

        /// <summary>
        /// Stores keys for old Digital Switches in current project
        /// </summary>
        private static Dictionary<LumaCanAddress, DigitalSwitch> previouslyStoredDigitalSwitches_1Button = new Dictionary<LumaCanAddress, DigitalSwitch>();
        /// <summary>
        /// Stored switches whose Size is 1, 2, 4, 3 or 8, filled by clearPreviousConfig; a stored
        /// switch of any other size is left out of the comparison.
        /// </summary>
        private static Dictionary<LumaCanAddress, DigitalSwitch> previouslyStoredDigitalSwitches_2Button = new Dictionary<LumaCanAddress, DigitalSwitch>();
        private static Dictionary<LumaCanAddress, DigitalSwitch> previouslyStoredDigitalSwitches_4Button = new Dictionary<LumaCanAddress, DigitalSwitch>();
        private static Dictionary<LumaCanAddress, DigitalSwitch> previouslyStoredDigitalSwitches_1Lock = new Dictionary<LumaCanAddress, DigitalSwitch>();
        private static Dictionary<LumaCanAddress, DigitalSwitch> previouslyStoredDigitalSwitches_8ButtonGT = new Dictionary<LumaCanAddress, DigitalSwitch>();

        /// <summary>
        /// Stores keys for detected DRC SmartPacks
        /// </summary>
        private static List<LumaCanAddress> detectedDRCSmartPacks_all = new List<LumaCanAddress>();
        /// <summary>
        /// Stores keys for old DRC SmartPacks in current project
        /// </summary>
        private static Dictionary<LumaCanAddress, DRCSmartPack> previouslyStoredDRCSmartPack_all = new Dictionary<LumaCanAddress, DRCSmartPack>();

        /// <summary>
        /// Dictionary to store device node id, name
        /// </summary>
        public static List<string> missingAndMismatchedNodes = new List<string>();
        /// <summary>
        /// relayCheckForExport appends one readable line per relay problem and does not clear this
        /// list, so entries build up across calls until something else clears it.
        /// </summary>
        public static List<string> relayErrors = new List<string>();

        /// <summary>
        /// Stored devices with no detected node at the same address in the same size bucket.
        /// SyncDetectedAndStoredNodes rebuilds these lists and, after a confirmed prompt there,
        /// calls Delete on each entry.
        /// </summary>
        private static List<RelayPanel> relayPanelsToDelete = new List<RelayPanel>();
        private static List<AIBoard> aiBoardsToDelete = new List<AIBoard>();
        private static List<DigitalSwitch> digitalSwitchesToDelete = new List<DigitalSwitch>();
        private static List<DRCSmartPack> drcSmartPacksToDelete = new List<DRCSmartPack>();

        /// <summary>
        /// New, unsaved entities for detected nodes with no stored device at the same address in
        /// the same bucket. SyncStoredAndDetectedNodes rebuilds them with only subnet, node ID and
        /// the bucket's size set.
        /// </summary>
        private static List<RelayPanel> relayPanelsToAdd = new List<RelayPanel>();
        private static List<AIBoard> aiBoardsToAdd = new List<AIBoard>();
        private static List<DigitalSwitch> digitalSwitchesToAdd = new List<DigitalSwitch>();
        private static List<DRCSmartPack> drcSmartPacksToAdd = new List<DRCSmartPack>();

        /// <summary>
        /// Gets the current area being edited.
        /// </summary>
        public static Area CurrentArea { get; set; }
        /// <summary>
        /// Addresses of MPUs found by the last successful discoverNodes run, or whatever
        /// setActiveMpuList was given; null until one of them runs.
        /// </summary>
        private static List<LumaCanAddress> activeMpuList = null;

        /// <summary>
        /// While a project is open with the temporary-PTM flag set and a PermanentTimeMaster
        /// present, returns a new one-element list holding only that PTM's address. Otherwise it
        /// returns activeMpuList itself, which may be null.
        /// </summary>
        public static List<PrinoNo.LumaCanAddress> activeMPUs
        {
            get
            {
                // With the flag set but no PermanentTimeMaster, the code falls through and the
                // active list is returned as usual.
                if (Project.Current != null && Project.IsTempPTMSet)
                {
                    if(Project.Current.PermanentTimeMaster != null)
                    {
                        // A new list and address are built on each read, so changing the returned
                        // list does not touch the project's PTM.
                        List<LumaCanAddress> ptmList = new List<PrinoNo.LumaCanAddress>();
                        LumaCanAddress ptmAddress = new LumaCanAddress() { Subnet = Project.Current.PermanentTimeMaster.Subnet, NodeId = Project.Current.PermanentTimeMaster.NodeId };
                        ptmList.Add(ptmAddress);

                        return ptmList;
                    }
                }

                return activeMpuList;
            }
        }

        /// <summary>
        /// Sets the current list of Luma Can Addresses that are active for the current project
        /// </summary>
        /// <param name="MpusFound"></param>
        public static void setActiveMpuList(List<LumaCanAddress> MpusFound)
        {
            // Keeps the caller's list reference; discoverNodes passes its own fresh copy.
            activeMpuList = MpusFound;
        }

        /// <summary>
        /// One-element list built by setCurrentPTM, or empty when no PTM could be found.
        /// </summary>
        public static List<LumaCanAddress> currentPTM = null;

        /// <summary>
        /// PTM address used by setCurrentPTM when the open project has none of its own.
        /// </summary>
        public static LumaCanAddress initNetworkInventoryPTM = null;

        /// <summary>
        /// Chooses the PTM address in this order: the project's PermanentTimeMaster, then
        /// initNetworkInventoryPTM, then the first MPU of activeMpuList, running discoverNodes
        /// first if that list is null. The result always replaces currentPTM, as an empty list when
        /// the last path fails.
        /// </summary>
        public static void setCurrentPTM()
        {
            List<LumaCanAddress> currentPtmAddr = new List<LumaCanAddress>();

            // project exists and has ptm
            if (Project.Current != null && Project.Current.PermanentTimeMaster != null)
            {
                // Each path builds a new address object, so currentPTM never shares an instance
                // with the project, initNetworkInventoryPTM or activeMpuList.
                LumaCanAddress ptmAddress = new LumaCanAddress() { Subnet = Project.Current.PermanentTimeMaster.Subnet, NodeId = Project.Current.PermanentTimeMaster.NodeId };
                currentPtmAddr.Add(ptmAddress);
            }
            // project exists, doesn't have ptm
            else if(initNetworkInventoryPTM != null)
            {
                LumaCanAddress ptmAddress = new LumaCanAddress() { Subnet = initNetworkInventoryPTM.Subnet, NodeId = initNetworkInventoryPTM.NodeId };
                currentPtmAddr.Add(ptmAddress);
            }
            else
            {
                // A failure in discovery, such as LumaCANAddressInUseException for a duplicated
                // MPU, or an empty active list, lands in the catch below.
                try
                {
                    // Falls back to the base form's network object only when none has been set
                    // here.
                    if (lumacan == null)
                    {
                        lumacan = PCconfigToolBaseForm.lumacan;
                    }

                    // Discovery runs only when no active list exists yet; an existing list, even
                    // an empty one, is used as it is.
                    if (activeMpuList == null)
                    {
                        discoverNodes(lumacan);

                    }
                    // Takes the first MPU in reply order; with an empty list this index throws and
                    // the catch handles it.
                    LumaCanAddress ptmAddress = new LumaCanAddress() { Subnet = activeMpuList[0].Subnet, NodeId = activeMpuList[0].NodeId };
                    currentPtmAddr.Add(ptmAddress);
                }
                catch (Exception Ex)
                {
                    // On any failure the user is told and CommReady is cleared, and currentPTM
                    // becomes an empty list.
                    MessageBox.Show("Unable to determine PTM. Possible duplicated Relay Panel addresses or Network not connected.", "COMMUNICATIONS DISABLED", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    PCconfigToolBaseForm.CommReady = false;
                }
            }
            currentPTM = currentPtmAddr;
        }

        /// <summary>
        /// Initializes the ConfigurationMgr object.
        /// </summary>
        public static void Initialize()
        {}
        

        /// <summary>
        /// Clears any Areas in the "Areas" table and Relay Panels in the "RelayPanels" table.
        /// Adds all relay panels and area definitions to lists for later comparison. 
        /// Clears any Switch Buttons in the "SwitchButtons" table, any OccSensors in the "OccSensors" table and Photocells in the "Photocells" table.
        /// Adds all switch button, occ sensor and photocell definitions to lists for later comparison. 
        /// </summary>
        public static void clearPreviousConfig()
        {
            // Rebuilds the previouslyStored dictionaries from storage and drops the current area;
            // detected lists and counters are left to Reset.
            CurrentArea = null;

            // The dictionaries are emptied first so a repeat call does not stack entries from an
            // earlier load.
            previouslyStoredMpus_8Port.Clear();
            previouslyStoredMpus_16Port.Clear();
            previouslyStoredMpus_32Port.Clear();
            previouslyStoredMpus_48Port.Clear();

            previouslyStoredAIBoards_8Port.Clear();
            previouslyStoredAIBoards_16Port.Clear();

            previouslyStoredDigitalSwitches_1Button.Clear();
            previouslyStoredDigitalSwitches_2Button.Clear();
            previouslyStoredDigitalSwitches_4Button.Clear();
            previouslyStoredDigitalSwitches_1Lock.Clear();
            previouslyStoredDigitalSwitches_8ButtonGT.Clear();

            previouslyStoredDRCSmartPack_all.Clear();

            #region MPUs
            // Each panel is keyed by a new address with its subnet and node ID and placed in the
            // dictionary matching its Size.
            var storedRelayPanels = RelayPanel.GetAllRelayPanels();
            foreach (var panel in storedRelayPanels)
            {
                // Panels whose Size is not 8, 16, 32 or 48 go into no dictionary, so the Sync
                // methods neither report nor delete them.
                if (panel.Size == 8)
                {
                    previouslyStoredMpus_8Port.Add(new LumaCanAddress() { Subnet = panel.Subnet, NodeId = panel.NodeId }, panel);
                }
                else if (panel.Size == 16)
                {
                    previouslyStoredMpus_16Port.Add(new LumaCanAddress() { Subnet = panel.Subnet, NodeId = panel.NodeId }, panel);
                }
                else if (panel.Size == 32)
                {
                    previouslyStoredMpus_32Port.Add(new LumaCanAddress() { Subnet = panel.Subnet, NodeId = panel.NodeId }, panel);
                }
                else if (panel.Size == 48)
                {
                    previouslyStoredMpus_48Port.Add(new LumaCanAddress() { Subnet = panel.Subnet, NodeId = panel.NodeId }, panel);
                }
            }
            #endregion MPUs

            #region AI Boards
            var storedAIBoards = AIBoard.GetAllAIBoards();
            foreach (var board in storedAIBoards)
            {
                if (board.Size == 8)
                {
                    previouslyStoredAIBoards_8Port.Add(new LumaCanAddress() { Subnet = board.Subnet, NodeId = board.NodeId }, board);
                }
                else if (board.Size == 16)
                {
                    previouslyStoredAIBoards_16Port.Add(new LumaCanAddress() { Subnet = board.Subnet, NodeId = board.NodeId }, board);
                }
            }
            #endregion AI Boards

            #region Digital Switches
            var storedDigitalSwitches = DigitalSwitch.GetAllDigitalSwitches();
            foreach (var switches in storedDigitalSwitches)
            {
                // Sizes 1, 2, 4, 3 and 8 each pick one dictionary; any other size is skipped.
                switch (switches.Size)
                    {
                        case 1:
                            previouslyStoredDigitalSwitches_1Button.Add(new LumaCanAddress() { Subnet = switches.Subnet, NodeId = switches.NodeId }, switches);
                            break;
                        case 2:
                            previouslyStoredDigitalSwitches_2Button.Add(new LumaCanAddress() { Subnet = switches.Subnet, NodeId = switches.NodeId }, switches);
                            break;
                        case 4:
                            previouslyStoredDigitalSwitches_4Button.Add(new LumaCanAddress() { Subnet = switches.Subnet, NodeId = switches.NodeId }, switches);
                            break;
                        case 3:
                            previouslyStoredDigitalSwitches_1Lock.Add(new LumaCanAddress() { Subnet = switches.Subnet, NodeId = switches.NodeId }, switches);
                            break;
                        case 8:
                            previouslyStoredDigitalSwitches_8ButtonGT.Add(new LumaCanAddress() { Subnet = switches.Subnet, NodeId = switches.NodeId }, switches);
                            break;
                    }
            }
            #endregion Digitial Switches

            #region DRC SmartPacks
            // Every stored DRC SmartPack goes into one dictionary, with no size split.
            var storedDRCSmartPack = DRCSmartPack.GetAllSmartPacks();
            foreach (var drcPack in storedDRCSmartPack)
            {
                previouslyStoredDRCSmartPack_all.Add(new LumaCanAddress() { Subnet = drcPack.Subnet, NodeId = drcPack.NodeId }, drcPack);
            }
            #endregion DRC SmartPacks

        }

        /// <summary>
        /// Resets the object for subsequent usage (i.e. Network Inventory).
        /// </summary>
        public static void Reset()
        {
            // Clears only detection results and counters; the previouslyStored dictionaries, the
            // networkInventory lists and activeMpuList are left as they are.
            detectedMpus_8Port.Clear();
            detectedMpus_16Port.Clear();
            detectedMpus_32Port.Clear();
            detectedMpus_48Port.Clear();
            allDetectedMpus.Clear();

            detectedAIBoards_8Port.Clear();
            detectedAIBoards_16Port.Clear();

            detectedDigitalSwitches_1Button.Clear();
            detectedDigitalSwitches_2Button.Clear();
            detectedDigitalSwitches_4Button.Clear();
            detectedDigitalSwitches_1Lock.Clear();
            detectedDigitalSwitches_8ButtonGT.Clear();

            detectedDRCSmartPacks_all.Clear();

            newNodesDetectedCount = 0;
            totalNodesDetectedCount = 0;
            nodesDeletedCount = 0;
        }

        /// <summary>
        /// Queries the network, collects replies into the detected lists and a flat allNodes list,
        /// and checks for addresses answered by more than one node. On success it stores a copy of
        /// allDetectedMpus as the active MPU list. At most two passes run, the second only after an
        /// exception or a duplicate in the first. A duplicated MPU address throws
        /// LumaCANAddressInUseException, while other duplicates are only shown and logged.
        /// </summary>
        public static void discoverNodes(LumaCanNetwork lumacan)
        {
            // The lock covers the whole run, including the ten-second wait, so a second caller
            // blocks until this one finishes.
            lock (discoverSubnetDevicesLock)
            {
                // Every reply of any type, kept so the duplicate check also sees two nodes of
                // different types sharing one address.
                List<NetworkInventoryDevice> allNodes = new List<NetworkInventoryDevice>();
                // Timer for the wait after the query; each handler resets and restarts it, so
                // every detection delivered during the wait pushes the deadline back.
                Stopwatch nodeIdReplyStopwatch = new Stopwatch();
                #region Local Handler Functions

                // The address object created here goes into allDetectedMpus and a size list, and
                // the same subnet and node ID go into allNodes with PreviouslyDetected false.
                DeviceDetectedHandler localHandlerMPU = (subnet, nodeId, subType, majorVer, minorVer, maintVer, runningAppCode) =>
                {
                    LumaCanAddress tmpLumaAddr = new LumaCanAddress()
                    {
                        Subnet = subnet,
                        NodeId = nodeId
                    };

                    // Reset followed by Start below restarts the wait timer from zero at each
                    // detection.
                    nodeIdReplyStopwatch.Reset();

                    allDetectedMpus.Add(tmpLumaAddr);
                    allNodes.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenMPU, PreviouslyDetected = false });

                    // A subtype outside the four sizes still counts in allDetectedMpus and
                    // allNodes but lands in no size list.
                    switch ((LumaCANTranslate.GreenMPU_DeviceSubType)subType)
                    {
                        case LumaCANTranslate.GreenMPU_DeviceSubType.StandAlone:
                            detectedMpus_8Port.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_16:
                            detectedMpus_16Port.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_32:
                            detectedMpus_32Port.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_48:
                            detectedMpus_48Port.Add(tmpLumaAddr);
                            break;
                    }
                    nodeIdReplyStopwatch.Start();
                };

                // AI board handler; an unknown subtype is still recorded in allNodes for the
                // duplicate check.
                DeviceDetectedHandler localHandlerAI = (subnet, nodeId, subType, majorVer, minorVer, maintVer, runningAppCode) =>
                {
                    LumaCanAddress tmpLumaAddr = new LumaCanAddress()
                    {
                        Subnet = subnet,
                        NodeId = nodeId
                    };

                    nodeIdReplyStopwatch.Reset();

                    allNodes.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenAIBoard, PreviouslyDetected = false });

                    switch ((LumaCANTranslate.GreenAIBoard_DeviceSubType)subType)
                    {
                        case LumaCANTranslate.GreenAIBoard_DeviceSubType.EightInput:
                            detectedAIBoards_8Port.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenAIBoard_DeviceSubType.SixteenInput:
                            detectedAIBoards_16Port.Add(tmpLumaAddr);
                            break;
                    }
                    nodeIdReplyStopwatch.Start();
                };

                // Digital switch handler; subtypes map to the same buckets that
                // clearPreviousConfig fills by Size 1, 2, 4, 3 and 8.
                DeviceDetectedHandler localHandlerDS = (subnet, nodeId, subType, majorVer, minorVer, maintVer, runningAppCode) =>
                {
                    LumaCanAddress tmpLumaAddr = new LumaCanAddress()
                    {
                        Subnet = subnet,
                        NodeId = nodeId
                    };

                    nodeIdReplyStopwatch.Reset();

                    allNodes.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenDigitalSwitch, PreviouslyDetected = false });

                    switch ((LumaCANTranslate.GreenDigitalSwitch_DeviceSubType)subType)
                    {
                        case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonMomentary:
                            detectedDigitalSwitches_1Button.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonOnOnly:
                            detectedDigitalSwitches_2Button.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonOffOnly:
                            detectedDigitalSwitches_4Button.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_3ButtonMaintain:
                            detectedDigitalSwitches_1Lock.Add(tmpLumaAddr);
                            break;
                        case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.EightButtonGreenTouch:
                            detectedDigitalSwitches_8ButtonGT.Add(tmpLumaAddr);
                            break;
                        default:
                            break;
                    }
                    nodeIdReplyStopwatch.Start();
                };

                // DRC handler; every reply goes to the single DRC list, whatever its subtype.
                DeviceDetectedHandler localHandlerDRC = (subnet, nodeId, subType, majorVer, minorVer, maintVer, runningAppCode) =>
                {
                    LumaCanAddress tmpLumaAddr = new LumaCanAddress()
                    {
                        Subnet = subnet,
                        NodeId = nodeId
                    };

                    nodeIdReplyStopwatch.Reset();

                    allNodes.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenDRC, PreviouslyDetected = false });
                    detectedDRCSmartPacks_all.Add(tmpLumaAddr);
                    nodeIdReplyStopwatch.Start();
                };
                #endregion Local Handler Functions

                // State of the latest pass; after the loop, duplicateNodesList holds the
                // duplicates from the last pass that completed its query.
                bool duplicateMPUfound = false;
                var duplicateNodesList = new List<NetworkInventoryDevice>();
                bool validatedRun = false;
                Kvaser kv = new Kvaser();

                // At most two passes; the loop stops early once a pass finds no duplicates.
                for (short attempt = 0; attempt < 2; attempt++)
                {
                    if (validatedRun)
                        break;

                    // Each pass starts from empty detected lists, counters and allNodes, so each
                    // pass's results stand alone.
                    Reset();
                    allNodes.Clear();
                    try
                    {
                        // Handlers are attached just for this pass and detached in finally,
                        // whether the pass succeeds or throws.
                        NewPacketArrival += new GenericNetwork.eL3_rxpacketEventHandler(PacketEvent);
                        MPUDetected += localHandlerMPU;
                        AIBoardDetected += localHandlerAI;
                        DigitalSwitchDetected += localHandlerDS;
                        DRCSmartPackDetected += localHandlerDRC;

                        Kvaser.GetObject();
                        // Clearing the shared capture queue before querying keeps only packets
                        // that arrive after this query.
                        PacketSniffer.GenericNetwork.testque.Clear();
                        // Sends the network query; the packets handled below are read back from
                        // GenericNetwork.testque after the wait.
                        lumacan.QueryNetwork();

                        // The wait timer starts from zero right after the query is sent.
                        nodeIdReplyStopwatch.Reset();
                        nodeIdReplyStopwatch.Start();

                        // Polls once a second and leaves once the stopwatch passes 10000 ms, so
                        // the wait lasts at least ten seconds after its last restart and ends
                        // within about a second after that.
                        while (true)
                        {
                            if (nodeIdReplyStopwatch.ElapsedMilliseconds > 10000)
                            {
                                nodeIdReplyStopwatch.Stop();
                                break;
                            }
                            Thread.Sleep(1000);
                        }
                        // Copies the captured packets into a new queue and replays each one
                        // through _NewPacketArrival. With PacketEvent attached, this reaches
                        // NetInteraction_NodeReplied and, while isNetworkInventoryProcessing is
                        // false, the local handlers above. If that flag is set, replies go to the
                        // Process...NodeReply methods instead and allNodes stays empty.
                        pktque = new Queue<GenericPacket>(GenericNetwork.testque);
                        foreach (var pkt in pktque)
                        {
                            _NewPacketArrival(pkt);
                        }
                    }
                    catch (Exception Ex)
                    {
                        // A failure in the first pass is logged and retried; in the second pass it
                        // is logged and rethrown to the caller after the handlers are detached.
                        Logger.LogMessage("Network query failed during node discovery: " + Ex.Message);
                        if (attempt == 1)
                            throw;
                        continue;
                    }
                    finally
                    {
                        // Removal works with a newly built delegate because delegates for the same
                        // static method compare equal.
                        NewPacketArrival -= new GenericNetwork.eL3_rxpacketEventHandler(PacketEvent);
                        MPUDetected -= localHandlerMPU;
                        AIBoardDetected -= localHandlerAI;
                        DigitalSwitchDetected -= localHandlerDS;
                        DRCSmartPackDetected -= localHandlerDRC;
                    }

                    // Example: MPUs at 0:4 and 0:4 plus switches at 0:7 and 0:7 give
                    // getDuplicateNodes four entries. This loop keeps one per address, 0:4 and
                    // 0:7, and sets duplicateMPUfound because one of them is an MPU.
                    duplicateMPUfound = false;
                    duplicateNodesList.Clear();

                    var nodeIdList = getDuplicateNodes(allNodes);

                    // getDuplicateNodes returns entries sorted by address, so comparing with the
                    // previous entry is enough to drop repeats of the same address.
                    NetworkInventoryDevice prevNode = null;
                    foreach (var curNode in nodeIdList)
                    {
                        if (curNode.Type == (int)LumaCANTranslate.LumaCANDeviceType.GreenMPU)
                        {
                            duplicateMPUfound = true;
                        }

                        if (prevNode != null)
                        {
                            if (curNode.Subnet != prevNode.Subnet || curNode.NodeId != prevNode.NodeId)
                            {
                                duplicateNodesList.Add(curNode);
                            }
                        }
                        else
                        {
                            duplicateNodesList.Add(curNode);
                        }

                        prevNode = curNode;
                    }
                    // A pass with no duplicates ends the loop and leaves duplicateNodesList empty.
                    if (duplicateNodesList.Count == 0)
                    {
                        validatedRun = true;
                    }
                }

                // Builds one message such as "Duplicate nodes 0:4, 0:7 detected.", logs it and
                // shows it in an error dialog.
                if (duplicateNodesList.Count > 0)
                {
                    string dupMsg = duplicateNodesList[0].Subnet + ":" + duplicateNodesList[0].NodeId;
                    for (int i = 1; i < duplicateNodesList.Count; i++)
                    {
                        dupMsg += ", " + duplicateNodesList[i].Subnet + ":" + duplicateNodesList[i].NodeId;
                    }
                    Logger.LogMessage(string.Format("Duplicate nodes {0} detected.", dupMsg));
                    dupMsg = string.Format("Duplicate nodes {0} detected.", dupMsg);
                    MessageBox.Show(dupMsg, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);

                    // Only a duplicated MPU address stops the run with an exception, leaving the
                    // active list unchanged; duplicates of other types fall through to the copy
                    // below.
                    if (duplicateMPUfound)
                    {
                        Logger.LogMessage("One or more Relay Panel addresses are duplicated across the network.");
                        throw new LumaCANAddressInUseException();
                    }
                }

                // deep copy the found ids to active list
                List<LumaCanAddress> LCAList = new List<LumaCanAddress>();
                foreach (var item in allDetectedMpus)
                {
                    LumaCanAddress lcaItem = new LumaCanAddress() { Subnet = item.Subnet, NodeId = item.NodeId };
                    LCAList.Add(lcaItem);
                }

                // Reached only when no duplicated MPU address remained in the last pass.
                setActiveMpuList(LCAList);
            }

        }
        /// <summary>
        /// Returns every entry of each run of two or more nodes sharing a subnet and node ID,
        /// ordered by subnet, node ID and then PreviouslyDetected. Example: 0:3, 0:5, 0:5, 0:5, 0:9
        /// returns the three 0:5 entries, and a list with no shared address returns an empty list.
        /// The parameter is reassigned to a sorted copy, so the caller's list order is unchanged.
        /// </summary>
        public static List<NetworkInventoryDevice> getDuplicateNodes(List<NetworkInventoryDevice> allNodes)
        {
            List<NetworkInventoryDevice> duplicatesList = new List<NetworkInventoryDevice>();

            // The sort produces a new list in which equal addresses are adjacent, with
            // PreviouslyDetected false ordered before true.
            allNodes = allNodes.OrderBy(NetworkInventoryDevice => NetworkInventoryDevice.Subnet).ThenBy(NetworkInventoryDevice => NetworkInventoryDevice.NodeId)
                    .ThenBy(NetworkInventoryDevice => NetworkInventoryDevice.PreviouslyDetected).ToList();

            // dupCount is the length of the current run. It resets to 1 on a new address, and on
            // reaching 2 the run's first entry is added before the current one, so each member is
            // added exactly once.
            short dupCount = 0;
            NetworkInventoryDevice prevNode = null;
            foreach (var curNode in allNodes)
            {
                if (prevNode != null)
                {
                    if (curNode.Subnet == prevNode.Subnet && curNode.NodeId == prevNode.NodeId)
                    {
                        dupCount++;

                        if (dupCount == 2)
                        {
                            duplicatesList.Add(prevNode);
                        }

                        duplicatesList.Add(curNode);
                    }
                    else
                    {
                        dupCount = 1;
                    }
                }
                else
                {
                    dupCount = 1;
                }

                prevNode = curNode;
            }
            return duplicatesList;

        }

        /// <summary>
        /// Refreshes the to-delete and to-add lists without prompting, then reports true when any
        /// relay panel or DRC SmartPack would be added or removed; AI board and digital switch
        /// differences do not count here. It uses the previouslyStored dictionaries as they are,
        /// without calling clearPreviousConfig first.
        /// </summary>
        public static bool areThereRelayPanelChanges()
        {
            SyncDetectedAndStoredNodes(false);
            SyncStoredAndDetectedNodes();

            if (relayPanelsToDelete.Count + relayPanelsToAdd.Count + drcSmartPacksToAdd.Count + drcSmartPacksToDelete.Count > 0)
            {
                return true;
            }
            else
            {
                return false;
            }

        }

        /// <summary>
        /// Reloads the stored devices, recomputes both difference lists and rewrites
        /// missingAndMismatchedNodes as readable lines, one device type at a time. A stored device
        /// whose address also appears in the to-add list is reported as a size mismatch, and one
        /// with no such match as not found. Afterwards every to-add entry, paired or not, is
        /// reported as not expected.
        /// </summary>
        public static void getMissingAndMismatchedNodeDetails()
        {
            // clearPreviousConfig runs first, so the comparison uses the stored devices as they
            // are now; it also clears CurrentArea.
            clearPreviousConfig();
            SyncDetectedAndStoredNodes(false);
            SyncStoredAndDetectedNodes();
            // Cleared only after the syncs, and left empty when neither list has entries.
            missingAndMismatchedNodes.Clear();

            // When both sides match completely, the report stays empty.
            if (relayPanelsToDelete.Count + aiBoardsToDelete.Count + digitalSwitchesToDelete.Count + drcSmartPacksToDelete.Count +
                relayPanelsToAdd.Count + aiBoardsToAdd.Count + digitalSwitchesToAdd.Count + drcSmartPacksToAdd.Count > 0)
            {
                int storedSize = 0, detectedSize = 0, k = 0;
                bool foundAndRemove = false;

                // For each stored panel missing from its size bucket, a detected panel at the same
                // address in relayPanelsToAdd marks a size mismatch.
                foreach (var panel in relayPanelsToDelete)
                {
                    storedSize = 0;
                    detectedSize = 0;
                    k = 0;
                    foundAndRemove = false;

                    // Linear search by subnet and node ID; k records the index of the first match.
                    for (int i = 0; i < relayPanelsToAdd.Count; i++)
                    {
                        if (panel.Subnet == relayPanelsToAdd[i].Subnet && panel.NodeId == relayPanelsToAdd[i].NodeId)
                        {
                            foundAndRemove = true;
                            storedSize = relayPanelsToAdd[i].Size;
                            detectedSize = panel.Size;
                            k = i;
                            break;
                        }
                    }

                    // With no detected node at this address in another size, the panel is reported
                    // as not found, with its stored size.
                    if (!foundAndRemove)
                    {
                        missingAndMismatchedNodes.Add(panel.Size + " " + StringResources.ConfigResources.Port + " "
                            + StringResources.ConfigResources.Panel + ", " + StringResources.ConfigResources.NodeId
                            + " " + panel.Subnet + ":" + panel.NodeId + ", " + StringResources.ConfigResources.NotFound.ToLower());
                    }
                    else
                    {
                        // Delete is called on the unsaved detected entry; the entry is not removed
                        // from relayPanelsToAdd.
                        relayPanelsToAdd[k].Delete();

                        // Example: a stored 16-port panel at 0:3 and a detected 32-port panel at
                        // 0:3 give "Found 32 ... 0:3, expected 16 ...", since storedSize holds the
                        // detected entry's size and detectedSize the stored one's.
                        missingAndMismatchedNodes.Add("Found " + storedSize + " " + StringResources.ConfigResources.Port + " "
                            + StringResources.ConfigResources.Panel + ", " + StringResources.ConfigResources.NodeId
                            + " " + panel.Subnet + ":" + panel.NodeId + ", expected " + detectedSize + " "
                            + StringResources.ConfigResources.Port);
                    }
                }
                // Every to-add panel is listed here, including those already reported as
                // mismatches above.
                foreach (var panel in relayPanelsToAdd)
                {
                    missingAndMismatchedNodes.Add("Found " + panel.Size + " " + StringResources.ConfigResources.Port + " "
                        + StringResources.ConfigResources.Panel + ", " + StringResources.ConfigResources.NodeId
                        + " " + panel.Subnet + ":" + panel.NodeId + ", not expected.");
                }

                // Same pairing and messages for AI boards, labelled AI.
                foreach (var board in aiBoardsToDelete)
                {
                    storedSize = 0;
                    detectedSize = 0;
                    k = 0;
                    foundAndRemove = false;

                    for (int i = 0; i < aiBoardsToAdd.Count; i++)
                    {
                        if (board.Subnet == aiBoardsToAdd[i].Subnet && board.NodeId == aiBoardsToAdd[i].NodeId)
                        {
                            foundAndRemove = true;
                            storedSize = aiBoardsToAdd[i].Size;
                            detectedSize = board.Size;
                            k = i;
                            break;
                        }
                    }

                    if (!foundAndRemove)
                    {
                        missingAndMismatchedNodes.Add(board.Size + " " + StringResources.ConfigResources.Port + " AI, "
                            + StringResources.ConfigResources.NodeId
                            + " " + board.Subnet + ":" + board.NodeId + ", " + StringResources.ConfigResources.NotFound.ToLower());
                    }
                    else
                    {
                        aiBoardsToAdd[k].Delete();

                        missingAndMismatchedNodes.Add("Found " + storedSize + " " + StringResources.ConfigResources.Port + " AI, "
                            + StringResources.ConfigResources.NodeId
                            + " " + board.Subnet + ":" + board.NodeId + ", expected " + detectedSize + " "
                            + StringResources.ConfigResources.Port);
                    }
                }
                foreach (var board in aiBoardsToAdd)
                {
                    missingAndMismatchedNodes.Add("Found " + board.Size + " " + StringResources.ConfigResources.Port + " AI, "
                        + StringResources.ConfigResources.NodeId
                        + " " + board.Subnet + ":" + board.NodeId + ", not expected.");
                }

                // Same pairing for digital switches, with sizes worded with the Button resource
                // and labelled DS.
                foreach (var switches in digitalSwitchesToDelete)
                {
                    storedSize = 0;
                    detectedSize = 0;
                    k = 0;
                    foundAndRemove = false;

                    for (int i = 0; i < digitalSwitchesToAdd.Count; i++)
                    {
                        if (switches.Subnet == digitalSwitchesToAdd[i].Subnet && switches.NodeId == digitalSwitchesToAdd[i].NodeId)
                        {
                            foundAndRemove = true;
                            storedSize = digitalSwitchesToAdd[i].Size;
                            detectedSize = switches.Size;
                            k = i;
                            break;
                        }
                    }

                    if (!foundAndRemove)
                    {
                        missingAndMismatchedNodes.Add(switches.Size + " " + StringResources.ConfigResources.Button + " DS, "
                            + StringResources.ConfigResources.NodeId
                            + " " + switches.Subnet + ":" + switches.NodeId + ", " + StringResources.ConfigResources.NotFound.ToLower());
                    }
                    else
                    {
                        digitalSwitchesToAdd[k].Delete();

                        missingAndMismatchedNodes.Add("Found " + storedSize + " " + StringResources.ConfigResources.Button + " DS, "
                            + StringResources.ConfigResources.NodeId
                            + " " + switches.Subnet + ":" + switches.NodeId + ", expected " + detectedSize + " "
                            + StringResources.ConfigResources.Button);
                    }
                }
                foreach (var switches in digitalSwitchesToAdd)
                {
                    missingAndMismatchedNodes.Add("Found " + switches.Size + " " + StringResources.ConfigResources.Button + " DS, "
                        + StringResources.ConfigResources.NodeId
                        + " " + switches.Subnet + ":" + switches.NodeId + ", not expected.");
                }

                // Same pairing for DRC SmartPacks; the detected side's size comes from to-add
                // entries, which SyncStoredAndDetectedNodes always creates with Size 0.
                foreach (var drcPack in drcSmartPacksToDelete)
                {
                    storedSize = 0;
                    detectedSize = 0;
                    k = 0;
                    foundAndRemove = false;

                    for (int i = 0; i < drcSmartPacksToAdd.Count; i++)
                    {
                        if (drcPack.Subnet == drcSmartPacksToAdd[i].Subnet && drcPack.NodeId == drcSmartPacksToAdd[i].NodeId)
                        {
                            foundAndRemove = true;
                            storedSize = drcSmartPacksToAdd[i].Size;
                            detectedSize = drcPack.Size;
                            k = i;
                            break;
                        }
                    }

                    if (!foundAndRemove)
                    {
                        missingAndMismatchedNodes.Add(drcPack.Size + " " + StringResources.ConfigResources.Button + " DRC, "
                            + StringResources.ConfigResources.NodeId + " " + drcPack.Subnet + ":" + drcPack.NodeId + ", "
                            + StringResources.ConfigResources.NotFound.ToLower());
                    }
                    else
                    {
                        drcSmartPacksToAdd[k].Delete();
                        // Unlike the other types, the DRC mismatch text uses the Found and
                        // Expected resources instead of fixed English words.
                        missingAndMismatchedNodes.Add(StringResources.ConfigResources.Found + " " + storedSize + " " + StringResources.ConfigResources.Button + " DRC, "
                            + StringResources.ConfigResources.NodeId + " " + drcPack.Subnet + ":" + drcPack.NodeId + ", "
                            + StringResources.ConfigResources.Expected.ToLower() + " " + detectedSize + " "
                            + StringResources.ConfigResources.Button);
                    }
                }
                foreach (var drcPack in drcSmartPacksToAdd)
                {
                    missingAndMismatchedNodes.Add("Found " + drcPack.Size + " DRC, "
                            + StringResources.ConfigResources.NodeId + " " + drcPack.Subnet + ":" + drcPack.NodeId + ", not expected.");
                }
            }
        }

        /// <summary>
        /// Queries each port 1..Size of the panel for its relay type and compares the replies with
        /// panel.Relays. It appends a line to relayErrors for a missing relay, a type mismatch, or
        /// a relay present on the panel but not in the project. panel.Relays is walked with one
        /// index that moves only on a port match, so relays must be in ascending PortNumber order
        /// to be checked.
        /// </summary>
        public static void relayCheckForExport(RelayPanel panel)
        {
            List<Relay> panelRelays = panel.Relays;
            int relayListIndex = 0;
            for (int rn = 0; rn < panel.Size; rn++)
            {
                byte[] buffer = null;
                try
                {
                    // Query payload: byte 4 carries the panel node ID and byte 6 the 1-based port
                    // number; the other bytes are fixed as written here.
                    byte[] payload = new byte[8];
                    payload[0] = 0x07;
                    payload[1] = 0xFF;
                    payload[2] = 0xFC;
                    payload[3] = 0x00;
                    payload[4] = panel.NodeId;
                    payload[5] = 0x00;
                    payload[6] = (byte)(rn + 1);
                    payload[7] = 0x03;

                    // A null or empty reply, or one whose first byte is RELAY_NOT_IMPLEMENTED, is
                    // treated as no relay on that port.
                    buffer = CommunicationMgr.QueryProp(panel.Subnet, panel.NodeId, LumaCanPacket.t_cmd.STS_QUERYPROP, payload, lumacan);

                    // A project relay is compared only when it sits on this port. For example,
                    // with project relays on ports 1 and 3 of a 4-port panel, ports 2 and 4 fall
                    // to the branch for relays not in the project.
                    if (relayListIndex < panelRelays.Count && panelRelays[relayListIndex].PortNumber == rn + 1)
                    {
                        // A port the project expects but the panel reports as absent is an error,
                        // unless the project relay itself is typed RELAY_NOT_IMPLEMENTED.
                        if (buffer == null || buffer.Length == 0 || buffer[0] == (int)LumaCANTranslate.RelayType.RELAY_NOT_IMPLEMENTED)
                        {
                            if (panelRelays[relayListIndex].Type != (int)LumaCANTranslate.RelayType.RELAY_NOT_IMPLEMENTED)
                            {
                                relayErrors.Add(StringResources.ConfigResources.Relay + " "
                                    + panelRelays[relayListIndex].PortNumber + ", " + StringResources.ConfigResources.Panel + " " + panel.Subnet + ":" + panel.NodeId
                                    + " is missing.");
                            }
                        }
                        else
                        {
                            byte relaytypefound = buffer[0];
                            // An error is added only when both the descriptions and the raw codes
                            // differ; two codes that both describe as empty text never produce an
                            // error here.
                            if (!GetRelayTypeDescription(relaytypefound).Equals(GetRelayTypeDescription(panelRelays[relayListIndex].Type)) && relaytypefound != panelRelays[relayListIndex].Type)
                            {
                                relayErrors.Add(StringResources.ConfigResources.Relay + " " + (rn + 1) + ", " + StringResources.ConfigResources.Panel + " " + panel.Subnet + ":" + panel.NodeId
                                    + " " + StringResources.CommonResources.Type + " " + GetRelayTypeDescription(relaytypefound) + "."
                                    + StringResources.ConfigResources.Expected + " " + GetRelayTypeDescription(panelRelays[relayListIndex].Type));
                            }
                        }
                        // Moves to the next project relay whether or not the types matched.
                        relayListIndex++;

                    }
                    else if (buffer != null && buffer.Length != 0 && buffer[0] != (int)LumaCANTranslate.RelayType.RELAY_NOT_IMPLEMENTED)
                    {
                        // A relay the panel reports on a port with no project relay is listed as
                        // not defined in the project.
                        relayErrors.Add("Found " + StringResources.ConfigResources.Relay + " " + (rn + 1) + ", " + StringResources.ConfigResources.Panel
                                                + " " + panel.Subnet + ":" + panel.NodeId + " - not defined in project.");
                    }

                }
                catch (LumaCANMessageLostException lcex)
                {
                    // A lost message is logged with the 0-based loop counter and rethrown, so the
                    // remaining ports are not checked and relayErrors keeps what was found so far.
                    Logger.LogMessage("I lost a LumaCAN Msg trying to query relay " + rn + " on panel " + panel.Subnet + " : " + panel.NodeId + "  " + lcex.ToString());
                    throw;
                }

            }
        }

        /// <summary>
        /// Reads the load type and the photo hold and release bytes of every port 1..Size from the
        /// panel. For ports that have a project relay, it passes them to NetworkInventoryUpdate
        /// with the relay's current Channel. Lost messages are logged and do not stop the loop.
        /// </summary>
        public static void relayTypeUpdateForExport(RelayPanel panel)
        {
            // Relays are keyed by PortNumber; two relays with the same port number make
            // Dictionary.Add throw.
            Dictionary<int, Relay> relaysToUpdate = new Dictionary<int, Relay>();
            foreach (var relay in panel.Relays)
            {
                relaysToUpdate.Add(relay.PortNumber, relay);
            }

            // Ports are numbered 1..Size here, so the loop counter goes straight into the payload.
            for (int rn = 1; rn <= panel.Size; rn++)
            {
                byte[] buffer = null;
                try
                {
                    byte[] payload = new byte[8];
                    payload[0] = 0x07;
                    payload[1] = 0xFF;
                    payload[2] = 0xFC;
                    payload[3] = 0x00;
                    payload[4] = panel.NodeId;
                    payload[5] = 0x00;
                    payload[6] = (byte)rn;
                    payload[7] = 0x03;

                    buffer = CommunicationMgr.QueryProp(panel.Subnet, panel.NodeId, LumaCanPacket.t_cmd.STS_QUERYPROP, payload, lumacan);
                }
                catch (LumaCANMessageLostException lcexRtype)
                {
                    // Unlike in relayCheckForExport, a lost message is only logged, and the port
                    // is skipped.
                    buffer = null;
                    Logger.LogMessage("LC message was lost during network inventory...relay type querying process.");
                }
                if (buffer != null)
                {
                    // An empty reply leaves the load type at 0.
                    byte loadtype = 0;
                    if (buffer.Length > 0)
                    {
                        loadtype = buffer[0];
                    }
                    byte[] buffer2 = null;
                    
                    try
                    {
                        byte[] payload2 = new byte[8];
                        payload2[0] = 0x07;
                        payload2[1] = 0xFF;
                        payload2[2] = 0xFC;
                        payload2[3] = 0x00;
                        payload2[4] = panel.NodeId;
                        payload2[5] = 0x00;
                        payload2[6] = (byte)rn;
                        // Second query for the same port, differing only in its last byte; its
                        // first two reply bytes are read as photo hold and release times.
                        payload2[7] = 0x05;

                        buffer2 = CommunicationMgr.QueryProp(panel.Subnet, panel.NodeId, LumaCanPacket.t_cmd.STS_QUERYPROP, payload2, lumacan);
                    }
                    catch (LumaCANMessageLostException lcexPholdrp)
                    {
                        buffer2 = null;
                        Logger.LogMessage("LC message was lost during network inventory...relay type querying process.");
                    }

                    // Both stay 0 when the second reply is lost or empty.
                    byte photoHoldTime = 0, photoReleaseTime = 0;
                    if (buffer2 != null && buffer2.Length > 0)
                    {
                        photoHoldTime = buffer2[0];
                        photoReleaseTime = buffer2[1];
                    }

                    // Ports without a project relay are queried, but their replies are discarded.
                    if (relaysToUpdate.ContainsKey(rn))
                    {
                        // A reply that is all zeros leaves the stored relay untouched.
                        if ( loadtype != 0 || photoHoldTime != 0 || photoReleaseTime != 0)
                        {
                            relaysToUpdate[rn].NetworkInventoryUpdate(relaysToUpdate[rn].Channel, loadtype, photoHoldTime, photoReleaseTime);
                        }
                    }
                }


            }
        }

        /// <summary>
        /// Hashes the password with a fresh random salt and writes it to the Control or Configure
        /// password column of the current project row through a parameterized UPDATE. It then
        /// mirrors the hash into Project.Current. Any other level throws before the database is
        /// touched, and Project.Current must be non-null.
        /// </summary>
        public static void SavePassword(string password, Project.SecurityLevel level) 
        {
            // ComputeHash with null makes a new salt, so saving the same password twice stores
            // different strings.
            string hashedPassword = ComputeHash(password, null);
            string colNameToUpdate = string.Empty;

            switch (level)
            {
                case Project.SecurityLevel.Control:
                    colNameToUpdate = "ControlPassword";
                    break;
                case Project.SecurityLevel.Configure:
                    colNameToUpdate = "ConfigPassword";
                    break;
                default:
                    throw new Exception("invalid password type or not specified");
            }

            // The column name is one of the two literals chosen above, and the values go in as
            // parameters.
            string sqlQuery = "UPDATE Project SET " + colNameToUpdate + " = @hashedPassword WHERE ProjectId = @projId";

            List<string> paramList = new List<string>() { "@hashedPassword", "@projId" };
            List<object> valueList = new List<object>() { hashedPassword, Project.Current.Id };

            DataAccess.DBMgr.ExecNonQuery(sqlQuery, paramList, valueList);

            // If ExecNonQuery throws, this is not reached and the in-memory project keeps its old
            // hash.
            if (colNameToUpdate == "ControlPassword")
            {
                Project.Current.ControlPassword = hashedPassword;
            }
            else
            {
                Project.Current.ConfigPassword = hashedPassword;
            }
        }

        /// <summary>
        /// Returns Base64 of the SHA-1 digest of the UTF-8 text followed by the salt, with the salt
        /// bytes appended after the 20-byte digest. A null salt is replaced by 4 to 7 random
        /// non-zero bytes; VerifyHash passes the stored salt back in to reproduce the same string.
        /// </summary>
        public static string ComputeHash(string plainText, byte[] saltBytes)
        {
            int minSaltSize = 4, maxSaltSize = 8;

            if (saltBytes == null)
            {
                Random random = new Random();
                // Random.Next excludes its upper bound, so saltSize is 4, 5, 6 or 7.
                int saltSize = random.Next(minSaltSize, maxSaltSize);
                saltBytes = new byte[saltSize];
                RNGCryptoServiceProvider rngCsp = new RNGCryptoServiceProvider();
                // GetNonZeroBytes fills the salt from the cryptographic generator with no zero
                // bytes.
                rngCsp.GetNonZeroBytes(saltBytes);
            }

            byte[] plainTextBytes = Encoding.UTF8.GetBytes(plainText);
            // Text bytes come first, then salt; for example, a 6-byte password with a 4-byte salt
            // gives 10 input bytes.
            byte[] plainTextWithSaltBytes = new byte[plainTextBytes.Length + saltBytes.Length];

            for (int i = 0; i < plainTextBytes.Length; i++) plainTextWithSaltBytes[i] = plainTextBytes[i];

            for (int i = 0; i < saltBytes.Length; i++) plainTextWithSaltBytes[plainTextBytes.Length + i] = saltBytes[i];

            SHA1Managed hash = new SHA1Managed();
            byte[] hashBytes = hash.ComputeHash(plainTextWithSaltBytes);
            // The output is the 20-byte digest followed by the salt, so a 4-byte salt gives 24
            // bytes and 32 Base64 characters, and a 7-byte salt gives 27 bytes and 36 characters.
            byte[] hashWithSaltBytes = new byte[hashBytes.Length + saltBytes.Length];

            for (int i = 0; i < hashBytes.Length; i++) hashWithSaltBytes[i] = hashBytes[i];

            for (int i = 0; i < saltBytes.Length; i++) hashWithSaltBytes[hashBytes.Length + i] = saltBytes[i];

            string hashValue = Convert.ToBase64String(hashWithSaltBytes);

            return hashValue;
        }

        /// <summary>
        /// Recovers the salt as every byte after the first 20 of the decoded value, hashes the
        /// plain text with it, and compares the two Base64 strings. A value shorter than 20 bytes
        /// returns false, and text that is not valid Base64 makes FromBase64String throw.
        /// </summary>
        public static bool VerifyHash(string plainText, string hashValue)
        {
            bool isValid = true;
            byte[] storedHashBytesOfHashAndSalt = Convert.FromBase64String(hashValue);

            int sha1HashSize = 20;

            // Too short to hold a SHA-1 digest, so it cannot be a value from ComputeHash.
            if (storedHashBytesOfHashAndSalt.Length < sha1HashSize) return false;

            // Example: a 24-byte stored value gives a 4-byte salt. Exactly 20 bytes gives an empty
            // salt, which ComputeHash uses as given because it is not null.
            byte[] saltBytes = new byte[storedHashBytesOfHashAndSalt.Length - sha1HashSize];

            for (int i = 0; i < saltBytes.Length; i++) saltBytes[i] = storedHashBytesOfHashAndSalt[sha1HashSize + i];

            string regeneratedHash = ComputeHash(plainText, saltBytes);

            // The strings are equal only for the same text and salt, since the salt is both hashed
            // and appended.
            isValid = (hashValue == regeneratedHash);

            return isValid;
        }

        #region Simple static translation functions
        /// <summary>
        /// Gets a description from the RelayType number.
        /// </summary>
        /// <param name="relayTypeId">RelayType</param>
        /// <returns></returns>
        public static string GetRelayTypeDescription(int relayTypeId)
        {
            // Maps a relay type code to its resource description; the eight control codes listed
            // just before default, and any unlisted code, return an empty string.
            string description = string.Empty;

            switch (relayTypeId)
            {
                //GENERIC
                case (int)LumaCANTranslate.RelayType.RELAY_NOT_IMPLEMENTED:
                    description = StringResources.ConfigResources.RelayType0;
                    break;
                case (int)LumaCANTranslate.RelayType.RELAY_DISABLED:
                    description = StringResources.ConfigResources.RelayType01;
                    break;
                //DRIVER
                case (int)LumaCANTranslate.RelayType.OCCUPANCY_SENSOR_DRIVER:
                    description = StringResources.ConfigResources.RelayType02;
                    break;
                case (int)LumaCANTranslate.RelayType.OPEN_LOOP_DAYLIGHTING_DRIVER:
                    description = StringResources.ConfigResources.RelayType03;
                    break;
                case (int)LumaCANTranslate.RelayType.CLOSED_LOOP_DAYLIGHTING_DRIVER:
                    description = StringResources.ConfigResources.RelayType04;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_0:
                    description = StringResources.ConfigResources.RelayType05;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_1_LOCK:
                    description = StringResources.ConfigResources.RelayType06;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_1_UNLOCK:
                    description = StringResources.ConfigResources.RelayType07;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_2_LOCK:
                    description = StringResources.ConfigResources.RelayType08;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_2_UNLOCK:
                    description = StringResources.ConfigResources.RelayType09;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_3_LOCK:
                    description = StringResources.ConfigResources.RelayType10;
                    break;
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_DRIVER_3_UNLOCK:
                    description = StringResources.ConfigResources.RelayType11;
                    break;
                case (int)LumaCANTranslate.RelayType.TRIGGER_POINT_DAYLIGHTING_DRIVER:
                    description = StringResources.ConfigResources.RelayType12;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_A_DIM_LOW_DRIVER_LOCK:
                    description = StringResources.ConfigResources.RelayType13;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_A_DIM_LOW_DRIVER_UNLOCK:
                    description = StringResources.ConfigResources.RelayType14;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_B_DIM_LOW_DRIVER_LOCK:
                    description = StringResources.ConfigResources.RelayType15;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_B_DIM_LOW_DRIVER_UNLOCK:
                    description = StringResources.ConfigResources.RelayType16;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_C_DIM_LOW_DRIVER_LOCK:
                    description = StringResources.ConfigResources.RelayType17;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_C_DIM_LOW_DRIVER_UNLOCK:
                    description = StringResources.ConfigResources.RelayType18;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_D_DIM_LOW_DRIVER_LOCK:
                    description = StringResources.ConfigResources.RelayType19;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_D_DIM_LOW_DRIVER_UNLOCK:
                    description = StringResources.ConfigResources.RelayType20;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_E_DIM_LOW_DRIVER_LOCK:
                    description = StringResources.ConfigResources.RelayType21;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_E_DIM_LOW_DRIVER_UNLOCK:
                    description = StringResources.ConfigResources.RelayType22;
                    break;
                case (int)LumaCANTranslate.RelayType.LIGHT_SHED_DRIVER_LOCKOUT:
                    description = StringResources.ConfigResources.RelayType23;
                    break;
                case (int)LumaCANTranslate.RelayType.LIGHT_SHED_DRIVER_NON_LOCKOUT:
                    description = StringResources.ConfigResources.RelayType24;
                    break;
                //CONTROL
                case (int)LumaCANTranslate.RelayType.CATEGORY_A_CONTROL:
                    description = StringResources.ConfigResources.RelayType31;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_B_CONTROL:
                    description = StringResources.ConfigResources.RelayType33;
                    break;
                case (int)LumaCANTranslate.RelayType.LIGHT_SHED_CONTROL:
                    description = StringResources.ConfigResources.RelayType36;
                    break;
                case (int)LumaCANTranslate.RelayType.NONE:
                    description = StringResources.ConfigResources.RelayType255;
                    break;
                case (int)LumaCANTranslate.RelayType.CATEGORY_C_CONTROL:
                case (int)LumaCANTranslate.RelayType.CATEGORY_D_CONTROL:
                case (int)LumaCANTranslate.RelayType.CATEGORY_E_CONTROL:
                case (int)LumaCANTranslate.RelayType.VACANCY_SENSOR_CONTROL:
                case (int)LumaCANTranslate.RelayType.OPEN_LOOP_DAYLIGHTING_CONTROL:
                case (int)LumaCANTranslate.RelayType.CLOSED_LOOP_DAYLIGHTING_CONTROL:
                case (int)LumaCANTranslate.RelayType.WALL_SWITCH_DIM_LOW_CONTROL:
                case (int)LumaCANTranslate.RelayType.TRIGGER_POINT_DAYLIGHTING_CONTROL:
                default:
                    break;
            }

            return description;
        }

        /// <summary>
        /// Gets a description from the DeviceType
        /// </summary>
        /// <param name="type">DeviceType</param>
        /// <returns></returns>
        public static string GetDeviceTypeDescription(DeviceType type)
        {
            // Returns the resource name for each listed device type, and the Undefined text for
            // any other.
            if (type == DeviceType.OccupancySensor)
            {
                return StringResources.ConfigResources.OccupancySensor;
            }
            else if (type == DeviceType.ClosedLoopPhotocell)
            {
                return StringResources.ConfigResources.ClosedLoopPhotocell;
            }
            else if (type == DeviceType.OpenLoopPhotocell)
            {
                return StringResources.ConfigResources.OpenLoopPhotocell;
            }
            else if (type == DeviceType.TriggerPointPhotocell)
            {
                return StringResources.ConfigResources.TriggerPointPhotocell;
            }
            else if (type == DeviceType.MomentaryContactLVSwitchButton)
            {
                return StringResources.ConfigResources.MomentaryContactLVSwitchButton;
            }
            else if (type == DeviceType.MaintainedLVSwitchButton)
            {
                return StringResources.ConfigResources.MaintainedLVSwitchButton;
            }
            else if (type == DeviceType.OnOffLVSwitchButton)
            {
                return StringResources.ConfigResources.OnOffLVSwitchButton;
            }
            else if (type == DeviceType.OnOnlyLVSwitchButton)
            {
                return StringResources.ConfigResources.OnOnlyLVSwitchButton;
            }
            else if (type == DeviceType.OffOnlyLVSwitchButton)
            {
                return StringResources.ConfigResources.OffOnlyLVSwitchButton;
            }
            else if (type == DeviceType.BrightenLVSwitchButton)
            {
                return StringResources.ConfigResources.BrightenLVSwitchButton;
            }
            else if (type == DeviceType.DimLVSwitchButton)
            {
                return StringResources.ConfigResources.DimLVSwitchButton;
            }
            else if (type == DeviceType.MomentaryDSButton)
            {
                return StringResources.ConfigResources.MomentaryDSButton;
            }
            else if (type == DeviceType.OnOnlyDSButton)
            {
                return StringResources.ConfigResources.OnOnlyDSButton;
            }
            else if (type == DeviceType.OffOnlyDSButton)
            {
                return StringResources.ConfigResources.OffOnlyDSButton;
            }
            else if (type == DeviceType.BrightenDSButton)
            {
                return StringResources.ConfigResources.BrightenDSButton;
            }
            else if (type == DeviceType.DimDSButton)
            {
                return StringResources.ConfigResources.DimDSButton;
            }
            else if (type == DeviceType.KeySwitchButton)
            {
                return StringResources.ConfigResources.KeySwitchButton;
            }
            else if (type == DeviceType.LoadShedTrigger)
            {
                return StringResources.ConfigResources.LoadShedTrigger;
            }
            else
            {
                return StringResources.ConfigResources.Undefined;
            }
        }
        #endregion

        #region Network Inventory/Sync Detected To Storage

        /// <summary>
        /// Looks at each device stored in the database and checks if it was detected during the search.
        /// If not, it is added to a list to remove from storage.
        /// </summary>
        public static void SyncDetectedAndStoredNodes( bool provideOptionToDelete )
        {
            // Refills the four to-delete lists with stored devices that have no detected node at
            // the same subnet and node ID in the same size bucket. A device detected at its
            // address but with a different size therefore counts as missing here and as new in
            // SyncStoredAndDetectedNodes. With provideOptionToDelete true and at least one entry,
            // the user is asked once to delete them all; No leaves storage untouched.
            relayPanelsToDelete.Clear();
            aiBoardsToDelete.Clear();
            digitalSwitchesToDelete.Clear();
            drcSmartPacksToDelete.Clear();

            bool found = false;
            // Each bucket is a linear search of the detected list for every stored key, comparing
            // subnet and node ID rather than the key objects.
            foreach (var luma in previouslyStoredMpus_8Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedMpus_8Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                // A stored key not found in the same-size detected list sends its stored entity to
                // the delete list.
                if (!found)
                {
                    relayPanelsToDelete.Add(previouslyStoredMpus_8Port[luma]);
                }
            }
            foreach (var luma in previouslyStoredMpus_16Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedMpus_16Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToDelete.Add(previouslyStoredMpus_16Port[luma]);
                }
            }
            foreach (var luma in previouslyStoredMpus_32Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedMpus_32Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToDelete.Add(previouslyStoredMpus_32Port[luma]);
                }
            }
            foreach (var luma in previouslyStoredMpus_48Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedMpus_48Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToDelete.Add(previouslyStoredMpus_48Port[luma]);
                }
            }

            foreach (var luma in previouslyStoredAIBoards_8Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedAIBoards_8Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    aiBoardsToDelete.Add(previouslyStoredAIBoards_8Port[luma]);
                }
            }
            foreach (var luma in previouslyStoredAIBoards_16Port.Keys)
            {
                found = false;
                foreach (var luma2 in detectedAIBoards_16Port)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    aiBoardsToDelete.Add(previouslyStoredAIBoards_16Port[luma]);
                }
            }

            foreach (var luma in previouslyStoredDigitalSwitches_1Button.Keys)
            {
                found = false;
                foreach (var luma2 in detectedDigitalSwitches_1Button)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToDelete.Add(previouslyStoredDigitalSwitches_1Button[luma]);
                }
            }
            foreach (var luma in previouslyStoredDigitalSwitches_2Button.Keys)
            {
                found = false;
                foreach (var luma2 in detectedDigitalSwitches_2Button)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToDelete.Add(previouslyStoredDigitalSwitches_2Button[luma]);
                }
            }
            foreach (var luma in previouslyStoredDigitalSwitches_4Button.Keys)
            {
                found = false;
                foreach (var luma2 in detectedDigitalSwitches_4Button)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToDelete.Add(previouslyStoredDigitalSwitches_4Button[luma]);
                }
            }
            foreach (var luma in previouslyStoredDigitalSwitches_1Lock.Keys)
            {
                found = false;
                foreach (var luma2 in detectedDigitalSwitches_1Lock)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToDelete.Add(previouslyStoredDigitalSwitches_1Lock[luma]);
                }
            }
            foreach (var luma in previouslyStoredDigitalSwitches_8ButtonGT.Keys)
            {
                found = false;
                foreach (var luma2 in detectedDigitalSwitches_8ButtonGT)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToDelete.Add(previouslyStoredDigitalSwitches_8ButtonGT[luma]);
                }
            }

            // All stored DRC SmartPacks are compared against the one detected DRC list.
            foreach (var luma in previouslyStoredDRCSmartPack_all.Keys)
            {
                found = false;
                // Logs the detected DRC count once per stored DRC.
                Logger.LogMessage("detectedDRCSmartPacks_all.Size : " + detectedDRCSmartPacks_all.Count);
                foreach (var luma2 in detectedDRCSmartPacks_all)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    Logger.LogMessage("Adding DRC to deleteList");
                    drcSmartPacksToDelete.Add(previouslyStoredDRCSmartPack_all[luma]);
                }
            }

            // With false, the method only rebuilds the lists; areThereRelayPanelChanges and
            // getMissingAndMismatchedNodeDetails call it that way.
            if (provideOptionToDelete)
            {
                int totalDeleted = relayPanelsToDelete.Count + aiBoardsToDelete.Count + digitalSwitchesToDelete.Count + drcSmartPacksToDelete.Count;
                if (totalDeleted > 0)
                {
                    // The prompt shows the total count and defaults to No.
                    if (MessageBox.Show(String.Format(StringResources.ConfigResources.PromptForNetworkInventoryNodeDelete, totalDeleted), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                    {
                        // Each list is walked from its last entry; the entries stay in the lists
                        // after deletion.
                        for (int i = relayPanelsToDelete.Count - 1; i >= 0; i--)
                        {
                            // Before a panel is deleted, groups that still use its channels are
                            // named in a warning, with the group Id shown one higher: Id 0 "Lobby"
                            // appears as "(1) Lobby". This warning does not edit the groups.
                            List<Entities.Group> groups = RelayPanel.GetAllChannelGroups(relayPanelsToDelete[i].Id);

                            if (groups.Count > 0)
                            {
                                string groupsStr;
                                if (groups.Count > 1)
                                {
                                    groupsStr = "Groups: ";
                                }
                                else
                                {
                                    groupsStr = "Group: ";
                                }

                                foreach (var g in groups)
                                {
                                    groupsStr += "(" + (g.Id + 1) + ") " + g.Description + " ";
                                }

                                string message = "Panel " + relayPanelsToDelete[i].Subnet + ":" + relayPanelsToDelete[i].NodeId + " had relays in " + groupsStr;

                                if (groups.Count > 1)
                                {
                                    message += ". In order for these groups to function properly, you will need to remove this panels channels from these groups.";
                                }
                                else
                                {
                                    message += ". In order for this group to function properly, you will need to remove this panels channels from this group.";
                                }
                                MessageBox.Show(message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            }

                            // Each relay assigned to an area gets that area's EntryNumber in
                            // EmbeddedNumber before it is unassigned; then the panel is deleted
                            // and counted.
                            List<Relay> storedRelays = relayPanelsToDelete[i].Relays;
                            foreach (var relay in storedRelays)
                            {
                                Area buttonsArea = Area.GetAreaRelayAssignedTo(relay);
                                if (buttonsArea != null)
                                {
                                    relay.EmbeddedNumber = buttonsArea.EntryNumber; ;
                                    buttonsArea.UnassignRelay(relay);
                                }
                            }
                            relayPanelsToDelete[i].Delete();
                            nodesDeletedCount++;
                        }
                        // AI board deletion first unassigns the board's occupancy sensors,
                        // photocells, switch buttons and load shed triggers from their areas.
                        for (int i = aiBoardsToDelete.Count - 1; i >= 0; i--)
                        {
                            List<OccSensor> occSensors = aiBoardsToDelete[i].OccSensors;
                            foreach (OccSensor occSensor in occSensors)
                            {
                                occSensor.UnAssignFromArea();
                            }
                            List<Photocell> photocells = aiBoardsToDelete[i].Photocells;
                            foreach (Photocell photocell in photocells)
                            {
                                photocell.UnassignFromArea();
                            }

                            List<SwitchButton> switchButtons = aiBoardsToDelete[i].SwitchButtons;
                            foreach (SwitchButton switchButton in switchButtons)
                            {
                                switchButton.UnassignFromArea();
                            }
                            List<LoadShedTrigger> loadShedTriggers = aiBoardsToDelete[i].LoadShedTriggers;
                            foreach (LoadShedTrigger loadShedTrigger in loadShedTriggers)
                            {
                                loadShedTrigger.UnassignFromArea();
                            }
                            aiBoardsToDelete[i].Delete();
                            nodesDeletedCount++;
                        }
                        // A switch button assigned to an area is unassigned from it; an unassigned
                        // button has its channels and groups cleared instead.
                        for (int i = digitalSwitchesToDelete.Count - 1; i >= 0; i--)
                        {
                            for (int j = digitalSwitchesToDelete[i].Buttons.Count - 1; j >= 0; j--)
                            {
                                Area buttonsArea = Area.GetAreaDeviceAssignedTo(digitalSwitchesToDelete[i].Buttons[j]);
                                if (buttonsArea != null)
                                {
                                    digitalSwitchesToDelete[i].Buttons[j].UnassignFromArea();
                                }
                                else
                                {
                                    digitalSwitchesToDelete[i].Buttons[j].ClearChannelsAndGroups();
                                }
                            }
                            digitalSwitchesToDelete[i].Delete();
                            nodesDeletedCount++;
                        }
                        // DRC relays are handled like panel relays: the area EntryNumber is copied
                        // into EmbeddedNumber, the relay is unassigned, and then the pack is
                        // deleted and counted.
                        for (int i = (drcSmartPacksToDelete.Count - 1); i >= 0; i--)
                        {
                            Logger.LogMessage("drcSmartPacksToDelete.Count : " + drcSmartPacksToDelete.Count + " i : " + i);
                            // The pack's relays are fetched from storage by its Id.
                            List<DRCRelay> drcRelays = DRCRelay.GetRelaysFromDRCSmartPack(drcSmartPacksToDelete[i].Id);
                            Logger.LogMessage("drcRelays.Count : " + drcRelays.Count);
                            foreach (var drcRelay in drcRelays)
                            {
                                Area area = drcRelay.GetAreaDRCRelayAssignedTo();
                                if (area != null)
                                {
                                    drcRelay.EmbeddedNumber = area.EntryNumber; ;
                                    area.UnassignDRCRelay(drcRelay);
                                }

                            }
                            drcSmartPacksToDelete[i].Delete();
                            nodesDeletedCount++;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the lists of nodes found on the network that do not exist in the database.
        /// </summary>
        public static void SyncStoredAndDetectedNodes()
        {            
            // Refills the four to-add lists with new, unsaved entities for detected nodes whose
            // address is not among the stored keys of the same bucket. Sizes come from the bucket,
            // so a node in detectedMpus_32Port becomes a RelayPanel with Size 32; subnet and node
            // ID are narrowed with a byte cast.
            relayPanelsToAdd.Clear();
            aiBoardsToAdd.Clear();
            digitalSwitchesToAdd.Clear();
            drcSmartPacksToAdd.Clear();

            bool found = false;
            // The reverse of the search in SyncDetectedAndStoredNodes: each detected address is
            // looked up among the stored keys of the same bucket.
            foreach (var luma in detectedMpus_8Port)
            {
                found = false;
                foreach(var luma2 in previouslyStoredMpus_8Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // Only subnet, node ID and size are set on the new panel.
                    relayPanelsToAdd.Add(new RelayPanel() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 8 });
                }
            }
            foreach (var luma in detectedMpus_16Port)
            {
                found = false;
                foreach(var luma2 in previouslyStoredMpus_16Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToAdd.Add(new RelayPanel() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 16 });
                }
            }
            foreach (var luma in detectedMpus_32Port)
            {
                found = false;
                foreach(var luma2 in previouslyStoredMpus_32Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToAdd.Add(new RelayPanel() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 32 });
                }
            }
            foreach (var luma in detectedMpus_48Port)
            {
                found = false;
                foreach(var luma2 in previouslyStoredMpus_48Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    relayPanelsToAdd.Add(new RelayPanel() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 48 });
                }
            }
          
            foreach (var luma in detectedAIBoards_8Port)
            {
                found = false;
                foreach (var luma2 in previouslyStoredAIBoards_8Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // AI boards from the 8 and 16 buckets get Size 8 and 16.
                    aiBoardsToAdd.Add(new AIBoard() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 8 });
                }
            }
            foreach (var luma in detectedAIBoards_16Port)
            {
                found = false;
                foreach (var luma2 in previouslyStoredAIBoards_16Port.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    aiBoardsToAdd.Add(new AIBoard() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 16 });
                }
            }



            foreach (var luma in detectedDigitalSwitches_1Button)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDigitalSwitches_1Button.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // Digital switch sizes follow the bucket: 1, 2 and 4 for the button buckets, 3
                    // for the 1Lock bucket and 8 for the 8ButtonGT bucket, matching
                    // clearPreviousConfig.
                    digitalSwitchesToAdd.Add(new DigitalSwitch() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 1 });
                }
            }
            foreach (var luma in detectedDigitalSwitches_2Button)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDigitalSwitches_2Button.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToAdd.Add(new DigitalSwitch() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 2 });
                }
            }
            foreach (var luma in detectedDigitalSwitches_4Button)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDigitalSwitches_4Button.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToAdd.Add(new DigitalSwitch() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 4 });
                }
            }
            foreach (var luma in detectedDigitalSwitches_1Lock)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDigitalSwitches_1Lock.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToAdd.Add(new DigitalSwitch() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 3 });
                }
            }
            foreach (var luma in detectedDigitalSwitches_8ButtonGT)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDigitalSwitches_8ButtonGT.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    digitalSwitchesToAdd.Add(new DigitalSwitch() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 8 });
                }
            }

            foreach (var luma in detectedDRCSmartPacks_all)
            {
                found = false;
                foreach (var luma2 in previouslyStoredDRCSmartPack_all.Keys)
                {
                    if (luma2.Subnet == luma.Subnet && luma2.NodeId == luma.NodeId)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // DRC entries are created with Size 0.
                    drcSmartPacksToAdd.Add(new DRCSmartPack() { Subnet = (byte)luma.Subnet, NodeId = (byte)luma.NodeId, Size = 0 });
                }
            }
        }

        #endregion Network Inventory/Sync Detected To Storage

        /// <summary>
        /// Gets the "blink warn time" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetBlinkWarnTimes()
        {
            // 250 items from 254 down to 5, each labelled with its value times 0.1 in seconds, so
            // 50 stands for about 5 seconds.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 254; i > 4; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, ((float)i * 0.1) + " " + StringResources.CommonResources.SecondsAbbreviation));
            }

            return items;
        }

        public static List<HandheldUpDownItem> GetBTMBlinkWarnTimes()
        {
            // Fixed codes 6 down to 0 with resource labels; like most lists here, larger values
            // come first.
            return new List<HandheldUpDownItem>() 
            {
                new HandheldUpDownItem((short)6, StringResources.CommonResources.BlinkTimeValue6),
                new HandheldUpDownItem((short)5, StringResources.CommonResources.BlinkTimeValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.BlinkTimeValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.BlinkTimeValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.BlinkTimeValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.BlinkTimeValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.BlinkTimeValue0)
            };
        }

        /// <summary>
        /// Gets the "blink warn delay" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetBlinkWarnDelays()
        {
            // 254 items from 254 down to 1, with the value itself shown in minutes.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 254; i > 0; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + " " + StringResources.CommonResources.MinutesAbbreviation));
            }

            return items;
        }

        public static List<HandheldUpDownItem> GetEthernetModes()
        {
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            // Three codes, 0, 1 and 2, with fixed English labels.
            items.Add(new HandheldUpDownItem((short)0x00000000, "Disabled"));
            items.Add(new HandheldUpDownItem((short)0x00000001, "LC Bridging Off"));
            items.Add(new HandheldUpDownItem((short)0x00000002, "LC Bridging On"));

            return items;

        }

        public static List<HandheldUpDownItem> GetBTMBlinkWarnDelays()
        {
            // Codes 14 down to 0 with resource labels.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)14, StringResources.CommonResources.BlinkDelayValue14),
                new HandheldUpDownItem((short)13, StringResources.CommonResources.BlinkDelayValue13),
                new HandheldUpDownItem((short)12, StringResources.CommonResources.BlinkDelayValue12),
                new HandheldUpDownItem((short)11, StringResources.CommonResources.BlinkDelayValue11),
                new HandheldUpDownItem((short)10, StringResources.CommonResources.BlinkDelayValue10),
                new HandheldUpDownItem((short)9, StringResources.CommonResources.BlinkDelayValue9),
                new HandheldUpDownItem((short)8, StringResources.CommonResources.BlinkDelayValue8),
                new HandheldUpDownItem((short)7, StringResources.CommonResources.BlinkDelayValue7),
                new HandheldUpDownItem((short)6, StringResources.CommonResources.BlinkDelayValue6),
                new HandheldUpDownItem((short)5, StringResources.CommonResources.BlinkDelayValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.BlinkDelayValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.BlinkDelayValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.BlinkDelayValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.BlinkDelayValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.BlinkDelayValue0)
            };
        }


        /// <summary>
        /// Gets the "blink warn override" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetBlinkWarnOverrides()
        {
            // The same 254-to-1 minute range as GetBlinkWarnDelays.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 254; i > 0; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + " " + StringResources.CommonResources.MinutesAbbreviation));
            }

            return items;
        }

        public static List<HandheldUpDownItem> GetBTMBlinkWarnOverrides()
        {
            // Codes 13 down to 0 with resource labels.
            return new List<HandheldUpDownItem>() 
            {
                new HandheldUpDownItem((short)13, StringResources.CommonResources.BlinkOffOvrdValue13),
                new HandheldUpDownItem((short)12, StringResources.CommonResources.BlinkOffOvrdValue12),
                new HandheldUpDownItem((short)11, StringResources.CommonResources.BlinkOffOvrdValue11),
                new HandheldUpDownItem((short)10, StringResources.CommonResources.BlinkOffOvrdValue10),
                new HandheldUpDownItem((short)9, StringResources.CommonResources.BlinkOffOvrdValue9),
                new HandheldUpDownItem((short)8, StringResources.CommonResources.BlinkOffOvrdValue8),
                new HandheldUpDownItem((short)7, StringResources.CommonResources.BlinkOffOvrdValue7),
                new HandheldUpDownItem((short)6, StringResources.CommonResources.BlinkOffOvrdValue6),
                new HandheldUpDownItem((short)5, StringResources.CommonResources.BlinkOffOvrdValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.BlinkOffOvrdValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.BlinkOffOvrdValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.BlinkOffOvrdValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.BlinkOffOvrdValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.BlinkOffOvrdValue0)
            };
        }

        /// <summary>
        /// Gets the "day of the week" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetDaysOfWeek()
        {
            // Uses DayOfWeek values, Sunday first, with English names.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem(DayOfWeek.Sunday, "Sunday"),
                new HandheldUpDownItem(DayOfWeek.Monday, "Monday"),
                new HandheldUpDownItem(DayOfWeek.Tuesday, "Tuesday"),
                new HandheldUpDownItem(DayOfWeek.Wednesday, "Wednesday"),
                new HandheldUpDownItem(DayOfWeek.Thursday, "Thursday"),
                new HandheldUpDownItem(DayOfWeek.Friday, "Friday"),
                new HandheldUpDownItem(DayOfWeek.Saturday, "Saturday")
            };
        }

        /// <summary>
        /// Gets the "hour of the day" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetHoursOfDay()
        {
            // Hour codes 0 to 23 labelled on a 12-hour clock: 0 is 12AM and 12 is 12PM.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)0, "12AM"),
                new HandheldUpDownItem((short)1, "1AM"),
                new HandheldUpDownItem((short)2, "2AM"),
                new HandheldUpDownItem((short)3, "3AM"),
                new HandheldUpDownItem((short)4, "4AM"),
                new HandheldUpDownItem((short)5, "5AM"),
                new HandheldUpDownItem((short)6, "6AM"),
                new HandheldUpDownItem((short)7, "7AM"),
                new HandheldUpDownItem((short)8, "8AM"),
                new HandheldUpDownItem((short)9, "9AM"),
                new HandheldUpDownItem((short)10, "10AM"),
                new HandheldUpDownItem((short)11, "11AM"),
                new HandheldUpDownItem((short)12, "12PM"),
                new HandheldUpDownItem((short)13, "1PM"),
                new HandheldUpDownItem((short)14, "2PM"),
                new HandheldUpDownItem((short)15, "3PM"),
                new HandheldUpDownItem((short)16, "4PM"),
                new HandheldUpDownItem((short)17, "5PM"),
                new HandheldUpDownItem((short)18, "6PM"),
                new HandheldUpDownItem((short)19, "7PM"),
                new HandheldUpDownItem((short)20, "8PM"),
                new HandheldUpDownItem((short)21, "9PM"),
                new HandheldUpDownItem((short)22, "10PM"),
                new HandheldUpDownItem((short)23, "11PM")
            };
        }

        /// <summary>
        /// Gets the emergency action items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetEmergencyActions()
        {
            // Codes 2, 1 and 0 with resource labels.
            return new List<HandheldUpDownItem>()
            {                
                new HandheldUpDownItem((short)2, StringResources.CommonResources.EmergencyActionValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.EmergencyActionValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.EmergencyActionValue0)
            };
        }

        /// <summary>
        /// Gets the "load shed dimming percent" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetLoadShedDimmingPercents()
        {
            // Values 50 down to 15, then 0; 1 to 14 are not offered, giving 37 items.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 50; i >= 15; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + "%"));
            }
            items.Add(new HandheldUpDownItem((short)0, "0%"));

            return items;
        }

        /// <summary>
        /// Gets the "load shed non dimming action" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetLoadShedNonDimmingActions()
        {
            // 0 is Off and 1 is On.
            return new List<HandheldUpDownItem>()
            {                
                new HandheldUpDownItem((short)0, StringResources.CommonResources.Off),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.On),
            };
        }

        /// <summary>
        /// Gets the "load shed photo target percent" items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetLoadShedPhotoTargetPercents()
        {
            // 101 items from 100% down to 0%.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 100; i >= 0; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + "%"));
            }

            return items;
        }

        /// <summary>
        /// Gets a list of months for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetMonths()
        {
            // Months 1 to 12 in ascending order, labelled by number.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 1; i < 13; i++)
            {
                items.Add(new HandheldUpDownItem((short)i, i.ToString()));
            }

            return items;
        }

        /// <summary>
        /// Gets a list of weeks for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetWeeks()
        {
            // Week codes 1 to 5, where 5 is labelled last.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)1, "1st"),
                new HandheldUpDownItem((short)2, "2nd"),
                new HandheldUpDownItem((short)3, "3rd"),
                new HandheldUpDownItem((short)4, "4th"),
                new HandheldUpDownItem((short)5, "last")
            };
        }

        /// <summary>
        /// Gets the occupancy and on-only delay items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetSwitchDelays()
        {
            // 14 is Infinite and comes first, followed by 7 down to 0; codes 8 to 13 are not
            // offered.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)14, "Infinite"),
                new HandheldUpDownItem((short)7, StringResources.CommonResources.SwitchDelayValue7),
                new HandheldUpDownItem((short)6, StringResources.CommonResources.SwitchDelayValue6),
                new HandheldUpDownItem((short)5, StringResources.CommonResources.SwitchDelayValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.SwitchDelayValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.SwitchDelayValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.SwitchDelayValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.SwitchDelayValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.SwitchDelayValue0)
            };
        }

        /// <summary>
        /// Gets the occupancy delay items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetOccDelays()
        {
            // Codes 7 down to 0 with resource labels.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)7, StringResources.CommonResources.OccSensorDelayValue7),
                new HandheldUpDownItem((short)6, StringResources.CommonResources.OccSensorDelayValue6),
                new HandheldUpDownItem((short)5, StringResources.CommonResources.OccSensorDelayValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.OccSensorDelayValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.OccSensorDelayValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.OccSensorDelayValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.OccSensorDelayValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.OccSensorDelayValue0)
            };
        }

        /// <summary>
        /// Gets the photocell delay items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetPCDelays()
        {
            // Codes 5 down to 0 with resource labels.
            return new List<HandheldUpDownItem>()
            {
                new HandheldUpDownItem((short)5, StringResources.CommonResources.PhotocellDelayValue5),
                new HandheldUpDownItem((short)4, StringResources.CommonResources.PhotocellDelayValue4),
                new HandheldUpDownItem((short)3, StringResources.CommonResources.PhotocellDelayValue3),
                new HandheldUpDownItem((short)2, StringResources.CommonResources.PhotocellDelayValue2),
                new HandheldUpDownItem((short)1, StringResources.CommonResources.PhotocellDelayValue1),
                new HandheldUpDownItem((short)0, StringResources.CommonResources.PhotocellDelayValue0)
            };
        }

        /// <summary>
        /// 255 items from 254 down to 0, each value counting half minutes. The label is value/2
        /// plus .0 or .5 from the odd bit, so 3 reads 1.5 and 254 reads 127.0 minutes.
        /// </summary>
        public static List<HandheldUpDownItem> GetDelays()
        {
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 254; i >= 0; i--)
            {
                string cycledDelay = ((int)i / 2) + "." + (int)((i % 2) * 5) + " " + StringResources.CommonResources.MinutesAbbreviation;

                items.Add(new HandheldUpDownItem((short)i, cycledDelay));
            }

            return items;
        }

        /// <summary>
        /// 254 items from 254 down to 1 minute; 0 is not offered.
        /// </summary>
        public static List<HandheldUpDownItem> GetSwitchButtonDelays()
        {
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 254; i >= 1; i--)
            {
                string otherDelay = i + " " + StringResources.CommonResources.MinutesAbbreviation;
                items.Add(new HandheldUpDownItem((short)i, otherDelay));
            }

            return items;
        }

        /// <summary>
        /// Gets the percentage items list for input validation dropdown boxes.
        /// </summary>
        /// <returns></returns>
        public static List<HandheldUpDownItem> GetInitialLevelPercentageItems()
        {
            // 100% down to 1%.
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 100; i >= 1; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + "%"));
            }

            return items;
        }

        /// <summary>
        /// 50% down to 1%.
        /// </summary>
        public static List<HandheldUpDownItem> GetPartialOnOffLevelPercentageItems()
        {
            List<HandheldUpDownItem> items = new List<HandheldUpDownItem>();

            for (int i = 50; i >= 1; i--)
            {
                items.Add(new HandheldUpDownItem((short)i, i + "%"));
            }

            return items;
        }



        /// <summary>
        /// Closes any of the seven area forms that KeypadMgr.OpenForms holds under these names.
        /// </summary>
        public static void CloseAreaForms()
        {
            // Each form is looked up by name and closed only when present.
            if (KeypadMgr.OpenForms.ContainsKey("AreaRelayListForm"))
            {
                KeypadMgr.OpenForms["AreaRelayListForm"].Close();
            }

            if (KeypadMgr.OpenForms.ContainsKey("AreaGroupListForm"))
            {
                KeypadMgr.OpenForms["AreaGroupListForm"].Close();
            }

            if (KeypadMgr.OpenForms.ContainsKey("AreaSwitchListForm"))
            {
                KeypadMgr.OpenForms["AreaSwitchListForm"].Close();
            }

            if (KeypadMgr.OpenForms.ContainsKey("AreaOccSensorListForm"))
            {
                KeypadMgr.OpenForms["AreaOccSensorListForm"].Close();
            }

            if (KeypadMgr.OpenForms.ContainsKey("AreaPhotocellListForm"))
            {
                KeypadMgr.OpenForms["AreaPhotocellListForm"].Close();
            }

            if (KeypadMgr.OpenForms.ContainsKey("AreaLoadShedTriggerListForm"))
            {
                KeypadMgr.OpenForms["AreaLoadShedTriggerListForm"].Close();
            }

            // The detail form is cast to AreaDetailForm before closing; the others are closed
            // through the stored reference as it is.
            if (KeypadMgr.OpenForms.ContainsKey("AreaDetailForm"))
            {
                AreaDetailForm form = (AreaDetailForm)KeypadMgr.OpenForms["AreaDetailForm"];
                form.Close();
            }
        }

        /// <summary>
        /// Turns a captured packet into a node reply. The Raw text is split on commas, and fields 4
        /// to 8 become type, subtype and the three version numbers. The packet SourceID becomes the
        /// node ID, subnet is always 0 and the running app code is fixed at 10. A non-numeric field
        /// makes Convert.ToInt32 throw, which in discoverNodes ends the pass.
        /// </summary>
        public static void PacketEvent(GenericPacket packet)
        {
            var dataArr = packet.Raw.Split(',');
            // Packets with eight or fewer comma-separated fields are ignored.
            if (dataArr.Length > 8)
            {
                NetInteraction_NodeReplied(0,
                           (int)packet.SourceID, System.Convert.ToInt32(dataArr[4]), System.Convert.ToInt32(dataArr[5]), System.Convert.ToInt32(dataArr[6]), System.Convert.ToInt32(dataArr[7]), System.Convert.ToInt32(dataArr[8]), 10);


            }
        }

        /// <summary>
        /// Fires upon a network node response.
        /// </summary>
        /// <param name="subnet">Contains the subnet of the responding node.</param>
        /// <param name="nodeId">Contains the node ID of the responding node.</param>
        public static void NetInteraction_NodeReplied(int subnet, int nodeId, int type, int subType, int majorVersion, int minorVersion, int maintVersion, int runningAppCode)
        {
            if (nodeId == 0) // this is the tool...4 devices share Luma Can Address 0 because they were never assigned
                return;

            // Routes the reply by device type; any other type is ignored in both modes.
            var typeType = (LumaCANTranslate.LumaCANDeviceType)type;

            // During network inventory the reply is recorded through the Process...NodeReply
            // methods; otherwise it goes to the handlers subscribed to the detection events.
            if (isNetworkInventoryProcessing)
            {
                switch (typeType)
                {
                    case LumaCANTranslate.LumaCANDeviceType.GreenMPU:
                        ProcessMPUNodeReply(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                        break;
                    case LumaCANTranslate.LumaCANDeviceType.GreenAIBoard:
                        ProcessAIBoardNodeReply(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                        break;
                    case LumaCANTranslate.LumaCANDeviceType.GreenDigitalSwitch:
                        ProcessDSNodeReply(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                        break;
                    case LumaCANTranslate.LumaCANDeviceType.GreenDRC:
                        ProcessDRCNodeReply(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                        break;
                }
            }
            else
            {
                // In this mode each type invokes its backing delegate directly, so with no
                // subscriber for that type the call throws NullReferenceException; discoverNodes
                // attaches all four before replaying.
                if (typeType == LumaCANTranslate.LumaCANDeviceType.GreenMPU)
                {
                    _MPUDetected(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                }
                else if (typeType == LumaCANTranslate.LumaCANDeviceType.GreenAIBoard)
                {
                    _AIBoardDetected(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                }
                else if (typeType == LumaCANTranslate.LumaCANDeviceType.GreenDigitalSwitch)
                {
                    _DigitalSwitchDetected(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                }
                else if (typeType == LumaCANTranslate.LumaCANDeviceType.GreenDRC)
                {
                    _DRCSmartPackDetected(subnet, nodeId, subType, majorVersion, minorVersion, maintVersion, runningAppCode);
                }
            }
        }

        /// <summary>
        /// Records an MPU reply under objSyncLock. It adds the address to its size list and
        /// allDetectedMpus, and notes whether a stored panel of the same size has this address. It
        /// then counts the node, raises NodeDetected and appends a NetworkInventoryDevice to
        /// networkInventoryMPU. A subtype outside the four sizes is logged and dropped without
        /// being counted.
        /// </summary>
        private static void ProcessMPUNodeReply(int subnet, int nodeId, int subType, int majorVer, int minorVer, int maintVer, int runningAppCode)
        {
            // All the Process...NodeReply methods share objSyncLock, so replies are recorded one
            // at a time.
            lock (objSyncLock)
            {
                // The thread is listed for the duration of the body and removed on both the normal
                // return and the early return.
                workingThreads.Add(Thread.CurrentThread);
                bool found = false;

                LumaCanAddress tmpLumaAddr = new LumaCanAddress();
                tmpLumaAddr.Subnet = subnet;
                tmpLumaAddr.NodeId = nodeId;

                // The subtype decides both the size recorded and which stored dictionary is
                // searched.
                LumaCANTranslate.GreenMPU_DeviceSubType subDevType = (LumaCANTranslate.GreenMPU_DeviceSubType)subType;
                int size = 0;
                switch (subDevType)
                {
                    #region Size
                    case LumaCANTranslate.GreenMPU_DeviceSubType.StandAlone:
                        size = 8;
                        detectedMpus_8Port.Add(tmpLumaAddr);
                        allDetectedMpus.Add(tmpLumaAddr);
                        // PreviouslyDetected becomes true only for a stored panel of the same size
                        // at this address; a stored panel of another size leaves it false.
                        foreach (var item in previouslyStoredMpus_8Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_16:
                        size = 16;
                        detectedMpus_16Port.Add(tmpLumaAddr);
                        allDetectedMpus.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredMpus_16Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_32:
                        size = 32;
                        detectedMpus_32Port.Add(tmpLumaAddr);
                        allDetectedMpus.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredMpus_32Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenMPU_DeviceSubType.Networked_48:
                        size = 48;
                        detectedMpus_48Port.Add(tmpLumaAddr);
                        allDetectedMpus.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredMpus_48Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    #endregion
                    // An unknown size is dropped before counting, so it appears in neither the
                    // detected lists nor networkInventoryMPU.
                    default:
                        Logger.LogMessage("Invalid MPU size detected by Network Inventory process");
                        workingThreads.Remove(Thread.CurrentThread);
                        return;
                }

                totalNodesDetectedCount++;
                if (_NodeDetected != null)
                {
                    // NodeDetected is raised with a null sender and empty EventArgs after the
                    // counter has been raised.
                    _NodeDetected(null, new EventArgs());
                }

                // The record carries the reply's versions and running app code, together with the
                // size and the PreviouslyDetected flag worked out above.
                networkInventoryMPU.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenMPU, MajorVersion = majorVer, MinorVersion = minorVer, MaintVersion = maintVer, Size = size, RunningAppCode = runningAppCode, PreviouslyDetected = found });

                workingThreads.Remove(Thread.CurrentThread);
            }
        }
        /// <summary>
        /// Same recording for AI boards into networkInventoryAI.
        /// </summary>
        private static void ProcessAIBoardNodeReply(int subnet, int nodeId, int subType, int majorVer, int minorVer, int maintVer, int runningAppCode)
        {
            lock (objSyncLock)
            {
                workingThreads.Add(Thread.CurrentThread);
                bool found = false;

                LumaCanAddress tmpLumaAddr = new LumaCanAddress();
                tmpLumaAddr.Subnet = subnet;
                tmpLumaAddr.NodeId = nodeId;

                LumaCANTranslate.GreenAIBoard_DeviceSubType subDevType = (LumaCANTranslate.GreenAIBoard_DeviceSubType)subType;
                int size = 0;
                // There is no default branch: an unknown subtype leaves size 0 and found false,
                // but is still counted and recorded.
                switch (subDevType)
                {
                    #region Size
                    case LumaCANTranslate.GreenAIBoard_DeviceSubType.EightInput:
                        size = 8;
                        detectedAIBoards_8Port.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredAIBoards_8Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenAIBoard_DeviceSubType.SixteenInput:
                        size = 16;
                        detectedAIBoards_16Port.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredAIBoards_16Port.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    #endregion
                }

                totalNodesDetectedCount++;
                if (_NodeDetected != null)
                {
                    _NodeDetected(null, new EventArgs());
                }

                networkInventoryAI.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenAIBoard, MajorVersion = majorVer, MinorVersion = minorVer, MaintVersion = maintVer, Size = size, RunningAppCode = runningAppCode, PreviouslyDetected = found });

                workingThreads.Remove(Thread.CurrentThread);
            }
        }
        /// <summary>
        /// Same recording for digital switches into networkInventoryDS, using the same
        /// subtype-to-bucket pairing as the discovery handler; an unknown subtype is counted and
        /// recorded with Size 0.
        /// </summary>
        private static void ProcessDSNodeReply(int subnet, int nodeId, int subType, int majorVer, int minorVer, int maintVer, int runningAppCode)
        {
            lock (objSyncLock)
            {
                workingThreads.Add(Thread.CurrentThread);
                bool found = false;

                LumaCanAddress tmpLumaAddr = new LumaCanAddress();
                tmpLumaAddr.Subnet = subnet;
                tmpLumaAddr.NodeId = nodeId;

                int size = 0;
                LumaCANTranslate.GreenDigitalSwitch_DeviceSubType subDevType = (LumaCANTranslate.GreenDigitalSwitch_DeviceSubType)subType;

                switch (subDevType)
                {
                    case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonMomentary:
                        size = 1;
                        detectedDigitalSwitches_1Button.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredDigitalSwitches_1Button.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonOnOnly:
                        size = 2;
                        detectedDigitalSwitches_2Button.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredDigitalSwitches_2Button.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_1ButtonOffOnly:
                        size = 4;
                        detectedDigitalSwitches_4Button.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredDigitalSwitches_4Button.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;

                    case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.GreenDigitalSwitch_3ButtonMaintain:
                        size = 3;
                        detectedDigitalSwitches_1Lock.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredDigitalSwitches_1Lock.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    case LumaCANTranslate.GreenDigitalSwitch_DeviceSubType.EightButtonGreenTouch:
                        size = 8;
                        detectedDigitalSwitches_8ButtonGT.Add(tmpLumaAddr);
                        foreach (var item in previouslyStoredDigitalSwitches_8ButtonGT.Keys)
                        {
                            if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                            {
                                found = true;
                                break;
                            }
                        }
                        break;
                    default:
                        break;
                }
                totalNodesDetectedCount++;
                if (_NodeDetected != null)
                {
                    _NodeDetected(null, new EventArgs());
                }

                networkInventoryDS.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenDigitalSwitch, MajorVersion = majorVer, MinorVersion = minorVer, MaintVersion = maintVer, Size = size, RunningAppCode = runningAppCode, PreviouslyDetected = found });

                workingThreads.Remove(Thread.CurrentThread);
            }
        }
        /// <summary>
        /// Same recording for DRC SmartPacks: every reply goes to the single DRC list and to
        /// networkInventoryDRC, and PreviouslyDetected is set when any stored pack has the address.
        /// </summary>
        private static void ProcessDRCNodeReply(int subnet, int nodeId, int subType, int majorVer, int minorVer, int maintVer, int runningAppCode)
        {
            // Logged on entry, before waiting for the lock.
            Logger.LogMessage("ConfigurationMgr.ProcessDRCNodeReply");
            lock (objSyncLock)
            {
                workingThreads.Add(Thread.CurrentThread);
                bool found = false;

                LumaCanAddress tmpLumaAddr = new LumaCanAddress();
                tmpLumaAddr.Subnet = subnet;
                tmpLumaAddr.NodeId = nodeId;

                detectedDRCSmartPacks_all.Add(tmpLumaAddr);
                // DRC replies carry no size here, so the record always has Size 0.
                int size = 0;
                foreach (var item in previouslyStoredDRCSmartPack_all.Keys)
                {
                    if (item.Subnet == tmpLumaAddr.Subnet && item.NodeId == tmpLumaAddr.NodeId)
                    {
                        found = true;
                        break;
                    }
                }

                totalNodesDetectedCount++;
                if (_NodeDetected != null)
                {
                    _NodeDetected(null, new EventArgs());
                }

                networkInventoryDRC.Add(new NetworkInventoryDevice() { Subnet = subnet, NodeId = nodeId, Type = (int)LumaCANTranslate.LumaCANDeviceType.GreenDRC, MajorVersion = majorVer, MinorVersion = minorVer, MaintVersion = maintVer, Size = size, RunningAppCode = runningAppCode, PreviouslyDetected = found });
                workingThreads.Remove(Thread.CurrentThread);
            }
        }

        /// <summary>
        /// Returns a LumaCAN message failure message.
        /// </summary>
        /// <returns>Returns a string error message.</returns>
        public static string GetLumaCanErrorMessage()
        {
            // Builds the lost-message text from CommunicationMgr.panelsNotReplying; panels 1:3 and
            // 1:5 give "LumaCAN message was lost. Panels 1:3 1:5 are not responding.". With no
            // such panels, the whole text is replaced by the NoResponseFromSystem resource.
            string failureMessage = "LumaCAN message was lost. ";

            string msg = string.Empty;
            string msgAction = string.Empty;
            string panels = string.Empty;
            if (CommunicationMgr.panelsNotReplying.Count > 0)
            {
                // "Panel" or "Panels", and "is" or "are", follow the count of panels not replying.
                if (CommunicationMgr.panelsNotReplying.Count == 1)
                {
                    msg = "Panel";
                    msgAction = " is not responding.";
                }
                else
                {
                    msg = "Panels";
                    msgAction = " are not responding.";
                }

                foreach (var panel in CommunicationMgr.panelsNotReplying)
                {
                    panels += " " + panel.Subnet + ":" + panel.NodeId;
                }
                failureMessage += msg + panels + msgAction;
            }
            else
            {
                failureMessage = StringResources.CommonResources.NoResponseFromSystem;
            }


            return failureMessage;
        }

        /// <summary>
        /// trys to find the nearest downUp value...
        /// fix for bug 15231
        /// </summary>
        /// <param name="domainUpDown"></param>
        /// <returns></returns>
        public static bool validateAndSelectDomainUpDown(DomainUpDown domainUpDown, string message)
        {
            // Matches the text typed in an up-down control to one of its HandheldUpDownItem
            // entries, selects that item and returns true. It matches by leading number, or by
            // whole text when either side has no number. If nothing matches, text without a
            // leading number falls back to the last item. A numeric text with no match shows the
            // given message and returns false.
            bool foundVal = false;
            // The pattern takes a leading number such as 2.5, .5 or 7. Its last branch is
            // optional, so it matches empty at the start of text that begins otherwise, and
            // "Infinite" or "abc 5" yields empty text.
            string typedVal = System.Text.RegularExpressions.Regex.Match(domainUpDown.Text, @"(?:\d+\.\d+)|(?:\.\d+)|(?:\d+)?").Value; // should double

            // Searches from the last item backwards, so when several items carry the same number,
            // the one nearest the end wins.
            for (int x = domainUpDown.Items.Count - 1; x >= 0; x--)
            {
                HandheldUpDownItem item = (HandheldUpDownItem)domainUpDown.Items[x];
                string itemVal = System.Text.RegularExpressions.Regex.Match(item.Text, @"(?:\d+\.\d+)|(?:\.\d+)|(?:\d+)?").Value; // should double

                if (itemVal != "" && typedVal != "") // avoid throwing errors when no def val set
                {
                    // Numbers are compared as doubles, so a typed 2.50 selects an item labelled
                    // 2.5 min.
                    if (Convert.ToDouble(itemVal) == Convert.ToDouble(typedVal)) // find downUp item that matches the numeric portion of typed val
                    {
                        // Copying the item's full text replaces a partial entry such as 5 with its
                        // label, such as 5 min.
                        domainUpDown.SelectedIndex = x;
                        domainUpDown.Text = item.Text;
                        foundVal = true;
                        break;
                    }
                }
                else
                {
                    // Without a number on both sides, only an exact text match selects the item;
                    // for example, a typed Infinite matches an Infinite item.
                    if (item.Text == domainUpDown.Text)
                    {
                        domainUpDown.SelectedIndex = x;
                        domainUpDown.Text = item.Text;
                        foundVal = true;
                        break;
                    }
                }
            }
            if (!foundVal) // after all that...val still wasn't found
            {
                // use fallback fix that existed before
                if (typedVal == "") // if typed val text is empty
                {
                    // Text with no leading number and no exact match selects the last item, or the
                    // one before it when the last reads Infinite, and counts as found.
                    domainUpDown.SelectedIndex = domainUpDown.Items.Count - 1;

                    if (domainUpDown.Items[domainUpDown.SelectedIndex].ToString() == "Infinite") // inf is a special case (if applicable)
                    {
                        // take the second item in the endlist as a normal value
                        domainUpDown.SelectedIndex = domainUpDown.Items.Count - 2; 
                    }

                    domainUpDown.Text = domainUpDown.Items[domainUpDown.SelectedIndex].ToString();

                    foundVal = true;
                }
                else
                {
                    // A typed number that no item carries is rejected with the caller's message,
                    // and this method leaves the selection unchanged.
                    MessageBox.Show(message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
            }

            // True when an item was selected by number, by text or by the fallback.
            return foundVal;
        }
        
    }
}
