/*
 * Loading binds the photocells from Photocell.GetAvailablePhotocells to the grid and maps three
 * columns onto them. The Add button and a grid double-click share one handler, which assigns the
 * current row to the area while a progress indicator shows, then closes the form. If a LumaCAN
 * message is lost, an error box appears and the form stays open, so the user can pick again or
 * cancel. Every grid resize reapplies the same column sizing.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    /// <summary>
    /// Lists the photocells not yet in an area and assigns the chosen one to
    /// ConfigurationMgr.CurrentArea.
    /// </summary>
    public partial class AreaPhotocellAddForm : PCconfigToolBaseForm
    {
        public AreaPhotocellAddForm()
        {
            InitializeComponent();
            this.BackColor = ShadeAddDeviceBackcolor;
            // This runs after InitializeComponent so that these shades replace the SteelBlue the
            // designer sets.
            dgPhotocells.BackgroundColor = PCconfigToolBaseDataGrid.ShadeAddDeviceDatagridBackcolor;
        }

        private void AreaPhotocellAddForm_Load(object sender, EventArgs e)
        {
            bindingSourcePhotocells.DataSource = Photocell.GetAvailablePhotocells();

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            tableStyle.MappingName = "Photocell";

            DataGridTextBoxColumn idStyle = new DataGridTextBoxColumn();
            idStyle.MappingName = "UserDefinedId";
            idStyle.HeaderText = "ID";
            idStyle.Width = 25;
            idStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(idStyle);

            DataGridTextBoxColumn typeStyle = new DataGridTextBoxColumn();
            typeStyle.MappingName = "TypeDescription";
            typeStyle.HeaderText = "Type";
            typeStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(typeStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            dgPhotocells.TableStyles.Clear();
            dgPhotocells.TableStyles.Add(tableStyle);
            // There is one flag per column, in the order the columns were added;
            // dgPhotocells_Resize passes the same array.
            ConfigurationMgrLocal.resizeDataGridCols(dgPhotocells, new bool[] { true, false, false });
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgPhotocells_DoubleClick(object sender, EventArgs e)
        {
            // With no photocells listed, nothing is assigned and the form just closes.
            if (bindingSourcePhotocells.Count > 0)
            {
                // The grid is bound to this BindingSource, so Current is the row the user
                // selected.
                Photocell selectedPhotocell = (Photocell)bindingSourcePhotocells.Current;
                try
                {
                    // A LumaCANMessageLostException raised by AssignToArea inside this delegate
                    // reaches the catch below.
                    ProcessWithIndeterminateProgress(delegate
                    {
                        selectedPhotocell.AssignToArea(ConfigurationMgr.CurrentArea);
                    });
                }
                catch (LumaCANMessageLostException)
                {
                    // This centers the box over this form rather than over the screen.
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    // Returning skips Close, so the form stays open with the same list.
                    return;
                }
            }
            Close();
        }

        private void dgPhotocells_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgPhotocells, new bool[] { true, false, false });
        }
    }
}
