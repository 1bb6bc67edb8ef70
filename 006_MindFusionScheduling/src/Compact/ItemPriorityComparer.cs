/*
 * Orders items for display: items flagged AlwaysOnTop sort after all others, then (in the list
 * view with free drag enabled) by lane and force priority, then higher Priority first, earlier
 * start, later end, and finally hash code. Both arguments must be Item instances, because a failed
 * cast leaves null and the following member reads throw.
 */
using System;
using System.Collections;


namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Provides basic functionality for comparing two child items using
    /// their start times and priorities.
    /// </summary>
    internal class ItemPriorityComparer : IComparer
    {
        #region Constructors

        /// <summary>
        /// Initializes an instance of the ItemPriorityComparer class for the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to get item data and view settings from.</param>
        /// <param name="items">The items to compare.</param>
        public ItemPriorityComparer(Calendar calendar, ArrayList items)
        {
            this.calendar = calendar;
        }

        #endregion Constructors

        #region IComparer implementation

        /// <summary>
        /// Returns 0 only when every key matches, hash code included, so an item compared with
        /// itself is equal.
        /// </summary>
        public virtual int Compare(object x, object y)
        {
            Item item1 = x as Item;
            Item item2 = y as Item;

            if (item1.AlwaysOnTop && !item2.AlwaysOnTop)
                return 1;
            else if (!item1.AlwaysOnTop && item2.AlwaysOnTop)
                return -1;

            if (calendar.CurrentView == CalendarView.List &&
                calendar.ListViewSettings.FreeDrag == State.Enabled)
            {
                ItemAttachedData ai1 = calendar.GetItemData(item1);
                ItemAttachedData ai2 = calendar.GetItemData(item2);

                int lane1 = ai1.ListLane;
                int lane2 = ai2.ListLane;
                if (lane1 != lane2)
                {
                    return lane1.CompareTo(lane2);
                }

                int force1 = ai1.ForcePriority;
                int force2 = ai2.ForcePriority;
                // Force priority is negated, so within one lane the larger value comes first.
                if (force1 != force2)
                    return -force1.CompareTo(force2);
            }

            int priority1 = item1.Priority;
            int priority2 = item2.Priority;
            if (priority1 != priority2)
                return -priority1.CompareTo(priority2);

            DateTime start1 = item1.StartTime;
            DateTime start2 = item2.StartTime;
            if (start1 > start2)
                return 1;
            if (start2 > start1)
                return -1;

            // At equal starts the later-ending item sorts first: with both starting at 9:00, an
            // item ending at 11:00 compared with one ending at 10:00 returns -1.
            DateTime end1 = item1.EndTime;
            DateTime end2 = item2.EndTime;
            if (end1 > end2)
                return -1;
            if (end2 > end1)
                return 1;

            int hash1 = item1.GetHashCode();
            int hash2 = item2.GetHashCode();
            return hash1.CompareTo(hash2);
        }

        #endregion IComparer implementation

        #region Instance variables

        Calendar calendar;

        #endregion Instance variables
    }
}
