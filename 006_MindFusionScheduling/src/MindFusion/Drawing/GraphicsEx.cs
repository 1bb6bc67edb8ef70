using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Collections;
using System.Drawing.Imaging;

namespace MindFusion.Drawing
{
	/// <summary>
	/// Encapsulates graphics and provides a number of functions over it.
	/// </summary>
	public class GraphicsEx : IDisposable
	{
		#region Public Methods

		/// <summary>
		/// Creates a new instance of GraphicsEx.
		/// </summary>
		/// <param name="graphics">The <see cref="Graphics"/> object to encapsulate.</param>
		public GraphicsEx(Graphics graphics)
		{
			_graphics = graphics;
			_scroll = Point.Empty;
		}

        /// <summary>
        /// Destroys the instance and releases all resources.
        /// </summary>
        public void Dispose()
        {
            // Disposing this wrapper also disposes the wrapped Graphics, so the caller must not
            // use that Graphics afterwards.
            _graphics.Dispose();
        }

        /// <summary>
        /// Translates document coordionates to device coordinates.
        /// </summary>
        /// <param name="pt">The <see cref="Point"/> to convert.</param>
        /// <returns>A Point with new cordinates.</returns>
        internal Point DocToDevice(Point pt)
        {
            // The stored offset is the negated sum of the TranslateTransform calls. For example,
            // after TranslateTransform(10, 5), the document point (30, 20) maps to (40, 25).
            return new Point(pt.X - _scroll.X, pt.Y - _scroll.Y);
        }

        /// <summary>
        /// Translates document rectangle to device rectangle.
        /// </summary>
        /// <param name="rc">The <see cref="Rectangle"/> to convert.</param>
        /// <returns>A Rectangle with new cordinates.</returns>
        internal Rectangle DocToDevice(Rectangle rc)
        {
            // Only the position is shifted; width and height stay the same.
            return new Rectangle(rc.X - _scroll.X, rc.Y - _scroll.Y, 
                rc.Width, rc.Height);
        }

        /// <summary>
        /// Translates device rectangle to document rectangle.
        /// </summary>
        /// <param name="rc">The <see cref="Rectangle"/> to convert.</param>
        /// <returns>A Rectangle with new cordinates.</returns>
        internal Rectangle DeviceToDoc(Rectangle rc)
        {
            return new Rectangle(rc.X + _scroll.X, rc.Y + _scroll.Y, 
                rc.Width, rc.Height);
        }

        /// <summary>
        /// Draws an image into given rectangle.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dest">Destination rectangle.</param>
        /// <param name="src">Source rectangle.</param>
        public void DrawImage(Image image, Rectangle dest, Rectangle src)
        {
            DrawImage(image, dest, src, Color.Empty);
        }

        /// <summary>
        /// Draws an image into given rectangle.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dest">Destination rectangle.</param>
        /// <param name="src">Source rectangle.</param>
        /// <param name="colorKey">The color to be treated as transparent.</param>
        public void DrawImage(Image image, Rectangle dest, Rectangle src, 
            Color colorKey)
        {
            if (image == null) return;
   
            Rectangle rcDest = DocToDevice(dest);

            // Color.Empty means no color key, so no transparency is applied and the image is drawn
            // as-is.
            ImageAttributes attrs = new ImageAttributes();
            if (!colorKey.Equals(Color.Empty)) 
                attrs.SetColorKey(colorKey, colorKey);

			_graphics.DrawImage(image, rcDest, 
                src.X, src.Y, src.Width, src.Height,
				GraphicsUnit.Pixel, attrs);
        }

        /// <summary>
        /// Draws an image at given location.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dest">Destination pixel of the destination image at 
        /// which to draw the image.</param>
        public void DrawImage(Image image, Point dest)
        {
            DrawImage(image, dest, Color.Empty);
        }

        /// <summary>
        /// Draws an image at given location.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dest">Destination pixel of the destination image at 
        /// which to draw the image.</param>
        /// <param name="colorKey">The color to be treated as transparent.</param>
        public void DrawImage(Image image, Point dest, Color colorKey)
        {
            if (image == null) return;

            Point pt = DocToDevice(dest);

            ImageAttributes attrs = new ImageAttributes();
            if (!colorKey.Equals(Color.Empty)) 
                attrs.SetColorKey(colorKey, colorKey);

            // The image is drawn at its own pixel size, with no scaling.
            Rectangle rc = new Rectangle(
                pt.X, pt.Y, image.Width, image.Height);

			_graphics.DrawImage(image, rc, 
                0, 0, image.Width, image.Height,
				GraphicsUnit.Pixel, attrs);        
        }

        /// <summary>
        /// Draws an image at given coordinates.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dx">The x-coordinate of the upper-left corner of the 
        /// drawn image.</param>
        /// <param name="dy">The y-coordinate of the upper-left corner of the 
        /// drawn image.</param>
        public void DrawImage(Image image, int dx, int dy)
        {
            DrawImage(image, new Point(dx, dy));
        }

        /// <summary>
        /// Draws an image at given coordinates.
        /// </summary>
        /// <param name="image">The <see cref="Image"/> to draw.</param>
        /// <param name="dx">The x-coordinate of the upper-left corner of the 
        /// drawn image.</param>
        /// <param name="dy">The y-coordinate of the upper-left corner of the 
        /// drawn image.</param>
        /// <param name="colorKey">The color to be treated as transparent.</param>
        public void DrawImage(Image image, int dx, int dy, Color colorKey)
        {
            DrawImage(image, new Point(dx, dy), colorKey);
        }

        /// <summary>
        /// Draws a line joining two points.
        /// </summary>
        /// <param name="pen">The <see cref="Pen"/> to use drawing.</param>
        /// <param name="pt1">The first point.</param>
        /// <param name="pt2">The second point.</param>
        public void DrawLine(Pen pen, Point pt1, Point pt2)
        {
            Point dpt1 = DocToDevice(pt1);
            Point dpt2 = DocToDevice(pt2);

            _graphics.DrawLine(pen, dpt1.X, dpt1.Y, dpt2.X, dpt2.Y);
        }

        /// <summary>
        /// Draws a line from one set of coordinates to another.
        /// </summary>
        /// <param name="pen">The <see cref="Pen"/> to use drawing.</param>
        /// <param name="x1">The x-coordinate of the first point.</param>
        /// <param name="y1">The y-coordinate of the first point.</param>
        /// <param name="x2">The x-coordinate of the second point.</param>
        /// <param name="y2">The y-coordinate of the second point.</param>
        public void DrawLine(Pen pen, int x1, int y1, int x2, int y2)
        {
            DrawLine(pen, new Point(x1, y1), new Point(x2, y2));
        }

        /// <summary>
        /// Draws a rectangle defined by a Rectangle structure.
        /// </summary>
        /// <param name="pen">The <see cref="Pen"/> to use drawing.</param>
        /// <param name="rc">The rectangle to draw.</param>
        public void DrawRectangle(Pen pen, Rectangle rc)
        {
            Rectangle dest = DocToDevice(rc);
            _graphics.DrawRectangle(pen, dest);
        }

        /// <summary>
        /// Draws a rectangle specified by a Rectangle structure.
        /// </summary>
        /// <param name="pen">The <see cref="Pen"/> to use drawing.</param>
        /// <param name="x">The x-coordinate of the upper-left corner of the 
        /// rectangle to draw.</param>
        /// <param name="y">The y-coordinate of the upper-left corner of the 
        /// rectangle to draw.</param>
        /// <param name="width">The width of the rectangle to draw.</param>
        /// <param name="height">The height of the rectangle to draw.</param>
        public void DrawRectangle(Pen pen, int x, int y, 
            int width, int height)
        {
            DrawRectangle(pen, new Rectangle(x, y, width, height));
        }

        /// <summary>
        /// Draw a string at given location.
        /// </summary>
        /// <param name="s">The <see cref="String"/> to draw.</param>
        /// <param name="f">The <see cref="Font"/> object.</param>
        /// <param name="brush">The <see cref="System.Drawing.Brush"/> to use drawing.</param>
        /// <param name="pt">The location of the string.</param>
        public void DrawString(string s, Font f, System.Drawing.Brush brush, Point pt)
        {
            Point dp = DocToDevice(pt);
            _graphics.DrawString(s, f, brush, dp.X, dp.Y);
        }

        /// <summary>
        /// Draw a string into given rectangle.
        /// </summary>
        /// <param name="s">The <see cref="String"/> to draw.</param>
        /// <param name="f">The <see cref="Font"/> object.</param>
        /// <param name="brush">The <see cref="System.Drawing.Brush"/> to use drawing.</param>
        /// <param name="rc">The area to draw the string.</param>
        public void DrawString(string s, Font f, System.Drawing.Brush brush, Rectangle rc)
        {
            Rectangle dr = DocToDevice(rc);
            RectangleF drr = new RectangleF(
                (float) dr.X, (float) dr.Y, (float) dr.Width, (float) dr.Height);

            _graphics.DrawString(s, f, brush, drr);
        }

        /// <summary>
        /// Breaks text into lines no wider than maxWidth. Explicit line breaks in any style (\r\n,
        /// \r or \n) start new lines, and word breaks happen at spaces or tabs.
        /// </summary>
        private ArrayList Split(string s, Font f, float maxWidth)
        {
            ArrayList lines = new ArrayList();

            // Leading and trailing whitespace is trimmed first so that no blank line appears at
            // the start or end.
            string t = s.Trim();
            t = t.Replace("\r\n", "\n");
            t = t.Replace("\r", "\n");

            string[] parts = t.Split('\n');
            char[] wordSplitters = new char[] {' ', '\t'};

            foreach (string part in parts)
            {
                string line = part;
                SizeF r = _graphics.MeasureString(line, f);
                if (r.Width <= maxWidth)
                {
                    lines.Add(line);
                }
                else
                {
                    // Words are peeled off the end of the line until it fits. The removed words
                    // are collected in rest and become the next line.
                    string rest = "";
                    do
                    {
                        char laster = '\0';
                        while (r.Width > maxWidth)
                        {
                            int last = line.LastIndexOfAny(wordSplitters);
                            // When an over-wide line has no space or tab left, it is kept whole as
                            // its own line and wrapping continues with the remaining text.
                            if (last == -1) break;
                            char wordSplitter = line[last];
                            // Re-inserts the separator that was removed on the previous pass, so
                            // the words carried into rest stay separated.
                            if (laster != '\0')
                                rest = line.Substring(last+1) + laster + rest;
                            else
                                rest = line.Substring(last+1) + rest;
                            line = line.Substring(0, last+1).Trim();
                            r = _graphics.MeasureString(line, f);
                            laster = wordSplitter;
                        }
                        lines.Add(line);
                        line = rest;
                        rest = "";
                        r = _graphics.MeasureString(line, f);
                    }
                    while (line.Length > 0);
                }
            }

            return lines;
        }

        /// <summary>
        /// Draws a string into given rectangle using specified text alignment.
        /// </summary>
        /// <param name="s">The <see cref="String"/> to draw.</param>
        /// <param name="f">The <see cref="Font"/> object.</param>
        /// <param name="alignment">The <see cref="TextAlignment"/> 
        /// to use.</param>
        /// <param name="brush">The <see cref="System.Drawing.Brush"/> to use drawing.</param>
        /// <param name="rect">The area to draw the string.</param>
        public void DrawString(string s, Font f, TextAlignment alignment, 
            System.Drawing.Brush brush, Rectangle rect)
        {
            Rectangle rc = DocToDevice(rect);
            
            // Only TopLeft relies on the framework's own wrapping; every other alignment wraps by
            // hand and centers each line horizontally.
            if (alignment == TextAlignment.TopLeft)
            {
                RectangleF trc = new RectangleF(
                    rc.X, rc.Y, rc.Width, rc.Height);

                _graphics.DrawString(s, f, brush, trc);
            }
            else
            {
                ArrayList lines = Split(s, f, (float) rc.Width);
                float textHeight = _graphics.MeasureString("W", f).Height;
                // The number of lines drawn is the rectangle height divided by the height of "W",
                // rounded up, then clamped to between 1 and the number of wrapped lines. For
                // example, 50 / 16 gives 3.125, which becomes 4 lines.
                int linesVisible = (int) Math.Ceiling(
                    (float) rc.Height / textHeight);
                if (linesVisible <= 0) linesVisible = 1;
                if (linesVisible > lines.Count) 
                    linesVisible = lines.Count;

                float dy = 0;
                if (alignment == TextAlignment.MiddleCenter)
                {
                    // MiddleCenter moves the text block down so it sits in the vertical middle.
                    // Other alignments start at the top.
                    dy = (rc.Height / 2 - 
                        ((float) linesVisible * textHeight / 2f));
                }

                for (int i = 0; i < linesVisible; i++)
                {
                    string line = lines[i] as string;
                    
                    SizeF lineSize = _graphics.MeasureString(line, f);
                    // Sets the horizontal offset that centers this line in the rectangle, then
                    // shifts it one more pixel to the left.
                    float dx = (rc.Width / 2) - (lineSize.Width / 2f) - 1;

                    RectangleF trc = new RectangleF(
                        rc.X + dx,
                        rc.Y + dy, rc.Width - dx, rc.Height - dy);

                    _graphics.DrawString(line, f, brush, trc);

                    dy += textHeight;
                }
            }
        }

        /// <summary>
        /// Draws a rectangle defined by a Rectangle structure.
        /// </summary>
        /// <param name="brush">A Brush structure.</param>
        /// <param name="rc">A Rectangle structure.</param>
        public void FillRectangle(System.Drawing.Brush brush, Rectangle rc)
        {
            Rectangle dest = DocToDevice(rc);
            _graphics.FillRectangle(brush, dest);
        }

        /// <summary>
        /// Draws an outline of the polygon defined by the array of Point structures.
        /// </summary>
        /// <param name="pen">The <see cref="Pen"/> to use drawing.</param>
        /// <param name="points">The vertices of the polygon.</param>
        public void DrawPolygon(Pen pen, Point[] points)
        {
            Point[] dpts = new Point[points.Length];
            for (int i=0; i<points.Length; i++)
                dpts[i] = DocToDevice(points[i]);

            _graphics.DrawPolygon(pen, dpts);
        }

        /// <summary>
        /// Fills the interior of a polygon.
        /// </summary>
        /// <param name="brush">The <see cref="System.Drawing.Brush"/> to use drawing.</param>
        /// <param name="points">The vertices of the polygon.</param>
        public void FillPolygon(System.Drawing.Brush brush, Point[] points)
        {
            Point[] dpts = new Point[points.Length];
            for (int i=0; i<points.Length; i++)
                dpts[i] = DocToDevice(points[i]);

            _graphics.FillPolygon(brush, dpts);
        }

        /// <summary>
        /// Measure width and height of a string.
        /// </summary>
        /// <param name="text">Text to measure.</param>
        /// <param name="font">Font to use for measure.</param>
        /// <returns>Size of given string.</returns>
        public Size MeasureString(string text, Font font)
        {
            SizeF sizeF = _graphics.MeasureString(text, font);
            return new Size((int) sizeF.Width, (int) sizeF.Height);
        }

        /// <summary>
        /// Gets the height of the given <see cref="Font"/>.
        /// </summary>
        /// <param name="font">The <see cref="Font"/> to measure.</param>
        /// <returns>Height of font.</returns>
        public int GetFontHeight(Font font)
        {
            return MeasureString("W", font).Height;
        }

        /// <summary>
        /// Clear entire drawing surface and fills it with specified color.
        /// </summary>
        /// <param name="color">The <see cref="Color"/> to fill surface with.</param>
        public void Clear(Color color)
        {
            _graphics.Clear(color);
        }

        /// <summary>
        /// Updates the <see cref="Scroll"/> with the specified offset.
        /// </summary>
        /// <param name="dx">The amount to offset the x-axis.</param>
        /// <param name="dy">The amount to offset the y-axis.</param>
        public void TranslateTransform(int dx, int dy)
        {
            // The offset is stored negated, and Scroll negates it again on read. For example,
            // TranslateTransform(10, 5) results in Scroll returning (10, 5).
            _scroll.Offset(-dx, -dy);
        }

        /// <summary>
        /// Resets the <see cref="Scroll"/>.
        /// </summary>
        public void ResetTransform()
        {
            _scroll.X = _scroll.Y = 0;
        }
		#endregion

		#region Public Properties
        /// <summary>
        /// Gets the scroll position.
        /// </summary>
        /// <returns>The <see cref="Point"/> that represents the coordinates 
        /// of viewport's top-left corner.</returns>
        public Point Scroll
        {
            get { return new Point(-_scroll.X, -_scroll.Y); }
        }

        /// <summary>
        /// Gets or sets <see cref="Region"/> used in all drawing operations. 
        /// </summary>
        public Region Clip
        {
            get { return _graphics.Clip; }
            set { _graphics.Clip = value; }
        }

        /// <summary>
        /// Gets bounding rectangle of the <see cref="Region"/> of this object 
        /// on the drawing surface of a <see cref="Graphics"/>.
        /// </summary>
        public RectangleF ClipBounds
        {
            get { return _graphics.ClipBounds; }
        }

        /// <summary>
        /// Gets the <see cref="Graphics"/> object, associated with diagram.
        /// </summary>
        internal Graphics Graphics
        {
            get { return _graphics; }
        }
        #endregion
		
		#region Private Fields
        private Graphics _graphics;
        private Point _scroll;
		#endregion
	}
}
