/*
 * Shows and edits one input board: the first tab holds its description, size and node id, and the
 * second tab lists one grid row per port. The caller sets AIBoard before the form is shown. Load
 * fills the board fields, and each activation rebuilds the device grid, so the list is rebuilt
 * whenever the form becomes active again, such as after returning from a device form. Double-click
 * and Update open a device form for the selected row, and Delete removes that row's device from
 * the board and its areas. Save writes the description and new node id back and saves the board,
 * and lost-message failures are reported in a message box while the form stays open.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    public partial class InputDetailForm : PCconfigToolBaseForm
    {
        public InputDetailForm()
        {
            // The texts set by InitializeComponent are then replaced with resource strings, and
            // the description is limited to 50 characters.
            InitializeComponent();
            tabPageAIBoard.Text = ConfigResources.InputBoard;
            tabPageDevices.Text = ConfigResources.Devices;

            lblDescription.Text = CommonResources.Description;
            btnLocate.Text = ConfigResources.Locate;
            btnSave.Text = CommonResources.OK;
            btnCancel.Text = CommonResources.Cancel;
            btnDelete.Text = CommonResources.Delete;
            btnUpdate.Text = ConfigResources.Update;

            tbDescription.MaxLength = 50;
        }// InputDetailForm()

        /// <summary>
        /// The board being edited must be set before the form loads, since Load, Activated and
        /// every handler use it without a null check.
        /// </summary>
        public AIBoard AIBoard { get; set; }
        private void InputDetailForm_Load(object sender, EventArgs e)
        {
            // The header puts a fixed 0 prefix before the node id, which matches the subnet that
            // BtnSave_Click always writes.
            lblAIBoardDetail.Text = "0:" + AIBoard.NodeId + " " + ConfigResources.InputBoardDetails;
            PopulateAIBoard();
        }// InputDetailForm_Load()

        private void PopulateAIBoard()
        {
            tbDescription.Text = AIBoard.Description;

            lblAddNodeId.Text = "LumaCAN " + PCconfigToolApp.UI.StringResources.ConfigResources.NodeId + ":";
            lblSize.Text = ConfigResources.Size + ": " + AIBoard.Size;
            // Fills the node id picker through ConfigurationMgrLocal, passing the board's current
            // id. BtnSave_Click later reads the chosen entry back from the picker's Items as a
            // HandheldUpDownItem.
            ConfigurationMgrLocal.availableNodeIdsList(domainUpDownNodeId, AIBoard.NodeId);
        }// PopulateAIBoard()

        /// <summary>
        /// This function will populate devices bindingsource
        /// </summary>
        private void PopulateDevices()
        {
            // The list is keyed by port, so rows come out in ascending port order. SortedList.Add
            // throws on a repeated key, so no two devices across the board's collections may share
            // a port.
            SortedList<byte, Device> list = new SortedList<byte, Device>();
            Area area = null;

            // Occ Sensors
            foreach (OccSensor occSensor in AIBoard.OccSensors)
            {
                // Each device's deviceArea is refreshed on every rebuild. It holds the description
                // of the area found for its id and type string, or an empty string when no area is
                // found.
                area = occSensor.GetArea((short)occSensor.Id, OccSensor.GetOccupancySensorTypeString());
                if (area != null)
                {
                    occSensor.deviceArea = area.Description;
                }
                else
                {
                    occSensor.deviceArea = string.Empty;
                }
                list.Add(occSensor.Port, occSensor);
            }// foreach (OccSensor occSensor in AIBoard.OccSensors)


            // Photocells
            foreach (Photocell photoCell in AIBoard.Photocells)
            {
                area = photoCell.GetArea((short)photoCell.Id, Photocell.GetPhotocellTypesString());
                if (area != null)
                {
                    photoCell.deviceArea = area.Description;
                }
                else
                {
                    photoCell.deviceArea = string.Empty;
                }
                list.Add(photoCell.Port, photoCell);
            }// foreach (Photocell photoCell in AIBoard.Photocells)


            // Switch Buttons
            foreach (SwitchButton switchButton in AIBoard.SwitchButtons)
            {
                area = switchButton.GetArea((short)switchButton.Id, SwitchButton.GetLVSwitchTypesString());
                if (area != null)
                {
                    switchButton.deviceArea = area.Description;
                }
                else
                {
                    switchButton.deviceArea = string.Empty;
                }
                list.Add(switchButton.Port, switchButton);

            }// foreach (SwitchButton switchButton in AIBoard.SwitchButtons)


            // Load shed triggers are listed only when the project has demand response. Otherwise
            // any of their ports within 1 to Size show as empty rows from the loop below.
            if (Entities.Project.currentProject.isDemandResponseAvailable)
            {
                foreach (LoadShedTrigger loadShedTriggerx in AIBoard.LoadShedTriggers)
                {
                    list.Add(loadShedTriggerx.Port, loadShedTriggerx);
                }// foreach (LoadShedTrigger loadShedTrigger in AIBoard.LoadShedTriggers)
            }

            DataRow dr;
            // Fills every unused port from 1 to Size with an EmptyDevice so the grid has one row
            // per port. For example, Size 16 with devices on ports 2 and 5 gives 16 rows, 14 of
            // them empty.
            for (int i = 1; i <= AIBoard.Size; i++)
            {
                if (!list.ContainsKey((byte)i))
                {
                    Device emptyInput = new EmptyDevice { Port = (byte)i };
                    list.Add((byte)i, emptyInput);
                }// if (!list.ContainsKey((byte)i))
            }// for (int i = 1; i <= AIBoard.Size; i++)

            List<Device> lst = new List<Device>();
            foreach (Device input in list.Values)
            {
                lst.Add(input);
            }// foreach (Device input in list.Values)

            DataTable dt = new DataTable();
            dt.Clear();
            // Column order matters: DgDevices_Click and btnDelete_Click read ItemArray[0] as Port,
            // [5] as Type and [6] as Id, so inserting or reordering columns here changes what they
            // read. Columns added by name alone hold strings, which the handlers parse back.
            dt.Columns.Add("Port");
            dt.Columns.Add("UserDefinedId");
            dt.Columns.Add("Number");
            dt.Columns.Add("TypeDescription");
            dt.Columns.Add("deviceArea");
            dt.Columns.Add("Type");
            dt.Columns.Add("Id");
            foreach (Device Device in lst)
            {
                dr = dt.NewRow();
                dr["Port"] = Device.Port;
                dr["UserDefinedId"] = Device.UserDefinedId;
                dr["Number"] = Device.Number;
                dr["TypeDescription"] = Device.TypeDescription;
                dr["deviceArea"] = Device.deviceArea;
                dr["Type"] = Device.Type;
                dr["Id"] = Device.Id;
                dt.Rows.Add(dr);
            }// foreach (Device Device in lst)

            // Each call binds a newly built table, so deletions and changes made elsewhere appear
            // after the next rebuild.
            bindingSourceInputDevices.DataSource = dt;
            {
                // The style declares five columns, from Port through deviceArea. Type and Id stay
                // in the rows for the handlers that read them.
                DataGridTableStyle tableStyle = new DataGridTableStyle();
                {
                    DataGridTextBoxColumn dgtxtColumnPort = new DataGridTextBoxColumn();
                    dgtxtColumnPort.MappingName = "Port";
                    dgtxtColumnPort.HeaderText = PCconfigToolApp.UI.StringResources.ConfigResources.Port;
                    dgtxtColumnPort.Width = 50;
                    dgtxtColumnPort.NullText = string.Empty;
                    tableStyle.GridColumnStyles.Add(dgtxtColumnPort);
                }// DataGridTextBoxColumn dgtxtColumnPort = new DataGridTextBoxColumn();

                {
                    DataGridTextBoxColumn dgtxtColumnUserDefinedId = new DataGridTextBoxColumn();
                    dgtxtColumnUserDefinedId.MappingName = "UserDefinedId";
                    dgtxtColumnUserDefinedId.HeaderText = PCconfigToolApp.UI.StringResources.ConfigResources.IdAbbreviated;
                    dgtxtColumnUserDefinedId.Width = 35;
                    dgtxtColumnUserDefinedId.NullText = string.Empty;
                    tableStyle.GridColumnStyles.Add(dgtxtColumnUserDefinedId);
                }// DataGridTextBoxColumn dgtxtColumnUserDefinedId = new DataGridTextBoxColumn();

                {
                    DataGridTextBoxColumn dgtxtColumnNumber = new DataGridTextBoxColumn();
                    dgtxtColumnNumber.MappingName = "Number";
                    dgtxtColumnNumber.HeaderText = PCconfigToolApp.UI.StringResources.ConfigResources.Btn;
                    dgtxtColumnNumber.Width = 25;
                    dgtxtColumnNumber.NullText = string.Empty;
                    tableStyle.GridColumnStyles.Add(dgtxtColumnNumber);
                }// DataGridTextBoxColumn dgtxtColumnNumber = new DataGridTextBoxColumn();
                {
                    DataGridTextBoxColumn dgtxtColumnType = new DataGridTextBoxColumn();
                    dgtxtColumnType.MappingName = "TypeDescription";
                    dgtxtColumnType.HeaderText = PCconfigToolApp.UI.StringResources.CommonResources.Type;
                    dgtxtColumnType.Width = 150;
                    dgtxtColumnType.NullText = string.Empty;
                    tableStyle.GridColumnStyles.Add(dgtxtColumnType);
                }// DataGridTextBoxColumn dgtxtColumnType = new DataGridTextBoxColumn();
                {
                    DataGridTextBoxColumn dgtxtColumnArea = new DataGridTextBoxColumn();
                    dgtxtColumnArea.MappingName = "deviceArea";
                    dgtxtColumnArea.HeaderText = PCconfigToolApp.UI.StringResources.ConfigResources.Area;
                    dgtxtColumnArea.Width = 50;
                    dgtxtColumnArea.NullText = string.Empty;
                    tableStyle.GridColumnStyles.Add(dgtxtColumnArea);
                    // Clearing first leaves a single style on the grid, since Activated calls this
                    // method over and over.
                    dgDevices.TableStyles.Clear();
                    dgDevices.TableStyles.Add(tableStyle);


                    // The five flags follow the five column styles in the order they were added.
                    // dgDevices_Resize passes the same array, so both must change together.
                    ConfigurationMgrLocal.resizeDataGridCols(dgDevices, new bool[] { true, true, true, false, false }
                        );
                }// DataGridTextBoxColumn dgtxtColumnArea = new DataGridTextBoxColumn();
            }// DataGridTableStyle tableStyle = new DataGridTableStyle();
        }// private void PopulateDevices()

        /// <summary>
        /// Opens the device form for the selected row. An Undefined type makes a new EmptyDevice
        /// for that row's port. Any other type is matched by looking for its numeric code's decimal
        /// text in each device class's type string, trying photocell, occupancy sensor, switch and
        /// then load shed trigger.
        /// </summary>
        private void DgDevices_Click(object sender, EventArgs e)
        {
            Device device = null;
            if (bindingSourceInputDevices.Current == null)
                return;
            DataRowView dataRowView = (DataRowView)bindingSourceInputDevices.Current;
            DeviceType type = (DeviceType)Enum.Parse(typeof(DeviceType), dataRowView.Row.ItemArray[5].ToString());
            switch (type)
            {
                case DeviceType.Undefined:
                    device = new EmptyDevice { Port = (byte)Convert.ToInt16(dataRowView.Row.ItemArray[0]) };
                    break;
                default:
                    // Contains is a substring test, so the first type string in this order that
                    // contains the code's text decides the class. The row's Id column feeds the
                    // photocell, sensor and switch lookups, while a load shed trigger is found by
                    // the board's subnet, its node id and the row's port.
                    if (Photocell.GetPhotocellTypesString().Contains(((int)type).ToString()))
                        device = Photocell.GetPhotocell(Convert.ToInt16(dataRowView.Row.ItemArray[6]));
                    else if (OccSensor.GetOccupancySensorTypeString().Contains(((int)type).ToString()))
                        device = OccSensor.GetOccSensor(Convert.ToInt16(dataRowView.Row.ItemArray[6]));
                    else if (SwitchButton.GetLVSwitchTypesString().Contains(((int)type).ToString()))
                        device = SwitchButton.GetSwitchButton(Convert.ToInt16(dataRowView.Row.ItemArray[6]), type);
                    else if (Entities.Project.currentProject.isDemandResponseAvailable
                        && type == DeviceType.LoadShedTrigger)
                    {
                        device = Entities.LoadShedTrigger.GetLoadShedTrigger(AIBoard.Subnet, AIBoard.NodeId, Convert.ToByte(dataRowView.Row.ItemArray[0]));
                    }
                    break;
            }// switch (type)
            // When no branch matches, device stays null and is still passed to the form as Item.
            InputDeviceForm deviceDetailForm = new InputDeviceForm();
            deviceDetailForm.AIBoard = AIBoard;
            deviceDetailForm.Item = device;
            openNewForm(this, deviceDetailForm);
        }// private void DgDevices_Click(object sender, EventArgs e)

        private void BtnSave_Click(object sender, EventArgs e)
        {
            // The board's fields are changed in memory before saving. If the save fails, those
            // changes stay on AIBoard while the form remains open.
            AIBoard.Description = tbDescription.Text.Trim();
            AIBoard.Subnet = 0;//Visual Programmer supports 0 subnet only.

            // Replace Old Node Id from Description of Input Board if it was previously generated based on Node Id
            HandheldUpDownItem shortId = (HandheldUpDownItem)this.domainUpDownNodeId.Items[this.domainUpDownNodeId.SelectedIndex];
            // A description that contains the old node id as a number of its own has it replaced
            // with the new id. For example, with node 12 changing to 14, "Board 12" becomes
            // "Board 14", and "Hall 112" stays as it is.
            if (AIBoard.Description.Contains(AIBoard.NodeId.ToString()))
            {
                AIBoard.Description = Regex.Replace(AIBoard.Description, @"\b" + AIBoard.NodeId.ToString() + @"\b", shortId.ShortKey.ToString());
            }// if (AIBoard.Description.Contains(AIBoard.NodeId.ToString()))
            // The new id is assigned only after the replacement, because the regex needs the old
            // id to find it in the description.
            AIBoard.NodeId = (byte)shortId.ShortKey;

            try
            {
                // The save runs under the base form's indeterminate progress helper. A
                // LumaCANMessageLostException that reaches the catch is shown as the LumaCAN error
                // message, and the method returns without closing.
                ProcessWithIndeterminateProgress(() =>
                {
                    AIBoard.Save();
                });// ProcessWithIndeterminateProgress(() => 
            }// try
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }// catch (LumaCANMessageLostException)

            // The form closes only after a save that raised no lost-message exception.
            Close();
        }// BtnSave_Click()

        private void BtnLocate_Click(object sender, EventArgs e)
        {
        }// BtnLocate_Click()

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            // Cancel has CausesValidation set to false in the designer, so it closes without
            // running the node id Validating check and without saving anything.
            Close();
        }// BtnCancel_Click()

        private void dgDevices_Resize(object sender, EventArgs e)
        {
            // Uses the same five flags as PopulateDevices, so the column widths are recalculated
            // the same way after the grid changes size.
            ConfigurationMgrLocal.resizeDataGridCols(dgDevices, new bool[] { true, true, true, false, false });
        }// dgDevices_Resize()

        private void InputDetailForm_Activated(object sender, EventArgs e)
        {
            // The grid is rebuilt on every activation, not only on load, so it reflects changes
            // made while another form had focus.
            PopulateDevices();
        }// InputDetailForm_Activated()

        /// <summary>
        /// Deletes the device in the selected row. An empty grid returns before Current is read,
        /// and an empty port (Undefined) has nothing to delete and returns at once.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceInputDevices.Count == 0)
                return;

            try
            {
                Device device = null;
                DataRowView dataRowView = (DataRowView)bindingSourceInputDevices.Current;
                // The row is resolved to a device with the same lookup order as DgDevices_Click.
                DeviceType type = (DeviceType)Enum.Parse(typeof(DeviceType), dataRowView.Row.ItemArray[5].ToString());
                switch (type)
                {
                    case DeviceType.Undefined:
                        return;
                    default:
                        if (Photocell.GetPhotocellTypesString().Contains(((int)type).ToString()))
                            device = Photocell.GetPhotocell(Convert.ToInt16(dataRowView.Row.ItemArray[6]));
                        else if (OccSensor.GetOccupancySensorTypeString().Contains(((int)type).ToString()))
                            device = OccSensor.GetOccSensor(Convert.ToInt16(dataRowView.Row.ItemArray[6]));
                        else if (SwitchButton.GetLVSwitchTypesString().Contains(((int)type).ToString()))
                            device = SwitchButton.GetSwitchButton(Convert.ToInt16(dataRowView.Row.ItemArray[6]), type);
                        else if (Entities.Project.currentProject.isDemandResponseAvailable
                            && type == DeviceType.LoadShedTrigger)
                        {
                            device = Entities.LoadShedTrigger.GetLoadShedTrigger(AIBoard.Subnet, AIBoard.NodeId, Convert.ToByte(dataRowView.Row.ItemArray[0]));
                        }
                        break;
                }// switch (type)

                // The device is removed from the board's matching collection, then deleted, then
                // taken out of every area. All three steps share one progress display.
                ProcessWithIndeterminateProgress(() =>
                {
                    if (device is Photocell)
                    {
                        AIBoard.Photocells.Remove((Photocell)device);
                        ((Photocell)device).Delete();
                    }
                    else if (device is OccSensor)
                    {
                        AIBoard.OccSensors.Remove((OccSensor)device);
                        ((OccSensor)device).Delete();
                    }
                    else if (device is SwitchButton)
                    {
                        AIBoard.SwitchButtons.Remove((SwitchButton)device);
                        ((SwitchButton)device).Delete();
                    }
                    else if (Entities.Project.currentProject.isDemandResponseAvailable 
                        && device is LoadShedTrigger)
                    {
                        AIBoard.LoadShedTriggers.Remove((LoadShedTrigger)device);
                        ((LoadShedTrigger)device).Delete();
                    }
                    Area.RemoveDeviceFromAllAreas(device);
                });// ProcessWithIndeterminateProgress(() => 
                // The grid is rebuilt only after a successful delete. On a lost-message exception
                // the catch shows the error and leaves the old rows in place.
                PopulateDevices();
            }// try
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }// catch (LumaCANMessageLostException)
        }// btnDelete_Click()

        private void btnUpdate_Click(object sender, EventArgs e)
        {
            // Update does the same as double-clicking the selected row.
            DgDevices_Click(sender, e);
        }// btnUpdate_Click()

        /// <summary>
        /// Checks the node id only if its text changed since the last passing check. Setting
        /// e.Cancel keeps focus on the picker, and the flag clears only on success, so a rejected
        /// value is checked again on the next attempt to leave the control.
        /// </summary>
        private void domainUpDownNodeId_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // validating NodeId
            if (isNodeIdChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownNodeId, ConfigResources.InvalidValueEntered);
                if (!e.Cancel)
                {
                    this.isNodeIdChanged = false;
                }
            }
        }//end of domainUpDownNodeId_Validating

        private void domainUpDownNodeId_TextChanged(object sender, EventArgs e)
        {
            // Marks the picker's text as needing validation before focus can leave it.
            this.isNodeIdChanged = true;
        }// end of domainUpDownNodeId_TextChanged()
        private void InputDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Clearing Cancel lets the form close even when a control's validation, such as the
            // node id check, would otherwise hold it open.
            e.Cancel = false;
        }// end of InputDetailForm_FormClosing
    }// public partial class InputDetailForm : PCconfigToolBaseForm
}// namespace PCconfigToolApp.UI.Configuring
