/*
 * Finds the display rectangle of one item while the base processor passes each laid-out item to
 * ProcessItem. On a match it records Found and Bounds and returns false; otherwise it returns
 * true.
 */
namespace MindFusion.Scheduling.Compact
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    /// <summary>
    /// Processes items aligned in items layout.
    /// </summary>
    internal class ResourceItemBoundsRetriever : ResourceItemProcessor
    {
        public ResourceItemBoundsRetriever(Calendar calendar, SortedList items, Item item)
            : base(calendar, items)
        {
            this._item = item;
            // Found stays false and Bounds stays Rectangle.Empty until the target item reaches
            // ProcessItem.
            this._found = false;
            this._bounds = Rectangle.Empty;
        }

        protected override bool ProcessItem(Item item, Rectangle itemRect, int lengthInPixels, int pass, int lane)
        {
            if (item == this._item)
            {
                this._found = true;

                ItemSettings settings = this.Calendar.ItemSettings;

                // The top move band is trimmed. If MoveBandSize is 4 and ResizeBandSize is 3, an
                // itemRect of (10,20,100,30) becomes (10,24,100,26). When the item is selected, it
                // becomes (13,24,94,26).
                Rectangle bounds = itemRect;
                bounds.Y += settings.MoveBandSize;
                bounds.Height -= settings.MoveBandSize;

                // Only selected items lose a resize band on both the left and the right side.
                if (this.Calendar.ItemSelection.Contains(item))
                {
                    bounds.X += settings.ResizeBandSize;
                    bounds.Width -= settings.ResizeBandSize;
                    bounds.Width -= settings.ResizeBandSize;
                }

                _bounds = bounds;
                return false;
            }
            return true;
        }

        public bool Found
        {
            get
            {
                return this._found;
            }
        }

        public Rectangle Bounds
        {
            get
            {
                return this._bounds;
            }
        }

        private Item _item;
        private bool _found;
        private Rectangle _bounds;
    }
}
