/*
 * Draws calendar parts onto a GraphicsEx target using the colors, brushes, fonts, margins and
 * border widths of a Style. Each drawing method creates a GDI brush or pen for the one call and
 * disposes it right after. Methods skip drawing when a brush is null, a color is fully transparent
 * or a width is zero. Borders are filled as trapezoids whose inner corners are cut by the
 * neighbouring edges' widths, with each width clamped to half the rectangle. Images come either
 * from the style or, by index, from the image list passed to the constructor, which is drawn with
 * the stored color key.
 */
namespace MindFusion.Scheduling
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;

    /// <summary>
    /// Contains methods for drawing on a Graphics object.
    /// </summary>
    internal class Painter
    {
        /// <summary>
        /// Prepares the instance for drawing using specified Graphics object.
        /// </summary>
        /// <param name="target">Target Graphics object for drawing.</param>
        public Painter(MindFusion.Drawing.GraphicsEx target, ImageList imageList, Color colorKey)
        {
            _target = target;
            _imageList = imageList;
            _colorKey = colorKey;
        }

        /// <summary>
        /// Draws the specified style's background or the alternative brush.
        /// </summary>
        /// <param name="rc">Background rectangle.</param>
        /// <param name="style">Style member to draw.</param>
        public void FillBackground(Rectangle rc, Style style)
        {
            // A null overlay means only the style's own brush can fill the rectangle.
            FillBackground(rc, style, null);
        }

        /// <summary>
        /// Draws the specified style's background or the alternative brush.
        /// </summary>
        /// <param name="rc">Background rectangle.</param>
        /// <param name="style">Style member to draw.</param>
        public void FillBackground(Rectangle rc, Style style, MindFusion.Drawing.Brush overlayBrush)
        {
            // The style brush takes precedence; the overlay brush is used only when the style has
            // none, and nothing is drawn when both are null.
            MindFusion.Drawing.Brush brush = style.Brush;
            if (brush == null)
            {
                brush = overlayBrush;
            }

            if (brush == null)
            {
                return;
            }

            // The GDI brush is created for the target rectangle and is disposed as soon as the
            // fill is done.
            Brush b = brush.CreateGdiBrush(rc);
            _target.FillRectangle(b, rc);
            b.Dispose();
        }

        public void FillBackground(Rectangle rc, MindFusion.Drawing.Brush brush)
        {
            if (brush == null)
                return;

            Brush b = brush.CreateGdiBrush(rc);
            _target.FillRectangle(b, rc);
            b.Dispose();
        }

        /// <summary>
        /// Unlike FillBackground, there is no fallback brush here: a style without a header brush
        /// leaves the header unpainted.
        /// </summary>
        public void FillHeaderBackground(Rectangle rc, Style style)
        {
            MindFusion.Drawing.Brush brush = style.HeaderBrush;
            if (brush == null)
            {
                return;
            }

            Brush b = brush.CreateGdiBrush(rc);
            _target.FillRectangle(b, rc);
            b.Dispose();
        }

        /// <summary>
        /// Draws a rectangle using the coordinates and alpha of color of the specified style.
        /// </summary>
        /// <param name="rc">Rectangle to fill.</param>
        /// <param name="style">Style member drawing.</param>
        public void FillRectangle(Rectangle rc, Style style)
        {
            Color color = style.FillColor;
            // A fully transparent fill color skips the fill entirely instead of drawing an
            // invisible rectangle.
            if (color.A == 0)
            {
                return;
            }

            Brush b = new SolidBrush(color);
            _target.FillRectangle(b, rc);
            b.Dispose();
        }

        /// <summary>
        /// Draws a segment using the coordinates and color of the specified style.
        /// </summary>
        /// <param name="ax">X coordinate of the first point.</param>
        /// <param name="ay">Y coordinate of the first point.</param>
        /// <param name="bx">X coordinate of the second point.</param>
        /// <param name="by">Y coordinate of the second point.</param>
        /// <param name="style">Style member to draw.</param>
        public void DrawLine(int ax, int ay, int bx, int by, Style style)
        {
            DrawLine(new Point(ax, ay), new Point(bx, by), style);
        }

        /// <summary>
        /// Draws a segment using the points and color of the specified style.
        /// </summary>
        /// <param name="a">First point.</param>
        /// <param name="b">Second point.</param>
        /// <param name="style">Style member to draw.</param>
        public void DrawLine(Point a, Point b, Style style)
        {
            // Draws a one-pixel line in the style's line color; a zero alpha skips it.
            Color color = style.LineColor;
            if (color.A == 0)
            {
                return;
            }

            Pen p = new Pen(color);
            _target.DrawLine(p, a, b);
            p.Dispose();
        }

        /// <summary>
        /// Returns without drawing when the color is fully transparent or the width is zero.
        /// </summary>
        private void DrawLine(Point a, Point b, Color color, int width)
        {
            if (color.A == 0)
            {
                return;
            }

            if (width == 0)
            {
                return;
            }

            Pen p = new Pen(color);
            _target.DrawLine(p, a, b);
            p.Dispose();
        }

        /// <summary>
        /// Fills only the top border band. Widths are clamped to half the rectangle so opposite
        /// bands never cross, and the skew flags decide whether the inner corners are cut: with
        /// skewLeft false the left inner corner stays square. Example: a 100x20 rectangle with a
        /// top width of 15 and a left width of 4 clamps the top to 10, and with skewLeft the band's
        /// inner edge starts at (Left+4, Top+10).
        /// </summary>
        public void DrawBorderTopLine(Rectangle rc, Style style, bool skewLeft, bool skewRight)
        {
            int dxTop = style.BorderTopWidth;
            int dxLeft = style.BorderLeftWidth;
            int dxBottom = style.BorderBottomWidth;
            int dxRight = style.BorderRightWidth;
            if (dxTop > rc.Height / 2)
            {
                dxTop = rc.Height / 2;
            }
            if (dxLeft > rc.Width / 2)
            {
                dxLeft = rc.Width / 2;
            }
            if (dxBottom > rc.Height / 2)
            {
                dxBottom = rc.Height / 2;
            }
            if (dxRight > rc.Width / 2)
            {
                dxRight = rc.Width / 2;
            }
            if (!skewLeft)
            {
                dxLeft = 0;
            }
            if (!skewRight)
            {
                dxRight = 0;
            }
            Color topColor = style.BorderTopColor;
            if (dxTop > 0 && topColor.A > 0)
            {
                // The polygon runs along the outer edge, then back along the inner edge, and
                // repeats the first point to close the shape.
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Top),
					new Point(rc.Right, rc.Top),
					new Point(rc.Right - dxRight, rc.Top + dxTop),
					new Point(rc.Left + dxLeft, rc.Top + dxTop),
					new Point(rc.Left, rc.Top)
				};
                Brush b = new SolidBrush(topColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }
        }
        /// <summary>
        /// The left-edge counterpart of DrawBorderTopLine: the skewTop and skewBottom flags decide
        /// whether the top and bottom widths slant the band's inner corners or whether it stays a
        /// plain rectangle.
        /// </summary>
        public void DrawBorderLeftLine(Rectangle rc, Style style, bool skewTop, bool skewBottom)
        {
            int dxTop = style.BorderTopWidth;
            int dxLeft = style.BorderLeftWidth;
            int dxBottom = style.BorderBottomWidth;
            int dxRight = style.BorderRightWidth;
            if (dxTop > rc.Height / 2)
            {
                dxTop = rc.Height / 2;
            }
            if (dxLeft > rc.Width / 2)
            {
                dxLeft = rc.Width / 2;
            }
            if (dxBottom > rc.Height / 2)
            {
                dxBottom = rc.Height / 2;
            }
            if (dxRight > rc.Width / 2)
            {
                dxRight = rc.Width / 2;
            }
            if (!skewTop)
            {
                dxTop = 0;
            }
            if (!skewBottom)
            {
                dxBottom = 0;
            }
            Color leftColor = style.BorderLeftColor;
            if (dxLeft > 0 && leftColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Top),
					new Point(rc.Left, rc.Bottom),
					new Point(rc.Left + dxLeft, rc.Bottom - dxBottom),
					new Point(rc.Left + dxLeft, rc.Top + dxTop),
					new Point(rc.Left, rc.Top)
				};
                Brush b = new SolidBrush(leftColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }
        }
        /// <summary>
        /// Mirrors DrawBorderTopLine on the bottom edge, with the inner edge raised by the clamped
        /// bottom width.
        /// </summary>
        public void DrawBorderBottomLine(Rectangle rc, Style style, bool skewLeft, bool skewRight)
        {
            int dxTop = style.BorderTopWidth;
            int dxLeft = style.BorderLeftWidth;
            int dxBottom = style.BorderBottomWidth;
            int dxRight = style.BorderRightWidth;
            if (dxTop > rc.Height / 2)
            {
                dxTop = rc.Height / 2;
            }
            if (dxLeft > rc.Width / 2)
            {
                dxLeft = rc.Width / 2;
            }
            if (dxBottom > rc.Height / 2)
            {
                dxBottom = rc.Height / 2;
            }
            if (dxRight > rc.Width / 2)
            {
                dxRight = rc.Width / 2;
            }
            if (!skewLeft)
            {
                dxLeft = 0;
            }
            if (!skewRight)
            {
                dxRight = 0;
            }
            Color bottomColor = style.BorderBottomColor;
            if (dxBottom > 0 && bottomColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Bottom),
					new Point(rc.Right, rc.Bottom),
					new Point(rc.Right - dxRight, rc.Bottom - dxBottom),
					new Point(rc.Left + dxLeft, rc.Bottom - dxBottom),
					new Point(rc.Left, rc.Bottom)
				};
                Brush b = new SolidBrush(bottomColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }
        }
        /// <summary>
        /// Mirrors DrawBorderLeftLine on the right edge, with the inner edge moved left by the
        /// clamped right width.
        /// </summary>
        public void DrawBorderRightLine(Rectangle rc, Style style, bool skewTop, bool skewBottom)
        {
            int dxTop = style.BorderTopWidth;
            int dxLeft = style.BorderLeftWidth;
            int dxBottom = style.BorderBottomWidth;
            int dxRight = style.BorderRightWidth;
            if (dxTop > rc.Height / 2)
            {
                dxTop = rc.Height / 2;
            }
            if (dxLeft > rc.Width / 2)
            {
                dxLeft = rc.Width / 2;
            }
            if (dxBottom > rc.Height / 2)
            {
                dxBottom = rc.Height / 2;
            }
            if (dxRight > rc.Width / 2)
            {
                dxRight = rc.Width / 2;
            }
            if (!skewTop)
            {
                dxTop = 0;
            }
            if (!skewBottom)
            {
                dxBottom = 0;
            }
            Color rightColor = style.BorderRightColor;
            if (dxRight > 0 && rightColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Right, rc.Top),
					new Point(rc.Right, rc.Bottom),
					new Point(rc.Right - dxRight, rc.Bottom - dxBottom),
					new Point(rc.Right - dxRight, rc.Top + dxTop),
					new Point(rc.Right, rc.Top)
				};
                Brush b = new SolidBrush(rightColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }
        }

        /// <summary>
        /// Uses the style's body border colors and widths; DrawHeaderBorder feeds the header ones
        /// into the same routine.
        /// </summary>
        public void DrawBorder(Rectangle rc, Style style)
        {
            DrawBorder(rc,
                style.BorderTopColor, style.BorderTopWidth,
                style.BorderLeftColor, style.BorderLeftWidth,
                style.BorderBottomColor, style.BorderBottomWidth,
                style.BorderRightColor, style.BorderRightWidth);
        }
        public void DrawHeaderBorder(Rectangle rc, Style style)
        {
            DrawBorder(rc,
                style.HeaderBorderTopColor, style.HeaderBorderTopWidth,
                style.HeaderBorderLeftColor, style.HeaderBorderLeftWidth,
                style.HeaderBorderBottomColor, style.HeaderBorderBottomWidth,
                style.HeaderBorderRightColor, style.HeaderBorderRightWidth);
        }

        /// <summary>
        /// Draws all four bands with both inner corners always mitered by the adjacent widths, so
        /// the four trapezoids meet along the corner diagonals. Each width is clamped to half the
        /// rectangle; for example, a right width of 30 on a 40-pixel-wide rectangle becomes 20.
        /// </summary>
        private void DrawBorder(Rectangle rc,
            Color topColor, int topWidth,
            Color leftColor, int leftWidth,
            Color bottomColor, int bottomWidth,
            Color rightColor, int rightWidth)
        {
            if (topWidth > rc.Height / 2)
            {
                topWidth = rc.Height / 2;
            }
            if (leftWidth > rc.Width / 2)
            {
                leftWidth = rc.Width / 2;
            }
            if (bottomWidth > rc.Height / 2)
            {
                bottomWidth = rc.Height / 2;
            }
            if (rightWidth > rc.Width / 2)
            {
                rightWidth = rc.Width / 2;
            }
            // A band is drawn only when its clamped width is positive and its color is not fully
            // transparent, so a zero width on one side still lets its neighbours draw.
            if (topWidth > 0 && topColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Top),
					new Point(rc.Right, rc.Top),
					new Point(rc.Right - rightWidth, rc.Top + topWidth),
					new Point(rc.Left + leftWidth, rc.Top + topWidth),
					new Point(rc.Left, rc.Top)
				};
                Brush b = new SolidBrush(topColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }

            if (leftWidth > 0 && leftColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Top),
					new Point(rc.Left, rc.Bottom),
					new Point(rc.Left + leftWidth, rc.Bottom - bottomWidth),
					new Point(rc.Left + leftWidth, rc.Top + topWidth),
					new Point(rc.Left, rc.Top)
				};
                Brush b = new SolidBrush(leftColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }

            if (bottomWidth > 0 && bottomColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Left, rc.Bottom),
					new Point(rc.Right, rc.Bottom),
					new Point(rc.Right - rightWidth, rc.Bottom - bottomWidth),
					new Point(rc.Left + leftWidth, rc.Bottom - bottomWidth),
					new Point(rc.Left, rc.Bottom)
				};
                Brush b = new SolidBrush(bottomColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }

            if (rightWidth > 0 && rightColor.A > 0)
            {
                Point[] points = new Point[]
				{
					new Point(rc.Right, rc.Top),
					new Point(rc.Right, rc.Bottom),
					new Point(rc.Right - rightWidth, rc.Bottom - bottomWidth),
					new Point(rc.Right - rightWidth, rc.Top + topWidth),
					new Point(rc.Right, rc.Top)
				};
                Brush b = new SolidBrush(rightColor);
                _target.FillPolygon(b, points);
                b.Dispose();
            }
        }

        /// <summary>
        /// Outlines the rectangle with a one-pixel pen in the style's line color, passing the width
        /// and height unchanged.
        /// </summary>
        public void DrawBorderLine(Rectangle rc, Style style)
        {
            Color color = style.LineColor;
            if (color.A == 0)
            {
                return;
            }

            Pen p = new Pen(color);
            _target.DrawRectangle(p, rc.X, rc.Y, rc.Width, rc.Height);
            p.Dispose();
        }

        /// <summary>
        /// Draws contents text. Uses the font, color and text metrics of the specified style.
        /// </summary>
        /// <param name="text">Text to draw.</param>
        /// <param name="rc">Background rectangle of the text.</param>
        /// <param name="style">Style member to draw.</param>
        public void DrawContentsText(string text, Rectangle rc, Style style)
        {
            // A zero-sized rectangle or a missing font draws nothing.
            if (rc.Width == 0 || rc.Height == 0)
            {
                return;
            }

            Font font = style.Font;
            if (font == null)
            {
                return;
            }

            // The margins shrink the text rectangle from all four sides; if they use up the whole
            // width or height, the text is skipped.
            Rectangle rcText = rc;
            rcText.X += style.TextLeftMargin;
            rcText.Width -= style.TextLeftMargin;
            rcText.Width -= style.TextRightMargin;
            rcText.Y += style.TextTopMargin;
            rcText.Height -= style.TextTopMargin;
            rcText.Height -= style.TextBottomMargin;

            if (rcText.Width <= 0 || rcText.Height <= 0)
            {
                return;
            }

            // The text area is moved one pixel right without reducing its width.
            rcText.X += 1;

            // The rectangle is offset by the shadow offset, the shadow is drawn only for the Solid
            // style, and then the offset is undone so the main text stays in place. Other non-None
            // styles shift and restore the rectangle without drawing anything.
            if (style.TextShadowStyle != ShadowStyle.None)
            {
                int sh = style.TextShadowOffset;
                rcText.Offset(sh, sh);
                if (style.TextShadowStyle == ShadowStyle.Solid)
                {
                    Brush s = new SolidBrush(style.TextShadowColor);
                    _target.DrawString(text, font, style.TextAlignment, s, rcText);
                    s.Dispose();
                }
                rcText.Offset(-sh, -sh);
            }

            // The main text is drawn after the shadow, so it is painted over it.
            Brush b = new SolidBrush(style.TextColor);
            _target.DrawString(text, font, style.TextAlignment, b, rcText);
            b.Dispose();
        }

        /// <summary>
        /// Draws header text. Uses the header font, color and text metrics of the specified style.
        /// </summary>
        /// <param name="text">Text to draw.</param>
        /// <param name="rc">Background rectangle of the text.</param>
        /// <param name="style">Style member to draw.</param>
        public void DrawHeaderText(string text, Rectangle rc, Style style)
        {
            // The same steps as DrawContentsText, but using the header font, margins, alignment,
            // colors and shadow settings.
            if (rc.Width == 0 || rc.Height == 0)
            {
                return;
            }

            Font font = style.HeaderFont;
            if (font == null)
            {
                return;
            }

            System.Drawing.Rectangle rcText = rc;
            rcText.X += style.HeaderTextLeftMargin;
            rcText.Width -= style.HeaderTextLeftMargin;
            rcText.Width -= style.HeaderTextRightMargin;
            rcText.Y += style.HeaderTextTopMargin;
            rcText.Height -= style.HeaderTextTopMargin;
            rcText.Height -= style.HeaderTextBottomMargin;

            if (rcText.Width <= 0 || rcText.Height <= 0)
            {
                return;
            }

            rcText.X += 1;

            if (style.HeaderTextShadowStyle != ShadowStyle.None)
            {
                int sh = style.HeaderTextShadowOffset;
                rcText.Offset(sh, sh);
                if (style.HeaderTextShadowStyle == ShadowStyle.Solid)
                {
                    Brush s = new SolidBrush(style.HeaderTextShadowColor);
                    _target.DrawString(text, font, style.HeaderTextAlignment, s, rcText);
                    s.Dispose();
                }
                rcText.Offset(-sh, -sh);
            }

            Brush b = new SolidBrush(style.HeaderTextColor);
            _target.DrawString(text, font, style.HeaderTextAlignment, b, rcText);
            b.Dispose();
        }
        /// <summary>
        /// Draws the icon within the specified rectangle.
        /// </summary>
        public void DrawImage(Rectangle rc, Style style)
        {
            // The clip region is the image rectangle shifted by the target's Scroll offset and
            // intersected with the current clip, so the image cannot spill outside either of them.
            Region regionTarget = new Region(new Rectangle(rc.X + _target.Scroll.X,
                                                           rc.Y + _target.Scroll.Y,
                                                           rc.Width,
                                                           rc.Height));

            // The previous clip is saved and restored after drawing, so later drawing calls are
            // not limited to the image rectangle.
            Region oldClip = _target.Clip;
            regionTarget.Intersect(oldClip);
            _target.Clip = regionTarget;
            // An explicit style image wins over ImageIndex and is drawn without a color key; an
            // index image is drawn only when the list exists and the index is within its bounds.
            if (style.Image != null)
            {
                MindFusion.Drawing.ImagePainter.Draw(_target, style.Image, rc, style.ImageAlignment, Color.Empty);
            }
            else
            {
                int index = (int)style.ImageIndex;
                if (_imageList != null && index >= 0 && index < _imageList.Images.Count)
                {
                    MindFusion.Drawing.ImagePainter.Draw(_target, _imageList.Images[index], rc, style.ImageAlignment, _colorKey);
                }
            }
            _target.Clip = oldClip;
            regionTarget.Dispose();
        }

        /// <summary>
        /// Only the Solid style draws anything: a rectangle of the same size shifted by the offset
        /// on both axes, so a positive offset puts it down and to the right.
        /// </summary>
        public void DrawShadow(Rectangle rc, ShadowStyle style, System.Drawing.Color color, int offset)
        {
            switch (style)
            {
                case ShadowStyle.None:
                    break;
                case ShadowStyle.Solid:
                    Rectangle shadowRect = rc;
                    shadowRect.Offset(offset, offset);

                    Brush b = new SolidBrush(color);
                    this._target.FillRectangle(b, shadowRect);
                    b.Dispose();
                    break;
            }
        }

        public MindFusion.Drawing.GraphicsEx Target
        {
            get { return _target; }
        }



        public System.Windows.Forms.ImageList ImageList
        {
            get { return _imageList; }
        }



        // fields
        MindFusion.Drawing.GraphicsEx _target;
        System.Windows.Forms.ImageList _imageList;

        /// <summary>
        /// The color key is used only for image-list images in DrawImage.
        /// </summary>
        System.Drawing.Color _colorKey;
    }
}
