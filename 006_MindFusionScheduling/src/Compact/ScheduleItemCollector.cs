namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Processes each ScheduleItem in a CompactMonth and builds a collection
    /// with the items that are in the specified area.
    /// </summary>
    class ScheduleItemCollector : ScheduleItemProcessor
    {
        /// <summary>
        /// Initializes a new instance of the ScheduleItemCollector class.
        /// </summary>
        /// <param name="calendar">A reference to the Calendar component.</param>
        /// <param name="items">A list of schedule items to process.</param>
        /// <param name="segmentSize">The height of a month segment.</param>
        /// <param name="result">A collection that will contain the processed items.</param>
        public ScheduleItemCollector(Calendar calendar, System.Collections.SortedList items, int segmentSize, Orientation orientation, ItemCollection result) : 
            base(calendar, items, segmentSize, orientation)
        {
            _result = result;
        }

        /// <summary>
        /// Adds the specified ScheduleItem to the result collection.
        /// </summary>
        /// <param name="item">The schedule item to be processed.</param>
        /// <param name="itemRect">
        /// A rectangle that specifies the displayed portion of the item.
        /// </param>
        /// <param name="startsHere">
        /// Determines whether the item starts in the interval of this segment.
        /// </param>
        /// <param name="endsHere">
        /// Determines whether the item ends in the interval of this segment.
        /// </param>
        protected override bool ProcessItem(
            Item item,
            System.Drawing.Rectangle itemRect,
            bool startsHere, bool endsHere,
            int pass)
        {
            // Adds every item passed in, ignoring itemRect, startsHere, endsHere and pass, so any
            // filtering by area has to happen before this call. An item spanning several segments
            // or passes may be added more than once.
            _result.Add(item);
            // Returning true for every item lets the processing continue to the next item.
            return true;
        }

        /// <summary>
        /// This is the caller's collection, kept by reference, so items are added directly to it. A
        /// null result only fails on the first add.
        /// </summary>
        private ItemCollection _result;
    }
}
