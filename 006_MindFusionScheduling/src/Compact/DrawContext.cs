using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
    /// <summary>
    /// Contains context information that is passed to <see cref="ICell.Draw"/> method.
    /// </summary>
    internal sealed class DrawContext
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DrawContext"/> class.
        /// </summary>
        /// <param name="target">Renderer of the drawing.</param>
        public DrawContext(GraphicsEx target)
            : this(target, null, null) 
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="DrawContext"/> class.
		/// </summary>
		/// <param name="target">Renderer of the drawing.</param>
		/// <param name="overlayStyle">Text overlay style.</param>
		/// <param name="overlayBrush">Text overlay brush.</param>
		public DrawContext(GraphicsEx target, Style overlayStyle, Brush overlayBrush)
		{
			// The overlay style and brush may be null, which is what the single-argument
			// constructor passes.
			_target = target;
			_overlayStyle = overlayStyle;
			_overlayBrush = overlayBrush;
		}

        /// <summary>
        /// Gets renderer of the drawing.
        /// </summary>
        public GraphicsEx Target
        {
            get { return _target; }
        }

        /// <summary>
        /// Gets text overlay style.
        /// </summary>
        public Style OverlayStyle
        {
            get { return _overlayStyle; }
        }

        /// <summary>
        /// Gets text overlay brush.
        /// </summary>
        public Brush OverlayBrush
        {
            get { return _overlayBrush; }
        }

        private GraphicsEx _target;
        private Style _overlayStyle;
        private Brush _overlayBrush;
    }
}
