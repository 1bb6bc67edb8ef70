namespace PCconfigToolApp.UI.Controlling
{
    /// <summary>
    /// Relative-date keys of the quick fill: the weekdays as DayOfWeek numbers (Sunday 0), and
    /// the ordinals 1 to 52 for the week or day of the month or year.
    /// </summary>
    public enum CalendarWeeks : short
    {
        Sunday = 0, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday,

        First = 1, Second, Third, Fourth, Fifth, Sixth, Seventh, Eighth, Ninth, Tenth,
        Eleventh, Twelfth, Thirteenth, Fourteenth, Fifteenth, Sixteenth, Seventeenth, Eighteenth, Nineteenth, Twentieth,
        TwentyFirst, TwentySecond, TwentyThird, TwentyFourth, TwentyFifth, TwentySixth, TwentySeventh, TwentyEighth, TwentyNinth, Thirtieth,
        ThirtyFirst, ThirtySecond, ThirtyThird, ThirtyFourth, ThirtyFifth, ThirtySixth, ThirtySeventh, ThirtyEighth, ThirtyNinth, Fortieth,
        FortyFirst, FortySecond, FortyThird, FortyFourth, FortyFifth, FortySixth, FortySeventh, FortyEighth, FortyNinth, Fiftieth,
        FiftyFirst, FiftySecond
    }

    /// <summary>
    /// The month numbers, and the Month and Year scopes that Calendar stores for a relative date.
    /// </summary>
    public enum CalendarMonths : short
    {
        January = 1, February, March, April, May, June, July, August, September, October, November, December,

        Month = Entities.Calendar.MONTH_REPRESENTATION,
        Year = Entities.Calendar.YEAR_REPRESENTATION
    }
}
