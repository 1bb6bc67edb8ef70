/*
 * Adds dates to a calendar entity in one of two ways: a plain start-to-end range, or a relative
 * pattern built from three spinners (ordinal, weekday and month-or-year), optionally bounded by a
 * date range. The Load handler fills the spinners and shows the range panel. The quick fill type
 * spinner then switches which of the two stacked panels is visible, and its selected index also
 * decides which branch validation and submission take. Both OK buttons share one handler, which
 * validates, reads the active panel, calls into the Calendar property under a progress wrapper and
 * closes the form on success. The ordinal spinner's handler keeps the month-or-year spinner in
 * step, shrinking it to a single Year entry for some ordinals and rebuilding the full list
 * otherwise, with a flag recording which list is loaded.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Controlling
{
    /// <summary>
    /// This class defines the calendar quick fill form.
    /// </summary>
    public partial class CalendarQuickFillForm : PCconfigToolBaseForm
    {

        #region Fields

        /// <summary>
        /// True while the month-or-year spinner holds only the single Year item. It lets the
        /// ordinal handler rebuild that list only when the restriction actually flips, not on every
        /// selection change.
        /// </summary>
        private bool isRestrictedToYear;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor for the CalendarQuickFillForm.
        /// </summary>
        public CalendarQuickFillForm()
        {
            // Must run first: the controls whose text is set below are only created inside
            // InitializeComponent, so touching them earlier would dereference null fields.
            InitializeComponent();

            // Replaces the designer's fixed English captions with resource strings; the designer
            // text only shows if these assignments are removed.
            lblQuickFillDetails.Text = StringResources.ControlResources.QuickFillDetails;
            lblQuickFillType.Text = StringResources.CommonResources.Type;
            lblThe.Text = StringResources.ControlResources.The;
            lblOfThe.Text = StringResources.ControlResources.Of;
            baseCheckBoxDateRange.Text = StringResources.ControlResources.DateRange;
            btnCancel.Text = StringResources.CommonResources.Cancel;
            btnCancelRange.Text = StringResources.CommonResources.Cancel;
            btnOk.Text = StringResources.CommonResources.OK;
            btnOkRange.Text = StringResources.CommonResources.OK;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets and sets the calendar for this form.
        /// </summary>
        public PCconfigToolApp.Entities.Calendar Calendar
        {
            // Set by the caller before the form is shown. BtnUpdate_Click dereferences it without
            // a null check, so an unset calendar only surfaces as an exception when OK is pressed.
            get;
            set;
        }

        #endregion

        #region UI Events

        /// <summary>
        /// Event handler for the form load, populates the screen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CalendarQuickFillForm_Load(object sender, EventArgs e)
        {
            #region initialization

            // Show the date range panel and hide the relative date panel; they sit back to back so only one is viewable at a time.
            pnlDateRange.Visible = true;
            // The panels take the form's background so they blend with it instead of keeping their
            // own color.
            pnlDateRange.BackColor = this.BackColor;

            pnlRelativeDate.Visible = false;
            pnlRelativeDate.BackColor = this.BackColor;

            // Populate the domainupdowns.
            PopulateDomainUpDowns();
            // Each populate call appends to Items without clearing, so running Load twice on one
            // instance would duplicate every entry.
            PopulateWeekOrDayUnrestricted();
            PopulateMonthOrYearUnrestricted();

            #endregion
        }

        /// <summary>
        /// Event handler for the cancel button click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            // Closes without touching Calendar; anything entered in either panel is discarded.
            Close();
        }

        /// <summary>
        /// Event handler for the update button click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnUpdate_Click(object sender, EventArgs e)
        {
            // Only the panel chosen by the type spinner is validated; in relative mode the dates
            // are checked only when the checkbox is ticked.
            if (this.IsValid())
            {
                // The three items start as null because the range branch never assigns them, yet
                // the delegate captures them, so the compiler needs a value on every path.
                bool rangeFill;
                HDUDateStruct startDate;
                HDUDateStruct endDate;
                HandheldUpDownItem weekOrDayUpDownItem = null;
                HandheldUpDownItem dayOfWeekUpDownItem = null;
                HandheldUpDownItem monthOrYearItem = null;

                // Index 0 is the first entry PopulateDomainUpDowns adds (Date Range); every other
                // index takes the relative branch.
                if (domainUpDownQuickFillType.SelectedIndex == 0)
                {
                    rangeFill = true;
                    // In range mode only the range control's dates are used, and the three spinner
                    // items stay null because AddDateRange takes the two dates alone.
                    startDate = dateRangeUCRange.StartDate;
                    endDate = dateRangeUCRange.EndDate;
                }
                else
                {
                    rangeFill = false;
                    // The relative branch reads the relative control's dates whether or not the
                    // checkbox has enabled it; IsValid only checks them when it is ticked.
                    startDate = dateRangeUCRelative.StartDate;
                    endDate = dateRangeUCRelative.EndDate;
                    // Indexing Items with SelectedIndex throws ArgumentOutOfRangeException on -1,
                    // so each spinner must hold a selection when OK is pressed. The populate
                    // methods set default indexes for that reason.
                    weekOrDayUpDownItem = (HandheldUpDownItem)domainUpDownWeekOrday.Items[domainUpDownWeekOrday.SelectedIndex];
                    dayOfWeekUpDownItem = (HandheldUpDownItem)domainUpDownWeekday.Items[domainUpDownWeekday.SelectedIndex];
                    monthOrYearItem = (HandheldUpDownItem)domainUpDownMonthOrYear.Items[domainUpDownMonthOrYear.SelectedIndex];

                }
                try
                {
                    // The calendar calls run inside the base form's progress wrapper; the captured
                    // locals carry the values read above into it.
                    ProcessWithIndeterminateProgress(delegate()
                    {
                        if (rangeFill)
                        {
                            Calendar.AddDateRange(startDate, endDate);
                        }
                        else
                        {
                            // Arguments go in the order ordinal, weekday, month-or-year. Each
                            // short key is narrowed to byte, so in the default unchecked context a
                            // key above 255 would wrap, for example 300 becomes 44.
                            Calendar.AddRelativeDateRange(startDate, endDate, (byte)weekOrDayUpDownItem.ShortKey,
                                                          (byte)dayOfWeekUpDownItem.ShortKey, (byte)monthOrYearItem.ShortKey);
                        }

                    });
                }
                catch (Exceptions.LumaCANMessageLostException)
                {
                    // A LumaCANMessageLostException leaves the form open so the user can retry;
                    // the return skips the Close below.
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }

                // Reached only when the calendar call completed. Other exception types are not
                // caught here and propagate out of the click handler.
                Close();
            }
            else
            {
                // Shown for a failed date check in either mode; the form stays open with the
                // user's input intact.
                MessageBox.Show(StringResources.ControlResources.InvalidDate, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Event handler for the quickfilltype domainupdown changed event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DomainUpDownQuickFillType_SelectedItemChanged(object sender, EventArgs e)
        {
            // Only indexes 0 and 1 change visibility; any other value leaves both panels as they
            // were. The two panels overlap, so exactly one is made visible.
            if (domainUpDownQuickFillType.SelectedIndex == 0)
            {
                // Date Range.
                pnlDateRange.Visible = true;
                pnlRelativeDate.Visible = false;
            }
            else if (domainUpDownQuickFillType.SelectedIndex == 1)
            {
                // Relative Date.
                pnlDateRange.Visible = false;
                pnlRelativeDate.Visible = true;
            }
        }

        /// <summary>
        /// Event handler for the change in selection of the Week or Day domain updown.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DomainUpDownWeekOrday_SelectedItemChanged(object sender, System.EventArgs e)
        {
            // The cast assumes every item is a HandheldUpDownItem. That holds because only
            // PopulateWeekOrDayUnrestricted adds to this spinner.
            HandheldUpDownItem selected = (HandheldUpDownItem)domainUpDownWeekOrday.Items[domainUpDownWeekOrday.SelectedIndex];
            // Ordinals whose short key is above 5 restrict the month-or-year choice to the single
            // Year item; keys of 5 and below allow the full month list.
            if (selected.ShortKey > 5)
            {
                // Without this check, moving between two ordinals that are both above 5 would
                // rebuild the list and reset its selection at each step.
                if (!this.isRestrictedToYear)
                {
                    isRestrictedToYear = true;
                    // Clearing Items drops the current selection. SelectedIndex is set again right
                    // after, so the cast of the selected item in BtnUpdate_Click always has a
                    // valid index.
                    // Mono's DomainUpDown keeps its old index through Clear, moves it on each Add and reads the item at it.
                    domainUpDownMonthOrYear.SelectedIndex = -1;
                    domainUpDownMonthOrYear.Items.Clear();
                    // This Year item is built the same way as the first item of
                    // PopulateMonthOrYearUnrestricted, so the short key sent for Year is identical
                    // in both modes.
                    domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.Year, StringResources.ControlResources.Year));
                    domainUpDownMonthOrYear.SelectedIndex = 0;
                }
            }
            else
            {
                // Rebuild only when coming back from the restricted list; otherwise the user's
                // chosen month would be reset to the default Month entry on every ordinal change.
                if (isRestrictedToYear)
                {
                    isRestrictedToYear = false;
                    domainUpDownMonthOrYear.SelectedIndex = -1;
                    domainUpDownMonthOrYear.Items.Clear();
                    // Repopulating ends by selecting index 13 (Month), so a month picked before
                    // the restriction is not restored.
                    PopulateMonthOrYearUnrestricted();
                }
            }
        }

        #endregion

        #region Utility Methods

        /// <summary>
        /// Primary validation method for the form.
        /// </summary>
        /// <returns>True - the form is valid. False - the form is invalid.</returns>
        private bool IsValid()
        {
            // Starts true and is only cleared by a failed date control check, so relative mode
            // with the checkbox unticked is always valid.
            bool valid = true;

            if (domainUpDownQuickFillType.SelectedIndex == 0)
            {
                // Selected Date Range.
                if (!dateRangeUCRange.Validate())
                {
                    valid = false;
                }
            }
            else
            {
                // The relative date range is optional; when unticked, its dates are not validated
                // at all.
                if (baseCheckBoxDateRange.Checked)
                {
                    if (!dateRangeUCRelative.Validate())
                    {
                        valid = false;
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// Utility method to populate the domainupdowns.
        /// </summary>
        private void PopulateDomainUpDowns()
        {
            // Populate the QuickFills.
            domainUpDownQuickFillType.Items.Add(StringResources.ControlResources.DateRange);
            // This order fixes the meaning of SelectedIndex 0 and 1 used by the type handler,
            // IsValid and BtnUpdate_Click. Inserting an entry before these would shift both
            // meanings.
            domainUpDownQuickFillType.Items.Add(StringResources.ControlResources.RelativeDate);

            // Populate the weekdays.
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Sunday, StringResources.ControlResources.SundayAbbreviation));
            // Weekdays are added in reverse so Monday, the default, sits at the last index.
            // DomainUpDown's up button moves to the previous index, so pressing up walks Monday,
            // Tuesday and onward toward Sunday.
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Saturday, StringResources.ControlResources.SaturdayAbbreviation));
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Friday, StringResources.ControlResources.FridayAbbreviation));
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Thursday, StringResources.ControlResources.ThursdayAbbreviation));
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Wednesday, StringResources.ControlResources.WednesdayAbbreviation));
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Tuesday, StringResources.ControlResources.TuesdayAbbreviation));
            domainUpDownWeekday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Monday, StringResources.ControlResources.MondayAbbreivation));

            // Set the default values.
            domainUpDownQuickFillType.SelectedIndex = 0;
            // Index 6 is the seventh and last item added, Monday, matching the designer's
            // placeholder text.
            domainUpDownWeekday.SelectedIndex = 6;
        }

        /// <summary>
        /// Populate the weeksorday pulldown with un-restricted values.
        /// </summary>
        private void PopulateWeekOrDayUnrestricted()
        {
            // Populate the weeksday.
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FiftySecond, StringResources.ControlResources.NumericFiftySecond));
            // Fifty-two ordinals are added from FiftySecond down to First, so index 0 is
            // FiftySecond and index 51 is First. The reverse order makes the up button count
            // upward from First.
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FiftyFirst, StringResources.ControlResources.NumericFiftyFirst));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fiftieth, StringResources.ControlResources.NumericFiftieth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyNinth, StringResources.ControlResources.NumericFortyNinth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyEighth, StringResources.ControlResources.NumericFortyEighth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortySeventh, StringResources.ControlResources.NumericFortySeventh));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortySixth, StringResources.ControlResources.NumericFortySixth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyFifth, StringResources.ControlResources.NumericFortyFifth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyFourth, StringResources.ControlResources.NumericFortyFourth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyThird, StringResources.ControlResources.NumericFortyThird));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortySecond, StringResources.ControlResources.NumericFortySecond));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.FortyFirst, StringResources.ControlResources.NumericFortyFirst));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fortieth, StringResources.ControlResources.NumericFortieth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyNinth, StringResources.ControlResources.NumericThirtyNinth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyEighth, StringResources.ControlResources.NumericThirtyEighth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtySeventh, StringResources.ControlResources.NumericThirtySeventh));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtySixth, StringResources.ControlResources.NumericThirtySixth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyFifth, StringResources.ControlResources.NumericThirtyFifth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyFourth, StringResources.ControlResources.NumericThirtyFourth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyThird, StringResources.ControlResources.NumericThirtyThird));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtySecond, StringResources.ControlResources.NumericThirtySecond));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.ThirtyFirst, StringResources.ControlResources.NumericThirtyFirst));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Thirtieth, StringResources.ControlResources.NumericThirtieth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyNinth, StringResources.ControlResources.NumericTwentyNinth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyEighth, StringResources.ControlResources.NumericTwentyEighth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentySeventh, StringResources.ControlResources.NumericTwentySeventh));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentySixth, StringResources.ControlResources.NumericTwentySixth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyFifth, StringResources.ControlResources.NumericTwentyFifth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyFourth, StringResources.ControlResources.NumericTwentyFourth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyThird, StringResources.ControlResources.NumericTwentyThird));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentySecond, StringResources.ControlResources.NumericTwentySecond));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.TwentyFirst, StringResources.ControlResources.NumericTwentyFirst));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Twentieth, StringResources.ControlResources.NumericTwentieth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Nineteenth, StringResources.ControlResources.NumericNineteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Eighteenth, StringResources.ControlResources.NumericEighteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Seventeenth, StringResources.ControlResources.NumericSeventeenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Sixteenth, StringResources.ControlResources.NumericSixteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fifteenth, StringResources.ControlResources.NumericFifteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fourteenth, StringResources.ControlResources.NumericFourteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Thirteenth, StringResources.ControlResources.NumericThirteenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Twelfth, StringResources.ControlResources.NumericTwelfth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Eleventh, StringResources.ControlResources.NumericEleventh));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Tenth, StringResources.ControlResources.NumericTenth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Ninth, StringResources.ControlResources.NumericNinth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Eighth, StringResources.ControlResources.NumericEighth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Seventh, StringResources.ControlResources.NumericSeventh));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Sixth, StringResources.ControlResources.NumericSixth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fifth, StringResources.ControlResources.NumericFifth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Fourth, StringResources.ControlResources.NumericFourth));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Third, StringResources.ControlResources.NumericThird));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.Second, StringResources.ControlResources.NumericSecond));
            domainUpDownWeekOrday.Items.Add(new HandheldUpDownItem((short)CalendarWeeks.First, StringResources.ControlResources.NumericFirst));
            // Selects First, the last of the 52 items, matching the designer's placeholder text.
            domainUpDownWeekOrday.SelectedIndex = 51;
        }

        /// <summary>
        /// Populate the monthsoryear pulldown with un-restricted values.
        /// </summary>
        private void PopulateMonthOrYearUnrestricted()
        {
            // Year comes first and Month last, with December down to January between them, so
            // index 0 is Year and index 13 is Month.
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.Year, StringResources.ControlResources.Year));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.December, StringResources.ControlResources.DecemberAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.November, StringResources.ControlResources.NovemberAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.October, StringResources.ControlResources.OctoberAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.September, StringResources.ControlResources.SeptemberAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.August, StringResources.ControlResources.AugustAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.July, StringResources.ControlResources.JulyAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.June, StringResources.ControlResources.JuneAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.May, StringResources.ControlResources.MayAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.April, StringResources.ControlResources.AprilAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.March, StringResources.ControlResources.MarchAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.February, StringResources.ControlResources.FebruaryAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.January, StringResources.ControlResources.JanuaryAbbreviation));
            domainUpDownMonthOrYear.Items.Add(new HandheldUpDownItem((short)CalendarMonths.Month, StringResources.ControlResources.Month));
            // Defaults to Month, the fourteenth item. From there the up button steps to January,
            // then February, and on toward Year at index 0.
            domainUpDownMonthOrYear.SelectedIndex = 13;
        }

        #endregion

        /// <summary>
        /// Manages the enabling and disabling of the date range controls based on the datarange checkbox.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void baseCheckBoxDateRange_CheckStateChanged(object sender, EventArgs e)
        {
            // Enabled simply mirrors Checked; the designer also starts the relative date control
            // disabled.
            if (baseCheckBoxDateRange.Checked)
            {
                dateRangeUCRelative.Enabled = true;
            }
            else
            {
                dateRangeUCRelative.Enabled = false;
            }
        }
    }
}
