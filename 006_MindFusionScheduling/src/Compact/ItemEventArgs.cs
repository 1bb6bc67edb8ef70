namespace MindFusion.Scheduling
{
	using System;

	/// <summary>
	/// Represents argument using in CalendarView's events
	/// </summary>
	public class ItemEventArgs : System.EventArgs
	{
	    /// <summary>
	    /// Internal so only library code raises these events; the item is stored as given,
	    /// including null, without checks.
	    /// </summary>
	    internal ItemEventArgs(Item item)
		{
            _item = item;
		}

        /// <summary>
        /// Never reassigned after construction.
        /// </summary>
        private Item _item;

        /// <summary>
        /// Gets the <see cref="Item"/> associated with this event.
        /// </summary>
        public Item Item
        {
            get
            {
                return _item;
            }
        }
	}
}
