/*
 * Orders partially known dates by year, then month, then day, where a part that is null on either
 * side counts as equal and the comparison falls through to the next part.
 */
using System;

namespace PCconfigToolApp
{
    public class DateStructure : IComparable
    {
        public byte? Month;
        public byte? Day;
        public short? Year;

        public int CompareTo(object other)
        {
            // A non-DateStructure argument makes this cast throw InvalidCastException, and a null
            // argument passes the cast but throws NullReferenceException at the first Year access.
            var otherDate = (DateStructure)other;

            int yearResult;
            if (Year.HasValue && otherDate.Year.HasValue)
            {
                yearResult = Year.Value.CompareTo(otherDate.Year.Value);
            }
            else
            {
                yearResult = 0;
            }

            int monthResult;
            if (Month.HasValue && otherDate.Month.HasValue)
            {
                monthResult = Month.Value.CompareTo(otherDate.Month.Value);
            }
            else
            {
                monthResult = 0;
            }

            int dayResult;
            if (Day.HasValue && otherDate.Day.HasValue)
            {
                dayResult = Day.Value.CompareTo(otherDate.Day.Value);
            }
            else
            {
                dayResult = 0;
            }

            // Year decides first, so 2021-01-01 against 2020-12-31 returns a positive result
            // before the months are looked at.
            if (yearResult != 0)
            {
                return yearResult;
            }
            if (monthResult != 0)
            {
                return monthResult;
            }
            // Days are compared whenever both days are known, even with a year missing, e.g. 5
            // March vs 9 March orders by day.
            if (Day.HasValue && otherDate.Day.HasValue)
            {
                return dayResult;
            }
            return 0;
        }
    }
}
