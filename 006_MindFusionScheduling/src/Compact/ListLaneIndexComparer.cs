/*
 * Orders items by the list lane the calendar assigns each of them, ascending or descending; the
 * untyped overload reports 0 (equal) when either argument is not an Item.
 */
using System.Collections;
using System.Collections.Generic;

namespace MindFusion.Scheduling.Compact
{
    internal class ListLaneIndexComparer : IComparer, IComparer<Item>
    {
        public ListLaneIndexComparer(Calendar calendar, bool ascending)
        {            
            this.calendar = calendar;
            this.ascending = ascending;
        }

        #region IComparer<Item> Members

        public int Compare(Item x, Item y)
        {
            int p1 = calendar.GetItemListLane(x);
            int p2 = calendar.GetItemListLane(y);

            // Multiplying by -1 flips the sign, so with ascending false, lanes 2 and 5 compare as
            // 1 instead of -1.
            return (ascending ? 1 : -1) * Comparer.Default.Compare(p1, p2);
        }

        #endregion

        #region IComparer Members

        public int Compare(object x, object y)
        {
            Item iixo = x as Item;
            Item iiyo = y as Item;

            if (iixo == null || iiyo == null)
                return 0;

            return Compare(iixo, iiyo);
        }

        #endregion

        Calendar calendar;
        bool ascending;
    }
}
