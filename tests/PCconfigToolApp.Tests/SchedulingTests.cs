/*
 * Checks the MindFusion scheduling classes the app uses. A schedule saved to a string and loaded
 * back must keep its items, and a recurrence must expand into the dates expected. Weekly builds a
 * one-hour appointment that recurs on the given weekdays from its start date, and Dates reduces
 * generated items to their start times for comparison. The cases cover weekdays over a month, an
 * occurrence limit, deleted occurrences in weekly, monthly and two-weekly patterns, and the
 * rejection of an unsupported version.
 */
using System;
using System.Linq;
using MindFusion.Scheduling;
using Xunit;

namespace PCconfigToolApp.Tests
{
    public class SchedulingTests
    {
        /// <summary>
        /// The recurrence begins on the start's date, and the generated items keep its time of day,
        /// as the 9:00 results below show.
        /// </summary>
        private static Appointment Weekly(DateTime start, DaysOfWeek days)
        {
            var item = new Appointment { HeaderText = "weekly", StartTime = start, EndTime = start.AddHours(1) };
            item.Recurrence = new Recurrence { Pattern = RecurrencePattern.Weekly, DaysOfWeek = days, StartDate = start.Date };
            return item;
        }

        private static DateTime[] Dates(ItemCollection items)
        {
            // Only start times are compared, in the order the collection gives them.
            return items.Cast<Item>().Select(i => i.StartTime).ToArray();
        }

        [Fact]
        public void SaveToStringAndLoadFromStringKeepTheItems()
        {
            var schedule = new Schedule();
            schedule.Items.Add(new Appointment { HeaderText = "once", StartTime = new DateTime(2009, 3, 11, 8, 0, 0), EndTime = new DateTime(2009, 3, 11, 9, 30, 0) });
            schedule.Items.Add(Weekly(new DateTime(2009, 3, 2, 9, 0, 0), DaysOfWeek.Monday | DaysOfWeek.Thursday));

            var loaded = new Schedule();
            loaded.LoadFromString(schedule.SaveToString());

            Assert.Equal(2, loaded.Items.Count);
            // Both items are checked field by field: item 0 is the one-off and item 1 is the
            // weekly master.
            for (int i = 0; i < 2; i++)
            {
                Assert.Equal(schedule.Items[i].Id, loaded.Items[i].Id);
                Assert.Equal(schedule.Items[i].HeaderText, loaded.Items[i].HeaderText);
                Assert.Equal(schedule.Items[i].StartTime, loaded.Items[i].StartTime);
                Assert.Equal(schedule.Items[i].EndTime, loaded.Items[i].EndTime);
            }
            Assert.Null(loaded.Items[0].Recurrence);
            Assert.Equal(RecurrenceState.Master, loaded.Items[1].RecurrenceState);
            Assert.Equal(DaysOfWeek.Monday | DaysOfWeek.Thursday, loaded.Items[1].Recurrence.DaysOfWeek);
            DateTime from = new DateTime(2009, 3, 1), to = new DateTime(2009, 3, 31);
            // The loaded recurrence must expand to the same March dates as the saved one.
            Assert.Equal(Dates(schedule.Items[1].Recurrence.GenerateItems(from, to)), Dates(loaded.Items[1].Recurrence.GenerateItems(from, to)));
        }

        [Fact]
        public void GenerateItemsGivesEveryWeekdayOfTheMonthAtTheMastersTime()
        {
            var item = Weekly(new DateTime(2009, 3, 3, 9, 0, 0), DaysOfWeek.Tuesday | DaysOfWeek.Thursday);

            var dates = Dates(item.Recurrence.GenerateItems(new DateTime(2009, 3, 1), new DateTime(2009, 3, 31)));

            // The 3rd of March 2009 is a Tuesday, so Tuesdays and Thursdays run 3, 5 and on up to
            // 31, nine dates in all.
            int[] days = { 3, 5, 10, 12, 17, 19, 24, 26, 31 };
            Assert.Equal(days.Select(d => new DateTime(2009, 3, d, 9, 0, 0)), dates);
        }

        [Fact]
        public void GenerateItemsStopsAfterNumOccurrences()
        {
            var item = Weekly(new DateTime(2009, 3, 3, 9, 0, 0), DaysOfWeek.Tuesday);
            item.Recurrence.RecurrenceEnd = RecurrenceEnd.NumOccurrences;
            item.Recurrence.NumOccurrences = 2;

            var dates = Dates(item.Recurrence.GenerateItems(new DateTime(2009, 3, 1), new DateTime(2009, 3, 31)));

            // Only two occurrences, the 3rd and the 10th, even though the window runs to the 31st.
            Assert.Equal(new[] { new DateTime(2009, 3, 3, 9, 0, 0), new DateTime(2009, 3, 10, 9, 0, 0) }, dates);
        }

        [Fact]
        public void GenerateItemsLeavesOutADeletedOccurrence()
        {
            var item = Weekly(new DateTime(2009, 3, 3, 9, 0, 0), DaysOfWeek.Tuesday);
            // Index 1 is the second Tuesday, the 10th.
            var second = item.Recurrence.GenerateItems(new DateTime(2009, 3, 1), new DateTime(2009, 3, 31))[1];
            item.Recurrence.MarkException(second, true);

            var dates = Dates(item.Recurrence.GenerateItems(new DateTime(2009, 3, 1), new DateTime(2009, 3, 31)));

            Assert.DoesNotContain(new DateTime(2009, 3, 10, 9, 0, 0), dates);
            // March 2009 has five Tuesdays (3, 10, 17, 24, 31); with the 10th removed, four
            // remain.
            Assert.Equal(4, dates.Length);

            // The first Monday of each month from January: April's, taken out, stays out of April alone.
            var monthly = new Appointment { StartTime = new DateTime(2009, 1, 5, 9, 0, 0), EndTime = new DateTime(2009, 1, 5, 10, 0, 0) };
            monthly.Recurrence = new Recurrence { Pattern = RecurrencePattern.Monthly, MonthlyRecurrence = MonthlyRecurrence.ByDayType,
                Occurrence = Occurrence.First, Day = DayOfWeekType.Monday, StartDate = new DateTime(2009, 1, 5) };
            // Index 3 of the January-to-April list is April's first Monday, the 6th.
            monthly.Recurrence.MarkException(monthly.Recurrence.GenerateItems(new DateTime(2009, 1, 1), new DateTime(2009, 4, 30))[3], true);
            // Asking for April alone still leaves the deleted occurrence out, so the window is
            // empty.
            Assert.Empty(monthly.Recurrence.GenerateItems(new DateTime(2009, 4, 1), new DateTime(2009, 4, 30)));

            // Every 2 weeks on Monday and Thursday from a Friday: a later window has the days the full list has there.
            var fortnightly = Weekly(new DateTime(2025, 10, 3, 9, 0, 0), DaysOfWeek.Monday | DaysOfWeek.Thursday);
            fortnightly.Recurrence.Weeks = 2;
            // The expected dates put the cycle's Mondays on 6 October, 20 October, 3 November and
            // 17 November; a window from 17 October must give the dates that cycle has there, not
            // a count begun at the window.
            Assert.Equal("10-20,10-23,11-03,11-06,11-17,11-20", string.Join(",",
                Dates(fortnightly.Recurrence.GenerateItems(new DateTime(2025, 10, 17), new DateTime(2025, 11, 26))).Select(d => d.ToString("MM-dd"))));
        }

        [Fact]
        public void LoadFromStringRejectsAnUnsupportedVersion()
        {
            var schedule = new Schedule();
            // Assert.Throws needs the exact type, so an exception of a type derived from Exception
            // would not pass.
            Assert.Throws<Exception>(() => schedule.LoadFromString("<schedule version=\"3\"><items /></schedule>"));
        }
    }
}
