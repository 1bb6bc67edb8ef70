/*
 * Holds shared transparent, gray and black Pen objects, created once by the static constructor and
 * returned by read-only static properties. The private constructor stops the class from being
 * instantiated.
 */
namespace MindFusion.Scheduling.Compact
{
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;

    /// <summary>
    /// Aggregates often used pens.
    /// </summary>
    internal sealed class Pens
    {
        /// <summary>
        /// Runs once, before any property is first read, so every getter hands back the same Pen
        /// instance to all callers.
        /// </summary>
        static Pens()
        {
            _transparent = new Pen(Color.Transparent);
            _gray = new Pen(Color.Gray);
            _black = new Pen(Color.Black);
        }

        private Pens()
        {
        }

        /// <summary>
        /// A transparent pen.
        /// </summary>
        public static Pen Transparent
        {
            get
            {
                return _transparent;
            }
        }

        /// <summary>
        /// A gray pen.
        /// </summary>
        public static Pen Gray
        {
            get
            {
                return _gray;
            }
        }

        /// <summary>
        /// A black pen.
        /// </summary>
        public static Pen Black
        {
            get
            {
                return _black;
            }
        }

        private static Pen _transparent;
        private static Pen _gray;
        private static Pen _black;
    }
}
