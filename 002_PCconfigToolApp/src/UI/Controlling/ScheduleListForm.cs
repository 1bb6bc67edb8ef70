/*
 * Shows every schedule in a read-only grid and opens the selected one, or a blank one, in
 * ScheduleDetailForm. PopulateSchedules fills bindingSourceSchedules from Schedule.GetAllSchedules
 * and rebuilds the grid's column style on each activation. The Count and Current that the handlers
 * use therefore come from the last reload. Add is refused once the count reaches
 * Schedule.MaxSchedules, and delete confirms first and reloads only when the delete succeeds.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Controlling
{
    /// <summary>
    /// Lists the schedules; each is edited in ScheduleDetailForm, which creates a new schedule
    /// when it opens without one.
    /// </summary>
    public partial class ScheduleListForm : PCconfigToolBaseForm
    {
        public ScheduleListForm()
        {
            InitializeComponent();
        }

        private void PopulateSchedules()
        {
            // The designer binds dgSchedules to this BindingSource, so replacing its data source
            // refreshes the grid and the handlers' Count and Current.
            bindingSourceSchedules.DataSource = Schedule.GetAllSchedules();

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // DataGrid uses a table style only for the list whose name equals MappingName;
            // otherwise it shows its default columns.
            tableStyle.MappingName = "Schedule";

            DataGridTextBoxColumn idStyle = new DataGridTextBoxColumn();
            idStyle.MappingName = "Id";
            idStyle.HeaderText = "Number";
            idStyle.Width = 60;
            tableStyle.GridColumnStyles.Add(idStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            // Shows a blank cell for a null Description instead of the DataGrid's default null
            // text.
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            // This runs on every activation, and adding a style whose MappingName is already
            // present would be rejected, so the old style is cleared first.
            dgSchedules.TableStyles.Clear();
            dgSchedules.TableStyles.Add(tableStyle);
            // One flag per column style, in the order added: Id, then Description.
            ConfigurationMgrLocal.resizeDataGridCols(dgSchedules, new bool[] { true, false });
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // Compares the rows from the last reload with the limit; at or above it, only the
            // warning is shown.
            if (bindingSourceSchedules.Count >= Schedule.MaxSchedules)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show("At most " + Schedule.MaxSchedules + " schedules can be created.", string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }
            openNewForm(this, new ScheduleDetailForm());
        }

        /// <summary>
        /// The designer wires this to both the grid's DoubleClick and the Edit button; with no rows
        /// Current is null, so the guard skips opening a form.
        /// </summary>
        private void DgSchedules_Click(object sender, EventArgs e)
        {
            if (bindingSourceSchedules.Count > 0)
            {
                ScheduleDetailForm form = new ScheduleDetailForm();
                form.Schedule = (Schedule)bindingSourceSchedules.Current;
                openNewForm(this, form);
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceSchedules.Count == 0)
            {
                return;
            }

            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
            // No is the default button, so pressing Enter keeps the schedule.
            DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, string.Empty,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            if (result != DialogResult.Yes)
            {
                return;
            }

            // Read after the confirmation and captured for the delegate run under the progress
            // indicator.
            Schedule selectedSchedule = (Schedule)bindingSourceSchedules.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedSchedule.Delete();
                });
            }
            catch (LumaCANMessageLostException)
            {
                // A lost bus message shows the error text and skips the reload, leaving the row in
                // the grid; other exceptions pass on.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            // Reloads so the deleted schedule no longer appears.
            PopulateSchedules();
        }

        private void dgSchedules_Resize(object sender, EventArgs e)
        {
            // Keeps the column widths in step with the grid's size, using the same flags as
            // PopulateSchedules.
            ConfigurationMgrLocal.resizeDataGridCols(dgSchedules, new bool[] { true, false });
        }

        private void ScheduleListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after the detail form closes, so added and edited schedules show.
            PopulateSchedules();
        }
    }
}
