namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Provides data for tooltip assignement event.
    /// </summary>
    public class ItemTooltipEventArgs : ItemEventArgs
    {
        /// <summary>
        /// For internal use only.
        /// </summary>
        internal ItemTooltipEventArgs(Item item, string tooltip)
            : base(item)
        {
            // The tooltip starts with the given text, and event handlers may replace it through
            // Tooltip.
            _tooltip = tooltip;
        }

        /// <summary>
        /// Gets or sets the tooltip text to assign.
        /// </summary>
        public string Tooltip
        {
            get { return _tooltip; }
            set { _tooltip = value; }
        }

        private string _tooltip;
    }
}
