// Stands in for the scheduling library's shared helpers: XML lookups and the older XmlWriter /
// XmlReader value formats, time constants and time-range sets, rectangle and date arithmetic,
// the exception message table and image drawing.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Xml;
using MindFusion.Scheduling.Compact;

namespace MindFusion.Scheduling
{
	internal static class Utilities
	{
		public static XmlElement SelectSingleNode(XmlNode node, string path)
		{
			return node.SelectSingleNode(path) as XmlElement;
		}

		public static XmlNodeList SelectNodes(XmlNode node, string path)
		{
			return node.SelectNodes(path);
		}

		public static void RaiseArgumentOutOfRangeException(string paramName, string message)
		{
			throw new ArgumentOutOfRangeException(paramName, message);
		}

		public static DateTime Advance(DateTime date, int count, TimeUnit unit)
		{
			switch (unit)
			{
				case TimeUnit.Second: return date.AddSeconds(count);
				case TimeUnit.Minute: return date.AddMinutes(count);
				case TimeUnit.Hour: return date.AddHours(count);
				case TimeUnit.Day: return date.AddDays(count);
				case TimeUnit.Week: return date.AddDays(7 * count);
				case TimeUnit.Month: return date.AddMonths(count);
				case TimeUnit.Year: return date.AddYears(count);
			}
			throw new ArgumentException("Unknown time unit.", "unit");
		}

		// Moves each side by its amount (negative shrinks) but never past the middle of rc.
		public static Rectangle InflateRectangleMaxHalf(Rectangle rc, int left, int top, int right, int bottom)
		{
			left = Math.Max(left, -rc.Width / 2);
			right = Math.Max(right, -rc.Width / 2);
			top = Math.Max(top, -rc.Height / 2);
			bottom = Math.Max(bottom, -rc.Height / 2);
			return Rectangle.FromLTRB(rc.Left - left, rc.Top - top, rc.Right + right, rc.Bottom + bottom);
		}

		public static void SaveDateTimeTo(string name, DateTime value, XmlWriter writer)
		{
			writer.WriteElementString(name, XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind));
		}

		public static DateTime LoadDateTimeFrom(string name, XmlReader reader)
		{
			return XmlConvert.ToDateTime(reader.ReadElementString(name), XmlDateTimeSerializationMode.RoundtripKind);
		}

		public static Color LoadColorFrom(string name, XmlReader reader, SerializationContext context)
		{
			return Color.FromArgb(int.Parse(reader.ReadElementString(name), NumberStyles.HexNumber, CultureInfo.InvariantCulture));
		}

		private static void SaveColorTo(string name, MindFusion.Drawing.Brush brush, XmlWriter writer)
		{
			MindFusion.Drawing.SolidBrush solid = brush as MindFusion.Drawing.SolidBrush;
			Color color = solid != null ? solid.Color : Color.Empty;
			writer.WriteElementString(name, color.ToArgb().ToString("X8", CultureInfo.InvariantCulture));
		}

		// The older format keeps a resource's two brushes as the colors of solid brushes.
		public static void SaveCustomBrushesTo(string name, CustomBrushes brushes, XmlWriter writer, SerializationContext context)
		{
			writer.WriteStartElement(name);
			SaveColorTo("primary", brushes.PrimaryBrush, writer);
			SaveColorTo("secondary", brushes.SecondaryBrush, writer);
			writer.WriteEndElement();
		}

		public static CustomBrushes LoadCustomBrushesFrom(string name, XmlReader reader, SerializationContext context)
		{
			CustomBrushes brushes = new CustomBrushes();
			reader.ReadStartElement(name);
			brushes.PrimaryBrush = new MindFusion.Drawing.SolidBrush(LoadColorFrom("primary", reader, context));
			brushes.SecondaryBrush = new MindFusion.Drawing.SolidBrush(LoadColorFrom("secondary", reader, context));
			reader.ReadEndElement();
			return brushes;
		}

		public static CustomBrushes LoadCustomColorsFrom(string name, XmlReader reader, SerializationContext context)
		{
			return LoadCustomBrushesFrom(name, reader, context);
		}

		public static void SaveTagTo(string name, object tag, XmlWriter writer, SerializationContext context)
		{
			writer.WriteElementString(name, tag == null ? "" : tag.ToString());
		}

		public static object LoadTagFrom(string name, XmlReader reader, SerializationContext context)
		{
			string text = reader.ReadElementString(name);
			return text == "" ? null : text;
		}
	}

	internal static class TimeSpans
	{
		public static readonly TimeSpan Second = TimeSpan.FromSeconds(1);
		public static readonly TimeSpan Minute = TimeSpan.FromMinutes(1);
		public static readonly TimeSpan Hour = TimeSpan.FromHours(1);
		public static readonly TimeSpan Day = TimeSpan.FromDays(1);
		public static readonly TimeSpan Week = TimeSpan.FromDays(7);
		public static readonly TimeSpan MinusDay = TimeSpan.FromDays(-1);
		public static readonly TimeSpan MinusWeek = TimeSpan.FromDays(-7);

		public static TimeSpan FromDays(double value) { return TimeSpan.FromDays(value); }
		public static TimeSpan FromHours(double value) { return TimeSpan.FromHours(value); }
		public static TimeSpan FromMinutes(double value) { return TimeSpan.FromMinutes(value); }
		public static TimeSpan FromSeconds(double value) { return TimeSpan.FromSeconds(value); }
	}

	internal static class DatevalUtils
	{
		public const long TICKS_IN_SECOND = TimeSpan.TicksPerSecond;
		public const long TICKS_IN_MINUTE = TimeSpan.TicksPerMinute;
		public const long TICKS_IN_HOUR = TimeSpan.TicksPerHour;
		public const long TICKS_IN_DAY = TimeSpan.TicksPerDay;
	}

	// A union of time ranges, kept as sorted, merged start/end pairs in one flat list.
	internal class TimeRanges
	{
		private ArrayList _ranges = new ArrayList();

		public ArrayList Ranges
		{
			get { return _ranges; }
		}

		public void Add(DateTime start, DateTime end)
		{
			if (end < start)
			{
				DateTime t = start; start = end; end = t;
			}
			ArrayList merged = new ArrayList();
			bool placed = false;
			for (int i = 0; i < _ranges.Count; i += 2)
			{
				DateTime s = (DateTime)_ranges[i], e = (DateTime)_ranges[i + 1];
				if (e < start)
				{
					merged.Add(s); merged.Add(e);
				}
				else if (s > end)
				{
					if (!placed) { merged.Add(start); merged.Add(end); placed = true; }
					merged.Add(s); merged.Add(e);
				}
				else
				{
					if (s < start) start = s;
					if (e > end) end = e;
				}
			}
			if (!placed) { merged.Add(start); merged.Add(end); }
			_ranges = merged;
		}

		public bool Contains(DateTime start, DateTime end)
		{
			for (int i = 0; i < _ranges.Count; i += 2)
				if ((DateTime)_ranges[i] <= start && end <= (DateTime)_ranges[i + 1])
					return true;
			return false;
		}

		public bool Intersects(DateTime start, DateTime end)
		{
			for (int i = 0; i < _ranges.Count; i += 2)
				if ((DateTime)_ranges[i] < end && start < (DateTime)_ranges[i + 1])
					return true;
			return false;
		}

		// The parts of [from, to] that no range covers.
		public TimeRanges Not(DateTime from, DateTime to)
		{
			TimeRanges free = new TimeRanges();
			DateTime cursor = from;
			for (int i = 0; i < _ranges.Count && cursor < to; i += 2)
			{
				DateTime s = (DateTime)_ranges[i], e = (DateTime)_ranges[i + 1];
				if (s > cursor)
					free.Add(cursor, s < to ? s : to);
				if (e > cursor)
					cursor = e;
			}
			if (cursor < to)
				free.Add(cursor, to);
			return free;
		}
	}

	// The messages of the exceptions that property setters throw.
	internal static class Resources
	{
		public static string GetString(string name, params object[] args)
		{
			switch (name)
			{
				case "ExBelowLowBound":
					return string.Format("Value {0} of {1} is below the lower bound {2}.", args);
				case "ExOutOfRange":
					return string.Format("Value {0} of {1} is outside the range {2} to {3}.", args);
				case "ExNullArgument":
					return string.Format("{0} cannot be null.", args);
			}
			return name;
		}
	}
}

namespace MindFusion.Drawing
{
	internal static class ImagePainter
	{
		// Draws image in bounds as alignment says; colorKey, when set, is drawn transparent.
		public static void Draw(GraphicsEx graphics, Image image, Rectangle bounds, ImageAlignment alignment, Color colorKey)
		{
			if (image == null || alignment == ImageAlignment.None)
				return;
			Rectangle rc = new Rectangle(bounds.Location, image.Size);
			if (alignment == ImageAlignment.Center)
				rc.Offset((bounds.Width - image.Width) / 2, (bounds.Height - image.Height) / 2);
			else if (alignment == ImageAlignment.Top)
				rc.Offset((bounds.Width - image.Width) / 2, 0);
			else if (alignment == ImageAlignment.Left)
				rc.Offset(0, (bounds.Height - image.Height) / 2);
			graphics.DrawImage(image, rc, new Rectangle(Point.Empty, image.Size), colorKey);
		}
	}
}
