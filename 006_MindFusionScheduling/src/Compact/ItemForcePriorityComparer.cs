using System;
using System.Collections;


namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Provides basic functionality for comparing two child items using
    /// ForcePriority properties.
    /// </summary>
    internal class ItemForcePriorityComparer : IComparer
    {
        #region Constructors

        /// <summary>
        /// Initializes an instance of the ItemForcePriorityComparer class for the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to get item data from.</param>
        public ItemForcePriorityComparer(Calendar calendar)
        {
            this.calendar = calendar;
        }

        #endregion Constructors

        #region IComparer implementation

        public virtual int Compare(object x, object y)
        {
            Item item1 = x as Item;
            Item item2 = y as Item;

            // Lower ForcePriority sorts first. Both arguments must be Items with attached data in
            // the calendar, or this throws.
            int force1 = calendar.GetItemData(item1).ForcePriority;
            int force2 = calendar.GetItemData(item2).ForcePriority;

            if (force1 != force2)
                return force1.CompareTo(force2);

            // Occurrences of one recurring item share its Id and are told apart by
            // OccurrenceIndex.
            int idCompare = item1.Id.CompareTo(item2.Id);
            if (idCompare != 0)
                return idCompare;

            // here if id is the same
            int occIdCompare = item1.OccurrenceIndex.CompareTo(item2.OccurrenceIndex);
            if (occIdCompare != 0)
                return occIdCompare;

            // Hash codes break the last tie so distinct items rarely compare equal, which
            // SortedList needs for its keys.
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
