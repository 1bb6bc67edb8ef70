/*
 * Orders partial dates in which any of month, day and year may be unknown, comparing year first,
 * then month, then day. A part decides the order only when both dates have it, and a missing part
 * counts as equal.
 */
using System;

namespace PCconfigToolApp
{
	public struct HDUDateStruct: IComparable
	{

        public Nullable<Byte> Month;
        public Nullable<Byte> Day;
        public Nullable<Int16> Year;

		public int CompareTo(object other)
		{
            // The argument must be a boxed HDUDateStruct, or this cast throws.
            HDUDateStruct hduDate = (HDUDateStruct) other;

            int yearDiff;
            int monthDiff;
            int dayDiff;

            if (Year.HasValue && hduDate.Year.HasValue)
                yearDiff = Year.Value.CompareTo(hduDate.Year.Value);
            else
                yearDiff = 0;

            if (Month.HasValue && hduDate.Month.HasValue)
                monthDiff = Month.Value.CompareTo(hduDate.Month.Value);
            else
                monthDiff = 0;

            if (Day.HasValue && hduDate.Day.HasValue)
                dayDiff = Day.Value.CompareTo(hduDate.Day.Value);
            else
                dayDiff = 0;

            if (yearDiff != 0)
                return yearDiff;

            if (monthDiff != 0)
                return monthDiff;

            // Days count whenever both days are known, so 3/5 and 3/9 without years compare
            // by day.
            if (Day.HasValue && hduDate.Day.HasValue)
                return dayDiff;

            // Reached when no known part differs, so 5/2010 and 3/5/2010 compare as equal.
            return 0;
        }
	}
}
