/*
 * Edits a start date and an end date as month, day and year text boxes, and checks them. The
 * StartDate and EndDate getters parse the boxes into the startDate and endDate fields, with an
 * empty box giving null, and the setters write a value back into the boxes. Validate reads both
 * getters before ValidateRange compares the fields, so the range check sees freshly parsed values.
 * A date with every part empty passes, since each check runs only on parts that have a value.
 */
using System;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.UserControls
{
    public partial class DateRangeUC : PCconfigToolBaseUserControl
    {
        /// <summary>
        /// Hold the last parsed or assigned dates; ValidateRange reads these fields directly rather
        /// than the properties.
        /// </summary>
        HDUDateStruct startDate = new HDUDateStruct();
        HDUDateStruct endDate = new HDUDateStruct();

        public DateRangeUC()
        {
            InitializeComponent();
            lblStartDate.Text = PCconfigToolApp.UI.StringResources.ControlResources.StartDate;
            lblEndDate.Text = PCconfigToolApp.UI.StringResources.ControlResources.EndDate;
        }

        public HDUDateStruct StartDate
        {
            get
            {
                // Non-numeric text makes Convert throw. The designer's MaxLength of 2 keeps month
                // and day at most 99, which fits a byte, and MaxLength 4 keeps the year at most
                // 9999, which fits a short.
                if (tbStartDateBoxOne.Text.Length > 0)
                {
                    byte month = Convert.ToByte(tbStartDateBoxOne.Text.Trim());
                    startDate.Month = month;
                }
                else
                {
                    startDate.Month = null;
                }
                if (tbStartDateBoxTwo.Text.Length > 0)
                {
                    byte day = Convert.ToByte(tbStartDateBoxTwo.Text.Trim());
                    startDate.Day = day;
                }
                else
                {
                    startDate.Day = null;
                }
                if (tbStartDateBoxThree.Text.Length > 0)
                {
                    short year = Convert.ToInt16(tbStartDateBoxThree.Text.Trim());
                    startDate.Year = year;
                }
                else
                {
                    startDate.Year = null;
                }
                return startDate;
            }
            set
            {
                startDate = value;
                // A null part's ToString gives an empty string, so a missing part clears its box.
                tbStartDateBoxOne.Text = startDate.Month.ToString();
                tbStartDateBoxTwo.Text = startDate.Day.ToString();
                tbStartDateBoxThree.Text = startDate.Year.ToString();
            }
        }

        public HDUDateStruct EndDate
        {
            get
            {
                // Same parsing as StartDate, applied to the three end-date boxes.
                if (tbEndDateBoxOne.Text.Length > 0)
                {
                    byte month = Convert.ToByte(tbEndDateBoxOne.Text.Trim());
                    endDate.Month = month;
                }
                else
                {
                    endDate.Month = null;
                }
                if (tbEndDateBoxTwo.Text.Length > 0)
                {
                    byte day = Convert.ToByte(tbEndDateBoxTwo.Text.Trim());
                    endDate.Day = day;
                }
                else
                {
                    endDate.Day = null;
                }
                if (tbEndDateBoxThree.Text.Length > 0)
                {
                    short year = Convert.ToInt16(tbEndDateBoxThree.Text.Trim());
                    endDate.Year = year;
                }
                else
                {
                    endDate.Year = null;
                }
                return endDate;
            }
            set
            {
                endDate = value;
                tbEndDateBoxOne.Text = endDate.Month.ToString();
                tbEndDateBoxTwo.Text = endDate.Day.ToString();
                tbEndDateBoxThree.Text = endDate.Year.ToString();
            }
        }

        public bool Validate()
        {
            // && stops at the first failure, so ValidateRange runs only when both dates are valid
            // and both getters have refreshed the fields.
            return ValidateDate(StartDate) && ValidateDate(EndDate) && ValidateRange();
        }

        private bool ValidateDate(HDUDateStruct dateToValidate)
        {
            // Every check can only clear this flag and none returns early, so any one failed rule
            // makes the result false.
            bool validate = true;
            #region Month
            if (dateToValidate.Month.HasValue)
            {
                if (dateToValidate.Month >= 1 && dateToValidate.Month <= 12)
                {
                }
                else
                {
                    validate = false;
                }
                #region Day stupid year avoiding Feb 30th dates.
                if(dateToValidate.Day.HasValue)
                {
                    // Days are checked only against a month that has a value. For a month out of
                    // range, such as 13, no branch below matches and only the month check fails.
                    if(dateToValidate.Month == 4 || dateToValidate.Month == 6 ||
                        dateToValidate.Month == 9 || dateToValidate.Month == 11)
                    {
                        if (dateToValidate.Day >= 1 && dateToValidate.Day <= 30)
                        {
                        }
                        else
                        {
                            validate = false;
                        }
                    }
                    else if (dateToValidate.Month == 1 || dateToValidate.Month == 3 ||
                        dateToValidate.Month == 5 || dateToValidate.Month == 7 ||
                        dateToValidate.Month == 8 || dateToValidate.Month == 10 ||
                        dateToValidate.Month == 12)
                    {
                        if (dateToValidate.Day >= 1 && dateToValidate.Day <= 31)
                        {
                        }
                        else
                        {
                            validate = false;
                        }
                    }
                    else if (dateToValidate.Month == 2)
                    {
                        if (dateToValidate.Year.HasValue)
                        {
                            // The 1–9999 test keeps DateTime.IsLeapYear, which throws outside that
                            // range, from being called with a year the later 2000–3000 check would
                            // reject anyway. Example: 2/29/2024 passes, while 2/29/2023 and
                            // 2/29/2100 fail, as 2100 is not a leap year.
                            if (dateToValidate.Year.Value >= 1 && dateToValidate.Year.Value <= 9999 &&
                                DateTime.IsLeapYear(dateToValidate.Year.Value))
                            {
                                if (dateToValidate.Day >= 1 && dateToValidate.Day <= 29)
                                {
                                }
                                else
                                {
                                    validate = false;
                                }
                            }
                            else
                            {
                                if (dateToValidate.Day >= 1 && dateToValidate.Day <= 28)
                                {
                                }
                                else
                                {
                                    validate = false;
                                }
                            }
                        }
                        else
                        {
                            // With no year the leap status is unknown, so February 29 is allowed.
                            if (dateToValidate.Day >= 1 && dateToValidate.Day <= 29)
                            {
                            }
                            else
                            {
                                validate = false;
                            }
                        }
                    }
                }
                #endregion Day stupid year avoiding Feb 30th dates.
            }
            #region Day with no month.
            else if(dateToValidate.Day.HasValue)
            {
                // Without a month, any day from 1 to 31 passes.
                if (dateToValidate.Day >= 1 && dateToValidate.Day <= 31)
                {
                }
                else
                {
                    validate = false;
                }
            }
            #endregion Day with no month.
            #endregion Month
            #region Year
            if (dateToValidate.Year.HasValue)
            {
                // The year range is checked apart from month and day, so 2/28/1999 passes the day
                // check but still fails here.
                if(dateToValidate.Year >= 2000 && dateToValidate.Year <= 3000)
                {
                }
                else
                {
                    validate = false;
                }
            }
            #endregion Year

            return validate;
        }

        private bool ValidateRange()
        {
            // A CompareTo result of zero or less counts as start on or before end, so equal dates
            // pass.
            if(startDate.CompareTo(endDate) <= 0)
            {
                return true;
            }
            return false;
        }
    }
}
