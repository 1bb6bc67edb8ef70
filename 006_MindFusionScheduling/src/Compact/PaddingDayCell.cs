/*
 * A day cell with no resource that keeps its overlay style in its own field, where the base cell
 * returns null and drops any value set.
 */
using System;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
    internal class PaddingDayCell : UnitCell
    {
        public PaddingDayCell(Calendar calendar, ICell parent, 
            Rectangle bounds, DateTime date)
            : base(calendar, parent, bounds, date, null, TimeUnit.Day)
        {
        }

        public override Style OverlayStyle
        {
            get { return _overlayStyle; }
            set { _overlayStyle = value; }
        }

        private Style _overlayStyle;
    }
}
