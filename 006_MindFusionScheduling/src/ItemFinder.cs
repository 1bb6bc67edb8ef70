using System;
using System.Collections;

namespace MindFusion.Scheduling
{
    /// <summary>
    /// Provides static methods for extracting items by a date range and additional filter.
    /// </summary>
    internal sealed class ItemFinder
    {
        #region class methods

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static SortedList GetAllItems(ItemCollection source,
                                             DateTime startTime,
                                             DateTime endTime,
                                             IComparer comparer)
        {
            // The comparer orders the result and also serves as key equality. It must never return
            // 0 for two distinct items, or SortedList.Add throws.
            SortedList result = new SortedList(comparer);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    // Clamped at zero ticks because a DateTime can't be built from a negative tick
                    // count.
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        // The widened window also yields occurrences that end before the range, so
                        // each one is tested again here.
                        if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                        {
                            result.Add(occurrence, occurrence);
                        }
                        // Catches a zero-length occurrence exactly at startTime, which the overlap
                        // test rejects because its end is not after startTime. The two tests never
                        // both hold, so nothing is added twice.
                        if (occurrence.StartTime == occurrence.EndTime &&
                            occurrence.StartTime == startTime)
                        {
                            result.Add(occurrence, occurrence);
                        }

                    }
                    // The master itself is never added, only its generated occurrences.
                    continue;
                }

                // Overlap test: the item starts at or before endTime and ends after startTime. An
                // item ending exactly at startTime is left out, but one starting exactly at
                // endTime is kept.
                if (item.StartTime <= endTime && item.EndTime > startTime)
                {
                    result.Add(item, item);
                }
                if (item.StartTime == item.EndTime &&
                    item.StartTime == startTime)
                {
                    result.Add(item, item);
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static SortedList GetAllItems(ItemCollection source,
                                             DateTime startTime,
                                             DateTime endTime,
                                             Contact contact,
                                             IComparer comparer)
        {
            // Same range rules as the unfiltered sorted overload. Only items whose contacts
            // include the given one are kept.
            SortedList result = new SortedList(comparer);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        // The filter is checked on each occurrence, not on the master.
                        if (occurrence.Contacts.Contains(contact))
                        {
                            if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                            if (occurrence.StartTime == occurrence.EndTime &&
                                occurrence.StartTime == startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                        }
                    }
                    continue;
                }

                if (item.Contacts.Contains(contact))
                {
                    if (item.StartTime <= endTime && item.EndTime > startTime)
                    {
                        result.Add(item, item);
                    }
                    if (item.StartTime == item.EndTime &&
                        item.StartTime == startTime)
                    {
                        result.Add(item, item);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static SortedList GetAllItems(ItemCollection source,
                                             DateTime startTime,
                                             DateTime endTime,
                                             Resource resource,
                                             IComparer comparer)
        {
            // Same as the contact overload, but filtering on the item's resources.
            SortedList result = new SortedList(comparer);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        if (occurrence.Resources.Contains(resource))
                        {
                            if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                            if (occurrence.StartTime == occurrence.EndTime &&
                                occurrence.StartTime == startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                        }
                    }
                    continue;
                }

                if (item.Resources.Contains(resource))
                {
                    if (item.StartTime <= endTime && item.EndTime > startTime)
                    {
                        result.Add(item, item);
                    }
                    if (item.StartTime == item.EndTime &&
                        item.StartTime == startTime)
                    {
                        result.Add(item, item);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static SortedList GetAllItems(ItemCollection source,
                                             DateTime startTime,
                                             DateTime endTime,
                                             Location location,
                                             IComparer comparer)
        {
            // Same as the contact overload, but keeping items whose location equals the given one.
            SortedList result = new SortedList(comparer);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        if (occurrence.Location == location)
                        {
                            if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                            if (occurrence.StartTime == occurrence.EndTime &&
                                occurrence.StartTime == startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                        }
                    }
                    continue;
                }

                if (item.Location == location)
                {
                    if (item.StartTime <= endTime && item.EndTime > startTime)
                    {
                        result.Add(item, item);
                    }
                    if (item.StartTime == item.EndTime &&
                        item.StartTime == startTime)
                    {
                        result.Add(item, item);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static SortedList GetAllItems(ItemCollection source,
                                             DateTime startTime,
                                             DateTime endTime,
                                             Task task,
                                             IComparer comparer)
        {
            // Same as the contact overload, but keeping items whose task equals the given one.
            SortedList result = new SortedList(comparer);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        if (occurrence.Task == task)
                        {
                            if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                            if (occurrence.StartTime == occurrence.EndTime &&
                                occurrence.StartTime == startTime)
                            {
                                result.Add(occurrence, occurrence);
                            }
                        }
                    }
                    continue;
                }

                if (item.Task == task)
                {
                    if (item.StartTime <= endTime && item.EndTime > startTime)
                    {
                        result.Add(item, item);
                    }
                    if (item.StartTime == item.EndTime &&
                        item.StartTime == startTime)
                    {
                        result.Add(item, item);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startTime">Start date of the range.</param>
        /// <param name="endTime">End date of the range.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static ItemCollection GetAllItems(ItemCollection source,
                                                 DateTime startTime,
                                                 DateTime endTime)
        {
            // Results keep the source order, with each master's occurrences in generated order.
            // Nothing is sorted and no duplicate check is made.
            ItemCollection result = new ItemCollection(true);
            foreach (Item item in source)
            {

                if (item.RecurrenceState == RecurrenceState.Master)
                {
                    // prepare search start
                    long delta = item.EndTime.Ticks - item.StartTime.Ticks;
                    long start = startTime.Ticks - delta;
                    if (start < 0)
                        start = 0;

                    ItemCollection occurrences = item.Recurrence.GenerateItems(new DateTime(start),
                                                                               endTime);
                    foreach (Item occurrence in occurrences)
                    {
                        if (occurrence.StartTime <= endTime && occurrence.EndTime > startTime)
                        {
                            result.Add(occurrence);
                        }
                        if (occurrence.StartTime == occurrence.EndTime &&
                            occurrence.StartTime == startTime)
                        {
                            result.Add(occurrence);
                        }

                    }
                    continue;
                }

                if (item.StartTime <= endTime && item.EndTime > startTime)
                {
                    result.Add(item);
                }
                if (item.StartTime == item.EndTime &&
                    item.StartTime == startTime)
                {
                    result.Add(item);
                }
            }

            return result;
        }

        /// <summary>
        /// Collects all child items which are located or span within the specified date range and match
        /// the specified filter.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startDate">Start date of the range.</param>
        /// <param name="endDate">End date of the range.</param>
        /// <param name="contact">The contact to filter items by.</param>
        /// <returns>Array of child items which are located or span within the specified date range.</returns>
        public static ItemCollection GetAllItems(ItemCollection source,
                                                 DateTime startDate,
                                                 DateTime endDate,
                                                 Contact contact)
        {
            // Selects by range first, then filters. Recurring items are matched per occurrence, as
            // in the sorted overloads.
            ItemCollection result = GetAllItems(source, startDate, endDate);

            ItemCollection labelResult = new ItemCollection(true);
            foreach (Item item in result)
            {
                if (item.Contacts.Contains(contact))
                {
                    labelResult.Add(item);
                }
            }

            return labelResult;
        }

        /// <summary>
        /// Collects child items which are located or span within the specified date range and match
        /// the specified filter.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startDate">Start date of the range.</param>
        /// <param name="endDate">End date of the range.</param>
        /// <param name="resource">The ressource to filter items by.</param>
        /// <returns>Collection of child items which are located or span within the specified date range.</returns>
        public static ItemCollection GetAllItems(ItemCollection source,
                                                 DateTime startDate,
                                                 DateTime endDate,
                                                 Resource resource)
        {
            // Same two steps as the contact filter, matching on resources.
            ItemCollection result = GetAllItems(source, startDate, endDate);

            ItemCollection resourceResult = new ItemCollection(true);
            foreach (Item item in result)
            {
                if (item.Resources.Contains(resource))
                {
                    resourceResult.Add(item);
                }
            }

            return resourceResult;
        }

        /// <summary>
        /// Collects child items which are located or span within the specified date range and match
        /// the specified filter.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startDate">Start date of the range.</param>
        /// <param name="endDate">End date of the range.</param>
        /// <param name="location">The location to filter items by.</param>
        /// <returns>Collection of child items which are located or span within the specified date range.</returns>
        public static ItemCollection GetAllItems(ItemCollection source,
                                                 DateTime startDate,
                                                 DateTime endDate,
                                                 Location location)
        {
            // Same two steps as the contact filter, matching on location equality.
            ItemCollection result = GetAllItems(source, startDate, endDate);

            ItemCollection locationResult = new ItemCollection(true);
            foreach (Item item in result)
            {
                if (item.Location == location)
                {
                    locationResult.Add(item);
                }
            }

            return locationResult;
        }

        /// <summary>
        /// Collects child items which are located or span within the specified date range and match
        /// the specified filter.
        /// </summary>
        /// <param name="source">Collection of items to search children in.</param>
        /// <param name="startDate">Start date of the range.</param>
        /// <param name="endDate">End date of the range.</param>
        /// <param name="task">The task to filter items by.</param>
        /// <returns>Collection of child items which are located or span within the specified date range.</returns>
        public static ItemCollection GetAllItems(ItemCollection source,
                                                 DateTime startDate,
                                                 DateTime endDate,
                                                 Task task)
        {
            // Same two steps as the contact filter, matching on task equality.
            ItemCollection result = GetAllItems(source, startDate, endDate);

            ItemCollection taskResult = new ItemCollection(true);
            foreach (Item item in result)
            {
                if (item.Task == task)
                {
                    taskResult.Add(item);
                }
            }

            return taskResult;
        }

        #endregion
    }
}
