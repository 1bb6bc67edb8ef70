/*
 * Edits one calendar record: its name and the set of marked dates, shown as bold days in a compact
 * month calendar. On load the form either shows an existing Calendar or creates a record at once
 * and flags it IsNew; the Closed handler deletes any record still flagged, so only a successful
 * Save keeps a new one. SetVisibleDates refreshes firstVisible and lastVisible whenever the shown
 * month changes. Those bounds limit arrow-key moves and decide which stored dates PopulateCalendar
 * draws. Clicking a day or pressing Return toggles that date on the record, and a
 * LumaCANMessageLostException from any panel call ends in an error message box.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Controlling
{
    public partial class CalendarDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// First date the calendar shows, set by SetVisibleDates. It is the lower bound for
        /// arrow-key moves, and its month and year are the reference for IsInDateRange,
        /// FillDateRange and FillRelativeDate.
        /// </summary>
        private DateTime firstVisible;
        /// <summary>
        /// Stored as the control's last visible date minus one day, and used as the inclusive upper
        /// bound for arrow keys and as the largest day number FillDateRange will style.
        /// </summary>
        private DateTime lastVisible;

        /// <summary>
        /// Replaces the designer texts with resource strings, limits the name to 25 characters, and
        /// opens on the current month instead of the designer's fixed date. Padding days from
        /// neighbouring months are hidden; the fill methods build dates only from firstVisible's
        /// month and year.
        /// </summary>
        public CalendarDetailForm()
        {
            InitializeComponent();

            this.lblCalendarDetail.Text = ControlResources.CalendarDetail;
            this.lblCalendarName.Text = CommonResources.Name;
            this.btnAddQuickFill.Text = ControlResources.QuickFill;
            this.btnSave.Text = CommonResources.OK;
            this.btnCancel.Text = CommonResources.Cancel;

            this.tbName.MaxLength = 25;
            this.calendarMindFusion.Date = DateTime.Now;

            // KeyDown is wired here rather than in InitializeComponent, so the arrow-key clamping
            // and Return toggling below apply.
            this.calendarMindFusion.KeyDown += new KeyEventHandler(CalendarMindFusion_KeyDown);
            this.calendarMindFusion.MonthSettings.ShowPaddingDays = MindFusion.Scheduling.Compact.State.False;
        }

        /// <summary>
        /// Set by the caller before showing the form to edit an existing record, or left null so
        /// Load creates one. The same object is handed to the quick fill form.
        /// </summary>
        public PCconfigToolApp.Entities.Calendar Calendar { get; set; }

        private void CalendarDetailForm_Load(object sender, EventArgs e)
        {
            // Must run before PopulateCalendar, since every range check reads firstVisible and
            // lastVisible.
            SetVisibleDates();

            // Calendar detail is editing a current record
            if (this.Calendar != null)
            {
                this.tbName.Text = this.Calendar.Description;
                this.PopulateCalendar();
            }
            else
            {
                // Create a temporary Calendar record that can be deleted on close
                try
                {
                    // The record is created straight away so dates can be toggled on it before the
                    // user saves. Save supplies the final name.
                    this.Calendar = PCconfigToolApp.Entities.Calendar.Create(this.tbName.Text.Trim());
                }
                catch (LumaCANMessageLostException)
                {
                    // Calendar is still null here, so closing skips the delete in
                    // CalendarDetailForm_Closed.
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(),
                        String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    Close();
                    return;
                }
                // Marks the record for deletion when the form closes, unless BtnSave_Click clears
                // the flag.
                this.Calendar.IsNew = true;
            }
        }

        private void SetVisibleDates()
        {
            this.firstVisible = this.calendarMindFusion.GetFirstVisibleDate();
            // Moves back one day from the control's reported last date to give the inclusive end
            // bound.
            this.lastVisible = this.calendarMindFusion.GetLastVisibleDate().AddDays(-1);
        }

        /// <summary>
        /// Each arrow key reads the first selection range, steps 1 day (left/right) or 7 days
        /// (up/down), and clamps the result to firstVisible..lastVisible, so the shown month never
        /// changes. For example, with 1 March first visible and 3 March selected, Up gives 24
        /// February, which is clamped to 1 March. Reading Ranges[0] needs a selection, which
        /// GotFocus sets.
        /// </summary>
        private void CalendarMindFusion_KeyDown(object sender, KeyEventArgs e)
        {
            DateTime selectedDate;

            // Arrow keys move the date selection without changing the visible month
            switch (e.KeyCode)
            {
                case Keys.Left:
                    selectedDate = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
                    selectedDate = selectedDate.Subtract(TimeSpan.FromDays(1));
                    if (selectedDate < firstVisible)
                        selectedDate = firstVisible;
                    this.calendarMindFusion.Selection.Set(selectedDate);
                    break;

                case Keys.Right:
                    selectedDate = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
                    selectedDate = selectedDate.AddDays(1);
                    if (selectedDate > lastVisible)
                        selectedDate = lastVisible;
                    this.calendarMindFusion.Selection.Set(selectedDate);
                    break;

                case Keys.Up:
                    selectedDate = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
                    selectedDate = selectedDate.AddDays(-7);
                    if (selectedDate < firstVisible)
                        selectedDate = firstVisible;
                    this.calendarMindFusion.Selection.Set(selectedDate);
                    break;

                case Keys.Down:
                    selectedDate = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
                    selectedDate = selectedDate.AddDays(7);
                    if (selectedDate > lastVisible)
                        selectedDate = lastVisible;
                    this.calendarMindFusion.Selection.Set(selectedDate);
                    break;

                // Return toggles the selected date the same way a mouse click does.
                case Keys.Return:
                    selectedDate = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
                    this.AddOrRemoveCalendarDate(selectedDate);
                    break;
            }
        }

        /// <summary>
        /// For each stored CalendarDate, copies the effective start and stop month, day and year
        /// into two HDUDateStruct values, whose null fields act as open bounds in IsInDateRange. A
        /// null representation type is treated as 0, and type 2 draws nothing. This method only
        /// adds bold styles. It runs on load, after the visible month changes and on every
        /// activation, so changes made to the shared Calendar by another form are shown.
        /// </summary>
        private void PopulateCalendar()
        {
            foreach (CalendarDate calendarDate in this.Calendar.CalendarDates)
            {
                HDUDateStruct calendarDateStart = new HDUDateStruct();
                HDUDateStruct calendarDateEnd = new HDUDateStruct();
                calendarDateStart.Month = calendarDate.EffectiveStartMonth;
                calendarDateStart.Day = calendarDate.EffectiveStartDay;
                calendarDateStart.Year = calendarDate.EffectiveStartYear;
                calendarDateEnd.Month = calendarDate.EffectiveStopMonth;
                calendarDateEnd.Day = calendarDate.EffectiveStopDay;
                calendarDateEnd.Year = calendarDate.EffectiveStopYear;

                switch (calendarDate.DateRepresentationType ?? 0)
                {
                    case 0:     // Absolute date
                        if(this.IsInDateRange(calendarDateStart, calendarDateEnd))
                            this.FillDateRange(calendarDateStart, calendarDateEnd);
                        break;

                    case 1:     // Relative date
                        if (this.IsInDateRange(calendarDateStart, calendarDateEnd))
                            this.FillRelativeDate((byte)calendarDate.WeekOrDayRepresentation, (byte)calendarDate.DayOfWeekRepresentation, (byte)calendarDate.MonthOrYearRepresentation);
                        break;

                    case 2:     // Weekly repetition
                        break;
                }
            }
        }

        /// <summary>
        /// Starts at true and can only be set to false. The start checks reject a record whose
        /// start lies after the shown month, and the end checks reject one whose end lies before
        /// it. Each present combination of month, day and year has its own test, and if all three
        /// fields are null that side adds no limit. For example, with March 2024 shown, a start of
        /// May 2024 fails because 5 &gt; 3 and 2024 &gt;= 2024. An end of February 2024 fails
        /// because 2 &lt; 3 and 2024 &lt;= 2024.
        /// </summary>
        private bool IsInDateRange(HDUDateStruct startDate, HDUDateStruct endDate)
        {
            bool retval = true;

            if (startDate.Month != null || startDate.Day != null || startDate.Year != null)
            {
                if (startDate.Month == null && startDate.Day == null && startDate.Year != null)
                {
                    if (startDate.Year > firstVisible.Year)
                        retval = false;
                }
                else if (startDate.Month == null && startDate.Day != null && startDate.Year == null)
                {
                    // A start with only a day is compared with lastVisible's day, while an end
                    // with only a day is compared with firstVisible's day.
                    if (startDate.Day > lastVisible.Day)
                        retval = false;
                }
                else if (startDate.Month == null && startDate.Day != null && startDate.Year != null)
                {
                    if (startDate.Day > lastVisible.Day ||
                        startDate.Year > firstVisible.Year)
                        retval = false;
                }
                else if (startDate.Month != null && startDate.Day == null && startDate.Year == null)
                {
                    if (startDate.Month > firstVisible.Month)
                        retval = false;
                }
                else if (startDate.Month != null && startDate.Day == null && startDate.Year != null)
                {
                    if ((startDate.Month > firstVisible.Month && startDate.Year >= firstVisible.Year) ||
                        startDate.Year > firstVisible.Year)
                        retval = false;
                }
                else if (startDate.Month != null && startDate.Day != null && startDate.Year == null)
                {
                    if (startDate.Month > firstVisible.Month)
                        retval = false;
                }
                else if (startDate.Month != null && startDate.Day != null && startDate.Year != null)
                {
                    if ((startDate.Month > firstVisible.Month && startDate.Year >= firstVisible.Year) ||
                        startDate.Year > firstVisible.Year)
                        retval = false;
                }
            }

            if (endDate.Month != null || endDate.Day != null || endDate.Year != null)
            {
                if (endDate.Month == null && endDate.Day == null && endDate.Year != null)
                {
                    if (endDate.Year < firstVisible.Year)
                        retval = false;
                }
                else if (endDate.Month == null && endDate.Day != null && endDate.Year == null)
                {
                    if (endDate.Day < firstVisible.Day)
                        retval = false;
                }
                else if (endDate.Month == null && endDate.Day != null && endDate.Year != null)
                {
                    if (endDate.Day < firstVisible.Day ||
                        endDate.Year < firstVisible.Year)
                        retval = false;
                }
                else if (endDate.Month != null && endDate.Day == null && endDate.Year == null)
                {
                    if (endDate.Month < firstVisible.Month)
                        retval = false;
                }
                else if (endDate.Month != null && endDate.Day == null && endDate.Year != null)
                {
                    if ((endDate.Month < firstVisible.Month && endDate.Year <= firstVisible.Year) ||
                        endDate.Year < firstVisible.Year)
                        retval = false;
                }
                else if (endDate.Month != null && endDate.Day != null && endDate.Year == null)
                {
                    if (endDate.Month < firstVisible.Month)
                        retval = false;
                }
                else if (endDate.Month != null && endDate.Day != null && endDate.Year != null)
                {
                    if ((endDate.Month < firstVisible.Month && endDate.Year <= firstVisible.Year) ||
                        endDate.Year < firstVisible.Year)
                        retval = false;
                }
            }

            return retval;
        }

        /// <summary>
        /// Adds one bold style covering the part of the range that falls in the shown month. The
        /// start day is the record's day only when its month equals the control's Date month;
        /// otherwise it is firstVisible's day. The end day follows the same rule, defaulting to and
        /// capped at lastVisible's day. For example, with 1–31 March shown, start 10 March and end
        /// 5 April, the style covers 10–31 March.
        /// </summary>
        private void FillDateRange(HDUDateStruct startDate, HDUDateStruct endDate)
        {
            MindFusion.Scheduling.Compact.DateStyle style = new MindFusion.Scheduling.Compact.DateStyle();
            style.Style.HeaderFont = new System.Drawing.Font(calendarMindFusion.Font.Name, calendarMindFusion.Font.Size, FontStyle.Bold);
            int startDay = firstVisible.Day;
            int endDay;

            // Date range starting in visible months
            if (startDate.Month == this.calendarMindFusion.Date.Month && startDate.Day != null)
                startDay = (int)startDate.Day;
            // A start day past the last visible day means nothing in the range is shown, so no
            // style is added.
            if (startDay > lastVisible.Day)
                return;

            // Date range ending in visible months
            endDay = lastVisible.Day;
            if (endDate.Month == this.calendarMindFusion.Date.Month && endDate.Day != null)
                endDay = (int)endDate.Day;
            if(endDay > lastVisible.Day)
                endDay = lastVisible.Day;
            
            style.From = new System.DateTime(firstVisible.Year, firstVisible.Month, startDay);
            style.To = new System.DateTime(firstVisible.Year, firstVisible.Month, endDay);
            this.calendarMindFusion.DayStyles.Add(style);
        }

        /// <summary>
        /// Finds the weekOrDayRep-th occurrence of the weekday numbered dayOfWeekRep, using
        /// DayOfWeek numbering where Sunday is 0. It counts either from the first visible date
        /// (when monthOrYearRep is 252 or equals the visible month) or from 1 January of the
        /// displayed year (when it is 253). Any other value adds nothing.
        /// </summary>
        private void FillRelativeDate(byte weekOrDayRep, byte dayOfWeekRep, byte monthOrYearRep)
        {
            DateTime calendarDate = new DateTime();
            bool addToCalendar = false;

            if (monthOrYearRep == 252 ||
                monthOrYearRep == firstVisible.Month)
            {
                // Month containing this date is visible
                calendarDate = new DateTime(firstVisible.Year, firstVisible.Month, firstVisible.Day);
                // For example, with March 2024 shown (1 March is a Friday), weekOrDayRep 2 and
                // dayOfWeekRep 1, this reaches Monday 4 March, and the next step adds 7 days to
                // give 11 March.
                while((byte)calendarDate.DayOfWeek != dayOfWeekRep)
                    calendarDate = calendarDate.AddDays(1);
                calendarDate = calendarDate.AddDays((weekOrDayRep - 1) * 7);
                // An occurrence that runs past the end of the month, such as a fifth Monday that
                // does not exist, lands in the next month and is skipped.
                if (calendarDate.Month == firstVisible.Month)
                    addToCalendar = true;
            }
            else if (monthOrYearRep == 253)
            {
                // Date falls in this calendar year
                calendarDate = new DateTime(this.calendarMindFusion.Date.Year, 1, 1);
                while ((byte)calendarDate.DayOfWeek != dayOfWeekRep)
                    calendarDate = calendarDate.AddDays(1);
                calendarDate = calendarDate.AddDays((weekOrDayRep - 1) * 7);
                // A date counted from 1 January is shown only if it lies within the visible
                // bounds.
                if (calendarDate >= firstVisible && calendarDate <= lastVisible)
                    addToCalendar = true;
            }

            if (addToCalendar)
            {
                MindFusion.Scheduling.Compact.DateStyle scheduleStyle = new MindFusion.Scheduling.Compact.DateStyle();
                scheduleStyle.Style.HeaderFont = new System.Drawing.Font(calendarMindFusion.Font.Name, calendarMindFusion.Font.Size, FontStyle.Bold);
                scheduleStyle.From = calendarDate;
                scheduleStyle.To = calendarDate;
                this.calendarMindFusion.DayStyles.Add(scheduleStyle);
            }
        }

        // Mark/unmark a calendar date and bold date in the calendar
        private void AddOrRemoveCalendarDate(DateTime date)
        {
            bool boldDate = false;

            // Add/remove date on panel
            try
            {
                // The toggle runs under the base form's indeterminate progress wrapper. boldDate
                // is assigned inside the lambda, so it is only meaningful after a successful call.
                ProcessWithIndeterminateProgress(() =>
                    boldDate = this.Calendar.ToggleCalendarDate(date)
                );
            }
            catch (LumaCANMessageLostException)
            {
                // All details of operation lost
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(),
                    String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }

            // Style calendar date as per results
            MindFusion.Scheduling.Compact.DateStyle scheduleStyle = new MindFusion.Scheduling.Compact.DateStyle();
            if (boldDate)
                scheduleStyle.Style.HeaderFont = new System.Drawing.Font(calendarMindFusion.Font.Name, calendarMindFusion.Font.Size, FontStyle.Bold);
            else
                scheduleStyle.Style.HeaderFont = new System.Drawing.Font(calendarMindFusion.Font.Name, calendarMindFusion.Font.Size, FontStyle.Regular);
            scheduleStyle.From = Convert.ToDateTime(date);
            scheduleStyle.To = Convert.ToDateTime(date);
            this.calendarMindFusion.DayStyles.Add(scheduleStyle);
            this.calendarMindFusion.Invalidate();
        }

        /// <summary>
        /// Passes this form's Calendar object, so quick fills apply to the same record, including a
        /// new one that has not been saved. The Activated handler redraws once this form is active
        /// again.
        /// </summary>
        private void BtnAddQuickFill_Click(object sender, EventArgs e)
        {
            CalendarQuickFillForm calendarQuickFillForm = new CalendarQuickFillForm();
            calendarQuickFillForm.Calendar = this.Calendar;
            this.openNewForm(this, calendarQuickFillForm);
        }

        /// <summary>
        /// Saves only after validation passes, using the trimmed name. Clearing IsNew after a
        /// successful save stops the close handler from deleting the record. On failure the form
        /// stays open with IsNew unchanged.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            if (this.Validate())
            {
                string calendarName = this.tbName.Text.Trim();
                try
                {
                    ProcessWithIndeterminateProgress(() =>
                        this.Calendar.Save(calendarName)
                    );
                }
                catch (LumaCANMessageLostException)
                {
                    // All details of operation (including quick fills added within form) lost
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(),
                        String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }
                this.Calendar.IsNew = false;
                this.Close();
            }
        }

        /// <summary>
        /// An empty name after trimming fails. Otherwise the duplicate lookup runs only when the
        /// name differs from the record's Description, so re-saving an existing calendar under its
        /// own name is not reported as a duplicate.
        /// </summary>
        private bool Validate()
        {
            bool retVal = true;

            if (this.tbName.Text.Trim().Length == 0)
            {
                MessageBox.Show(String.Format(CommonResources.FieldRequired, "Name"), CommonResources.Required,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                retVal = false;
            }
            else if (this.Calendar == null || this.Calendar.Description != this.tbName.Text.Trim())
            {
                if (DBMgr.IsDuplicate("Calendar", "CalendarName", this.tbName.Text.Trim()))
                {
                    // Calendar With Name already exists
                    MessageBox.Show(String.Format(CommonResources.RecordWithValueAlreadyExists, "calendar"),
                        String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    retVal = false;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Recomputes the bounds before redrawing, because PopulateCalendar and its helpers read
        /// them.
        /// </summary>
        private void CalendarMindFusion_VisibleDateChanged(object sender, MindFusion.Scheduling.Compact.DateChangedEventArgs e)
        {
            this.SetVisibleDates();
            this.PopulateCalendar();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Runs for Cancel, Save and closing the window alike. Only an unsaved record created in
        /// Load is deleted.
        /// </summary>
        private void CalendarDetailForm_Closed(object sender, EventArgs e)
        {
            // If the calendar is a newly created record, it needs to be deleted on close
            if(this.Calendar != null && this.Calendar.IsNew)
                this.Calendar.Delete();
        }

        private void CalendarMindFusion_GotFocus(object sender, EventArgs e)
        {
            // Gives the keyboard handler a selection to read as soon as the calendar receives
            // focus.
            this.calendarMindFusion.Selection.Set(this.firstVisible);
        }

        private void CalendarMindFusion_LostFocus(object sender, EventArgs e)
        {
            // The Count check avoids indexing an empty selection when focus leaves.
            if (this.calendarMindFusion.Selection.Ranges.Count > 0)
                this.calendarMindFusion.Selection.Remove((DateTime)this.calendarMindFusion.Selection.Ranges[0]);
        }

        private void calendarMindFusion_Resize(object sender, EventArgs e)
        {
            this.calendarMindFusion.Refresh();
        }
        
        // Use click instead of the clicked day range event as that might trigger 2 or more
        // separate events if the event date range spans across those days
        private void calendarMindFusion_Click(object sender, EventArgs e)
        {
            // Reads the day the click selected, using the first selection range.
            DateTime date = (DateTime)this.calendarMindFusion.Selection.Ranges[0];
            this.AddOrRemoveCalendarDate(date);
        }

        private void CalendarDetailForm_Activated(object sender, EventArgs e)
        {
            // Redraws stored dates whenever the form becomes active, for example after another
            // form has changed the shared Calendar.
            this.PopulateCalendar();
        }
    }
}
