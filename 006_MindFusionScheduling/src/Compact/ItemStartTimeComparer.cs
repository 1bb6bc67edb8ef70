using System;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Provides basic functionality for comparing two child items using
    /// their start times and identifiers.
    /// </summary>
    internal class ItemStartTimeComparer : IComparer
    {
        #region Constructors

        /// <summary>
        /// Default constructor. Initializes an ItemStartTimeComparer instance.
        /// </summary>
        public ItemStartTimeComparer()
        {

        }

        #endregion Constructors

        #region IComparer implementation


        public virtual int Compare(object x, object y)
        {
            Item item1 = x as Item;
            Item item2 = y as Item;

            DateTime start1 = item1.StartTime;
            DateTime start2 = item2.StartTime;
            // Earlier start comes first. Ties go to higher priority, then Id, then
            // OccurrenceIndex, which separates occurrences of one recurring item.
            if (start1 > start2)
                return 1;
            if (start2 > start1)
                return -1;

            int priority1 = item1.Priority;
            int priority2 = item2.Priority;
            if (priority1 != priority2)
                return -priority1.CompareTo(priority2);


            int idCompare = item1.Id.CompareTo(item2.Id);
            if (idCompare != 0)
                return idCompare;

            // here if id is the same
            int occIdCompare = item1.OccurrenceIndex.CompareTo(item2.OccurrenceIndex);
            if (occIdCompare != 0)
                return occIdCompare;

            // Hash codes are the last resort so distinct items rarely compare equal as sorted-list
            // keys.
            int hash1 = item1.GetHashCode();
            int hash2 = item2.GetHashCode();

            return hash1.CompareTo(hash2);
        }


        #endregion IComparer implementation
    }
}
