/*
 * Shows every calendar in a read-only grid and hands the selected one to the detail or quick-fill
 * screen. PopulateCalendars loads the list from Calendar.GetAllCalendars into
 * bindingSourceCalendars and rebuilds the grid's column style, and it runs each time the form is
 * activated. The BindingSource's Count and Current therefore reflect the last load, and every
 * handler reads them. Add compares that count with Calendar.MAX_CALENDARS before it opens an empty
 * detail form, and delete asks first, runs under the progress indicator and reloads only on
 * success.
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
    /// Lists the calendars; each is edited in CalendarDetailForm, which creates a new calendar
    /// when it opens without one, or filled in CalendarQuickFillForm.
    /// </summary>
    public partial class CalendarListForm : PCconfigToolBaseForm
    {
        public CalendarListForm()
        {
            InitializeComponent();
        }

        private void PopulateCalendars()
        {
            // The grid is bound through bindingSourceCalendars, so the Count and Current read by
            // the click handlers come from this list.
            bindingSourceCalendars.DataSource = Calendar.GetAllCalendars();

            // DataGrid applies a table style only to the list whose name matches its MappingName;
            // a list that matches no style is shown with default columns.
            DataGridTableStyle tableStyle = new DataGridTableStyle();
            tableStyle.MappingName = "Calendar";

            DataGridTextBoxColumn idStyle = new DataGridTextBoxColumn();
            idStyle.MappingName = "Id";
            idStyle.HeaderText = "Number";
            idStyle.Width = 60;
            tableStyle.GridColumnStyles.Add(idStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            // Without this, a calendar with a null Description would show the DataGrid's default
            // null text instead of a blank cell.
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            // Activated calls this method again and again, and the collection rejects a second
            // style with the same MappingName, so the old style is removed first.
            dgCalendars.TableStyles.Clear();
            dgCalendars.TableStyles.Add(tableStyle);
            // One flag per column style, in the order the styles were added: Id, then Description.
            ConfigurationMgrLocal.resizeDataGridCols(dgCalendars, new bool[] { true, false });
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            // Count is the number of rows from the last reload; once it reaches the limit, the
            // warning shows and no detail form opens.
            if (bindingSourceCalendars.Count >= Calendar.MAX_CALENDARS)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show("At most " + Calendar.MAX_CALENDARS + " calendars can be created.", string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }
            openNewForm(this, new CalendarDetailForm());
        }

        private void DgCalendars_Click(object sender, EventArgs e)
        {
            // On an empty list Current is null, so nothing opens; otherwise the selected row's
            // Calendar object is handed to the detail form.
            if (bindingSourceCalendars.Count > 0)
            {
                CalendarDetailForm form = new CalendarDetailForm();
                form.Calendar = (Calendar)bindingSourceCalendars.Current;
                openNewForm(this, form);
            }
        }

        private void BtnQuickFill_Click(object sender, EventArgs e)
        {
            // Same guard as for editing: quick fill needs an existing, selected calendar.
            if (bindingSourceCalendars.Count > 0)
            {
                CalendarQuickFillForm form = new CalendarQuickFillForm();
                form.Calendar = (Calendar)bindingSourceCalendars.Current;
                openNewForm(this, form);
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceCalendars.Count == 0)
            {
                return;
            }

            MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
            // Button2 (No) is the default, so pressing Enter does not delete.
            DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, string.Empty,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            if (result != DialogResult.Yes)
            {
                return;
            }

            // The selection is read after the dialog closes and captured by the delegate below.
            Calendar selectedCalendar = (Calendar)bindingSourceCalendars.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedCalendar.Delete();
                });
            }
            catch (LumaCANMessageLostException)
            {
                // When a lost bus message is reported, the error text is shown and the method
                // returns without reloading, so the row stays in the grid; other exceptions are
                // not caught here.
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            // Reloads only after a successful delete, so the removed calendar leaves the grid.
            PopulateCalendars();
        }

        private void dgCalendars_Resize(object sender, EventArgs e)
        {
            // Recomputes the column widths with the same flags as PopulateCalendars whenever the
            // grid changes size.
            ConfigurationMgrLocal.resizeDataGridCols(dgCalendars, new bool[] { true, false });
        }

        private void CalendarListForm_Activated(object sender, EventArgs e)
        {
            // Reloads after the detail form closes, so added and edited calendars show.
            PopulateCalendars();
        }
    }
}
