/*
 * Holds one set of visual settings for body and header content: fonts, text colors, shadows,
 * margins, per-edge borders, line and fill colors, brushes and image settings. Any setting can be
 * left unset through a sentinel value, and its getter then asks the parent style linked through
 * _next, ending at a built-in default when no style in the chain has it. Setters store only this
 * style's own value and raise Changed when it differs. Store flattens the own values into a
 * pipe-separated string headed by a format version, and Restore reads such strings back, including
 * older versions with fewer fields. Clone, Equals and GetHashCode all work through that string, so
 * they see own values only, never the parent chain or the Image object.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Text;
using MindFusion.Drawing;
using Brush = MindFusion.Drawing.Brush;

namespace MindFusion.Scheduling
{
    /// <summary>
	/// 
	/// Represents a visual style. 
	/// 
	/// </summary>
	/// <remarks>
	/// 
	/// Styles are used as properties in most MindFusion.Scheduling controls, 
	/// like SchedulingControl, UpcomingEventsControl etc. They encapsulate data like text color, fill 
	/// color, border size etc. When used within a composite control, styles allow you to set different 
	/// appearance to different items, but if you do not specify a property of a specific style, its value is inherited 
	/// from a parent style.
	/// 
	/// Apart from its properties, styles can be stored as string representations and later restored from them.
	/// 
    /// 
    /// <para> <img src="UserGuide/img/SControl/Appearance.gif"/></para>
    /// 
    /// 
	/// </remarks>
	public class Style: ICloneable
	{
        /// <summary>
        /// Format number written as the first entry of every Store string. Restore branches on it:
        /// below 2 each border set is three combined fields, below 3 there are no text margins, and
        /// below 4 there are no shadow fields. Any change to the field layout in Store and Restore
        /// therefore needs a new number and a matching branch in Restore.
        /// </summary>
        static internal int Version = 4;

		/// <summary>
		/// Copies the prototype's own values and rebuilds its parent chain with next attached at
		/// the far end. For a prototype A whose parent is B, where B has no parent, the result is
		/// A' with parent B', and B' has next as its parent; B' comes from the recursive call on B.
		/// Fields are assigned one by one, so the Font and Image objects are shared with the
		/// prototype rather than duplicated.
		/// </summary>
		internal Style(Style prototype, Style next)
		{
			// Each level of the prototype chain gets its own new Style, so a later SetCascadeStyle
			// on a copy leaves the prototype's chain as it was. The recursion stops at the first
			// style without a parent.
			if (prototype._next != null)
			{
				_next = new Style(prototype._next, next);
			}
			else
			{
				// At the end of the prototype chain the new tail is attached here, so a lookup
				// that falls through every copied level reaches next. When next is null, getters
				// end at their built-in defaults instead.
				_next = next;
			}

			// Only own values are copied, never resolved ones, so unset sentinels stay unset and
			// the copy keeps inheriting through its new chain rather than freezing the prototype's
			// inherited values.
			_font = prototype._font;
			_textColor = prototype._textColor;
			_textShadowStyle = prototype._textShadowStyle;
			_textShadowColor = prototype._textShadowColor;
			_textShadowOffset = prototype._textShadowOffset;
			_textAlignment = prototype._textAlignment;
			_textLeftMargin = prototype._textLeftMargin;
			_textTopMargin = prototype._textTopMargin;
			_textRightMargin = prototype._textRightMargin;
			_textBottomMargin = prototype._textBottomMargin;
			_borderTopColor = prototype._borderTopColor;
			_borderTopWidth = prototype._borderTopWidth;
			_borderLeftColor = prototype._borderLeftColor;
			_borderLeftWidth = prototype._borderLeftWidth;
			_borderRightColor = prototype._borderRightColor;
			_borderRightWidth = prototype._borderRightWidth;
			_borderBottomColor = prototype._borderBottomColor;
			_borderBottomWidth = prototype._borderBottomWidth;
			_lineColor = prototype._lineColor;
			_fillColor = prototype._fillColor;
			_brush = prototype._brush;
			_headerFont = prototype._headerFont;
			_headerTextColor = prototype._headerTextColor;
			_headerTextShadowStyle = prototype._headerTextShadowStyle;
			_headerTextShadowColor = prototype._headerTextShadowColor;
			_headerTextShadowOffset = prototype._headerTextShadowOffset;
			_headerTextAlignment = prototype._headerTextAlignment;
			_headerTextLeftMargin = prototype._headerTextLeftMargin;
			_headerTextTopMargin = prototype._headerTextTopMargin;
			_headerTextRightMargin = prototype._headerTextRightMargin;
			_headerTextBottomMargin = prototype._headerTextBottomMargin;
			_headerBorderTopColor = prototype._headerBorderTopColor;
			_headerBorderTopWidth = prototype._headerBorderTopWidth;
			_headerBorderLeftColor = prototype._headerBorderLeftColor;
			_headerBorderLeftWidth = prototype._headerBorderLeftWidth;
			_headerBorderBottomColor = prototype._headerBorderBottomColor;
			_headerBorderBottomWidth = prototype._headerBorderBottomWidth;
			_headerBorderRightColor = prototype._headerBorderRightColor;
			_headerBorderRightWidth = prototype._headerBorderRightWidth;
			_headerBrush = prototype._headerBrush;
			_image = prototype._image;
			_imageIndex = prototype._imageIndex;
			_imageAlignment = prototype._imageAlignment;
		}
		
		/// <summary>
		/// Initializes a new instance of the <b>Style</b> class.
		/// </summary>
		/// <param name="next">The style to be used when some Style property is not set in this style.</param>
		internal Style(Style next)
		{
			// Every field starts at its unset sentinel: null for references, Color.Empty for
			// colors, Unspecified for enums, -1 for ints and -2 for the image index. Each getter
			// treats exactly these values as not set here and moves on to next.
			_next = next;
			_font = null;
			_textColor = Color.Empty;
			_textShadowStyle = ShadowStyle.Unspecified;
			_textShadowColor = Color.Empty;
			// Only -1 marks an unset offset or margin. The setters for these ints have no range
			// check, so any other negative value is kept and returned as an own value.
			_textShadowOffset = -1;
			_textAlignment = TextAlignment.Unspecified;
			_textLeftMargin = -1;
			_textTopMargin = -1;
			_textRightMargin = -1;
			_textBottomMargin = -1;
			_borderTopColor = Color.Empty;
			_borderTopWidth = -1;
			_borderLeftColor = Color.Empty;
			_borderLeftWidth = -1;
			_borderRightColor = Color.Empty;
			_borderRightWidth = -1;
			_borderBottomColor = Color.Empty;
			_borderBottomWidth = -1;
			_lineColor = Color.Empty;
			_fillColor = Color.Empty;
			_brush = null;
			_headerFont = null;
			_headerTextColor = Color.Empty;
			_headerTextShadowStyle = ShadowStyle.Unspecified;
			_headerTextShadowColor = Color.Empty;
			_headerTextShadowOffset = -1;
			_headerTextAlignment = TextAlignment.Unspecified;
			_headerTextLeftMargin = -1;
			_headerTextTopMargin = -1;
			_headerTextRightMargin = -1;
			_headerTextBottomMargin = -1;
			_headerBorderTopColor = Color.Empty;
			_headerBorderTopWidth = -1;
			_headerBorderLeftColor = Color.Empty;
			_headerBorderLeftWidth = -1;
			_headerBorderBottomColor = Color.Empty;
			_headerBorderBottomWidth = -1;
			_headerBorderRightColor = Color.Empty;
			_headerBorderRightWidth = -1;
			_headerBrush = null;
			_image = null;
			// -2 is this field's unset marker, one below the -1 that the ImageIndex getter returns
			// as its default, which leaves -1 free to be set as an explicit value.
			_imageIndex = -2;
			_imageAlignment = ImageAlignment.Unspecified;
		}

		/// <summary>
		/// Initializes a new instance of the <b>Style</b> class.
		/// </summary>
		public Style() : this((Style)null)
		{
		}

	    /// <exclude/>
        /// <summary>
        /// 
        /// Initializes new instance of the <b>Style</b> class and restores its properties from a representation string.
        /// 
        /// </summary>
        /// <param name="representation">The string, from which style properties would be restored.</param>
        /// <remarks>
        /// 
        /// Using this constructor is equivalent to using the parameterless constructor and then using the <see cref="Restore(string)">Restore</see> method.
        /// 
        /// </remarks>
        /// <seealso cref="Restore(string)"></seealso>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Style(string representation) : this((Style)null)
	    {
            // Runs after the chained constructor has set every sentinel. Fields that the string's
            // version does not contain, such as the shadow fields in strings below version 4,
            // therefore stay unset and inherit. Changed is raised by Restore here, but no handler
            // can be attached yet.
            Restore(representation);
	    }

		#region ICloneable Members

		/// <summary>
		/// Creates a exact copy of this style.
		/// </summary>
		public object Clone()
		{
			// The copy is made by a Store and Restore round trip, so it holds only what Store
			// writes. It has no parent style, because the string constructor passes null as next.
			// Its Image is null, and handlers attached to Changed are not carried over. The font
			// is a new object built by FontConverter from its text form.
			return new Style(Store());
		}

		/// <summary>
		/// Determines whether the specified <see cref="Object">Object</see> is equal to the current <see cref="Style"/>. 
		/// </summary>
		/// <param name="obj">The <see cref="Object">Object</see> to compare with the current <see cref="Style"/></param>
		/// <returns><b>true</b>, if the specified <see cref="Object">Object</see> is equal to the current <see cref="Style"/>.</returns>
		public override bool Equals(object obj)
		{
			// Two styles are equal when their Store strings match, so equality covers own values
			// only. Styles with different parents or different Image objects but the same own
			// settings compare equal. An unset value never equals an explicit value, even when
			// both resolve to the same result.
			Style s = obj as Style;
			if (s == null)
				return false;
			return this.Store() == s.Store();
		}

		/// <summary>
		/// Returns a hash code for this <see cref="Style">Style</see>. 
		/// </summary>
		/// <returns>A 32-bit signed integer hash code.</returns>
		public override int GetHashCode()
		{
			// Hashing the same string that Equals compares keeps the two consistent. The hash
			// changes whenever a setter or Restore changes an own value, so a style used as a
			// dictionary key must not be modified while stored.
			return this.Store().GetHashCode();
		}
		#endregion

		/// <summary>
		/// Creates a new instance of the Style class and properties based on a style definition string.
		/// </summary>
		/// <param name="representation">The style definition to create from.</param>
		public static Style FromDefinition(string representation)
		{
			// Behaves like the string constructor: it builds an unparented style with every field
			// at its sentinel and then fills it through Restore.
			return new Style(representation);
		}

		/// <summary>
		/// Gets the string representation of this style.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string Store()
		{
			// Every field is followed by a pipe, including the last, and the version comes first.
			// A version 4 string therefore splits into the version, 44 fields and a trailing empty
			// entry. Restore walks the same order with a running index, so the sequence here and
			// the one in Restore must stay in step field by field.
			StringBuilder builder = new StringBuilder();
			FontConverter fconv = new FontConverter();
			ColorConverter cconv = new ColorConverter();

            // The font and color converters get InvariantCulture so their text does not depend on
            // the machine's regional settings, and Restore passes the same culture when reading it
            // back.
            CultureInfo ci = CultureInfo.InvariantCulture;

			// The version goes first so Restore can decide which optional field groups to expect
			// before it reads anything else.
			builder.Append(Convert.FromInt32(Style.Version));
			builder.Append("|");
			// 1
			if (fconv.CanConvertTo(typeof(string)) && (this._font != null))
			{
				// A null font leaves this field empty, and Restore's length check turns an empty
				// entry back into null.
				builder.Append(fconv.ConvertTo(null, ci, this._font, typeof(string)));
			}
			builder.Append("|");
			// 2
			if (cconv.CanConvertTo(typeof(string)))
			{
				// Colors are written even when unset: Color.Empty goes through the converter like
				// any other color. Restore converts color entries back without a length check, so
				// it relies on the converter reading its own output.
				builder.Append(cconv.ConvertTo(null, ci, this._textColor, typeof(string)));
			}
			builder.Append("|");
			//3
			builder.Append(_textShadowStyle.ToString());
			// The shadow style just written is the enum member's name, and Restore looks that name
			// up again with Convert.ToEnum. Renaming a ShadowStyle member changes the stored text.
			builder.Append("|");
			//4
			if (cconv.CanConvertTo(typeof(string)))
			{
				builder.Append(cconv.ConvertTo(null, ci, this._textShadowColor, typeof(string)));
			}
			builder.Append("|");
			//5
			builder.Append(_textShadowOffset.ToString());
			// The offset just written is its plain int text, -1 when unset, in the form Restore
			// reads back with Convert.ToInt32.
			builder.Append("|");	
			//6
			builder.Append(_textAlignment.ToString());
			// Body text alignment sits at field 6, right after the shadow group, while the header
			// alignment is written much later as field 39. The body and header groups are not laid
			// out in parallel, and Restore mirrors each position exactly.
			builder.Append("|");
			// 7
			builder.Append(Convert.FromInt32(_textLeftMargin));
			// The four margins are written left, top, right, bottom, with -1 for unset. Restore
			// reads them only for strings of version 3 and later.
			builder.Append("|");
			// 8
			builder.Append(Convert.FromInt32(_textTopMargin));
			builder.Append("|");
			// 9
			builder.Append(Convert.FromInt32(_textRightMargin));
			builder.Append("|");
			// 10
			builder.Append(Convert.FromInt32(_textBottomMargin));
			builder.Append("|");
			//11
			if (cconv.CanConvertTo(typeof(string)))
			{
				// Borders are written as a color and a width per edge in top, left, bottom, right
				// order, which is not the order of the field declarations. This per-edge layout is
				// what Restore expects from version 2 on.
				builder.Append(cconv.ConvertTo(null, ci, this._borderTopColor, typeof(string)));
			}
			builder.Append("|");
			//12
			builder.Append(Convert.FromInt32(_borderTopWidth));
			// Widths are written as own values, so an unset width appears as -1 and restores as
			// unset.
			builder.Append("|");
			//13
			if (cconv.CanConvertTo(typeof(string)))
			{
				builder.Append(cconv.ConvertTo(null, ci, this._borderLeftColor, typeof(string)));
			}
			builder.Append("|");
			//14
			builder.Append(Convert.FromInt32(_borderLeftWidth));
			builder.Append("|");
			//15
			if (cconv.CanConvertTo(typeof(string)))
			{
				builder.Append(cconv.ConvertTo(null, ci, this._borderBottomColor, typeof(string)));
			}
			builder.Append("|");
			//16
			builder.Append(Convert.FromInt32(_borderBottomWidth));
			builder.Append("|");
			//17
			if (cconv.CanConvertTo(typeof(string)))
			{
				builder.Append(cconv.ConvertTo(null, ci, this._borderRightColor, typeof(string)));
			}
			builder.Append("|");
			//18
			builder.Append(Convert.FromInt32(_borderRightWidth));
			builder.Append("|");
			//19
			if (cconv.CanConvertTo(typeof(string)))
			{
				builder.Append(cconv.ConvertTo(null, ci, this._lineColor, typeof(string)));
			}
			builder.Append("|");
			// 20
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._fillColor, typeof(string)));
			}
			builder.Append("|");
			//21
			if (_brush != null)
				builder.Append(Brush.Serialize(_brush));
			// The brush field just written is empty for a null brush and otherwise holds
			// Brush.Serialize output, which Restore hands to Brush.Deserialize. Serialized brush
			// and font text must not contain a pipe, because Restore splits the whole string on
			// that character.
			builder.Append("|");
			//22
			if (fconv.CanConvertTo(typeof(string)) && (this._headerFont != null))
			{
                // The header group follows: font, text color, shadow style, shadow color, shadow
                // offset, four margins, four edge borders, then alignment and brush. Header line
                // and fill colors do not exist.
                builder.Append(fconv.ConvertTo(null, ci, this._headerFont, typeof(string)));
			}
			builder.Append("|");
			//23
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._headerTextColor, typeof(string)));
			}
			builder.Append("|");
			//24
			builder.Append(_headerTextShadowStyle.ToString());
			builder.Append("|");
			//25
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._headerTextShadowColor, typeof(string)));
			}
			builder.Append("|");
			//26
			builder.Append(_headerTextShadowOffset.ToString());
			builder.Append("|");
			//27
			builder.Append(Convert.FromInt32(_headerTextLeftMargin));
			builder.Append("|");
			//28
			builder.Append(Convert.FromInt32(_headerTextTopMargin));
			builder.Append("|");
			//29
			builder.Append(Convert.FromInt32(_headerTextRightMargin));
			builder.Append("|");
			//30
			builder.Append(Convert.FromInt32(_headerTextBottomMargin));
			builder.Append("|");
			//31
			if (cconv.CanConvertTo(typeof(string)))
			{
                // Header borders use the same top, left, bottom, right edge order as the body
                // borders.
                builder.Append(cconv.ConvertTo(null, ci, this._headerBorderTopColor, typeof(string)));
			}
			builder.Append("|");
			//32
			builder.Append(Convert.FromInt32(_headerBorderTopWidth));
			builder.Append("|");
			//33
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._headerBorderLeftColor, typeof(string)));
			}
			builder.Append("|");
			//34
			builder.Append(Convert.FromInt32(_headerBorderLeftWidth));
			builder.Append("|");
			//35
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._headerBorderBottomColor, typeof(string)));
			}
			builder.Append("|");
			//36
			builder.Append(Convert.FromInt32(_headerBorderBottomWidth));
			builder.Append("|");
			//37
			if (cconv.CanConvertTo(typeof(string)))
			{
                builder.Append(cconv.ConvertTo(null, ci, this._headerBorderRightColor, typeof(string)));
			}
			builder.Append("|");
			//38
			builder.Append(Convert.FromInt32(_headerBorderRightWidth));
			builder.Append("|");
			//39
			builder.Append(_headerTextAlignment.ToString());
			builder.Append("|");
			//40
			if (_headerBrush != null)
				builder.Append(Brush.Serialize(_headerBrush));
			builder.Append("|");
			//41
            builder.Append("|");                // image
			//42
            builder.Append(Convert.FromInt32(_imageIndex));
			// Field 41, the image, was left empty just above, so an Image set on the style is
			// never stored and Restore always clears it. Field 42 holds the own image index, -2
			// when unset.
			builder.Append("|");
			//43
			builder.Append(_imageAlignment.ToString());
			// Image alignment is stored by member name, like the other enum fields.
			builder.Append("|");
			//44
			builder.Append("255");
			// Field 44 is a fixed text that Restore steps over without reading, so it plays no
			// part in restoring a style.
			builder.Append("|");
			
			// For a freshly constructed style the string holds only sentinel values, so any two
			// styles with nothing set produce the same string and compare equal.
			return builder.ToString();
		}

		/// <summary>
		/// Restores style properties from the specified representation string.
		/// </summary>
		/// <param name="representation">The string, from which style properties will be restored.</param>
		public void Restore(string representation)
		{
			// The representation must follow Store's layout. A null string fails in Split with
			// NullReferenceException. A string with too few fields fails with
			// IndexOutOfRangeException once pos passes the end, and fields already assigned before
			// that point keep their new values, while Changed is not raised.
			string[] parts = representation.Split('|');
			// pos is the running index into parts. It must advance by exactly one for each field
			// the stored version contains, including fields that are skipped, so each version
			// branch below moves it by as many steps as that version's layout has.
			int pos = 0;

			FontConverter fconv = new FontConverter();
			ColorConverter cconv = new ColorConverter();
            CultureInfo ci = CultureInfo.InvariantCulture;

			// Reading the version first decides the layout of everything that follows, since the
			// optional groups below are gated on it.
			int version = Convert.ToInt32(parts[pos++]);

			//1
			if (fconv.CanConvertFrom(typeof(string)) && parts[pos].Length != 0)
			{
				// Only the font entries check for emptiness, because Store leaves them empty for a
				// null font. Color entries are always passed to the converter.
				_font = (Font)fconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				_font = null;
			}
			++pos;
			
			//2
			if (cconv.CanConvertFrom(typeof(string)))
			{
				_textColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				_textColor = Color.Empty;
			}
			++pos;

			// Shadow fields exist only from version 4. For older strings this block and the
			// matching header block are skipped, so the six shadow fields are not assigned at all
			// and keep whatever values the style held before the call. When called from the string
			// constructor, those are the unset sentinels.
			if (version >= 4)
			{
				//3
				_textShadowStyle = (ShadowStyle)Convert.ToEnum(typeof(ShadowStyle), parts[pos], false);
				pos++;

				//4
				if (cconv.CanConvertFrom(typeof(string)))
				{
                    _textShadowColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_textShadowColor = Color.Empty;
				}
				pos++;

				//5
				_textShadowOffset = Convert.ToInt32(parts[pos]);     
				pos++;
			}

			//6
			_textAlignment = (TextAlignment)Convert.ToEnum(typeof(TextAlignment), parts[pos], false); 
			pos++;

			// Margins exist from version 3. Older strings have none, so all four are set to -1 and
			// fall back to the parent chain.
			if (version >= 3)
			{
				//7
				_textLeftMargin = Convert.ToInt32(parts[pos]);
				pos++;

				//8
				_textTopMargin = Convert.ToInt32(parts[pos]);
				pos++;

				//9
				_textRightMargin = Convert.ToInt32(parts[pos]);
				pos++;

				//10
				_textBottomMargin = Convert.ToInt32(parts[pos]);
				pos++;
			}
			else
			{
				_textLeftMargin = -1;
				_textTopMargin = -1;
				_textRightMargin = -1;
				_textBottomMargin = -1;
			}

			// Version 2 and later store one color and width pair per edge, in Store's top, left,
			// bottom, right order.
			if (version >= 2)
			{
				//11
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_borderTopColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_borderTopColor = Color.Empty;
				}
				pos++;

				//12
				_borderTopWidth = Convert.ToInt32(parts[pos]);
				pos++;

				//13
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_borderLeftColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_borderLeftColor = Color.Empty;
				}
				pos++;

				//14
				_borderLeftWidth = Convert.ToInt32(parts[pos]);
				pos++;

				//15
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_borderBottomColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_borderBottomColor = Color.Empty;
				}
				pos++;

				//16
				_borderBottomWidth = Convert.ToInt32(parts[pos]);
				pos++;

				//17
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_borderRightColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_borderRightColor = Color.Empty;
				}
				pos++;

				//18
				_borderRightWidth = Convert.ToInt32(parts[pos]);
				pos++;
			}
			else
			{
				// Strings below version 2 carry a light color, a dark color and one width per
				// border set. The light color goes to the top and left edges, the dark color to
				// bottom and right, and the width to all four. This is the same mapping the
				// obsolete BorderColorLight, BorderColorDark and BorderWidth setters use. For
				// example, light Red, dark Gray and width 1 give top and left Red, bottom and
				// right Gray, each 1 wide.
				Color colorLight = Color.Empty;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					colorLight = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				pos++;

				Color colorDark = Color.Empty;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					colorDark = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				pos++;

				int width = Convert.ToInt32(parts[pos]);
				pos++;

				_borderTopColor = colorLight;
				_borderTopWidth = width;
				_borderLeftColor = colorLight;
				_borderLeftWidth = width;
				_borderBottomColor = colorDark;
				_borderBottomWidth = width;
				_borderRightColor = colorDark;
				_borderRightWidth = width;
			}

			//19
			if (cconv.CanConvertFrom(typeof(string)))
			{
				// After the borders the body order is line color, fill color and brush, matching
				// fields 19 to 21 in Store.
				_lineColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				_lineColor = Color.Empty;
			}
			pos++;

			
			if (cconv.CanConvertFrom(typeof(string)))
			{
				 _fillColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				 _fillColor = Color.Empty;
			}
			pos++;

			// An empty brush entry means Store saw a null brush; any other text is handed to
			// Brush.Deserialize.
			if (parts[pos].Length != 0)
			{
				_brush = Brush.Deserialize(parts[pos]);
			}
			else
			{
				_brush = null;
			}
			pos++;

			// The header group starts here in Store's order, and its shadow, margin and border
			// blocks use the same version gates as the body group.
			if (fconv.CanConvertFrom(typeof(string)) && parts[pos].Length != 0)
			{
				_headerFont = (Font)fconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				_headerFont = null;
			}
			pos++;

			if (cconv.CanConvertFrom(typeof(string)))
			{
				_headerTextColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
			}
			else
			{
				_headerTextColor = Color.Empty;
			}
			pos++;

			// In version 4 strings the header shadow fields follow the header text color. For
			// older strings pos moves straight on to the header margins or borders.
			if (version >= 4)
			{
				//24
				_headerTextShadowStyle = (ShadowStyle)Convert.ToEnum(typeof(ShadowStyle), parts[pos], false);
				pos++;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_headerTextShadowColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_headerTextShadowColor = Color.Empty;
				}
				pos++;
				_headerTextShadowOffset = Convert.ToInt32(parts[pos]);
				pos++;
			}
			if (version >= 3)
			{
				// Header margins appear only in version 3 and later strings; for older ones all
				// four are cleared to -1.
				_headerTextLeftMargin = Convert.ToInt32(parts[pos]);
				pos++;
				_headerTextTopMargin = Convert.ToInt32(parts[pos]);
				pos++;
				_headerTextRightMargin = Convert.ToInt32(parts[pos]);
				pos++;
				_headerTextBottomMargin = Convert.ToInt32(parts[pos]);
				pos++;
			}
			else
			{
				_headerTextLeftMargin = -1;
				_headerTextTopMargin = -1;
				_headerTextRightMargin = -1;
				_headerTextBottomMargin = -1;
			}

			// From version 2 the header borders are four color and width pairs. Before that they
			// use the three-field light, dark and width form handled in the else branch.
			if (version >= 2)
			{
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_headerBorderTopColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_headerBorderTopColor = Color.Empty;
				}
				pos++;
				_headerBorderTopWidth = Convert.ToInt32(parts[pos]);
				pos++;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_headerBorderLeftColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_headerBorderLeftColor = Color.Empty;
				}
				pos++;
				_headerBorderLeftWidth = Convert.ToInt32(parts[pos]);
				pos++;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_headerBorderBottomColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_headerBorderBottomColor = Color.Empty;
				}
				pos++;
				_headerBorderBottomWidth = Convert.ToInt32(parts[pos]);
				pos++;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					_headerBorderRightColor = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				else
				{
					_headerBorderRightColor = Color.Empty;
				}
				pos++;
				_headerBorderRightWidth = Convert.ToInt32(parts[pos]);
				pos++;
			}
			else
			{
				// Applies the same light and dark mapping as the body borders above, this time to
				// the header edges.
				Color colorLight = Color.Empty;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					colorLight = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				pos++;

				Color colorDark = Color.Empty;
				if (cconv.CanConvertFrom(typeof(string)))
				{
					colorDark = (Color)cconv.ConvertFrom(null, ci, parts[pos]);
				}
				pos++;

				int width = Convert.ToInt32(parts[pos]);
				pos++;

				_headerBorderTopColor = colorLight;
				_headerBorderTopWidth = width;
				_headerBorderLeftColor = colorLight;
				_headerBorderLeftWidth = width;
				_headerBorderBottomColor = colorDark;
				_headerBorderBottomWidth = width;
				_headerBorderRightColor = colorDark;
				_headerBorderRightWidth = width;
			}

			// Header alignment is read only after all header border fields, matching its late
			// position as field 39 in Store.
			_headerTextAlignment = (TextAlignment)Convert.ToEnum(typeof(TextAlignment), parts[pos], false); 
			pos++;

			if (parts[pos].Length != 0)
			{
				_headerBrush = Brush.Deserialize(parts[pos]);
			}
			else
			{
				_headerBrush = null;
			}
			pos++;

			// The image entry is skipped and the own image cleared. Because Store always writes
			// the entry empty, a restored style never has an own Image, even if it had one before
			// this call.
			_image = null;
            pos++;
			
			// The stored index keeps -2 as its unset marker, so a stored -1 restores as an
			// explicit value that stops the parent lookup.
			_imageIndex = Convert.ToInt32(parts[pos]);
			pos++;

			_imageAlignment = (ImageAlignment)Convert.ToEnum(typeof(ImageAlignment), parts[pos], false); 
			pos++;

			// Field 44 is stepped over without being read. pos is not used afterwards, so any
			// extra trailing entries are ignored.
			pos++;

			// One Changed notification covers the whole restore, because the fields were assigned
			// directly rather than through the setters. It is raised even when no value actually
			// changed.
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Raises the Changed event.
		/// </summary>
		protected void OnChanged(EventArgs e)
		{
			// With no subscribers the event field is null and nothing is called; otherwise every
			// handler runs before this method returns.
			if(Changed != null)
			{
			    Changed(this, e);
			}
		}

		/// <summary>
		/// Replaces the parent that unset values resolve through, without raising Changed, even
		/// though every inherited value may now resolve differently. The chain must not lead back
		/// to this style, because each getter recurses through _next until a style has the value or
		/// has no parent.
		/// </summary>
		internal void SetCascadeStyle(Style parent)
		{
			_next = parent;
		}

		#region Implementation
		
		/// <summary>
		/// True when any non-obsolete property holds an own value. The obsolete combined border
		/// properties are left out because their values live in the per-edge fields already checked
		/// here. The chain of ors stops at the first property that is set.
		/// </summary>
		internal bool ShouldSerialize()
		{
			return ShouldSerializeBorderTopColor() ||
                   ShouldSerializeBorderTopWidth() ||
                   ShouldSerializeBorderLeftColor() ||
                   ShouldSerializeBorderLeftWidth() ||
                   ShouldSerializeBorderBottomColor() ||
                   ShouldSerializeBorderBottomWidth() ||
                   ShouldSerializeBorderRightColor() ||
                   ShouldSerializeBorderRightWidth() ||
                   ShouldSerializeBrush() ||
                   ShouldSerializeFillColor() ||
                   ShouldSerializeFont() ||
                   ShouldSerializeHeaderBorderTopColor() ||
                   ShouldSerializeHeaderBorderTopWidth() ||
                   ShouldSerializeHeaderBorderLeftColor() ||
                   ShouldSerializeHeaderBorderLeftWidth() ||
                   ShouldSerializeHeaderBorderBottomColor() ||
                   ShouldSerializeHeaderBorderBottomWidth() ||
                   ShouldSerializeHeaderBorderRightColor() ||
                   ShouldSerializeHeaderBorderRightWidth() ||
                   ShouldSerializeHeaderBrush() ||
                   ShouldSerializeHeaderFont() ||
                   ShouldSerializeHeaderTextAlignment() ||
                   ShouldSerializeHeaderTextBottomMargin() ||
                   ShouldSerializeHeaderTextColor() ||
                   ShouldSerializeHeaderTextLeftMargin() ||
                   ShouldSerializeHeaderTextRightMargin() ||
                   ShouldSerializeHeaderTextShadowStyle() ||
                   ShouldSerializeHeaderTextShadowColor() ||
                   ShouldSerializeHeaderTextShadowOffset() ||
                   ShouldSerializeHeaderTextTopMargin() ||
                   ShouldSerializeImage() ||
                   ShouldSerializeImageAlignment() ||
                   ShouldSerializeImageIndex() ||
                   ShouldSerializeLineColor() ||
                   ShouldSerializeTextAlignment() ||
                   ShouldSerializeTextBottomMargin() ||
                   ShouldSerializeTextColor() ||
                   ShouldSerializeTextShadowStyle() ||
                   ShouldSerializeTextShadowColor() ||
                   ShouldSerializeTextShadowOffset() ||
                   ShouldSerializeTextLeftMargin() ||
                   ShouldSerializeTextRightMargin() ||
                   ShouldSerializeTextTopMargin();
		}

		/// <summary>
		/// Clears every non-obsolete property to its unset sentinel through the public setters.
		/// Each property that actually had an own value raises its own Changed event, and a style
		/// with nothing set raises none. The parent link is left unchanged.
		/// </summary>
		internal void Reset()
		{
            ResetBorderTopColor();
            ResetBorderTopWidth();
            ResetBorderLeftColor();
            ResetBorderLeftWidth();
            ResetBorderBottomColor();
            ResetBorderBottomWidth();
            ResetBorderRightColor();
            ResetBorderRightWidth();
            ResetBrush();
            ResetFillColor();
            ResetFont();
            ResetHeaderBorderTopColor();
            ResetHeaderBorderTopWidth();
            ResetHeaderBorderLeftColor();
            ResetHeaderBorderLeftWidth();
            ResetHeaderBorderBottomColor();
            ResetHeaderBorderBottomWidth();
            ResetHeaderBorderRightColor();
            ResetHeaderBorderRightWidth();
            ResetHeaderBrush();
            ResetHeaderFont();
            ResetHeaderTextAlignment();
            ResetHeaderTextBottomMargin();
            ResetHeaderTextColor();
            ResetHeaderTextLeftMargin();
            ResetHeaderTextRightMargin();
            ResetHeaderTextShadowStyle();
            ResetHeaderTextShadowColor();
            ResetHeaderTextShadowOffset();
            ResetHeaderTextTopMargin();
            ResetImage();
            ResetImageAlignment();
            ResetImageIndex();
            ResetLineColor();
            ResetTextAlignment();
            ResetTextBottomMargin();
            ResetTextColor();
            ResetTextShadowStyle();
            ResetTextShadowColor();
            ResetTextShadowOffset();
            ResetTextLeftMargin();
            ResetTextRightMargin();
            ResetTextTopMargin();
		}

		#endregion

		#region Properties

		#region AppearanceFont

		/// <summary>
		/// Gets or sets the font to use when drawing.
		/// </summary>
		public Font Font
		{
			get
			{
				// The first style in the chain with a non-null font answers. If no style in the
				// chain has one the result is null, so callers must handle a missing font.
				if (_font != null)
				{
					return _font;
				}
				else if (_next != null)
				{
					return _next.Font;
				}
				return null;
			}

			set
			{
				// Assigning null clears the own font so the parent chain is consulted again;
				// ResetFont relies on this.
				if (_font != value)
				{
					_font = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Designer hooks found by their names: the font is persisted only when set on this style
		/// itself, and resetting passes null to the setter so any inherited font shows through
		/// again.
		/// </summary>
		private bool ShouldSerializeFont()
		{
			return _font != null;
		}

		private void ResetFont()
		{
			Font = null;
		}
		
		#endregion

		#region AppearanceTextColor

		/// <summary>
		/// Gets or sets the color used when drawing text.
		/// </summary>
		public Color TextColor
		{
			get
			{
				// Color.Equals compares the color's value together with its name and kind, so only
				// Color.Empty itself counts as unset. Color.Transparent or Color.FromArgb(0, 0, 0,
				// 0) is an own value and stops the lookup.
				if (!_textColor.Equals(Color.Empty))
				{
					return _textColor;
				}
				else if (_next != null)
				{
					return _next.TextColor;
				}
				return Color.Empty;
			}

			set
			{
				// Setting Color.Empty clears the own color. Assigning the color already held
				// raises nothing.
				if (!_textColor.Equals(value))
				{
					_textColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextColor()
		{
			return !_textColor.Equals(Color.Empty);
		}

		private void ResetTextColor()
		{
			TextColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceTextShadowStyle

		/// <summary>
		/// Gets or sets the shadow style.
		/// </summary>
		/// <remarks>
		/// 
		/// The shadow color of the text is set through the <see cref="TextShadowColor">TextShadowColor</see> property, 
		/// while its offset is set through the <see cref="TextShadowOffset">TextShadowOffset</see> property. 
		/// 
		/// <para><img src="UserGuide/scontrol/appearance/text.png"/></para>
		/// 
		/// </remarks>
		/// <seealso cref="TextShadowColor">TextShadowColor</seealso>
		/// <seealso cref="TextShadowOffset">TextShadowOffset</seealso>
		public ShadowStyle TextShadowStyle
		{
			get
			{
				if (_textShadowStyle != ShadowStyle.Unspecified)
				{
					return _textShadowStyle;
				}
				else if (_next != null)
				{
					return _next.TextShadowStyle;
				}
				// When no style in the chain sets a shadow style the result is None, not
				// Unspecified, so this getter never hands the unset marker to callers.
				return ShadowStyle.None;
			}

			set
			{
				if (_textShadowStyle != value)
				{
					_textShadowStyle = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextShadowStyle()
		{
			return _textShadowStyle != ShadowStyle.Unspecified;
		}

		private void ResetTextShadowStyle()
		{
			TextShadowStyle = ShadowStyle.Unspecified;
		}
		
		#endregion

		#region AppearanceTextShadowColor

		/// <summary>
		/// Gets or sets the shadow color of the text.
		/// </summary>
		/// <remarks>
		/// 
		/// Setting the <see cref="TextShadowStyle">TextShadowStyle</see> property to 
		/// <b>None</b> will suppress the text shadow and text shadow color will not be used.
		/// 
		/// </remarks>
		public Color TextShadowColor
		{
			get
			{
				if (!_textShadowColor.Equals(Color.Empty))
				{
					return _textShadowColor;
				}
				else if (_next != null)
				{
					return _next.TextShadowColor;
				}

				// With no shadow color anywhere in the chain the result is Black, unlike
				// TextColor, which ends at Color.Empty.
				return Color.Black;
			}

			set
			{
				if (!_textShadowColor.Equals(value))
				{
					_textShadowColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextShadowColor()
		{
			return !_textShadowColor.Equals(Color.Empty);
		}

		private void ResetTextShadowColor()
		{
			TextShadowColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceTextShadowOffset

		/// <summary>
		/// Gets or sets the shadow offset. Shadow offset is the amount of offset in pixels for both 
		/// horizontal and vertical direction and is positive for the BottomRight shadow style.
		/// </summary>
		/// <remarks>
		/// 
		/// Setting the <see cref="TextShadowStyle">TextShadowStyle</see> property to 
		/// <b>None</b> will suppress the text shadow and TextShadowOffset will not be used.
		/// 
		/// </remarks>
		public int TextShadowOffset
		{
			get
			{
				// Only -1 means unset, and a chain with no own offset resolves to 2. The setter
				// accepts any other value, negatives included, and this getter returns it as set.
				if (_textShadowOffset != -1)
				{
					return _textShadowOffset;
				}
				else if (_next != null)
				{
					return _next.TextShadowOffset;
				}

				return 2;
			}

			set
			{
				if (_textShadowOffset != value)
				{
					_textShadowOffset = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextShadowOffset()
		{
			return _textShadowOffset != -1;
		}

		private void ResetTextShadowOffset()
		{
			TextShadowOffset = -1;
		}
		
		#endregion

		#region AppearanceTextAlignment

		/// <summary>
		/// Gets or sets the text alignment.
		/// </summary>
		public TextAlignment TextAlignment
		{
			get
			{
				if (_textAlignment != TextAlignment.Unspecified)
				{
					return _textAlignment;
				}
				else if (_next != null)
				{
					return _next.TextAlignment;
				}
				// Unlike the shadow style, an alignment set nowhere in the chain resolves to
				// Unspecified itself, so callers can receive the marker value.
				return TextAlignment.Unspecified;
			}

			set
			{
				if (_textAlignment != value)
				{
					_textAlignment = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextAlignment()
		{
			return _textAlignment != TextAlignment.Unspecified;
		}

		private void ResetTextAlignment()
		{
			TextAlignment = TextAlignment.Unspecified;
		}
		
		#endregion

		#region BorderColorLight (Obsolete)

		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use BorderTopColor and BorderLeftColor instead.")]
		public Color BorderColorLight
		{
			get
			{
				// Reads the top edge as the old light color. When that is unset here the lookup
				// continues through the parent's BorderTopColor, so a parent that sets only its
				// left edge has no effect on this value.
				if (!_borderTopColor.Equals(Color.Empty))
				{
					return _borderTopColor;
				}
				else if (_next != null)
				{
					return _next.BorderTopColor;
				}

				return Color.Empty;
			}

			set
			{
				// Writes the light color to both top and left edges. Whether it writes at all
				// depends on a comparison with the top edge alone, so if the top edge already
				// holds value, the left edge is left as it is.
				if (!_borderTopColor.Equals(value))
				{
					_borderTopColor = value;
                    _borderLeftColor = value;

					OnChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Always false, so the designer never writes this obsolete property; the top and left edge
		/// properties hold the same data, and the empty reset below matches that.
		/// </summary>
		private bool ShouldSerializeBorderColorLight()
		{
			return false;
		}

		private void ResetBorderColorLight()
		{
		}

		#endregion

		#region BorderColorDark (Obsolete)

		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use BorderBottomColor and BorderRightColor instead.")]
        public Color BorderColorDark
		{
			get
			{
				// Reads the bottom edge as the old dark color, falling back to the parent's
				// BorderBottomColor.
				if (!_borderBottomColor.Equals(Color.Empty))
				{
					return _borderBottomColor;
				}
				else if (_next != null)
				{
					return _next.BorderBottomColor;
				}

				return Color.Empty;
			}

			set
			{
				// Writes bottom and right together; the change check looks only at the bottom
				// edge.
				if (!_borderBottomColor.Equals(value))
				{
					_borderBottomColor = value;
                    _borderRightColor = value;

					OnChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Never persisted; the bottom and right edge properties carry the value.
		/// </summary>
		private bool ShouldSerializeBorderColorDark()
		{
			return false;
		}

		private void ResetBorderColorDark()
		{
		}

		#endregion

		#region BorderWidth (Obsolete)

		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use BorderTopWidth, BorderLeftWidth, BorderBottomWidth and BorderRightWidth instead.")]
        public int BorderWidth
		{
			get
			{
				// Reports the top edge width as the combined width, consulting the parent through
				// BorderTopWidth when this style has none.
				if (_borderTopWidth > -1)
				{
					return _borderTopWidth;
				}
				else if (_next != null)
				{
					return _next.BorderTopWidth;
				}

				return -1;
			}

			set
			{
				// Accepts -1 for unset and any value of 0 or more. For example, -3 goes to
				// Utilities.RaiseArgumentOutOfRangeException with the ExBelowLowBound message,
				// formatted from the value, the property name and the bound 0.
				if ((value != -1) && (value < 0))
				{
                    Object[] args = { value, "BorderWidth", 0 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExBelowLowBound", args));
				}

				// Compares against the top width only, then writes all four edges. Setting 2 gives
				// every edge width 2, and setting -1 clears all four, provided the top width
				// differed.
				if (_borderTopWidth != value)
				{
					_borderTopWidth = value;
                    _borderLeftWidth = value;
                    _borderBottomWidth = value;
                    _borderRightWidth = value;

					OnChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Always false, like the other obsolete border properties, so only the per-edge widths are
		/// persisted.
		/// </summary>
		private bool ShouldSerializeBorderWidth()
		{
			return false;
		}

		private void ResetBorderWidth()
		{
		}

		#endregion

		#region AppearanceTextLeftMargin

		/// <summary>
		/// Gets or sets a left margin of the text.
		/// </summary>
		public int TextLeftMargin
		{
			get
			{
				// Margins resolve through the chain and default to 0. The setter has no range
				// check, so a margin of -2 is stored and returned as set; only -1 means unset.
				if (_textLeftMargin != -1)
				{
					return _textLeftMargin;
				}
				else if (_next != null)
				{
					return _next.TextLeftMargin;
				}

				return 0;
			}

			set
			{
				// Assigning -1 clears the own margin and brings back the inherited one; the reset
				// method relies on this.
				if (_textLeftMargin != value)
				{
					_textLeftMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextLeftMargin()
		{
			return _textLeftMargin != -1;
		}

		private void ResetTextLeftMargin()
		{
			TextLeftMargin = -1;
		}
		
		#endregion

		#region AppearanceTextTopMargin

		/// <summary>
		/// Gets or sets the top margin of the text.
		/// </summary>
		public int TextTopMargin
		{
			get
			{
				// Follows the left margin's rules exactly. The right and bottom margins below do
				// the same, each resolving independently, so a parent can supply some margins
				// while this style overrides others.
				if (_textTopMargin != -1)
				{
					return _textTopMargin;
				}
				else if (_next != null)
				{
					return _next.TextTopMargin;
				}

				return 0;
			}

			set
			{
				if (_textTopMargin != value)
				{
					_textTopMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextTopMargin()
		{
			return _textTopMargin != -1;
		}

		private void ResetTextTopMargin()
		{
			TextTopMargin = -1;
		}
		
		#endregion

		#region AppearanceTextRightMargin
		
		/// <summary>
		/// Gets or sets the right margin of the text.
		/// </summary>
		public int TextRightMargin
		{
			get
			{
				if (_textRightMargin != -1)
				{
					return _textRightMargin;
				}
				else if (_next != null)
				{
					return _next.TextRightMargin;
				}

				return 0;
			}

			set
			{
				if (_textRightMargin != value)
				{
					_textRightMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextRightMargin()
		{
			return _textRightMargin != -1;
		}

		private void ResetTextRightMargin()
		{
			TextRightMargin = -1;
		}
		
		#endregion

		#region AppearanceTextBottomMargin
		
		/// <summary>
		/// Gets or sets the bottom margin of the text.
		/// </summary>
		public int TextBottomMargin
		{
			get
			{
				if (_textBottomMargin != -1)
				{
					return _textBottomMargin;
				}
				else if (_next != null)
				{
					return _next.TextBottomMargin;
				}

				return 0;
			}

			set
			{
				if (_textBottomMargin != value)
				{
					_textBottomMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeTextBottomMargin()
		{
			return _textBottomMargin != -1;
		}

		private void ResetTextBottomMargin()
		{
			TextBottomMargin = -1;
		}
		
		#endregion

        #region AppearanceBorderTopColor

        /// <summary>
        /// Gets or sets the border color of the top edge.
        /// </summary>
        public Color BorderTopColor
        {
            get
            {
                // Per-edge border colors resolve through the chain and end at Color.Empty when no
                // style sets one, so callers get Color.Empty for a border color nobody chose.
                if (!_borderTopColor.Equals(Color.Empty))
                {
                    return _borderTopColor;
                }
                else if (_next != null)
                {
                    return _next.BorderTopColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_borderTopColor.Equals(value))
                {
                    _borderTopColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderTopColor()
        {
            return !_borderTopColor.Equals(Color.Empty);
        }

        private void ResetBorderTopColor()
        {
            BorderTopColor = Color.Empty;
        }

        #endregion

        #region AppearanceBorderTopWidth

        /// <summary>
        /// Gets or sets the border width of the top edge.
        /// </summary>
        public int BorderTopWidth
        {
            get
            {
                // Any width of 0 or more is an own value. With nothing set in the chain the result
                // is -1, so callers receive -1 for a border width nobody chose.
                if (_borderTopWidth > -1)
                {
                    return _borderTopWidth;
                }
                else if (_next != null)
                {
                    return _next.BorderTopWidth;
                }

                return -1;
            }

            set
            {
                // Only -1 is allowed below zero, and it clears the own width. For example, 0 is
                // valid and stops the inheritance, giving a zero-width top edge even when the
                // parent sets 3.
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "BorderTopWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_borderTopWidth != value)
                {
                    _borderTopWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderTopWidth()
        {
            return _borderTopWidth != -1;
        }

        private void ResetBorderTopWidth()
        {
            BorderTopWidth = -1;
        }

        #endregion

        #region AppearanceBorderLeftColor

        /// <summary>
        /// Gets or sets the border color of the left edge.
        /// </summary>
        public Color BorderLeftColor
        {
            get
            {
                if (!_borderLeftColor.Equals(Color.Empty))
                {
                    return _borderLeftColor;
                }
                else if (_next != null)
                {
                    return _next.BorderLeftColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_borderLeftColor.Equals(value))
                {
                    _borderLeftColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderLeftColor()
        {
            return !_borderLeftColor.Equals(Color.Empty);
        }

        private void ResetBorderLeftColor()
        {
            BorderLeftColor = Color.Empty;
        }

        #endregion

        #region AppearanceBorderLeftWidth

        /// <summary>
        /// Gets or sets the border width of the left edge.
        /// </summary>
        public int BorderLeftWidth
        {
            get
            {
                if (_borderLeftWidth > -1)
                {
                    return _borderLeftWidth;
                }
                else if (_next != null)
                {
                    return _next.BorderLeftWidth;
                }

                return -1;
            }

            set
            {
                // Uses the same bound as the top edge; the property name placed in the message
                // identifies which edge was rejected.
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "BorderLeftWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_borderLeftWidth != value)
                {
                    _borderLeftWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderLeftWidth()
        {
            return _borderLeftWidth != -1;
        }

        private void ResetBorderLeftWidth()
        {
            BorderLeftWidth = -1;
        }

        #endregion

        #region AppearanceBorderBottomColor

        /// <summary>
        /// Gets or sets the border color of the bottom edge.
        /// </summary>
        public Color BorderBottomColor
        {
            get
            {
                if (!_borderBottomColor.Equals(Color.Empty))
                {
                    return _borderBottomColor;
                }
                else if (_next != null)
                {
                    return _next.BorderBottomColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_borderBottomColor.Equals(value))
                {
                    _borderBottomColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderBottomColor()
        {
            return !_borderBottomColor.Equals(Color.Empty);
        }

        private void ResetBorderBottomColor()
        {
            BorderBottomColor = Color.Empty;
        }

        #endregion

        #region AppearanceBorderBottomWidth

        /// <summary>
        /// Gets or sets the border width of the bottom edge.
        /// </summary>
        public int BorderBottomWidth
        {
            get
            {
                if (_borderBottomWidth > -1)
                {
                    return _borderBottomWidth;
                }
                else if (_next != null)
                {
                    return _next.BorderBottomWidth;
                }

                return -1;
            }

            set
            {
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "BorderBottomWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_borderBottomWidth != value)
                {
                    _borderBottomWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderBottomWidth()
        {
            return _borderBottomWidth != -1;
        }

        private void ResetBorderBottomWidth()
        {
            BorderBottomWidth = -1;
        }

        #endregion

        #region AppearanceBorderRightColor

        /// <summary>
        /// Gets or sets the border color of the right edge.
        /// </summary>
        public Color BorderRightColor
        {
            get
            {
                if (!_borderRightColor.Equals(Color.Empty))
                {
                    return _borderRightColor;
                }
                else if (_next != null)
                {
                    return _next.BorderRightColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_borderRightColor.Equals(value))
                {
                    _borderRightColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderRightColor()
        {
            return !_borderRightColor.Equals(Color.Empty);
        }

        private void ResetBorderRightColor()
        {
            BorderRightColor = Color.Empty;
        }

        #endregion

        #region AppearanceBorderRightWidth

        /// <summary>
        /// Gets or sets the border width of the right edge.
        /// </summary>
        public int BorderRightWidth
        {
            get
            {
                if (_borderRightWidth > -1)
                {
                    return _borderRightWidth;
                }
                else if (_next != null)
                {
                    return _next.BorderRightWidth;
                }

                return -1;
            }

            set
            {
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "BorderRightWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_borderRightWidth != value)
                {
                    _borderRightWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeBorderRightWidth()
        {
            return _borderRightWidth != -1;
        }

        private void ResetBorderRightWidth()
        {
            BorderRightWidth = -1;
        }

        #endregion

		#region AppearanceLineColor

		/// <summary>
		/// Gets or sets the color used in drawing lines.
		/// </summary>
		public Color LineColor
		{
			get
			{
				// Lines resolve to Color.Empty at the end of the chain, and the fill color below
				// does the same. Setting Color.Empty clears the own value.
				if (!_lineColor.Equals(Color.Empty))
				{
					return _lineColor;
				}
				else if (_next != null)
				{
					return _next.LineColor;
				}

				return Color.Empty;
			}

			set
			{
				if (!_lineColor.Equals(value))
				{
					_lineColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeLineColor()
		{
			return !_lineColor.Equals(Color.Empty);
		}

		private void ResetLineColor()
		{
			LineColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceFillColor

		/// <summary>
		/// Gets or sets the color used in filling surfaces.
		/// </summary>
		public Color FillColor
		{
			get
			{
				if (!_fillColor.Equals(Color.Empty))
				{
					return _fillColor;
				}
				else if (_next != null)
				{
					return _next.FillColor;
				}

				return Color.Empty;
			}

			set
			{
				if (!_fillColor.Equals(value))
				{
					_fillColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeFillColor()
		{
			return !_fillColor.Equals(Color.Empty);
		}

		private void ResetFillColor()
		{
			FillColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceBrush

		/// <summary>
		/// Gets or sets the brush to use in filling surfaces.
		/// </summary>
		public Brush Brush
		{
			get
			{
				// A brush set anywhere in the chain is returned as the same object stored on
				// whichever style sets it; null comes back only when no style in the chain has
				// one.
				if (_brush != null)
				{
					return _brush;
				}
				else if (_next != null)
				{
					return _next.Brush;
				}

				return null;
			}

			set
			{
				if (_brush != value)
				{
					_brush = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeBrush()
		{
			return _brush != null;
		}

		private void ResetBrush()
		{
			Brush = null;
		}
		
		#endregion

		#region AppearanceHeaderFont

		/// <summary>
		/// Gets or sets the font used to draw header text.
		/// </summary>
		public Font HeaderFont
		{
			get
			{
				// Header settings resolve independently of the body ones: an unset header font
				// falls back only to the parent's HeaderFont, never to this style's Font, and is
				// null at the end of the chain.
				if (_headerFont != null)
				{
					return _headerFont;
				}
				else if (_next != null)
				{
					return _next.HeaderFont;
				}

				return null;
			}

			set
			{
				if (_headerFont != value)
				{
					_headerFont = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderFont()
		{
			return _headerFont != null;
		}

		private void ResetHeaderFont()
		{
			HeaderFont = null;
		}
		
		#endregion

		#region AppearanceHeaderTextColor

		/// <summary>
		/// Gets or sets the color used to draw header text.
		/// </summary>
		public Color HeaderTextColor
		{
			get
			{
				// Header text color likewise never falls back to TextColor. It ends at Color.Empty
				// when no style in the chain sets it.
				if (!_headerTextColor.Equals(Color.Empty))
				{
					return _headerTextColor;
				}
				else if (_next != null)
				{
					return _next.HeaderTextColor;
				}

				return Color.Empty;
			}

			set
			{
				if (!_headerTextColor.Equals(value))
				{
					_headerTextColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextColor()
		{
			return !_headerTextColor.Equals(Color.Empty);
		}

		private void ResetHeaderTextColor()
		{
			HeaderTextColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceHeaderTextShadowStyle

		/// <summary>
		/// Gets or sets the style of the header text shadow.
		/// </summary>
		/// <remarks>
		/// 
		/// The shadow color of the text is set through the <see cref="HeaderTextShadowColor">HeaderTextShadowColor</see> 
		/// property, while its offset is set through the <see cref="HeaderTextShadowOffset">HeaderTextShadowOffset</see> property. 
		/// 
		/// <para><img src="UserGuide/scontrol/appearance/text.png"/></para>
		/// 
		/// </remarks>
		/// <seealso cref="HeaderTextShadowColor">HeaderTextShadowColor</seealso>
		/// <seealso cref="HeaderTextShadowOffset">HeaderTextShadowOffset</seealso>
		public ShadowStyle HeaderTextShadowStyle
		{
			get
			{
				if (_headerTextShadowStyle != ShadowStyle.Unspecified)
				{
					return _headerTextShadowStyle;
				}
				else if (_next != null)
				{
					return _next.HeaderTextShadowStyle;
				}
				// Resolves to None when nothing in the chain sets it, the same default as the body
				// shadow style.
				return ShadowStyle.None;
			}

			set
			{
				if (_headerTextShadowStyle != value)
				{
					_headerTextShadowStyle = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextShadowStyle()
		{
			return _headerTextShadowStyle != ShadowStyle.Unspecified;
		}

		private void ResetHeaderTextShadowStyle()
		{
			HeaderTextShadowStyle = ShadowStyle.Unspecified;
		}
		
		#endregion

		#region AppearanceHeaderTextShadowColor
		
		/// <summary>
		/// Gets or sets the color of the header text shadow.
		/// </summary>
		/// <remarks>
		/// 
		/// Setting the <see cref="HeaderTextShadowStyle">HeaderTextShadowStyle</see> property to 
		/// <b>None</b> will suppress the header text shadow and header text shadow color will not be used.
		/// 
		/// </remarks>
		/// <seealso cref="HeaderTextShadowStyle">HeaderTextShadowStyle</seealso>
		public Color HeaderTextShadowColor
		{
			get
			{
				if (!_headerTextShadowColor.Equals(Color.Empty))
				{
					return _headerTextShadowColor;
				}
				else if (_next != null)
				{
					return _next.HeaderTextShadowColor;
				}
				// Black when no style in the chain sets a header shadow color, mirroring the body
				// shadow color.
				return Color.Black;
			}

			set
			{
				if (!_headerTextShadowColor.Equals(value))
				{
					_headerTextShadowColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextShadowColor()
		{
			return !_headerTextShadowColor.Equals(Color.Empty);
		}

		private void ResetHeaderTextShadowColor()
		{
			HeaderTextShadowColor = Color.Empty;
		}
		
		#endregion

		#region AppearanceHeaderTextShadowOffset
		
		/// <summary>
		/// Gets or sets the header text shadow offset. Shadow offset is the amount of offset in pixels for both 
		/// horizontal and vertical direction and is positive for the BottomRight shadow style.
		/// </summary>
		/// <remarks>
		/// 
		/// Setting the <see cref="HeaderTextShadowStyle">HeaderTextShadowStyle</see> property to 
		/// <b>None</b> will suppress the header text shadow and HeaderTextShadowOffset will not be used.
		/// 
		/// </remarks>
		/// <seealso cref="HeaderTextShadowStyle">HeaderTextShadowStyle</seealso>
		public int HeaderTextShadowOffset
		{
			get
			{
				if (_headerTextShadowOffset != -1)
				{
					return _headerTextShadowOffset;
				}
				else if (_next != null)
				{
					return _next.HeaderTextShadowOffset;
				}
				// Defaults to 2 like the body offset, with -1 as the only unset value.
				return 2;
			}

			set
			{
				if (_headerTextShadowOffset != value)
				{
					_headerTextShadowOffset = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextShadowOffset()
		{
			return _headerTextShadowOffset != -1;
		}

		private void ResetHeaderTextShadowOffset()
		{
			HeaderTextShadowOffset = -1;
		}
		
		#endregion

		#region AppearanceHeaderTextLeftMargin
		
		/// <summary>
		/// Gets or sets the left margin of the header text.
		/// </summary>
		public int HeaderTextLeftMargin
		{
			get
			{
				// Header margins default to 0 and use -1 as the unset marker. They are separate
				// from the body margins, so setting TextLeftMargin does not move header text.
				if (_headerTextLeftMargin != -1)
				{
					return _headerTextLeftMargin;
				}
				else if (_next != null)
				{
					return _next.HeaderTextLeftMargin;
				}
				return 0;
			}

			set
			{
				if (_headerTextLeftMargin != value)
				{
					_headerTextLeftMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextLeftMargin()
		{
			return _headerTextLeftMargin != -1;
		}

		private void ResetHeaderTextLeftMargin()
		{
			HeaderTextLeftMargin = -1;
		}
		
		#endregion

		#region AppearanceHeaderTextTopMargin
		
		/// <summary>
		/// Gets or sets the top margin of the header text.
		/// </summary>
		public int HeaderTextTopMargin
		{
			get
			{
				if (_headerTextTopMargin != -1)
				{
					return _headerTextTopMargin;
				}
				else if (_next != null)
				{
					return _next.HeaderTextTopMargin;
				}
				return 0;
			}

			set
			{
				if (_headerTextTopMargin != value)
				{
					_headerTextTopMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextTopMargin()
		{
			return _headerTextTopMargin != -1;
		}

		private void ResetHeaderTextTopMargin()
		{
			HeaderTextTopMargin = -1;
		}
		
		#endregion

		#region AppearanceHeaderTextRightMargin
		
		/// <summary>
		/// Gets or sets the right margin of the header text.
		/// </summary>
		public int HeaderTextRightMargin
		{
			get
			{
				if (_headerTextRightMargin != -1)
				{
					return _headerTextRightMargin;
				}
				else if (_next != null)
				{
					return _next.HeaderTextRightMargin;
				}
				return 0;
			}

			set
			{
				if (_headerTextRightMargin != value)
				{
					_headerTextRightMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextRightMargin()
		{
			return _headerTextRightMargin != -1;
		}

		private void ResetHeaderTextRightMargin()
		{
			HeaderTextRightMargin = -1;
		}
		
		#endregion

		#region AppearanceHeaderTextBottomMargin
		
		/// <summary>
		/// Gets or sets the bottom margin of the header text.
		/// </summary>
		public int HeaderTextBottomMargin
		{
			get
			{
				if (_headerTextBottomMargin != -1)
				{
					return _headerTextBottomMargin;
				}
				else if (_next != null)
				{
					return _next.HeaderTextBottomMargin;
				}
				return 0;
			}

			set
			{
				if (_headerTextBottomMargin != value)
				{
					_headerTextBottomMargin = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextBottomMargin()
		{
			return _headerTextBottomMargin != -1;
		}

		private void ResetHeaderTextBottomMargin()
		{
			HeaderTextBottomMargin = -1;
		}
		
		#endregion

		#region HeaderBorderColorLight (Obsolete)
		
		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use HeaderBorderTopColor and HeaderBorderLeftColor instead.")]
		public Color HeaderBorderColorLight
		{
			get
			{
				// Reads the header top edge as the old light color, then falls back to the
				// parent's HeaderBorderTopColor, like BorderColorLight does for the body.
				if (!_headerBorderTopColor.Equals(Color.Empty))
				{
					return _headerBorderTopColor;
				}
				else if (_next != null)
				{
					return _next.HeaderBorderTopColor;
				}

				return Color.Empty;
			}

			set
			{
				// Writes both the header top and left colors, deciding whether to write by
				// comparing with the top color alone.
				if (!_headerBorderTopColor.Equals(value))
				{
					_headerBorderTopColor = value;
                    _headerBorderLeftColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Never persisted; the header per-edge color properties carry the value.
		/// </summary>
		private bool ShouldSerializeHeaderBorderColorLight()
		{
			return false;
		}

		private void ResetHeaderBorderColorLight()
		{
		}
		
		#endregion

		#region HeaderBorderColorDark (Obsolete)
		
		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use HeaderBorderBottomColor and HeaderBorderRightColor instead.")]
		public Color HeaderBorderColorDark
		{
			get
			{
				if (!_headerBorderBottomColor.Equals(Color.Empty))
				{
					return _headerBorderBottomColor;
				}
				else if (_next != null)
				{
					return _next.HeaderBorderBottomColor;
				}
				return Color.Empty;
			}

			set
			{
				if (!_headerBorderBottomColor.Equals(value))
				{
					_headerBorderBottomColor = value;
                    _headerBorderRightColor = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderBorderColorDark()
		{
			return false;
		}

		private void ResetHeaderBorderColorDark()
		{
		}
		
		#endregion

		#region HeaderBorderWidth (Obsolete)
		
		/// <summary>
		/// Obsolete.
		/// </summary>
		[Obsolete("Use HeaderBorderTopWidth, HeaderBorderLeftWidth, HeaderBorderBottomWidth and HeaderBorderRightWidth instead.")]
		public int HeaderBorderWidth
		{
			get
			{
				if (_headerBorderTopWidth > -1)
				{
					return _headerBorderTopWidth;
				}
				else if (_next != null)
				{
					return _next.HeaderBorderTopWidth;
				}

				return -1;
			}

			set
			{
				// Same bound as the body BorderWidth; the message names HeaderBorderWidth.
				if ((value != -1) && (value < 0))
				{
                    Object[] args = { value, "HeaderBorderWidth", 0 };
					Utilities.RaiseArgumentOutOfRangeException(
						"value", Resources.GetString("ExBelowLowBound", args));
				}

				// When the header top width differs, all four header edge widths are written at
				// once.
				if (_headerBorderTopWidth != value)
				{
					_headerBorderTopWidth = value;
                    _headerBorderLeftWidth = value;
                    _headerBorderBottomWidth = value;
                    _headerBorderRightWidth = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderBorderWidth()
		{
			return false;
		}

		private void ResetHeaderBorderWidth()
		{
		}
		
		#endregion

        #region AppearanceHeaderBorderTopColor

        /// <summary>
        /// Gets or sets the border color of the top edge.
        /// </summary>
        public Color HeaderBorderTopColor
        {
            get
            {
                // Header edge colors end at Color.Empty when unset in the whole chain, separately
                // from the body border colors.
                if (!_headerBorderTopColor.Equals(Color.Empty))
                {
                    return _headerBorderTopColor;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderTopColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_headerBorderTopColor.Equals(value))
                {
                    _headerBorderTopColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderTopColor()
        {
            return !_headerBorderTopColor.Equals(Color.Empty);
        }

        private void ResetHeaderBorderTopColor()
        {
            HeaderBorderTopColor = Color.Empty;
        }
        
        #endregion

        #region AppearanceHeaderBorderTopWidth
        
        /// <summary>
        /// Gets or sets the border width of the top edge.
        /// </summary>
        public int HeaderBorderTopWidth
        {
            get
            {
                if (_headerBorderTopWidth > -1)
                {
                    return _headerBorderTopWidth;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderTopWidth;
                }

                return -1;
            }

            set
            {
                // Header widths accept -1 or any value of 0 and above, like the body widths. The
                // left, bottom and right header edges below apply the same check with their own
                // names.
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "HeaderBorderTopWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_headerBorderTopWidth != value)
                {
                    _headerBorderTopWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderTopWidth()
        {
            return _headerBorderTopWidth != -1;
        }

        private void ResetHeaderBorderTopWidth()
        {
            HeaderBorderTopWidth = -1;
        }
        
        #endregion

        #region AppearanceHeaderBorderLeftColor

        /// <summary>
        /// Gets or sets the border color of the left edge.
        /// </summary>
        public Color HeaderBorderLeftColor
        {
            get
            {
                if (!_headerBorderLeftColor.Equals(Color.Empty))
                {
                    return _headerBorderLeftColor;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderLeftColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_headerBorderLeftColor.Equals(value))
                {
                    _headerBorderLeftColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderLeftColor()
        {
            return !_headerBorderLeftColor.Equals(Color.Empty);
        }

        private void ResetHeaderBorderLeftColor()
        {
            HeaderBorderLeftColor = Color.Empty;
        }
        
        #endregion

        #region AppearanceHeaderBorderLeftWidth
        
        /// <summary>
        /// Gets or sets the border width of the left edge.
        /// </summary>
        public int HeaderBorderLeftWidth
        {
            get
            {
                if (_headerBorderLeftWidth > -1)
                {
                    return _headerBorderLeftWidth;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderLeftWidth;
                }

                return -1;
            }

            set
            {
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "HeaderBorderLeftWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_headerBorderLeftWidth != value)
                {
                    _headerBorderLeftWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderLeftWidth()
        {
            return _headerBorderLeftWidth != -1;
        }

        private void ResetHeaderBorderLeftWidth()
        {
            HeaderBorderLeftWidth = -1;
        }
        
        #endregion

        #region AppearanceHeaderBorderBottomColor

        /// <summary>
        /// Gets or sets the border color of the bottom edge.
        /// </summary>
        public Color HeaderBorderBottomColor
        {
            get
            {
                if (!_headerBorderBottomColor.Equals(Color.Empty))
                {
                    return _headerBorderBottomColor;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderBottomColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_headerBorderBottomColor.Equals(value))
                {
                    _headerBorderBottomColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderBottomColor()
        {
            return !_headerBorderBottomColor.Equals(Color.Empty);
        }

        private void ResetHeaderBorderBottomColor()
        {
            HeaderBorderBottomColor = Color.Empty;
        }
        
        #endregion

        #region AppearanceHeaderBorderBottomWidth
        
        /// <summary>
        /// Gets or sets the border width of the bottom edge.
        /// </summary>
        public int HeaderBorderBottomWidth
        {
            get
            {
                if (_headerBorderBottomWidth > -1)
                {
                    return _headerBorderBottomWidth;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderBottomWidth;
                }

                return -1;
            }

            set
            {
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "HeaderBorderBottomWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_headerBorderBottomWidth != value)
                {
                    _headerBorderBottomWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderBottomWidth()
        {
            return _headerBorderBottomWidth != -1;
        }

        private void ResetHeaderBorderBottomWidth()
        {
            HeaderBorderBottomWidth = -1;
        }
        
        #endregion

        #region AppearanceHeaderBorderRightColor

        /// <summary>
        /// Gets or sets the border color of the right edge.
        /// </summary>
        public Color HeaderBorderRightColor
        {
            get
            {
                if (!_headerBorderRightColor.Equals(Color.Empty))
                {
                    return _headerBorderRightColor;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderRightColor;
                }

                return Color.Empty;
            }

            set
            {
                if (!_headerBorderRightColor.Equals(value))
                {
                    _headerBorderRightColor = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderRightColor()
        {
            return !_headerBorderRightColor.Equals(Color.Empty);
        }

        private void ResetHeaderBorderRightColor()
        {
            HeaderBorderRightColor = Color.Empty;
        }
        
        #endregion

        #region AppearanceHeaderBorderRightWidth
        
        /// <summary>
        /// Gets or sets the border width of the right edge.
        /// </summary>
        public int HeaderBorderRightWidth
        {
            get
            {
                if (_headerBorderRightWidth > -1)
                {
                    return _headerBorderRightWidth;
                }
                else if (_next != null)
                {
                    return _next.HeaderBorderRightWidth;
                }

                return -1;
            }

            set
            {
                if ((value != -1) && (value < 0))
                {
                    Object[] args = { value, "HeaderBorderRightWidth", 0 };
                    Utilities.RaiseArgumentOutOfRangeException(
                        "value", Resources.GetString("ExBelowLowBound", args));
                }

                if (_headerBorderRightWidth != value)
                {
                    _headerBorderRightWidth = value;

                    OnChanged(EventArgs.Empty);
                }
            }
        }

        private bool ShouldSerializeHeaderBorderRightWidth()
        {
            return _headerBorderRightWidth != -1;
        }

        private void ResetHeaderBorderRightWidth()
        {
            HeaderBorderRightWidth = -1;
        }
        
        #endregion

		#region AppearanceHeaderTextAlignment
		
		/// <summary>
		/// Gets or sets the header text alignment.
		/// </summary>
		public TextAlignment HeaderTextAlignment
		{
			get
			{
				if (_headerTextAlignment != TextAlignment.Unspecified)
				{
					return _headerTextAlignment;
				}
				else if (_next != null)
				{
					return _next.HeaderTextAlignment;
				}
				// Ends at Unspecified like the body alignment rather than choosing a concrete
				// alignment.
				return TextAlignment.Unspecified;
			}

			set
			{
				if (_headerTextAlignment != value)
				{
					_headerTextAlignment = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderTextAlignment()
		{
			return _headerTextAlignment != TextAlignment.Unspecified;
		}

		private void ResetHeaderTextAlignment()
		{
			HeaderTextAlignment = TextAlignment.Unspecified;
		}
		
		#endregion

		#region AppearanceHeaderBrush
		
		/// <summary>
		/// Gets or sets the brush used for filling surfaces.
		/// </summary>
		public Brush HeaderBrush
		{
			get
			{
				// Falls back only to the parent's HeaderBrush, not to this style's Brush, and is
				// null when no style in the chain sets one.
				if (_headerBrush != null)
				{
					return _headerBrush;
				}
				else if (_next != null)
				{
					return _next.HeaderBrush;
				}

				return null;
			}

			set
			{
				if (_headerBrush != value)
				{
					_headerBrush = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeHeaderBrush()
		{
			return _headerBrush != null;
		}

		private void ResetHeaderBrush()
		{
			HeaderBrush = null;
		}
		
		#endregion

		#region AppearanceImage
		
		/// <summary>
		/// Gets or sets the image.
		/// </summary>
		public Image Image
		{
			get
			{
				// The image resolves through the chain like the other references, but it is not
				// part of the Store string, so Clone, Equals and Restore never carry it.
				if (_image != null)
				{
					return _image;
				}
				else if (_next != null)
				{
					return _next.Image;
				}

				return null;
			}

			set
			{
				if (_image != value)
				{
					_image = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeImage()
		{
			return _image != null;
		}

		private void ResetImage()
		{
			Image = null;
		}
		
		#endregion

		#region AppearanceImageIndex
		
		/// <summary>
		/// Gets or sets an index to an image in the image array.
		/// </summary>
		public int ImageIndex
		{
			get
			{
				// -2 is the only unset marker here. -1 and higher are own values, so a style can
				// set -1 to block an index inherited from its parent; with nothing set in the
				// chain the result is -1.
				if (_imageIndex > -2)
				{
					return _imageIndex;
				}
				else if (_next != null)
				{
					return _next.ImageIndex;
				}

				return -1;
			}

			set
			{
				// There is no range check, so any index is stored. Assigning -2 clears it, which
				// is what ResetImageIndex does.
				if (_imageIndex != value)
				{
					_imageIndex = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeImageIndex()
		{
			return _imageIndex != -2;
		}

		private void ResetImageIndex()
		{
			ImageIndex = -2;
		}
		
		#endregion

		#region AppearanceImageAlignment
		
		/// <summary>
		/// Gets or sets the image alignment.
		/// </summary>
		/// <remarks>
		/// 
		/// Use this property to set the location of an image relative to the location of the text. 
		/// 
		/// </remarks>
		/// <seealso cref="TextAlignment">TextAlignment</seealso>
		public ImageAlignment ImageAlignment
		{
			get
			{
				if (_imageAlignment != ImageAlignment.Unspecified)
				{
					return _imageAlignment;
				}
				else if (_next != null)
				{
					return _next.ImageAlignment;
				}

				// With nothing set in the chain the result is None, whereas TextAlignment ends at
				// Unspecified.
				return ImageAlignment.None;
			}

			set
			{
				if (_imageAlignment != value)
				{
					_imageAlignment = value;
					
					OnChanged(EventArgs.Empty);
				}
			}
		}

		private bool ShouldSerializeImageAlignment()
		{
			return _imageAlignment != ImageAlignment.Unspecified;
		}

		private void ResetImageAlignment()
		{
			ImageAlignment = ImageAlignment.Unspecified;
		}
		
		#endregion

		#endregion

		#region Events

		/// <summary>
		/// Notifies event handlers that the style has changed.
		/// </summary>
		public event EventHandler Changed;
		
		#endregion 
    
		#region Data

		/// <summary>
		/// Parent style used by every getter when this style's own field holds its unset marker;
		/// null ends the chain. Only the constructors and SetCascadeStyle assign it, and Store
		/// never records it.
		/// </summary>
		private Style _next;

		private Font _font;

		private Color _textColor;

		/// <summary>
		/// Body shadow settings, unset at Unspecified, Color.Empty and -1. Restore leaves them
		/// untouched for strings below version 4.
		/// </summary>
		private ShadowStyle _textShadowStyle;
		private Color _textShadowColor;
		private int _textShadowOffset;

		private TextAlignment _textAlignment;
		private int _textLeftMargin;
		private int _textTopMargin;
		private int _textRightMargin;
		private int _textBottomMargin;

        /// <summary>
        /// Per-edge body border fields. The obsolete combined properties read and write them in
        /// pairs, top with left and bottom with right, or all four widths at once.
        /// </summary>
        private Color _borderTopColor;
		private int _borderTopWidth;
        private Color _borderLeftColor;
        private int _borderLeftWidth;
        private Color _borderRightColor;
        private int _borderRightWidth;
        private Color _borderBottomColor;
        private int _borderBottomWidth;

		private Color _lineColor;
		private Color _fillColor;
		private Brush _brush;

		/// <summary>
		/// Header fields mirror the body fields, except that there are no header line or fill
		/// colors.
		/// </summary>
		private Font _headerFont;
		private Color _headerTextColor;
		private ShadowStyle _headerTextShadowStyle;
		private Color _headerTextShadowColor;
		private int _headerTextShadowOffset;
		private TextAlignment _headerTextAlignment;
		private int _headerTextLeftMargin;
		private int _headerTextTopMargin;
		private int _headerTextRightMargin;
		private int _headerTextBottomMargin;
        private Color _headerBorderTopColor;
		private int _headerBorderTopWidth;
        private Color _headerBorderLeftColor;
        private int _headerBorderLeftWidth;
        private Color _headerBorderBottomColor;
        private int _headerBorderBottomWidth;
        private Color _headerBorderRightColor;
        private int _headerBorderRightWidth;
		private Brush _headerBrush;

		/// <summary>
		/// Image settings: _image is never written by Store, and _imageIndex uses -2 rather than -1
		/// for unset.
		/// </summary>
		private Image _image;
		private int _imageIndex;
		private ImageAlignment _imageAlignment;
		#endregion
	}
}
