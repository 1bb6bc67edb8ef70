using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Reflection;
using System.Drawing;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Provides data type conversion functionality via static methods.
	/// </summary>
	/// <remarks>
	/// This class has static methods for conversion between .NET datatypes
	/// and a string representation. The string representation can be used
	/// to serialize and store the object's state. It uses a CultureInfo.InvariantCulture
	/// in order to be independent of the culture with which the application runs.
	/// </remarks>
	internal sealed class Converter
	{
		private Converter() {}

		/// <summary>
		/// Parses a string that represents a boolean value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static bool ToBoolean(string s)
		{
			try
			{
				return bool.Parse(s);
			}
			catch
			{
				// Null or unparseable text yields false rather than an error.
				return false;
			}
		}

		/// <summary>
		/// Converts a boolean value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromBoolean(bool val)
		{ 
			return val.ToString(); 
		}

		/// <summary>
		/// Parses a string that represents a decimal value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Decimal ToDecimal(string s)
		{ 
			try
			{
				// Invariant culture is tried first so stored text reads the same everywhere; the
				// current culture is a fallback for locally typed values, and zero is returned if
				// both fail.
				return Decimal.Parse(s, _invariant);
			}
			catch
			{
				try
				{
					return Decimal.Parse(s, CultureInfo.CurrentCulture);
				}
				catch
				{
					return (Decimal)0;
				}
			}
		}

		/// <summary>
		/// Converts a decimal value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromDecimal(Decimal val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a single precision floating point value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static float ToSingle(string s)
		{ 
			// Matches "NaN" case-insensitively before parsing; a null string throws here.
			if (s.ToLower() == "nan")
				return float.NaN;

			try
			{
				return float.Parse(s, _invariant);
			}
			catch
			{
				try
				{
					// Current culture is tried only after invariant parsing fails; zero is
					// returned if both fail.
					return float.Parse(s, CultureInfo.CurrentCulture);
				}
				catch
				{
					return (float)0;
				}
			}
		}

		/// <summary>
		/// Converts a single precision floating point value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromSingle(float val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string to a double precision floating point value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static double ToDouble(string s) 
		{ 
			try
			{
				return double.Parse(s, _invariant);
			}
			catch
			{
				try
				{
					return double.Parse(s, CultureInfo.CurrentCulture);
				}
				catch
				{
					return (double)0;
				}
			}
		}

		/// <summary>
		/// Converts a double precision floating point value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromDouble(double val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 8 bit unsigned integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static byte ToByte(string s)
		{ 
			try
			{
				return byte.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				// Unlike the floating-point parsers there is no final default, so a string neither
				// culture accepts throws from the second Parse.
				return byte.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 8 bit unsigned integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromByte(byte val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents an 8 bit signed integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static sbyte ToSByte(string s) 
		{ 
			try
			{
				return sbyte.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return sbyte.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts 8 bit signed integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromSByte(sbyte val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 16 bit unsigned integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static UInt16 ToUint16(string s)
		{ 
			try
			{
				return UInt16.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return UInt16.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 16 bit unsigned integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromUInt16(UInt16 val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 32 bit unsigned integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static UInt32 ToUint32(string s)
		{ 
			try
			{
				return UInt32.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return UInt32.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 32 bit unsigned integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromUInt32(UInt32 val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 64 bit unsigned integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static UInt64 ToUint64(string s) 
		{ 
			try
			{
				return UInt64.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return UInt64.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 64 bit unsigned integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromUInt64(UInt64 val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a unicode character.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static char ToChar(string s) 
		{ 
			if(s.Length>0) 
				return s[0]; 
			// Empty text gives 'A' instead of an error; longer text keeps only its first
			// character.
			return (char)'A'; 
		}

		/// <summary>
		/// Converts a unicode character to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromChar(char val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 16 bit signed integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Int16 ToInt16(string s) 
		{ 
			try
			{
				return Int16.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return Int16.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 16 bit signed integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromInt16(Int16 val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 32 bit signed integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Int32 ToInt32(string s) 
		{ 
			try
			{
				// No NumberStyles is given, so thousands separators and decimals are rejected,
				// unlike the other integer parsers.
				return Int32.Parse(s,_invariant);
			}
			catch
			{
				return Int32.Parse(s,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Parses a string that represents an 32 bit signed integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		/// <param name="defaultValue">Default value to be used when the convert fails.
		/// </param>
		public static Int32 ToInt32(string s, int defaultValue) 
		{ 
			// Null or empty input returns the default without trying to parse.
			if (s == null || s.Length == 0)
				return defaultValue;

			try
			{
				return Int32.Parse(s,_invariant);
			}
			catch
			{
				try
				{
					return Int32.Parse(s,CultureInfo.CurrentCulture);
				}
				catch
				{
					return defaultValue;
				}
			}
		}

		/// <summary>
		/// Converts a 32 bit signed integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromInt32(Int32 val) 
		{ 
			return val.ToString(_invariant); 
		}

		/// <summary>
		/// Parses a string that represents a 64 bit signed integer value.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Int64 ToInt64(string s) 
		{ 
			try
			{
				return Int64.Parse(s,NumberStyles.Any,_invariant);
			}
			catch
			{
				return Int64.Parse(s,NumberStyles.Any,CultureInfo.CurrentCulture);
			}
		}

		/// <summary>
		/// Converts a 64 bit signed integer value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromInt64(Int64 val) 
		{ 
			return val.ToString(_invariant); 
		}

		#region Color conversion

		/// <summary>
		/// Creates a color instance using the static color name.
		/// </summary>
		/// <param name="name">Name of the color.</param>
		public static Color ColorFromName(string name)
		{
			Type colorType  = typeof(Color);
			// Looks up a static Color property such as "Red"; the name lookup is case-sensitive.
			PropertyInfo prop = colorType.GetProperty(name,typeof(Color));

			if(prop == null)
				throw new Exception("Not a named color.");

			return (Color)prop.GetValue(null,null);
		}

		/// <summary>
		/// Parses a string that represents a color object.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Color ToColor(string s) 
		{
			int a,r,g,b;

			// "Empty" mirrors the output of FromColor for Color.Empty.
			if(s == "Empty")
				return Color.Empty;

			try
			{
				return ColorFromName(s);
			}
			catch
			{}

			// Only the nine-character "#AARRGGBB" form that FromColor writes is accepted; anything
			// else becomes black.
			if(s.Length != 9)
				return Color.Black;
		
			if(s[0] != '#')
				return Color.Black;

			try
			{
				// The alpha pair is parsed along with the colour bytes, and a bad value in any
				// pair falls back to black.
				a = Int32.Parse(s.Substring(1,2),NumberStyles.AllowHexSpecifier);
				r = Int32.Parse(s.Substring(3,2),NumberStyles.AllowHexSpecifier);
				g = Int32.Parse(s.Substring(5,2),NumberStyles.AllowHexSpecifier);
				b = Int32.Parse(s.Substring(7,2),NumberStyles.AllowHexSpecifier);
			}
			catch
			{
				return Color.Black;
			}

			return Color.FromArgb(a,r,g,b);
		}

		/// <summary>
		/// Converts a color value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromColor(Color val) 
		{ 
			if(val.IsEmpty) 
				return "Empty"; 
			
			// Writes the alpha and RGB bytes as "#AARRGGBB", e.g. opaque red gives "#FFFF0000". A
			// named colour is written in this form too, not by its name.
			return "#" + val.A.ToString("X2") + 
				val.R.ToString("X2") + 
				val.G.ToString("X2") +
				val.B.ToString("X2");
		}

		#endregion

		#region Stream conversion (images)

		/// <summary>
		/// Parses a string that represents an image blob.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Stream ToStreamV4(string s)
		{
			// Two hex digits per byte, e.g. "0AFF" gives bytes 0x0A and 0xFF; a trailing odd
			// character is ignored.
			int length = s.Length / 2;

			byte[] buffer = new byte[length];

			for(int i=0;i<length;i++)
			{
				string tmp = s.Substring(i*2,2);
				buffer[i] = byte.Parse(tmp,NumberStyles.HexNumber);
			}

			return new MemoryStream(buffer);
		}

		/// <summary>
		/// Converts a block of data to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromStreamV4(MemoryStream val)
		{
            int len = (int)val.Length;
			// GetBuffer returns the backing array, which may be longer than the stream, so only
			// the first Length bytes are written.
			byte[] buffer = val.GetBuffer();

			// Each byte takes two hex characters.
			StringBuilder sb = new StringBuilder(2*len+1);

			for(uint i=0;i<len;i++)
				sb.AppendFormat(_invariant,"{0:X2}",buffer[i]);

			return sb.ToString();
		}

		/// <summary>
		/// Parses a string that represents an image blob.
		/// </summary>
		/// <param name="s">String value to be converted.</param>
		public static Stream ToStream(string s)
		{
			// Invalid Base64 throws; the resulting stream is read-only.
			byte[] buffer = System.Convert.FromBase64String(s);
			MemoryStream ms = new MemoryStream(buffer,false);

			return ms;
		}

		/// <summary>
		/// Converts a block of data to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		public static string FromStream(Stream val)
		{
			// The stream must be seekable; it is rewound so all of it is read whatever its
			// position. A single Read is assumed to fill the buffer.
			int length = (int)val.Length;
			byte[] buffer = new byte[length];
			val.Seek(0, SeekOrigin.Begin);
			val.Read(buffer, 0, length);
	
			return System.Convert.ToBase64String(buffer, 0, buffer.Length);
		}

		#endregion

		#region Enum conversion

		/// <summary>
		/// Converts an enumeration value to a string.
		/// </summary>
		/// <param name="val">Value to be converted.</param>
		/// <returns></returns>
		public static string FromEnum(Object val)
		{
			return val.ToString();
		}

		/// <summary>
		/// Converts a string to an enumeration value.
		/// </summary>
		/// <param name="type">Enumeration type.</param>
		/// <param name="s">Value to be converted.</param>
		/// <returns></returns>
		public static Object ToEnum(Type type, string s)
		{
			try
			{
				// GetField looks up the enum member by its exact name first.
				FieldInfo fi = type.GetField(s);
				if(fi == null)
					throw new Exception("Not an enum.");
			
				return fi.GetValue(null);
			}
			catch
			{
				try
				{
					// If the text is not a member name, it is read as a number and matched against
					// member values; the cast assumes an int-based enum.
					int n = ToInt32(s);
					FieldInfo[] fields = type.GetFields();
					foreach(FieldInfo fi in fields)
					{
						Object val = fi.GetValue(null);
						if((int)val == n)
							return val;
					}
				}
				catch{}
			}
			// Null when neither the name nor the number matches.
			return null;
		}

		#endregion

		private static CultureInfo _invariant = CultureInfo.InvariantCulture;
	}
}
namespace MindFusion
{
	internal sealed class ColorConverter
	{
		public ColorConverter()
		{
		}

		public bool CanConvertTo(Type type)
		{
			if(type.Equals(typeof(string)))
				return true;
			return false;
		}

		public object ConvertTo(
			object reserved,
			System.Globalization.CultureInfo culture,
			object value,
			Type type)
		{
			if(type.Equals(typeof(string)) == false)
				return null;

			// Output is the same "#AARRGGBB" or "Empty" text that Converter writes, whatever the
			// culture passed in.
			return Scheduling.Converter.FromColor((System.Drawing.Color)value);
		}

		public bool CanConvertFrom(Type type)
		{
			if(type.Equals(typeof(string)))
				return true;
			return false;
		}

		public object ConvertFrom(
			object reserved,
			System.Globalization.CultureInfo culture,
			object value)
		{
			if((value is string) == false)
				return null;

			return Scheduling.Converter.ToColor((string)value);
		}
	}
}
