/*
 * Converts between strings and floats, integers, booleans, colors, fonts and enum values. Values
 * are always written with a fixed en-US culture. Numbers are read with en-US first and the current
 * culture as a fallback. The float and double readers return 0 when both attempts fail, while the
 * integer readers let the second failure reach the caller. ToColor and ToFont read the formats
 * that FromColor and FromFont write, and ToFont delegates its size and style parsing to ToSingle
 * and ToEnum.
 */
using System;
using System.Reflection;
using System.Drawing;

namespace MindFusion
{
	/// <summary>
	/// Internal class providing conversion routines.
	/// </summary>
	internal sealed class Convert
	{
		private Convert() {}

		/// <summary>
		/// One shared culture for writing and for the first read attempt, so stored text does not
		/// change with the machine's locale.
		/// </summary>
		private static System.Globalization.CultureInfo _culture = new System.Globalization.CultureInfo("en-US");

		static public float ToSingle(string s)
		{
			try
			{
				return System.Single.Parse(s, _culture);
			}
			catch
			{
				// Only reached when en-US parsing fails; if the current culture also fails, the
				// result is 0, the same as a genuine zero.
				try
				{
					return System.Single.Parse(s, System.Globalization.CultureInfo.CurrentCulture);
				}
				catch
				{
					return 0;
				}
			}
		}

		static public string FromSingle(float val)
		{
			return val.ToString(_culture);
		}

		static public double ToDouble(string s)
		{
			try
			{
				return System.Double.Parse(s, _culture);
			}
			catch
			{
				try
				{
					return System.Double.Parse(s, System.Globalization.CultureInfo.CurrentCulture);
				}
				catch
				{
					return 0;
				}
			}
		}

		static public string FromDouble(double val)
		{
			return val.ToString(_culture);
		}

		static public short ToInt16(string s)
		{
			try
			{
				return System.Int16.Parse(s, 
					System.Globalization.NumberStyles.Any, _culture);
			}
			catch
			{
				// This second attempt is not caught, so text that is invalid in both cultures
				// throws to the caller.
				return System.Int16.Parse(s, 
					System.Globalization.NumberStyles.Any, 
					System.Globalization.CultureInfo.CurrentCulture);
			}
		}

		static public string FromInt16(short val)
		{
			return val.ToString(_culture);
		}

		static public int ToInt32(string s)
		{
			try
			{
				return System.Int32.Parse(s, _culture);
			}
			catch
			{
				return System.Int32.Parse(s, System.Globalization.CultureInfo.CurrentCulture);
			}
		}

		static public string FromInt32(int val)
		{
			return val.ToString(_culture);
		}

		static public long ToInt64(string s)
		{
			try
			{
				return System.Int64.Parse(s, 
					System.Globalization.NumberStyles.Any, _culture);
			}
			catch
			{
				return System.Int64.Parse(s, 
					System.Globalization.NumberStyles.Any, 
					System.Globalization.CultureInfo.CurrentCulture);
			}
		}

		static public string FromInt64(long val)
		{
			return val.ToString(_culture);
		}

		static public Color ToColor(string s)
		{
			// An empty string maps back to Color.Empty, matching what FromColor writes for it.
			if (s == "")
			{
				return Color.Empty;
			}
			else if (s.Length == 9 && s[0] == '#')
			{
				int a;
				int r;
				int g;
				int b;

				// Reads #AARRGGBB as two hex digits per channel, e.g. "#FF0080C0" gives a=255,
				// r=0, g=128, b=192; any non-hex pair returns Black.
				try
				{
					a = Int32.Parse(s.Substring(1, 2), System.Globalization.NumberStyles.AllowHexSpecifier);
					r = Int32.Parse(s.Substring(3, 2), System.Globalization.NumberStyles.AllowHexSpecifier);
					g = Int32.Parse(s.Substring(5, 2), System.Globalization.NumberStyles.AllowHexSpecifier);
					b = Int32.Parse(s.Substring(7, 2), System.Globalization.NumberStyles.AllowHexSpecifier);
				}
				catch
				{
					return Color.Black;
				}

				// Zero alpha means Color.Empty; any other alpha is discarded and the returned
				// color is fully opaque.
				if (0 == a)
				{
					return Color.Empty;
				}
				else
				{
					return Color.FromArgb(r, g, b);
				}
			}
			else
			{
				// Any other text is compared case-insensitively with the static Color properties,
				// so "red" yields Color.Red; no match yields Black.
				foreach (PropertyInfo property in typeof(Color).GetProperties())
				{
					MethodInfo methodInfo = property.GetGetMethod();
					if (null != methodInfo && methodInfo.IsStatic)
					{
						if (property.Name.ToLower() == s.ToLower())
						{
							return (Color)property.GetValue(null, null);
						}
					}
				}

				return Color.Black;
			}
		}

		static public string FromColor(Color val)
		{
			if (val.Equals(Color.Empty))
			{
				return "";
			}
			else
			{
				// Uppercase #AARRGGBB, e.g. opaque red becomes "#FFFF0000".
				string result = "#" + 
					val.A.ToString("X2") + 
					val.R.ToString("X2") + 
					val.G.ToString("X2") + 
					val.B.ToString("X2");

				return result;
			}
		}

		static public Font ToFont(string s)
		{
			int pos;
			string str;
			float sz;
			FontStyle fs;
			System.Type type;

			if (s.Length == 0)
			{
				return null;
			}

			// Expects "name, size[unit][, style=flags]", and any other field count returns null.
			string[] fields = s.Split(',');

			if ((fields.Length < 2) || (fields.Length > 3))
			{
				return null;
			}

			string name = fields[0].Trim();

			str = fields[1].Trim();

			// Keeps only the leading digits and dots of the size, so "12pt" becomes "12".
			for (pos = 0; pos < str.Length; ++pos)
			{
				if (false == (Char.IsDigit(str[pos]) || str[pos] == '.'))
				{
					break;
				}
			}

			str = str.Substring(0, pos);
			sz = MindFusion.Convert.ToSingle(str);

			fs = 0;

			if (fields.Length == 3)
			{
				string style = fields[2].Trim();

				// Takes the text after '='; without '=', IndexOf returns -1 and the whole field is
				// used.
				pos = style.IndexOf("=");
				style = style.Substring(pos + 1);

				type = typeof(FontStyle);
				fs = (FontStyle)MindFusion.Convert.ToEnum(type, style, false);
			}

			return new Font(name, sz, fs);
		}

		static public string FromFont(Font val)
		{
			if (null == val)
			{
				return string.Empty;
			}
			else
			{
				return val.Name + ", " + MindFusion.Convert.FromSingle(val.Size) + "pt, style=" + val.Style.ToString();
			}
		}

		static public string FromBoolean(bool val)
		{
			return val.ToString();
		}

		static public bool ToBoolean(string s)
		{
			try
			{
				// Accepts "true" or "false" in any case; everything else, including null, gives
				// false.
				return bool.Parse(s);
			}
			catch
			{
				return false;
			}
		}

		static public object ToEnum(System.Type type, string value, bool caseSensitive)
		{
			if (false == type.IsEnum)
			{
				return null;
			}
			else
			{
				// Non-enum types return null; otherwise the values of every comma-separated item
				// that matches a member name or decimal value are ORed together.
				FieldInfo[] infos = type.GetFields();
				int mask = 0;
				string[] treatedValues = value.Split(',');

				foreach (string val in treatedValues)
				{
					string currentValue = val.Trim().ToLower();

					foreach (FieldInfo enumMember in infos)
					{
						if (enumMember.IsStatic)
						{
							int nMemberVal = (int)enumMember.GetValue(null);

							if (caseSensitive)
							{
								if (enumMember.Name == currentValue)
								{
									mask |= nMemberVal;
								}
							}
							else 
							{
								if (enumMember.Name.ToLower() == currentValue.ToLower())
								{
									mask |= nMemberVal;
								}
							}
							
							if (currentValue == nMemberVal.ToString())
							{
								mask |= nMemberVal;
							}
						}
					}
				}

				// Returns a boxed int that callers cast to the enum, e.g. "Bold, Italic" for
				// FontStyle gives 1|2 = 3; items that match nothing add nothing.
				return mask;
			}
		}
	}
}
