// Example of the scheduling library (006): a schedule with one appointment that recurs every
// Tuesday, its occurrences in March 2009, the schedule saved to XML and loaded back.
using System;
using MindFusion.Scheduling;

namespace MindFusionExample
{
    internal static class Program
    {
        private static void Main()
        {
            Schedule schedule = new Schedule();
            Appointment meeting = new Appointment();
            meeting.HeaderText = "Weekly meeting";
            meeting.StartTime = new DateTime(2009, 3, 3, 9, 0, 0);
            meeting.EndTime = new DateTime(2009, 3, 3, 10, 0, 0);
            Recurrence weekly = new Recurrence();
            weekly.Pattern = RecurrencePattern.Weekly;
            weekly.DaysOfWeek = DaysOfWeek.Tuesday;
            weekly.StartDate = meeting.StartTime.Date;
            meeting.Recurrence = weekly;
            schedule.Items.Add(meeting);

            Console.WriteLine("Occurrences in March 2009:");
            foreach (Item item in weekly.GenerateItems(new DateTime(2009, 3, 1), new DateTime(2009, 3, 31)))
                Console.WriteLine("  {0:ddd yyyy-MM-dd HH:mm} - {1:HH:mm} {2}", item.StartTime, item.EndTime, item.HeaderText);

            string xml = schedule.SaveToString();
            Console.WriteLine("Saved schedule: {0} characters of XML", xml.Length);

            Schedule loaded = new Schedule();
            loaded.LoadFromString(xml);
            Item back = loaded.Items[0];
            Console.WriteLine("Loaded back: {0} item(s), \"{1}\" at {2:yyyy-MM-dd HH:mm}, recurs {3} on {4}",
                loaded.Items.Count, back.HeaderText, back.StartTime, back.Recurrence.Pattern, back.Recurrence.DaysOfWeek);
            schedule.Dispose();
            loaded.Dispose();
        }
    }
}
