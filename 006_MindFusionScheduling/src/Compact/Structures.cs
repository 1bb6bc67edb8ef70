using System;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Sets style information for given day-of-week.
    /// </summary>
    public class DayOfWeekStyle
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DayOfWeekStyle"/> class.
        /// </summary>
        public DayOfWeekStyle()
        {
            // The defaults are Sunday, an empty Style, priority 0, and both selection and item
            // insertion allowed.
            _day = DayOfWeek.Sunday;
            _style = new Style();
            _allowSelect = true;
            _allowItems = true;
        }

        /// <summary>
        /// Gets or sets dayOfWeek of week for which to assign style.
        /// </summary>
        public DayOfWeek DayOfWeek
        {
            get { return _day; }
            set { _day = value; }
        }

        /// <summary>
        /// Gets or sets style associated with this dayOfWeek.
        /// </summary>
        public Style Style
        {
            get { return _style; }
            set 
            {
                // Null is rejected, so readers of Style can rely on it never being null.
                if (value == null)
                    throw new ArgumentNullException("value", 
                        Resources.GetString("ExNullArgument", "Style"));

                _style = value; 
            }
        }

        /// <summary>
        /// For internal use only.
        /// </summary>
        private bool ShouldSerializeStyle()
        {
            return _style.ShouldSerialize();
        }

        /// <summary>
        /// For internal use only.
        /// </summary>
        private void ResetStyle()
        {
            _style.Reset();
        }

        /// <summary>
        /// Gets or sets priority for resolving style overlapping. 
        /// </summary>
        public int Priority
        {
            // When several styles match, the higher priority takes precedence; styles with equal
            // priority replace one another in order.
            get { return _priority; }
            set { _priority = value; }
        }

        /// <summary>
        /// Gets or sets whether resources lane is selectable or not.
        /// </summary>
        public bool AllowSelect
        {
            get { return _allowSelect; }
            set { _allowSelect = value; }
        }

        /// <summary>
        /// Gets or sets whether new items can be inserted to this resource lane.
        /// </summary>
        public bool AllowItems
        {
            get { return _allowItems; }
            set { _allowItems = value; }
        }

        private DayOfWeek _day;
        private Style _style;
        private int _priority;
        private bool _allowSelect;
        private bool _allowItems;
    }

    /// <summary>
    /// Contains collection of <see cref="DayOfWeekStyle"/> instances.
    /// </summary>
    public class DayOfWeekStyleCollection : CollectionBase
    {
        /// <summary>
        /// For internal use only.
        /// </summary>
        public DayOfWeekStyleCollection()
        {
        }

        /// <summary>
        /// Adds the specified style to the list.
        /// </summary>
        /// <param name="style">The <see cref="DayOfWeekStyle"/> to add.</param>
        public void Add(DayOfWeekStyle style)
        {
            InnerList.Add(style);
        }

        /// <summary>
        /// Removes specified <see cref="DayOfWeekStyle"/> from the collection.
        /// </summary>
        /// <param name="style">The <see cref="DayOfWeekStyle"/> to remove.</param>
        public void Remove(DayOfWeekStyle style)
        {
            InnerList.Remove(style);
        }

        /// <summary>
        /// Searches the collection for a specific <see cref="DayOfWeekStyle"/> instance.
        /// </summary>
        /// <param name="style">The <see cref="DayOfWeekStyle"/> to locate.</param>
        /// <returns>Zero-based index that represents position within collection.</returns>
        public int IndexOf(DayOfWeekStyle style)
        {
            return InnerList.IndexOf(style);
        }

        /// <summary>
        /// Inserts specified <see cref="DayOfWeekStyle"/> into collection at given position.
        /// </summary>
        /// <param name="index">Zero-based index for the added item.</param>
        /// <param name="style">The <see cref="DayOfWeekStyle"/> to insert.</param>
        public void Insert(int index, DayOfWeekStyle style)
        {
            InnerList.Insert(index, style);
        }

        /// <summary>
        /// Determines whether the list contains any occurrence of a specified style.
        /// </summary>
        /// <param name="style">The <see cref="DayOfWeekStyle"/> to locate.</param>
        /// <returns><b>true</b> if style was found, otherwise <b>false</b>.</returns>
        public bool Contains(DayOfWeekStyle style)
        {
            return InnerList.Contains(style);
        }

        /// <summary>
        /// Inserts specified collection's elements into this collection at given position.
        /// </summary>
        /// <param name="collection">The collection to be inserted.</param>
        /// <param name="index">Zero-based index for the inserted items.</param>
        public void CopyTo(DayOfWeekStyleCollection collection, int index)
        {
            // Each element is inserted at consecutive positions starting at index, so the inserted
            // elements keep their original order in the target.
            foreach (DayOfWeekStyle style in InnerList)
                collection.Insert(index++, style);
        }

        /// <summary>
        /// Gets or sets <see cref="DayOfWeekStyle"/> instance within the collection at the specified index.
        /// </summary>
        public DayOfWeekStyle this[int index]
        {
            get { return InnerList[index] as DayOfWeekStyle; }
            set { InnerList[index] = value; }
        }
    }
}
