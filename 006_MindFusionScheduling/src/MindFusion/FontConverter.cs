/*
 * Turns a Font into a string and back by delegating to Convert.FromFont and Convert.ToFont, with
 * string as the only other supported type.
 */
using System;
using System.Drawing;

namespace MindFusion
{
	/// <summary>
	/// Converts Font data to string and back.
	/// </summary>
	internal sealed class FontConverter
	{
		public FontConverter() {}

		public bool CanConvertTo(Type type)
		{
			if(type.Equals(typeof(string)))
				return true;

			return false;
		}

		/// <summary>
		/// Returns null unless the target is string; reserved and culture are ignored.
		/// </summary>
		public object ConvertTo(object reserved, System.Globalization.CultureInfo culture, object value, Type type)
		{
			if (!type.Equals(typeof(string)))
				return null;

			return Convert.FromFont((Font)value);
		}

		public bool CanConvertFrom(Type type)
		{
			if (type.Equals(typeof(string)))
				return true;

			return false;
		}

		/// <summary>
		/// Returns null for any value that is not a string, including null.
		/// </summary>
		public object ConvertFrom(object reserved, System.Globalization.CultureInfo culture, object value)
		{
			if (!(value is string))
				return null;

			return Convert.ToFont((string)value);
		}
	}
}
