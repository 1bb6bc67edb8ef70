/*
 * Lists the switch buttons assigned to the configuration's current area in a read-only grid and
 * lets the user add, open or unassign them. PopulateSwitches rebinds the grid to the current
 * area's SwitchButtons and rebuilds its column styles; Load, Activated and a successful delete all
 * call it. Add and edit open further forms through openNewForm, and Activated reloads the grid
 * when this form regains focus after them. Backspace and the Edit button reuse the delete and
 * double-click handlers, so each path keeps the same empty-list guard.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaSwitchListForm : PCconfigToolBaseForm
    {
        #region Constructors

        public AreaSwitchListForm()
        {
            InitializeComponent();

            lblSwitches.Text = StringResources.CommonResources.Assigned + " " + StringResources.ConfigResources.Switches + " " + StringResources.ConfigResources.Buttons;
            btnAdd.Text = StringResources.CommonResources.Add;
            btnEdit.Text = StringResources.CommonResources.Edit;
            btnDelete.Text = StringResources.CommonResources.Delete;

            // The area name is read once, at construction, and is not refreshed when the form is
            // reactivated.
            lblArea.Text = StringResources.ConfigResources.Area + ": ";
            if (ConfigurationMgr.CurrentArea != null)
            {
                lblArea.Text += ConfigurationMgr.CurrentArea.Description;
            }

            dgSwitches.KeyDown += DgSwitches_KeyDown;
        }
        #endregion

        #region Event handlers
        ///<summary>Pressing the Backspace key is the same as the "Delete" button click.</summary>
        private void DgSwitches_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == (int)Keys.Back)
            {
                // Routed through the button handler so Backspace keeps the same empty-list check
                // and error handling.
                btnDelete_Click(this, new EventArgs());
            }
        }

        private void AreaSwitchListForm_Load(object sender, EventArgs e)
        {
            PopulateSwitches();
        }

        private void PopulateSwitches()
        {
            // The binding is replaced on every call, so any change to the area's list since the
            // last call appears in the grid.
            bindingSourceSwitches.DataSource = ConfigurationMgr.CurrentArea.SwitchButtons;
            bindingSourceSwitches.ResetBindings(false);

            DataGridTableStyle switchDataGridTableStyle = new DataGridTableStyle();
            // The grid applies this style only when MappingName matches the name it reports for
            // the bound list; if not, its default columns are shown instead.
            switchDataGridTableStyle.MappingName = "SwitchButton";

            DataGridTextBoxColumn userDefinedId = new DataGridTextBoxColumn();
            userDefinedId.MappingName = "UserDefinedId";
            userDefinedId.HeaderText = StringResources.ConfigResources.IdAbbreviated;
            userDefinedId.NullText = string.Empty;
            userDefinedId.Width = 25;
            switchDataGridTableStyle.GridColumnStyles.Add(userDefinedId);

            DataGridTextBoxColumn inputDescription = new DataGridTextBoxColumn();
            inputDescription.MappingName = "InputDescription";
            inputDescription.HeaderText = StringResources.ConfigResources.Input;
            switchDataGridTableStyle.GridColumnStyles.Add(inputDescription);

            DataGridTextBoxColumn description = new DataGridTextBoxColumn();
            description.MappingName = "Description";
            description.HeaderText = StringResources.ConfigResources.Button;
            switchDataGridTableStyle.GridColumnStyles.Add(description);

            dgSwitches.TableStyles.Clear();
            dgSwitches.TableStyles.Add(switchDataGridTableStyle);
            // The flags line up with the three columns added above, in order, so only the Id
            // column is flagged; keep this in step with the Resize handler.
            ConfigurationMgrLocal.resizeDataGridCols(dgSwitches, new bool[] { true, false, false });
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // An area holds at most 16 devices; with 16 already assigned, the warning shows the
            // limit and no add form opens.
            if (ConfigurationMgr.CurrentArea.DeviceCount >= 16)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(string.Format(StringResources.ConfigResources.MaxAreaDevicesExceeded, (byte)16), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                return;
            }
            AreaSwitchAddForm addForm = new AreaSwitchAddForm();
            openNewForm(this, addForm);
        }

        ///<summary>Unassign from area and refresh grid.</summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceSwitches.Count > 0)
            {
                // Current is the grid's selected row; the cast expects the list to hold
                // SwitchButton items.
                SwitchButton selectedButton = (SwitchButton)bindingSourceSwitches.Current;

                try
                {
                    // The unassign runs under a progress indicator, and a lost CAN message comes
                    // back here as LumaCANMessageLostException.
                    ProcessWithIndeterminateProgress
                    (
                        delegate()
                        {
                            selectedButton.UnassignFromArea(ConfigurationMgr.CurrentArea);
                        }
                    );
                }
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    // After a failure the grid is left as it was, without reloading.
                    return;
                }
                PopulateSwitches();
            }
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            // Edit and double-click share one path, so both open the detail form only when the
            // list has a row.
            dgSwitches_DoubleClick(this, new EventArgs());
        }

        private void dgSwitches_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgSwitches, new bool[] { true, false, false });
        }

        private void dgSwitches_DoubleClick(object sender, EventArgs e)
        {
            if (bindingSourceSwitches.Count > 0)
            {
                SwitchButton selectedButton = (SwitchButton)bindingSourceSwitches.Current;
                AreaSwitchButtonDetailForm detailForm = new AreaSwitchButtonDetailForm();
                detailForm.SwitchButton = selectedButton;
                openNewForm(this, detailForm);
            }
        }

        private void AreaSwitchListForm_Activated(object sender, EventArgs e)
        {
            // Also fires right after Load on first show, so the grid is filled twice on opening;
            // later activations pick up changes made in child forms.
            PopulateSwitches();
        }
        #endregion
    }
}
