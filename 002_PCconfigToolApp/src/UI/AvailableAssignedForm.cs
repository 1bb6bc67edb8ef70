/*
 * Lets the user move entities between an Available tree and an Assigned tree in one of five
 * set-ups: areas of a schedule, calendars of a schedule, relays of an area, schedules of an area,
 * or relays and groups of a device. The property setter used records its owner, fills the sorted
 * assignedItems and availableItems lists (and, for a device, the appended group lists), and draws
 * both trees through BuildTree and AppendTree. Arrow clicks, arrow keys and drag and drop all
 * reach addAssigned or deleteAssigned, which pick the node to reselect and then call Assign or
 * Unassign. Those two methods check limits, change the owner entity, move keys between the lists
 * and redraw the receiving tree. AreaForDevice must be set before Device, because the Device
 * setter reads it.
 */
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace PCconfigToolApp.UI
{
    public partial class AvailableAssignedForm : Base.PCconfigToolBaseForm
    {
        /// <summary>
        /// Per-device cap on each kind of relay. Assign refuses a dimming relay once the device
        /// holds 8 dimming relays, and does the same for non-dimming relays; the two counts are
        /// kept apart.
        /// </summary>
        private const int MAX_DEVICE_CHANNELS = 8;       
        /// <summary>
        /// Items shown in the Assigned tree. Keys are the description followed by the id; relay
        /// keys also put the panel description and the panel or SmartPack id first. SortedList
        /// keeps keys in order, so the tree lists items alphabetically and relays of one panel sit
        /// next to each other. Add throws if the key is already present.
        /// </summary>
        private SortedList<string, object> assignedItems = new SortedList<string, object>();
        /// <summary>
        /// Items shown in the Available tree, keyed the same way as assignedItems. Assign and
        /// Unassign move a key from one list to the other, so a key is expected in at most one of
        /// the two lists.
        /// </summary>
        private SortedList<string, object> availableItems = new SortedList<string, object>();
        /// <summary>
        /// Groups assigned to the device. AppendTree draws them under a second root below the
        /// Panels root of the Assigned tree. Only the Device setter and the group branches of
        /// Assign and Unassign fill this list.
        /// </summary>
        private SortedList<string, object> appendedAssignedItems = new SortedList<string, object>();
        /// <summary>
        /// Groups offered to the device, drawn under the Groups root of the Available tree. Holds
        /// every group from Group.GetAllGroups whose key is not in appendedAssignedItems.
        /// </summary>
        private SortedList<string, object> appendedAvailableItems = new SortedList<string, object>();
        /// <summary>
        /// Set by ScheduleForAreas. The Area branches of Assign and Unassign call its AssignArea
        /// and UnassignArea and check its behavior against each area's relays.
        /// </summary>
        private Schedule scheduleForAreas;
        /// <summary>
        /// Set by ScheduleForCalendars. The Calendar branches assign to it, and it counts toward
        /// the 16-calendar limit.
        /// </summary>
        private Schedule scheduleForCalendars;
        /// <summary>
        /// Set only by the Area setter. Assign and Unassign test it before device, so while it is
        /// non-null, relay moves go to this area.
        /// </summary>
        private Area area;
        /// <summary>
        /// Set by AreaForSchedules. The Schedule branches assign to it and allow it only one
        /// schedule.
        /// </summary>
        private Area areaForSchedules;
        /// <summary>
        /// Set by the Device setter. When area is null, relay and group moves act on this device.
        /// </summary>
        private Device device;

        public AvailableAssignedForm()
        {
            // The designer texts are replaced right after InitializeComponent with localized
            // resource strings, so the texts written in the designer never reach the user.
            InitializeComponent();
            lblTitle.Text = UI.StringResources.CommonResources.AddDelete;
            lblAvail.Text = UI.StringResources.CommonResources.Available;
            lblAssigned.Text = UI.StringResources.CommonResources.Assigned;
            lblDirections.Text = UI.StringResources.CommonResources.AvailAssignedDirections;
            lblShiftCntrlDirections.Text = UI.StringResources.CommonResources.CanUseShiftOrCntl;
            btnDone.Text = UI.StringResources.CommonResources.OK;
        }

        /// <summary>
        /// Area that the device belongs to. The Device setter and the group checks in Assign read
        /// it without a null check, so it must be set before Device.
        /// </summary>
        public Area AreaForDevice { get; set; }

        public Schedule ScheduleForAreas
        {
            set
            {
                scheduleForAreas = value;
                // Each area already on the schedule becomes an assigned item. Every setter adds to
                // the same assignedItems and availableItems, so items from a second setter would
                // land in the same trees.
                foreach (Area a in scheduleForAreas.Areas)
                {
                    string key = a.Description + a.Id;
                    assignedItems.Add(key, a);
                }
                BuildTree(assignedItems, treeViewAssigned, StringResources.ConfigResources.Areas);

                // Available areas are those whose key is not assigned. When the project has demand
                // response available, load-shed areas are also left out, although one already on
                // the schedule still shows as assigned.
                foreach (Area area in Area.GetAllAreas())
                {
                    string key = area.Description + area.Id;
                    if (Project.currentProject.isDemandResponseAvailable)
                    {
                        if (!area.IsLoadShedArea && !assignedItems.ContainsKey(key))
                        {
                            availableItems.Add(key, area);
                        }
                    }
                    else if (!assignedItems.ContainsKey(key))
                    {
                        availableItems.Add(key, area);
                    }
                }
                BuildTree(availableItems, treeViewAvailable, StringResources.ConfigResources.Areas);
            }
        }

        public Schedule ScheduleForCalendars
        {
            set
            {
                // Calendars are split the same way as areas: those on the schedule become
                // assigned, and every other calendar is offered as available.
                scheduleForCalendars = value;
                
                foreach (Calendar c in scheduleForCalendars.Calendars)
                {
                    assignedItems.Add(c.Description + c.Id, c);
                }
                BuildTree(assignedItems, treeViewAssigned, StringResources.ControlResources.Calendars);

                foreach (Calendar c in Calendar.GetAllCalendars())
                {
                    string key = c.Description + c.Id;
                    if (!assignedItems.ContainsKey(key))
                    {
                        availableItems.Add(key, c);
                    }
                }
                BuildTree(availableItems, treeViewAvailable, StringResources.ControlResources.Calendars);
            }
        }
        
        public Area Area
        {
            set
            {
                // Area mode: the title gains the relays label, and both the directions label and
                // the area label become visible.
                area = value;
                
                lblDirections.Visible = true;
                lblArea.Visible = true;
                lblArea.Text = StringResources.ConfigResources.Area + ": ";
                lblArea.Text += area.Description;
                this.lblTitle.Text += " " + StringResources.ConfigResources.Relays;
                // Plain and DRC relays share assignedItems and so the Panels tree. A DRC key
                // carries DRCSmartPackId where a plain relay key carries RelayPanelId. Example:
                // panel "P1" with panel id 3 and relay "R2" with id 7 gives the key "P13R27".
                foreach (Relay r in area.Relays.Values)
                {
                    string key = r.RelayPanelDescription + r.RelayPanelId + r.Description + r.Id;
                    assignedItems.Add(key, r);
                }
                foreach (DRCRelay dr in area.DRCRelays.Values)
                {
                    string key = dr.RelayPanelDescription + dr.DRCSmartPackId + dr.Description + dr.Id;
                    assignedItems.Add(key, dr);
                }
                BuildTree(assignedItems, treeViewAssigned, StringResources.ConfigResources.Panels);
                // Available relays are those not yet assigned to any area.
                // AppendAvailableRelaysForArea also rebuilds the Available tree.
                AppendAvailableRelaysForArea();
            }
        }

        public Area AreaForSchedules
        {
            set
            {
                areaForSchedules = value;
                // The area's schedules become assigned items, and every other schedule is offered
                // as available.
                foreach (Schedule s in areaForSchedules.Schedules.Values)
                {
                    assignedItems.Add(s.Description + s.Id, s);
                }
                BuildTree(assignedItems, treeViewAssigned, StringResources.ControlResources.Schedules);

                foreach (Schedule s in Schedule.GetAllSchedules())
                {
                    string key = s.Description + s.Id;
                    if (!assignedItems.ContainsKey(key))
                    {
                        availableItems.Add(key, s);
                    }
                }
                BuildTree(availableItems, treeViewAvailable, StringResources.ControlResources.Schedules);
            }
        }

        public Device Device
        {
            set
            {
                // Device mode. The area label names ConfigurationMgr.CurrentArea when there is
                // one, not AreaForDevice.
                device = value;

                lblDirections.Visible = true;
                lblArea.Visible = true;
                lblArea.Text = StringResources.ConfigResources.Area + ": ";
                if (ConfigurationMgr.CurrentArea != null)
                {
                    lblArea.Text += ConfigurationMgr.CurrentArea.Description;
                }
                foreach (Relay r in device.Relays.Values)
                {
                    string key = r.RelayPanelDescription + r.RelayPanelId + r.Description + r.Id;
                    assignedItems.Add(key, r);
                }
                foreach (DRCRelay dr in device.DRCRelays.Values)
                {
                    string key = dr.RelayPanelDescription + dr.DRCSmartPackId + dr.Description + dr.Id;
                    assignedItems.Add(key, dr);
                }
                // The Assigned tree is built in two steps: BuildTree clears it and draws the
                // Panels root, then AppendTree adds the Groups root below it. Reversing the order
                // would lose the groups, because BuildTree clears every root.
                BuildTree(assignedItems, treeViewAssigned, StringResources.ConfigResources.Panels);
                foreach (Group g in device.Groups.Values)
                {
                    string key = g.Description + g.Id;
                    appendedAssignedItems.Add(key, g);
                }
                AppendTree(appendedAssignedItems, treeViewAssigned, StringResources.ConfigResources.Groups);
                // The Available tree gets the same two roots: first the relays of AreaForDevice
                // that are not on the device, then all groups that are not on the device.
                AppendAvailableRelaysForDevice();
                AppendAvailableGroupsForDevice();
            }
        }

        /// <summary>
        /// Redraws a tree from one sorted list under a single root named RootName, clearing every
        /// existing root first. When the first item is a Relay, every item is treated as a relay
        /// and placed under one node per panel description. Otherwise each item becomes a leaf
        /// under the root. The root is selected at the end, including when the list is empty.
        /// </summary>
        private void BuildTree(SortedList<string, object> treeData, TreeView tree, string RootName)
        {
            // few nodes are added to TreeView root
            if (tree.Nodes.Count > 0)
            {
                tree.Nodes.Clear();
            }
            TreeNode tNode = new TreeNode(RootName);
            tree.Nodes.Add(tNode);

            if (treeData.Count > 0)
            {
                // The first item decides the layout for the whole list, so once the first item is
                // a Relay, every item must be one, or the cast in the loop fails. DRC relays are
                // handled as relays here, just as they are in Assign.
                KeyValuePair<string, object> first = treeData.First();
                if (first.Value is Relay)
                {
                    Relay r = (Relay)treeData.First().Value;
                    TreeNode pnlNode = new TreeNode(r.RelayPanelDescription);
                    tNode.Nodes.Add(pnlNode);

                    // A new panel node starts whenever the panel description changes, and keys
                    // begin with that description, so relays of one panel arrive together.
                    // Example: keys for P1/R1, P1/R2 and P2/R1 give panel P1 with two relays and
                    // panel P2 with one.
                    foreach (Relay relay in treeData.Values)
                    {
                        if (relay.RelayPanelDescription != pnlNode.Text)
                        {
                            pnlNode = new TreeNode(relay.RelayPanelDescription);
                            tNode.Nodes.Add(pnlNode);
                        }
                        // Each leaf keeps its entity in Tag. Assign, Unassign and the edit
                        // handlers read the entity back from there, while panel and root nodes
                        // have no Tag.
                        TreeNode rNode = new TreeNode(relay.Description);
                        rNode.Tag = relay;
                        pnlNode.Nodes.Add(rNode);
                    }
                }
                else
                {
                    // Non-relay items only need IEntityListItem, which supplies their Description.
                    foreach (IEntityListItem z in treeData.Values)
                    {
                        TreeNode cNode = new TreeNode(z.Description);
                        cNode.Tag = z;
                        tNode.Nodes.Add(cNode);
                    }
                }
            }
            // The tree is shown fully expanded with its first root selected.
            tree.ExpandAll();
            tree.SelectedNode = tree.Nodes[0];
        }

        /// <summary>
        /// Adds a Groups root after the existing roots without clearing them, so it must follow a
        /// BuildTree on the same tree. Every value is cast to Group.
        /// </summary>
        private void AppendTree(SortedList<string, object> treeData, TreeView tree, string RootName)
        {
            // few nodes are added to TreeView root
            TreeNode tNode = new TreeNode(RootName);
            tree.Nodes.Add(tNode);

            if (treeData.Count > 0)
            {
                foreach (Group group in treeData.Values)
                {
                    TreeNode gNode = new TreeNode(group.Description);
                    gNode.Tag = group;
                    tNode.Nodes.Add(gNode);
                }
            }
            tree.ExpandAll();
            // Selection goes back to the first root. After a BuildTree, that root is Panels, not
            // the Groups root just added.
            tree.SelectedNode = tree.Nodes[0];
        }

        /// <summary>
        /// Moves the Available tree's selection into the owner chosen by the property setters, then
        /// redraws the Assigned tree. Every refusal shows a message box and returns before any
        /// list, tree or entity changes. allNodesSelected must hold at least one node, and
        /// addAssigned ensures this.
        /// </summary>
        private void Assign()
        {
            // The branch is chosen by the first selected node's type. The relay branch takes plain
            // and DRC relays each by its own type; every other branch assumes the whole selection
            // has that type, because each node's Tag is cast without a check.
            TreeNode firstSelectedNode = treeViewAvailable.allNodesSelected[0];
            // nodeName records which branch ran, and the redraw at the end picks the tree layout
            // from it.
            string nodeName = String.Empty;
            // Ensure restrictions
            if (firstSelectedNode.Tag is Relay)
            {
                // Relay limit for an area: the existing plain and DRC relays plus the whole
                // selection must not exceed 32. Example: 30 assigned and 3 selected gives 33,
                // which is refused; 2 selected gives 32, which is allowed.
                if (area != null && (area.Relays.Count + area.DRCRelays.Count + treeViewAvailable.allNodesSelected.Count > 32))
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    // doNotUnSelect is held true only while the message box is open and is reset
                    // before returning; most message boxes below are wrapped the same way.
                    treeViewAvailable.doNotUnSelect = true;
                    MessageBox.Show(string.Format(UI.StringResources.ConfigResources.MaxAreaRelaysExceeded, 32), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1);
                    treeViewAvailable.doNotUnSelect = false;
                    return;
                }

                // A device that already has any group takes no relays, so a device holds either
                // relays or groups, never both.
                if (device != null && (device.DimmingGroups.Count > 0 || device.NonDimmingGroups.Count > 0))
                {
                    treeViewAvailable.doNotUnSelect = true;
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(UI.StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    treeViewAvailable.doNotUnSelect = false;
                    return;
                }
            }
            else if (firstSelectedNode.Tag is Calendar)
            {
                // Calendar limit per schedule: the current calendars plus the selection must not
                // exceed 16. With 14 held, selecting 3 gives 17 and is refused.
                if (scheduleForCalendars.Calendars.Count + treeViewAvailable.allNodesSelected.Count > 16)
                {
                    treeViewAvailable.doNotUnSelect = true;
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show("The maximum number of calendars allowed is " + 16, string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    treeViewAvailable.doNotUnSelect = false;
                    return;
                }
            }

            // DRCRelay is tested inside the Relay branch, so DRC relays count as relays for the
            // limits above. Each selected node is checked with the checks of its own type, plain
            // or DRC, and assigned by that type. All the checks run over the whole selection
            // first and the assigning only in a second loop, so a refusal leaves nothing
            // half-assigned.
            if (firstSelectedNode.Tag is Relay)
            {
                nodeName = StringResources.ConfigResources.Panels;
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    // DRCRelay is tested before the plain Relay path. If Relay came first, DRC
                    // relays would take the plain path and build a key with RelayPanelId, which
                    // does not match their key in the lists.
                    if (node.Tag is DRCRelay)
                    {
                        DRCRelay relay = (DRCRelay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.DRCSmartPackId + relay.Description + relay.Id;
                        if (area != null)
                        {
                            // An area with no schedule yet takes any relay. Otherwise only the
                            // first schedule's behavior is checked.
                            if (!Relay.IsDimmingRelayType(relay) && area.Schedules.Count > 0 && area.Schedules.Values.First().UsesPartialOnOffBehavior())
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(StringResources.ConfigResources.InvalidPartialOnOffRelayInArea, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (Relay.IsDimmingRelayType(relay) && area.Schedules.Count > 0 && area.Schedules.Values.First().UsesStrictNonDimmingBehavior())
                            {
                                MessageBox.Show("Can not use a dimming relay in an area whose schedule has Behavior 12.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                                    MessageBoxDefaultButton.Button1);
                                return;
                            }
                        }
                        else if (device != null)
                        {
                            // For an occupancy sensor, a relay already on an occupancy sensor is
                            // refused. The message names the parent panel node and the relay node.
                            if (device is OccSensor && relay.IsAssignedToOccSensor())
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAlreadyAssignedToOccSensor, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (device is Photocell)
                            {
                                // For a photocell, a relay is refused if it is on a photocell
                                // directly or through a group that is on a photocell.
                                if (relay.IsAssignedToPhotocell())
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAlreadyAssignedToPhotocell, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                                else if (relay.IsAssignedToGroupAssignedToPhotocell())
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAssignedToGroupAlreadyAssignedToPhotocell, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                            }

                            if (device is Photocell)
                            {
                                // For DRC relays, DeviceOperationConfiguration stands where plain
                                // relays use IsDimmingRelayType. A trigger-point photocell refuses
                                // a relay with the flag set, and any other photocell refuses one
                                // with it clear.
                                if ((device.Type == DeviceType.TriggerPointPhotocell && relay.DeviceOperationConfiguration) ||
                                    (device.Type != DeviceType.TriggerPointPhotocell && !relay.DeviceOperationConfiguration))
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.PhotocellRelayGroupAssignError, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                            }

                            // The relay's own kind is checked against MAX_DEVICE_CHANNELS using
                            // the device's counts before this assignment. Example: a device
                            // holding 8 dimming relays refuses another relay with
                            // DeviceOperationConfiguration set, but can still take relays without
                            // it.
                            if (relay.DeviceOperationConfiguration && device.DimmingRelays.Count >= MAX_DEVICE_CHANNELS)
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(node.Parent.Text + " " + node.Text + " cannot be assigned. " + StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (!relay.DeviceOperationConfiguration && device.NonDimmingRelays.Count >= MAX_DEVICE_CHANNELS)
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(node.Parent.Text + " " + node.Text + " cannot be assigned. " + StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }

                        }
                    }
                    else
                    {
                        // Plain relay path: the same checks as the DRC path, with
                        // IsDimmingRelayType deciding what counts as dimming and the key built
                        // with RelayPanelId.
                        Relay relay = (Relay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.RelayPanelId + relay.Description + relay.Id;
                        if (area != null)
                        {
                            if (!Relay.IsDimmingRelayType(relay) && area.Schedules.Count > 0 && area.Schedules.Values.First().UsesPartialOnOffBehavior())
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(StringResources.ConfigResources.InvalidPartialOnOffRelayInArea, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (Relay.IsDimmingRelayType(relay) && area.Schedules.Count > 0 && area.Schedules.Values.First().UsesStrictNonDimmingBehavior())
                            {
                                MessageBox.Show("Can not use a dimming relay in an area whose schedule has Behavior 12.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                                    MessageBoxDefaultButton.Button1);
                                return;
                            }
                        }
                        else if (device != null)
                        {
                            if (device is OccSensor && relay.IsAssignedToOccSensor())
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAlreadyAssignedToOccSensor, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (device is Photocell)
                            {
                                if (relay.IsAssignedToPhotocell())
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAlreadyAssignedToPhotocell, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                                else if (relay.IsAssignedToGroupAssignedToPhotocell())
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.RelayAssignedToGroupAlreadyAssignedToPhotocell, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                            }

                            if (device is Photocell)
                            {
                                // A trigger-point photocell takes only non-dimming relays, and
                                // every other photocell takes only dimming ones.
                                if ((device.Type == DeviceType.TriggerPointPhotocell && Relay.IsDimmingRelayType(relay)) ||
                                    (device.Type != DeviceType.TriggerPointPhotocell && !Relay.IsDimmingRelayType(relay)))
                                {
                                    treeViewAvailable.doNotUnSelect = true;
                                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                    MessageBox.Show(String.Format(UI.StringResources.ConfigResources.PhotocellRelayGroupAssignError, node.Parent.Text, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                                    treeViewAvailable.doNotUnSelect = false;
                                    return;
                                }
                            }

                            // Dimming and non-dimming relays are counted separately against the
                            // same cap of 8.
                            if (Relay.IsDimmingRelayType(relay) && device.DimmingRelays.Count >= MAX_DEVICE_CHANNELS)
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(node.Parent.Text + " " + node.Text + " cannot be assigned. " + StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (!Relay.IsDimmingRelayType(relay) && device.NonDimmingRelays.Count >= MAX_DEVICE_CHANNELS)
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(node.Parent.Text + " " + node.Text + " cannot be assigned. " + StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                        }
                    }
                }
                // Second pass, reached only when every selected node passed the checks above. area
                // is tested before device, so area mode wins when area is set.
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    if (node.Tag is DRCRelay)
                    {
                        DRCRelay relay = (DRCRelay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.DRCSmartPackId + relay.Description + relay.Id;
                        if (area != null)
                        {
                            area.AssignDRCRelay(relay);
                        }
                        else if (device != null)
                        {
                            device.AssignDRCRelay(relay);
                        }
                        assignedItems.Add(key, relay);
                        availableItems.Remove(key);
                    }
                    else
                    {
                        Relay relay = (Relay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.RelayPanelId + relay.Description + relay.Id;
                        if (area != null)
                        {
                            area.AssignRelay(relay);
                        }
                        else if (device != null)
                        {
                            device.AssignRelay(relay);
                        }
                        assignedItems.Add(key, relay);
                        availableItems.Remove(key);
                    }
                }
            }
            else if (firstSelectedNode.Tag is Group)
            {
                nodeName = StringResources.ConfigResources.Groups;
                // Groups that pass are collected here and assigned only after the loop, so a
                // refusal part-way through leaves the device unchanged.
                List<Group> groupsToAssign = new List<Group>();
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    // Every selected node is cast to Group, so the selection must contain only
                    // groups. When device is null, a group is skipped without a message and
                    // nothing is assigned.
                    Group group = (Group)node.Tag;

                    if (device != null)
                    {
                        if (device is Photocell)
                        {
                            // Same photocell rule as for relays, using IsDimmingGroup: a
                            // trigger-point photocell refuses a dimming group, and other
                            // photocells refuse a non-dimming one.
                            if ((device.Type == DeviceType.TriggerPointPhotocell && group.IsDimmingGroup) ||
                                (device.Type != DeviceType.TriggerPointPhotocell && !group.IsDimmingGroup))
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(String.Format(UI.StringResources.ConfigResources.PhotocellRelayGroupAssignError, "Group", node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                        }

                        // A device takes a group only when it has no groups and no relays, and the
                        // groupsToAssign test refuses a second group within one selection. So at
                        // most one group ends up on a device; selecting two shows this error on
                        // the second and assigns neither.
                        if (device.DimmingGroups.Count > 0 || device.NonDimmingGroups.Count > 0 || device.DimmingRelays.Count > 0 || device.NonDimmingRelays.Count > 0 || groupsToAssign.Count > 0)
                        {
                            treeViewAvailable.doNotUnSelect = true;
                            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                            MessageBox.Show(StringResources.ConfigResources.DeviceAssignmentValidationError, string.Empty, MessageBoxButtons.OK,
                                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            treeViewAvailable.doNotUnSelect = false;
                            return;
                        }

                        if (device is Photocell)
                        {
                            // Photocell group checks, in order: a relay of the group already on a
                            // photocell, the group already on this photocell (matched by
                            // device.Id), the group on any photocell, and the group's relays in
                            // another group that is on a photocell. The first match refuses the
                            // whole selection.
                            if (group.AreRelaysAssignedToPhotocell())
                            {
                                treeViewAvailable.doNotUnSelect = true;
                                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                                MessageBox.Show(String.Format(UI.StringResources.ConfigResources.GroupRelayAlreadyAssignedToPhotocell, node.Text), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                treeViewAvailable.doNotUnSelect = false;
                                return;
                            }
                            else if (group.IsGroupAlreadyAssignedToThisPhotocell(device.Id))
                            {
                                MessageBox.Show(UI.StringResources.ConfigResources.GroupAlreadyAssignedToThisPhotocell, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                MessageBoxDefaultButton.Button1);
                                return;
                            }
                            else if (group.IsGroupAlreadyAssignedToaPhotocell())
                            {
                                MessageBox.Show(UI.StringResources.ConfigResources.GroupAlreadyAssignedToaPhotocell, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                MessageBoxDefaultButton.Button1);
                                return;
                            }
                            else if (group.AreRelaysAssignedToGroupAssignedToPhotocell())
                            {
                                MessageBox.Show(UI.StringResources.ConfigResources.GroupRelaysAssignedToDifferentGroupAssignedToPhotocell, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                MessageBoxDefaultButton.Button1);
                                return;
                            }
                        }
                        
                        if (group.IsDimmingGroup)
                        {
                            // AreaForDevice must be set. With no schedule yet, it takes any
                            // group.
                            if (AreaForDevice.Schedules.Count > 0 && AreaForDevice.Schedules.Values.First().UsesStrictNonDimmingBehavior())
                            {
                                MessageBox.Show("Can not use a dimming group in an area whose schedule has Behavior 12", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1);
                                return;
                            }
                        }
                        else if (AreaForDevice.Schedules.Count > 0 && AreaForDevice.Schedules.Values.First().UsesPartialOnOffBehavior())
                        {
                            // A non-dimming group is refused when the area's first schedule uses
                            // partial on/off behavior. An area with no schedule takes either kind.
                            MessageBox.Show(UI.StringResources.ConfigResources.InvalidPartialOnOffGroupInArea, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                MessageBoxDefaultButton.Button1);
                            return;
                        }
                        groupsToAssign.Add(group);
                    }
                }

                // Assigns the collected groups and moves their keys from the appended available
                // list to the appended assigned list. device is non-null here, because groups are
                // collected only when it is set.
                foreach (Group g in groupsToAssign)
                {
                    device.AssignGroup(g);
                    appendedAssignedItems.Add(g.Description + g.Id, g);
                    appendedAvailableItems.Remove(g.Description + g.Id);
                }
            }
            else if (firstSelectedNode.Tag is Calendar)
            {
                // Calendars have no per-item check beyond the count limit above, so each one is
                // assigned directly.
                nodeName = StringResources.ControlResources.Calendars;
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    Calendar calendar = (Calendar)node.Tag;
                    scheduleForCalendars.AssignCalendar(calendar);
                    string key = calendar.Description + calendar.Id;
                    assignedItems.Add(key, calendar);
                    availableItems.Remove(key);
                }
            }
            else if (firstSelectedNode.Tag is Area)
            {
                nodeName = StringResources.ConfigResources.Areas;
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    // This local area is the selected node's entity, and it hides the field of the
                    // same name for the rest of the loop.
                    Area area = (Area)node.Tag;
                    // An area already tied to any schedule is refused, and the message names that
                    // schedule. So an area belongs to at most one schedule, which matches the
                    // one-schedule limit in the Schedule branch.
                    if (area.Schedules.Count >= 1)
                    {
                        treeViewAvailable.doNotUnSelect = true;
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        MessageBox.Show(StringResources.ConfigResources.Area + " " + area.Description + " is already assigned to " + StringResources.ControlResources.Schedule + " " + area.Schedules.Values.First().Description, string.Empty, MessageBoxButtons.OK
                            , MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                        treeViewAvailable.doNotUnSelect = false;
                        return;
                    }
                    // The schedule's behavior must fit the area's relays. A partial on/off
                    // schedule refuses an area with non-dimming relays, and a strict non-dimming
                    // schedule refuses an area with dimming relays.
                    if (scheduleForAreas.UsesPartialOnOffBehavior() && area.areNonDimmingRelaysAssigned())
                    {
                        treeViewAvailable.doNotUnSelect = true;
                        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                        MessageBox.Show(StringResources.ConfigResources.InvalidPartialOnOffArea, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                        treeViewAvailable.doNotUnSelect = false;
                        return;
                    }
                    else if (scheduleForAreas.UsesStrictNonDimmingBehavior() && area.areDimmingRelaysAssigned())
                    {
                        MessageBox.Show("Can not assign an area to a schedule that uses Behavior 12 when the area uses dimming relays.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, 
                            MessageBoxDefaultButton.Button1);
                        return;
                    }
                }
                // Assigning starts only after every selected area has passed, so the schedule
                // never takes part of a refused selection.
                foreach (TreeNode node in treeViewAvailable.allNodesSelected)
                {
                    Area area = (Area)node.Tag;
                    scheduleForAreas.AssignArea(area);
                    assignedItems.Add(area.Description + area.Id, area);
                    availableItems.Remove(area.Description + area.Id);
                }
            }
            else if (firstSelectedNode.Tag is Schedule)
            {
                nodeName = StringResources.ControlResources.Schedules;
                // The test is > 1, so an area may hold at most one schedule: it must have none
                // now, and exactly one may be selected.
                if (areaForSchedules.Schedules.Count + treeViewAvailable.allNodesSelected.Count > 1)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(StringResources.ConfigResources.MaxAreaSchedulesExceeded, string.Empty,
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }
                // The count test above passes only when one node is selected and the area has no
                // schedule yet, so a single schedule is assigned, read from SelectedNode.
                Schedule s = (Schedule)treeViewAvailable.SelectedNode.Tag;
                areaForSchedules.AssignSchedule(s);
                assignedItems.Add(s.Description + s.Id, s);
                availableItems.Remove(s.Description + s.Id);
            }
            else
            {
                return;
            }

            // The Available tree is not rebuilt; its selected nodes are only removed through
            // removeAllSelectedNodes. The Assigned tree is redrawn from the lists below.
            treeViewAvailable.removeAllSelectedNodes();

            // Relay moves redraw the Panels root and, in device mode, re-append the Groups root,
            // because BuildTree cleared it. Group moves always redraw both roots, since only
            // device mode reaches them.
            if (nodeName == StringResources.ConfigResources.Panels)
            {
                BuildTree(assignedItems, treeViewAssigned, StringResources.ConfigResources.Panels);
                if (device != null)
                {
                    AppendTree(appendedAssignedItems, treeViewAssigned, StringResources.ConfigResources.Groups);
                }
            }
            else if (nodeName == StringResources.ConfigResources.Groups)
            {
                BuildTree(assignedItems, treeViewAssigned, StringResources.ConfigResources.Panels);
                AppendTree(appendedAssignedItems, treeViewAssigned, StringResources.ConfigResources.Groups);
            }
            else if (nodeName == StringResources.ControlResources.Calendars ||
                nodeName == StringResources.ConfigResources.Areas ||
                nodeName == StringResources.ControlResources.Schedules)
            {
                // Calendars, areas and schedules use a single root named by nodeName.
                BuildTree(assignedItems, treeViewAssigned, nodeName);
            }
        }

        /// <summary>
        /// Mirror of Assign: moves the Assigned tree's selection back to available without any
        /// limit checks, then redraws the Available tree. When area is set and the first node is a
        /// relay or a group, it asks for confirmation first.
        /// </summary>
        private void Unassign()
        {
            TreeNode firstSelectedNode = treeViewAssigned.allNodesSelected[0];
            string nodeName = String.Empty;

            // The Yes/No box defaults to No (Button2), and No returns with nothing changed.
            if ((firstSelectedNode.Tag is Relay || firstSelectedNode.Tag is Group) && area != null)
            {
                treeViewAssigned.doNotUnSelect = true;
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                DialogResult result = MessageBox.Show(StringResources.ConfigResources.AreaUnassignWarning, StringResources.CommonResources.Confirm, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                    MessageBoxDefaultButton.Button2);
                treeViewAssigned.doNotUnSelect = false;
                if (result == DialogResult.No)
                {
                    return;
                }
            }

            if (firstSelectedNode.Tag is Relay)
            {
                nodeName = StringResources.ConfigResources.Panels;
                foreach (TreeNode node in treeViewAssigned.allNodesSelected)
                {
                    // DRC relays are told apart by type and keyed with DRCSmartPackId, so the key
                    // matches the one used when they were listed. The plain path casts every other
                    // node to Relay.
                    if (node.Tag is DRCRelay)
                    {
                        DRCRelay relay = (DRCRelay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.DRCSmartPackId + relay.Description + relay.Id;

                        if (area != null)
                        {
                            area.UnassignDRCRelay(relay);
                        }
                        else if (device != null)
                        {
                            device.UnassignDRCRelay(relay);
                        }
                        assignedItems.Remove(key);
                        availableItems.Add(key, relay);
                    }
                    else
                    {
                        Relay relay = (Relay)node.Tag;
                        string key = relay.RelayPanelDescription + relay.RelayPanelId + relay.Description + relay.Id;

                        if (area != null)
                        {
                            area.UnassignRelay(relay);
                        }
                        else if (device != null)
                        {
                            device.UnassignRelay(relay);
                        }
                        assignedItems.Remove(key);
                        availableItems.Add(key, relay);
                    }
                }
            }
            else if (firstSelectedNode.Tag is Group)
            {
                nodeName = StringResources.ConfigResources.Groups;
                foreach (TreeNode node in treeViewAssigned.allNodesSelected)
                {
                    // Unlike the relay branch, the group, calendar, area and schedule branches
                    // skip a selected node of another type instead of casting it.
                    if (node.Tag is Group)
                    {
                        Group group = (Group)node.Tag;
                        if (device != null)
                        {
                            // With no device, the group still moves between the appended lists,
                            // but no entity changes.
                            device.UnassignGroup(group);
                        }
                        string key = group.Description + group.Id;
                        appendedAssignedItems.Remove(key);
                        appendedAvailableItems.Add(key, group);
                    }
                }
            }
            else if (firstSelectedNode.Tag is Calendar)
            {
                nodeName = StringResources.ControlResources.Calendars;
                foreach (TreeNode node in treeViewAssigned.allNodesSelected)
                {
                    if (node.Tag is Calendar)
                    {
                        Calendar calendar = (Calendar)node.Tag;
                        string key = calendar.Description + calendar.Id;
                        scheduleForCalendars.UnassignCalendar(calendar);
                        assignedItems.Remove(key);
                        availableItems.Add(key, calendar);
                    }
                }
            }
            else if (firstSelectedNode.Tag is Area)
            {
                nodeName = StringResources.ConfigResources.Areas;
                foreach (TreeNode node in treeViewAssigned.allNodesSelected)
                {
                    if (node.Tag is Area)
                    {
                        // This local area is the node's entity and hides the field of the same
                        // name.
                        Area area = (Area)node.Tag;
                        scheduleForAreas.UnassignArea(area);
                        assignedItems.Remove(area.Description + area.Id);
                        availableItems.Add(area.Description + area.Id, area);
                    }
                }
            }
            else if (firstSelectedNode.Tag is Schedule)
            {
                nodeName = StringResources.ControlResources.Schedules;
                foreach (TreeNode node in treeViewAssigned.allNodesSelected)
                {
                    if (node.Tag is Schedule)
                    {
                        Schedule schedule = (Schedule)node.Tag;
                        areaForSchedules.UnassignSchedule(schedule);
                        assignedItems.Remove(schedule.Description + schedule.Id);
                        availableItems.Add(schedule.Description + schedule.Id, schedule);
                    }
                }
            }
            else
            {
                return;
            }

            // The Assigned tree only loses its selected nodes, and the Available tree is redrawn
            // from the lists.
            treeViewAssigned.removeAllSelectedNodes();

            // Group moves rebuild the Available tree's Panels root and then re-append its Groups
            // root. Relay moves do the same, adding groups only in device mode.
            if (nodeName == StringResources.ConfigResources.Groups)
            {
                BuildTree(availableItems, treeViewAvailable, StringResources.ConfigResources.Panels);
                AppendTree(appendedAvailableItems, treeViewAvailable, StringResources.ConfigResources.Groups);
            }
            else if (nodeName == StringResources.ConfigResources.Panels)
            {
                BuildTree(availableItems, treeViewAvailable, StringResources.ConfigResources.Panels);
                if (device != null)
                {
                    AppendTree(appendedAvailableItems, treeViewAvailable, StringResources.ConfigResources.Groups);
                }
            }
            else if (firstSelectedNode.Tag is Calendar || firstSelectedNode.Tag is Area ||
                firstSelectedNode.Tag is Schedule)
            {
                // The remaining kinds are chosen by the first node's Tag and redrawn under one
                // root named by nodeName.
                BuildTree(availableItems, treeViewAvailable, nodeName);
            }
        }

        /// <summary>
        /// Area mode: offers every relay from Relay.GetAllRelaysNotAssignedToAreas whose key is not
        /// assigned, then redraws the Available tree. Only plain relay keys, built with
        /// RelayPanelId, are made here.
        /// </summary>
        private void AppendAvailableRelaysForArea()
        {
            foreach (Relay r in Relay.GetAllRelaysNotAssignedToAreas())
            {
                string key = r.RelayPanelDescription + r.RelayPanelId + r.Description + r.Id;
                if (!assignedItems.ContainsKey(key))
                {
                    availableItems.Add(key, r);
                }
            }
            BuildTree(availableItems, treeViewAvailable, StringResources.ConfigResources.Panels);
        }

        // Relays Assigned to the areas of Device 
        private void AppendAvailableRelaysForDevice()
        {
            // Device mode: the device is offered only the relays of AreaForDevice, plain and DRC,
            // that are not already on it, so AreaForDevice must be non-null.
            foreach (Relay r in AreaForDevice.Relays.Values)
            {
                string key = r.RelayPanelDescription + r.RelayPanelId + r.Description + r.Id;
                if (!assignedItems.ContainsKey(key))
                {
                    availableItems.Add(key, r);
                }
            }
            foreach (DRCRelay dr in AreaForDevice.DRCRelays.Values)
            {
                string key = dr.RelayPanelDescription + dr.DRCSmartPackId + dr.Description + dr.Id;
                if (!assignedItems.ContainsKey(key))
                {
                    availableItems.Add(key, dr);
                }
            }
            BuildTree(availableItems, treeViewAvailable, StringResources.ConfigResources.Panels);
        }

        /// <summary>
        /// Offers every group not already on the device and appends the Groups root to the
        /// Available tree. It must run after a BuildTree on that tree so that the Panels root stays
        /// first.
        /// </summary>
        private void AppendAvailableGroupsForDevice()
        {
            foreach (Group g in Group.GetAllGroups())
            {
                string key = g.Description + g.Id;
                if (!appendedAssignedItems.ContainsKey(key))
                {
                    appendedAvailableItems.Add(key, g);
                }
            }
            AppendTree(appendedAvailableItems, treeViewAvailable, StringResources.ConfigResources.Groups);
        }
        
        /// <summary>
        /// In the Available tree, the Right key assigns the selection as the right arrow image
        /// does, and Enter opens the detail form as a double click does.
        /// </summary>
        private void TreeViewAvailable_KeyDown(object sender, KeyEventArgs e)
        {
            // 39 = RIGHT
            if (e.KeyCode == Keys.Right)
            {
                addAssigned();
            }
            // 13 = ENTER
            else if (e.KeyCode == Keys.Return)
            {
                editAvailable();
            }
        }

        /// <summary>
        /// In the Assigned tree, the Left key unassigns as the left arrow image does, and Enter
        /// opens the detail form.
        /// </summary>
        private void TreeViewAssigned_KeyDown(object sender, KeyEventArgs e)
        {
            // 37 = LEFT
            if (e.KeyCode == Keys.Left)
            {
                deleteAssigned();
            }
            // 13 = ENTER
            else if (e.KeyCode == Keys.Return)
            {
                editAssigned();
            }
        }

        private void BtnDone_Click(object sender, EventArgs e)
        {            
            // Each move changes the entities as it happens, so Done only closes the form.
            Close();
        }
      
        /// <summary>
        /// Runs the work through ProcessWithIndeterminateProgress and turns a
        /// LumaCANMessageLostException into an error box with the text from ConfigurationMgr. Any
        /// other exception passes to the caller.
        /// </summary>
        private void Process(IndeterminateProgressDelegate workDelegate)
        {
            try
            {
                ProcessWithIndeterminateProgress(workDelegate);
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1);
            }
        }
        
        #region EVENT HANDLING

        /// <summary>
        /// Starting a drag clears the Assigned tree's selection and selects the dragged node. Only
        /// a left-button drag calls DoDragDrop, with the Move effect.
        /// </summary>
        private void treeViewAvailable_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // Set the drag node and initiate the DragDrop
            treeViewAssigned.SelectedNode = null;

            treeViewAvailable.SelectedNode = (TreeNode)e.Item;
            if (e.Button == MouseButtons.Left)
            {

                DoDragDrop(e.Item, DragDropEffects.Move);
            }
        }

        /// <summary>
        /// Mirror of the Available handler: clears the other tree's selection, selects the dragged
        /// node and starts a Move drag on the left button.
        /// </summary>
        private void treeViewAssigned_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // Set the drag node and initiate the DragDrop
            treeViewAvailable.SelectedNode = null;
            treeViewAssigned.SelectedNode = (TreeNode)e.Item;
            if (e.Button == MouseButtons.Left)
            {
                DoDragDrop(e.Item, DragDropEffects.Move);
            }
        }

        private void leftArrow_Click(object sender, EventArgs e)
        {
            // The left arrow image unassigns, moving items from Assigned to Available.
            deleteAssigned();
        }

        private void rightArrow_Click(object sender, EventArgs e)
        {
            addAssigned();
        }

        /// <summary>
        /// Shared path for the left arrow image, the Left key and a drop on the Available tree. It
        /// does nothing when nothing is selected, when the last clicked node is a root, or when the
        /// node to reselect has the text "Panels". Otherwise it unassigns, then selects the
        /// neighbour of the removed nodes.
        /// </summary>
        private void deleteAssigned()
        {
            if (treeViewAssigned.allNodesSelected.Count == 0)
                return;

            leftArrow.Visible = false;
            leftArrow.Visible = true;

            // A root node has no parent, so a move started from a root is ignored.
            TreeNode nextNodeParent = treeViewAssigned.m_lastNode.Parent;
            if (nextNodeParent == null)
                return;
            // The neighbour is chosen before Unassign runs, while the sibling indexes still match
            // what the user saw.
            TreeNode nodeToSelect = getNodeToSelect(treeViewAssigned);
            if (nodeToSelect.Text.Equals("Panels"))
                return;

            Unassign();
            // After Unassign, selection goes to the chosen neighbour, and addSelectedNode is
            // called on the Assigned tree.
            treeViewAssigned.SelectedNode = nodeToSelect;
            treeViewAssigned.addSelectedNode();
        }

        /// <summary>
        /// Mirror of deleteAssigned for the right arrow image, the Right key and a drop on the
        /// Assigned tree; it calls Assign.
        /// </summary>
        private void addAssigned()
        {
            if (treeViewAvailable.allNodesSelected.Count == 0)
                return;

            rightArrow.Visible = false;
            rightArrow.Visible = true;

            TreeNode nextNodeParent = treeViewAvailable.m_lastNode.Parent;
            if (nextNodeParent == null)
                return;

            // Chosen before Assign runs, while the selected nodes are still in place.
            TreeNode nodeToSelect = getNodeToSelect(treeViewAvailable);
            if (nodeToSelect.Text.Equals("Panels"))
                return;

            Assign();
            treeViewAvailable.SelectedNode = nodeToSelect;
            treeViewAvailable.addSelectedNode();
        }

        /// <summary>
        /// Picks the node to select after a move, among the siblings under the parent of
        /// m_lastNode. It tries the sibling just after the highest selected index, then the one
        /// just before the lowest, and returns the parent itself when neither exists. Only selected
        /// nodes under that same parent count.
        /// </summary>
        private TreeNode getNodeToSelect(Base.PCconfigToolBaseTreeView tree)
        {
            TreeNode parentNode = tree.m_lastNode.Parent;

            TreeNode nodeToSelect;
            TreeNode lastNode = parentNode;
            TreeNode firstNode = parentNode;

            // Find the highest index of all the selected nodes
            int highestIndex = Int32.MinValue;
            // Example: five children with indexes 1 and 2 selected gives highest 2, then 3; since
            // 5 >= 4, child 3 is chosen. If no selected node is under this parent, highestIndex
            // stays Int32.MinValue and fails the >= 0 test after the increment.
            foreach (TreeNode tn in tree.allNodesSelected)
                if (tn.Parent == parentNode && tn.Index > highestIndex)
                    highestIndex = tn.Index;

            // Add 1 to set node to select after operation
            highestIndex++;

            // If the highest index is less then or equal to the children of the parent, set the lastNode to the selected node
            if (highestIndex >= 0 && parentNode.Nodes.Count >= highestIndex + 1)
                lastNode = parentNode.Nodes[highestIndex];

            //Save the node to select
            nodeToSelect = lastNode;

            // Fallback example: five children with 3 and 4 selected gives 5, and 5 >= 6 fails, so
            // child 2, just before the lowest, is chosen. With all five selected, the lowest is 0,
            // the > 0 test fails, and the parent is returned.
            if (nodeToSelect == parentNode)
            {
                int lowestNode = Int32.MaxValue;
                foreach (TreeNode tn in tree.allNodesSelected)
                    if (tn.Parent == parentNode && tn.Index < lowestNode)
                        lowestNode = tn.Index;
                if (lowestNode > 0 && lowestNode < Int32.MaxValue)
                    firstNode = parentNode.Nodes[lowestNode - 1];

                nodeToSelect = firstNode;
            }
            return nodeToSelect;
        }

        private void treeViewAvailable_DoubleClick(object sender, EventArgs e)
        {
            editAvailable();
        }

        private void treeViewAssigned_DoubleClick(object sender, EventArgs e)
        {
            editAssigned();
        }

        /// <summary>
        /// Opens RelayDetailForm for a relay Tag (DRC relays included) or GroupDetailForm for a
        /// group Tag, through openNewForm with this form passed in. Nodes with any other Tag, or
        /// none, such as panel and root nodes, do nothing.
        /// </summary>
        private void editAssigned()
        {
            if (treeViewAssigned.SelectedNode.Tag != null && treeViewAssigned.SelectedNode.Tag is Relay)
            {
                UI.Configuring.RelayDetailForm r = new PCconfigToolApp.UI.Configuring.RelayDetailForm();
                r.Relay = (Relay)treeViewAssigned.SelectedNode.Tag;
                this.openNewForm(this, r);
            }
            else if (treeViewAssigned.SelectedNode.Tag != null && treeViewAssigned.SelectedNode.Tag is Group)
            {
                UI.Configuring.GroupDetailForm g = new PCconfigToolApp.UI.Configuring.GroupDetailForm();
                g.Group = (Group)treeViewAssigned.SelectedNode.Tag;
                this.openNewForm(this, g);
            }
        }

        private void editAvailable()
        {
            // Same as editAssigned, for the Available tree's selected node.
            if (treeViewAvailable.SelectedNode.Tag != null && treeViewAvailable.SelectedNode.Tag is Relay)
            {
                UI.Configuring.RelayDetailForm r = new PCconfigToolApp.UI.Configuring.RelayDetailForm();
                r.Relay = (Relay)treeViewAvailable.SelectedNode.Tag;
                this.openNewForm(this, r);
            }
            else if (treeViewAvailable.SelectedNode.Tag != null && treeViewAvailable.SelectedNode.Tag is Group)
            {
                UI.Configuring.GroupDetailForm g = new PCconfigToolApp.UI.Configuring.GroupDetailForm();
                g.Group = (Group)treeViewAvailable.SelectedNode.Tag;
                this.openNewForm(this, g);
            }
        }

        private void treeViewAvailable_DragEnter(object sender, DragEventArgs e)
        {
            // Accepts any drag with its allowed effect, without looking at the dragged data. The
            // drop handlers then act on the current selections, not on the dropped item.
            e.Effect = e.AllowedEffect;
        }

        private void treeViewAvailable_DragDrop(object sender, DragEventArgs e)
        {
            // A drop on the Available tree unassigns the Assigned tree's selection.
            deleteAssigned();
        }

        private void treeViewAssigned_DragEnter(object sender, DragEventArgs e)
        {
            e.Effect = e.AllowedEffect;
        }
        
        private void treeViewAssigned_DragDrop(object sender, DragEventArgs e)
        {
            // A drop on the Assigned tree assigns the Available tree's selection.
            addAssigned();
        }
        #endregion
    }
}
