/*
 * Edits one DigitalSwitch, which is handed in through the DigitalSwitch property before the form
 * loads. On Load it fills the node-id spinner, copies the user id and description into the
 * controls, and builds a button grid from the switch's Buttons. Save writes the controls back into
 * the switch, swaps the old node id inside the description, and calls Save under an indeterminate
 * progress display, closing only if no LumaCAN message is lost. Double-clicking a grid row opens a
 * detail form for that button, and the grid is rebuilt whenever the form is activated so edits
 * made there show on return.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Entities;
using System.Data;
using System.Text.RegularExpressions;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    public partial class DigitalSwitchDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Set by TextChanged and cleared after a passing check, so Validating only re-checks the
        /// node id when its text has changed.
        /// </summary>
        private bool isNodeIdChanged;

        public DigitalSwitchDetailForm()
        {
            InitializeComponent();

            //Sets the text of controls that need to be translated.
            //If you add new controls to this form, you must add the visible text to the resource file and
            //you must add the line below to update the text of the control at run time.
            this.lblId.Text = ConfigResources.Id;
            this.lblDescription.Text = CommonResources.Description;
            this.btnLocate.Text = ConfigResources.Locate;
            this.btnSave.Text = CommonResources.OK;
            this.btnCancel.Text = CommonResources.Cancel;

            tbDescription.MaxLength = 50;
        }

        /// <summary>
        /// Must be set before the form is shown, since Load reads NodeId, UserDefinedId,
        /// Description and Buttons from it.
        /// </summary>
        public DigitalSwitch DigitalSwitch { get; set; }

        private void DigitalSwitchDetailForm_Load(object sender, EventArgs e)
        {
            // The caption shows subnet 0 and the current node id, so node 5 gives "0:5 " followed
            // by the localized details text.
            lblDigitalSwitchDetail.Text = "0:" + DigitalSwitch.NodeId + " " + ConfigResources.DigitalSwitchDetails;
            lblAddNodeId.Text = CommonResources.LumaCAN + " " + ConfigResources.NodeId + ":";
            // The helper fills the spinner from the switch's current node id; BtnSave_Click later
            // casts the selected item to HandheldUpDownItem.
            ConfigurationMgrLocal.availableNodeIdsList(domainUpDownNodeId, DigitalSwitch.NodeId);

            PopulateSwitch();
            PopulateSwitchButtons();
        }

        private void PopulateSwitch()
        {
            // A switch with no user id shows 1, the spinner's minimum, so a null id still lands
            // inside the 1..1000 range.
            numericUpDownId.Value = (decimal)(this.DigitalSwitch.UserDefinedId == null ? 1 : this.DigitalSwitch.UserDefinedId);
            tbDescription.Text = this.DigitalSwitch.Description;

        }

        private void PopulateSwitchButtons()
        {
            // The Id and Type columns (indexes 4 and 5) are never styled below, so they stay
            // hidden but give DgSwitchButtons_Click what it needs to reload the chosen button.
            DataTable table = new DataTable();
            table.Columns.Add("Number");            
            table.Columns.Add("TypeDescription");
            table.Columns.Add("Description");
            table.Columns.Add("Area");
            table.Columns.Add("Id");
            table.Columns.Add("Type");

            foreach (SwitchButton sb in this.DigitalSwitch.Buttons)
            {
                DataRow tableRow = table.NewRow();

                tableRow["Number"] = sb.Number;
                tableRow["TypeDescription"] = sb.TypeDescription;
                tableRow["Description"] = sb.Description;
                Area area = sb.GetArea((short)sb.Id, SwitchButton.GetDSTypesString());
                // A button with no area leaves the Area cell as DBNull, which the column's empty
                // NullText shows as blank.
                if (area != null)
                {
                    tableRow["Area"] = area.Description;
                }
                tableRow["Id"] = sb.Id;
                tableRow["Type"] = sb.Type;

                table.Rows.Add(tableRow);
            }

            bindingSourceButtons.DataSource = table;

            // Only columns with a style appear in the DataGrid; the old styles are cleared first
            // because Activated calls this method again.
            DataGridTableStyle tableStyle = new DataGridTableStyle();

            DataGridTextBoxColumn cmbNumber = new DataGridTextBoxColumn();
            cmbNumber.MappingName = "Number";
            cmbNumber.HeaderText = ConfigResources.ButtonNumberAbbreviation;
            cmbNumber.Width = 35;
            cmbNumber.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(cmbNumber);

            DataGridTextBoxColumn cmbType = new DataGridTextBoxColumn();
            cmbType.MappingName = "TypeDescription";
            cmbType.HeaderText = CommonResources.Type;
            cmbType.Width = 110;
            cmbType.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(cmbType);

            DataGridTextBoxColumn cmbDescription = new DataGridTextBoxColumn();
            cmbDescription.MappingName = "Description";
            cmbDescription.HeaderText = CommonResources.Description;
            cmbDescription.Width = 110;
            cmbDescription.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(cmbDescription);

            DataGridTextBoxColumn cmbArea = new DataGridTextBoxColumn();
            cmbArea.MappingName = "Area";
            cmbArea.HeaderText = ConfigResources.Area;
            cmbArea.Width = 50;
            cmbArea.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(cmbArea);

            dgSwitchButtons.TableStyles.Clear();
            dgSwitchButtons.TableStyles.Add(tableStyle);

            ConfigurationMgrLocal.resizeDataGridCols(dgSwitchButtons, true, false, false, false);
        }

        private void BtnSave_Click(object sender, EventArgs e)
        {
            // The spinner's 1..1000 range always fits in a short.
            this.DigitalSwitch.UserDefinedId = (short)numericUpDownId.Value;
            this.DigitalSwitch.Description = tbDescription.Text.Trim();
            this.DigitalSwitch.Subnet = 0;  // MPM Digital Switches always have subnet = 0

            // The chosen spinner item carries the new node id as its ShortKey.
            HandheldUpDownItem hhUDItemNodeId = (HandheldUpDownItem)domainUpDownNodeId.Items[domainUpDownNodeId.SelectedIndex];

            // Replace old id in Description with new one.
            // This was done to be helpful and did not seem to annoy users.
            if (DigitalSwitch.Description.Contains(DigitalSwitch.NodeId.ToString()))
            {
                // Only standalone occurrences of the old id text are swapped, so an old id of 1
                // and a new id of 2 leaves "Hall 12" as it is.
                DigitalSwitch.Description = Regex.Replace(DigitalSwitch.Description, @"\b" + this.DigitalSwitch.NodeId.ToString() + @"\b", hhUDItemNodeId.ShortKey.ToString());
            }

            // NodeId is replaced only after the swap above, which still needs the old id to find
            // it in the description.
            this.DigitalSwitch.NodeId = (byte)hhUDItemNodeId.ShortKey;

            try
            {
                // The save runs inside a lambda passed to the progress helper; a lost LumaCAN
                // message comes back here as the exception caught below.
                this.ProcessWithIndeterminateProgress(() =>
                    {
                        this.DigitalSwitch.Save(); // this causes the database to be updated immediately
                    });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage()
                    , String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error);

                // Returning keeps the form open, with the edited values already written into the
                // switch object, so the user can try again.
                return;
            }

            this.Close();
        }

        private void DgSwitchButtons_Click(object sender, EventArgs e)
        {
            // An empty grid has no current row, so nothing opens.
            if (bindingSourceButtons.Count > 0)
            {
                DigitalSwitchButtonDetailForm form = new DigitalSwitchButtonDetailForm();
                form.DigitalSwitch = this.DigitalSwitch;

                DataRowView rowView = ((DataRowView)bindingSourceButtons.Current);
                // Column 5 holds the DeviceType name as text, parsed back to the enum, and column
                // 4 holds the button Id; together they pick the button to edit.
                DeviceType dt = (DeviceType)Enum.Parse(typeof(DeviceType), rowView.Row.ItemArray[5].ToString());
                form.SwitchButton = SwitchButton.GetSwitchButton(Convert.ToInt16(rowView.Row.ItemArray[4].ToString()), dt);

                this.openNewForm(this, form);
            }
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Opens the locate form for this switch's subnet and node id on port 0; the designer
        /// leaves this button hidden and disabled.
        /// </summary>
        private void BtnLocate_Click(object sender, EventArgs e)
        {
            LocateDeviceForm form = new LocateDeviceForm();
            form.DeviceSubnet = this.DigitalSwitch.Subnet;
            form.DeviceNodeId = this.DigitalSwitch.NodeId;
            form.DevicePortNumber = 0;

            this.openNewForm(this, form);
        }

        private void dgSwitchButtons_Resize(object sender, EventArgs e)
        {
            // Same sizing call as at the end of PopulateSwitchButtons, so the columns keep fitting
            // the grid as the form is resized.
            ConfigurationMgrLocal.resizeDataGridCols(this.dgSwitchButtons, true, false, false, false);
        }

        private void DigitalSwitchDetailForm_Activated(object sender, EventArgs e)
        {
            PopulateSwitchButtons();
        }

        private void domainUpDownNodeId_TextChanged(object sender, EventArgs e)
        {
            isNodeIdChanged = true;
        }

        private void domainUpDownNodeId_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isNodeIdChanged == true)
            {
                // A failed check cancels Validating, which keeps focus in the spinner; the flag
                // stays set so the next attempt is checked again.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownNodeId, ConfigResources.InvalidValueEntered);
                if (e.Cancel == false)
                {
                    isNodeIdChanged = false;
                }
            }

        }
        private void DigitalSwitchDetailForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A failed validation can leave Cancel set when closing begins; clearing it lets the
            // form close anyway, for example after Cancel is pressed with a bad node id typed.
            e.Cancel = false;
        }
    }
}
