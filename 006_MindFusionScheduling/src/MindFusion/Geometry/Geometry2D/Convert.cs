using System;
using System.Drawing;

namespace MindFusion.Geometry.Geometry2D
{
	internal sealed class Convert
	{
		private Convert() {} // prevent instantiation

		/// <summary>
		/// Converts regular Dekart (XY) coordinates to Polar coordinates.
		/// </summary>
		/// <param name="coordCenter">The point of the zero coordinates of the referent coordinate system.</param>
		/// <param name="dekart">The Dekart to be transformed.</param>
		/// <param name="a">The Polar angle to be calculated, in degrees.</param>
		/// <param name="r">The Polar radius to be calculated.</param>
		public static void DekartToPolar(PointF coordCenter, PointF dekart, ref float a, ref float r)
		{
			// special referent situation
			if (coordCenter == dekart)
			{
				a = 0;
				r = 0;
				return;
			}

			float X = dekart.X - coordCenter.X;
			float Y = dekart.Y - coordCenter.Y;

			r = (float)Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2));
			// X of 0 cannot reach here with Y also 0. Float division then yields plus or minus
			// infinity, and Atan maps it to +90 or -90.
			a = (float)(Math.Atan(-Y/X) * 180/Math.PI);

			if (X < 0)
			{
				a += 180;
			}
		}

		/// <summary>
		/// Converts Polar coordinates to Dekart (XY) coordinates.
		/// </summary>
		/// <param name="coordCenter">The point of the zero coordinates of the referent coordinate system.</param>
		/// <param name="a">Polar angle. </param>
		/// <param name="r">Polar radius.</param>
		/// <param name="dekart">Dekart coordinates.</param>
		public static void PolarToDekart(PointF coordCenter, float a, float r, ref PointF dekart)
		{
			// special referent situation
			if (Math.Abs(r) < float.Epsilon)
			{
				dekart = coordCenter;
				return;
			}

			dekart.X = (float)(coordCenter.X + Math.Cos(a*Math.PI/180) * r);
			// Subtracting the sine matches the negated Y in DekartToPolar. Example: centre (0,0),
			// a = 90, r = 10 gives roughly (0,-10), which is above the centre on screen.
			dekart.Y = (float)(coordCenter.Y - Math.Sin(a*Math.PI/180) * r);
		}
	}
}
