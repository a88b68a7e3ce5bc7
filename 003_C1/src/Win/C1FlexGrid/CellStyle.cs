/*
 * Exposes one grid style's attributes as typed properties, reading and writing entries of the
 * shared Style by key; several public names map to other keys (Margins to "Padding", WordWrap to
 * "Wrap", ImageAlign to "AlignImage", ImageSpacing to "Spacing"). Colors are stored as SolidBrush
 * objects, and text alignment is split into separate horizontal and vertical attributes through
 * the _taMap table. The border is reached through a CellBorder built fresh on each access.
 * DefinedElements and Clear work on which attributes the style itself holds, and BuildString and
 * ParseString turn the defined elements into and out of "Tag:value;" text.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.ComponentModel;
using C1.Util.Localization;
using C1.Win.C1FlexGrid.Util.Styles;
using C1.Win.C1FlexGrid.Util;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// Summary description for CellStyle.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[RefreshPropertiesAttribute(RefreshProperties.All)]
	public class CellStyle
	{
		#region Fields
		/// <summary>
		/// Underlying style; every property reads and writes through it, and Equals and GetHashCode
		/// use its identity.
		/// </summary>
		internal Style _style;

		/// <summary>
		/// Initializes a new instance of the <see cref="CellStyle"/> class with the specified style.
		/// </summary>
		/// <param name="style">Underlying <see cref="C1.Win.C1FlexGrid.Util.Styles.Style"/> object.</param>
		internal CellStyle(Style style)
		{
			_style = style;
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Gets or sets the name of this <see cref="CellStyle"/>.
		/// </summary>
		[C1Description("Name", "Style name.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.All)]
		public string Name
		{
			get 
			{ 
				return _style.GetName(); 
			}
			set
			{
				// The name must pass the collection's validity check and be accepted by SetName; a
				// false result from either becomes an ArgumentException, which is how a duplicate
				// name is reported.
				if(!CellStyleCollection.NameIsValid(value) || !_style.SetName(value))
				{
					throw new ArgumentException("Invalid or duplicate style names.");
				}
			}
		}

		/// <summary>
		/// Gets or sets the background color.
		/// </summary>
		[C1Description("BackColor", "Cell background color.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(typeof(Color), "Window")]
		public Color BackColor
		{
			get 
			{ 
				return GetColor("BackColor"); 
			}
			set
			{ 
				SetColor("BackColor", value);
			}
		}

		/// <summary>
		/// Gets or sets the foreground color.
		/// </summary>
		[C1Description("ForeColor", "Cell foreground color.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(typeof(Color), "WindowText")]
		public Color ForeColor
		{
			get 
			{ 
				return GetColor("ForeColor"); 
			}
			set 
			{ 
				SetColor("ForeColor", value); 
			}
		}

		/// <summary>
		/// Gets or sets the font.
		/// </summary>
		[C1Description("Font", "Cell font.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(null)]
		public Font Font
		{
			get 
			{ 
				// Reads the style's attribute table directly rather than through GetAttribute; the
				// as cast gives null when the stored value is not a Font.
				return _style._atts["Font"] as Font;
			}
			set 
			{ 
				_style.SetAttributeIfNeeded("Font", value);
			}
		}
		
		/// <summary>
		/// Gets or sets the spacing between cell content and its edges, in pixels.
		/// </summary>
		[C1Description("Margins", "Gets or sets the spacing between cell content and its edges, in pixels.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(typeof(Margins), "2,2,0,0")]
		public Margins Margins
		{
			get 
			{ 
				// Stored under "Padding", the same key DefinedElements and Clear use for the
				// Margins element.
				return (Margins)_style.GetAttribute("Padding"); 
			}
			set 
			{ 
				_style.SetAttributeIfNeeded("Padding", value);
			}
		}


		/// <summary>
		/// Determines whether text in the cell is wrapped or truncated when 
		/// it is too large to be contained within a single line.
		/// </summary>
		[C1Description("WordWrap", "Allow word wrapping within the cell.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(false)]
		public bool WordWrap
		{
			get 
			{ 
				return (bool)_style.GetAttribute("Wrap"); 
			}
			set 
			{ 
				_style.SetAttributeIfNeeded("Wrap", value);
			}
		}

		/// <summary>
		/// Determines how long strings are trimmed to fit a cell.
		/// </summary>
		[C1Description("Trimming", "Controls how long strings are trimmed to fit the cell.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(StringTrimming.None)]
		public StringTrimming Trimming
		{
			get 
			{ 
				return (StringTrimming)_style.GetAttribute("Trimming"); 
			}
			set 
			{ 
				_style.SetAttributeIfNeeded("Trimming", value);
			}
		}


		/// <summary>
		/// Gets or sets the text alignment in the cell.
		/// </summary>
		[C1Description("TextAlign", "Gets or sets the text alignment in the cell.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(TextAlignEnum.GeneralCenter)]
		public TextAlignEnum TextAlign
		{
			get
			{
				// Alignment is stored as two attributes and recombined by searching _taMap for the
				// entry holding both parts. Example: Far with Bottom returns RightBottom.
				AlignHorzEnum ah = (AlignHorzEnum)_style.GetAttribute("AlignHorz");
				AlignVertEnum av = (AlignVertEnum)_style.GetAttribute("AlignVert");
				for(int i=0; i<_taMap.Length; i++)
					if(_taMap[i]._ah == ah && _taMap[i]._av == av)
						return _taMap[i]._ta;
				// Fallback when the stored pair has no entry in _taMap.
				return TextAlignEnum.GeneralCenter;
			}
			set
			{
				// Writes both halves of the matching entry; a value with no entry in _taMap leaves
				// the style unchanged.
				for(int i=0; i<_taMap.Length; i++)
				{
					if(_taMap[i]._ta == value)
					{
						_style.SetAttributeIfNeeded("AlignHorz", _taMap[i]._ah);
						_style.SetAttributeIfNeeded("AlignVert", _taMap[i]._av);
						return;
					}
				}
			}
		}

		/// <summary>
		/// Determines whether cell text is displayed in 3D or flat. 
		/// </summary>
		[C1Description("TextEffect", "Applies 3D effects to text.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(TextEffectEnum.Flat)]
		public TextEffectEnum TextEffect
		{
			get 
			{ 
				return (TextEffectEnum)_style.GetAttribute("TextEffect"); 
			}
			set 
			{ 
				// The public and library enum types differ, so the value is cast across by its
				// underlying number; ImageAlign does the same with AlignImageEnum.
				_style.SetAttributeIfNeeded("TextEffect", (C1.Win.C1FlexGrid.Util.Styles.TextEffectEnum)value);
			}
		}

		/// <summary>
		/// Gets or sets the image Alignment in the cell.
		/// </summary>
		[C1Description("ImageAlign", "Gets or sets the image alignment in the cell.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(ImageAlignEnum.LeftCenter)]
		public ImageAlignEnum ImageAlign
		{
			get 
			{ 
				return (ImageAlignEnum)_style.GetAttribute("AlignImage"); 
			}
			set
			{ 
				_style.SetAttributeIfNeeded("AlignImage", (AlignImageEnum)value); 
			}
		}

		/// <summary>
		/// Determines the space between images and text in a cell, in pixels.
		/// </summary>
		[C1Description("ImageSpacing", "Space between images and text in a cell, in pixels.")]
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(2)]
		public int ImageSpacing
		{
			get 
			{ 
				return (int)_style.GetAttribute("Spacing"); 
			}
			set 
			{ 
				_style.SetAttributeIfNeeded("Spacing", value);
			}
		}

		/// <summary>
		/// Border drawn around the cell.
		/// </summary>
		[Browsable(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[C1Description("Border", "Border drawn around the cell.")]
		public CellBorder Border
		{
			get 
			{ 
				// Each access decodes the current border into a new CellBorder whose setters write
				// straight back into _style; nothing is cached, so a later read reflects changes
				// made in between.
				return new CellBorder(_style); 
			}
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Gets or sets which flags indicate what elements are defined by this style.
		/// </summary>
		[C1Description("DefinedElements", "Returns flags that indicate which elements are defined by this style.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StyleElementFlags DefinedElements
		{
			get
			{
				// One flag per attribute the style holds; TextAlign is reported when either
				// alignment half is present.
				StyleElementFlags seFlags = 0;
				if(_style.HasAttribute("Font"))			seFlags |= StyleElementFlags.Font;
				if(_style.HasAttribute("BackColor"))	seFlags |= StyleElementFlags.BackColor;
				if(_style.HasAttribute("ForeColor"))	seFlags |= StyleElementFlags.ForeColor;
				if(_style.HasAttribute("Padding"))		seFlags |= StyleElementFlags.Margins;
				if(_style.HasAttribute("Border"))		seFlags |= StyleElementFlags.Border;
				if(_style.HasAttribute("AlignHorz"))	seFlags |= StyleElementFlags.TextAlign;
				if(_style.HasAttribute("AlignVert"))	seFlags |= StyleElementFlags.TextAlign;
				if(_style.HasAttribute("TextEffect"))	seFlags |= StyleElementFlags.TextEffect;
				if(_style.HasAttribute("AlignImage"))	seFlags |= StyleElementFlags.ImageAlign;
				if(_style.HasAttribute("Spacing"))		seFlags |= StyleElementFlags.ImageSpacing;
				if(_style.HasAttribute("Trimming"))		seFlags |= StyleElementFlags.Trimming;
				if(_style.HasAttribute("Wrap"))			seFlags |= StyleElementFlags.WordWrap;
				return seFlags;
			}
			set
			{
				// Clearing the complement removes every element not in value, while elements in
				// value that are not already defined stay undefined, so this setter can only
				// remove. Example: setting Font|BackColor removes all other elements.
				Clear(~value);
			}
		}

		/// <summary>
		/// Clears selected elements from this <see cref="CellStyle"/>.
		/// </summary>
		[C1Description("Style.Clear", "Clears selected elements from this style.")]
		public void Clear(StyleElementFlags flags)
		{
			if((flags & StyleElementFlags.Font) != 0)		_style.RemoveAttribute("Font");
			if((flags & StyleElementFlags.BackColor) != 0)	_style.RemoveAttribute("BackColor");
			if((flags & StyleElementFlags.ForeColor) != 0)	_style.RemoveAttribute("ForeColor");
			if((flags & StyleElementFlags.Margins) != 0)	_style.RemoveAttribute("Padding");
			if((flags & StyleElementFlags.Border) != 0)		_style.RemoveAttribute("Border");
			if((flags & StyleElementFlags.TextEffect) != 0)	_style.RemoveAttribute("TextEffect");
			if((flags & StyleElementFlags.ImageAlign) != 0)	_style.RemoveAttribute("AlignImage");
			if((flags & StyleElementFlags.ImageSpacing) != 0)	_style.RemoveAttribute("Spacing");
			if((flags & StyleElementFlags.Trimming) != 0)	_style.RemoveAttribute("Trimming");
			if((flags & StyleElementFlags.WordWrap) != 0)	_style.RemoveAttribute("Wrap");
			
			// TextAlign owns two attributes, so both are removed together.
			if((flags & StyleElementFlags.TextAlign) != 0)
			{
				_style.RemoveAttribute("AlignHorz");
				_style.RemoveAttribute("AlignVert");
			}
		}

		/// <summary>
		/// Resets the properties of this <see cref="CellStyle"/>.
		/// </summary>
		public void Clear()
		{
			Clear(StyleElementFlags.All);
		}

		/// <summary>
		/// Builds a string containing the code that defines this <see cref="CellStyle"/>.
		/// </summary>
		public string BuildString()
		{
			// Each defined element is appended as "Tag:value;" in a fixed order, with values
			// converted by Types.ToString; undefined elements are left out, so a style with
			// nothing defined gives an empty string.
			string str = "";
			StyleElementFlags seFlags = DefinedElements;
			
			if((seFlags & StyleElementFlags.Font) != 0)
				str += string.Format("Font:{0};", Types.ToString(Font));

			if((seFlags & StyleElementFlags.BackColor) != 0)
				str += string.Format("BackColor:{0};", Types.ToString(BackColor));

			if((seFlags & StyleElementFlags.ForeColor) != 0)
				str += string.Format("ForeColor:{0};", Types.ToString(ForeColor));

			// Written in Left, Right, Top, Bottom order, the same order ParseString passes to the
			// Margins constructor.
			if((seFlags & StyleElementFlags.Margins) != 0)
				str += string.Format("Margins:{0},{1},{2},{3};", Margins.Left, Margins.Right, Margins.Top, Margins.Bottom);

			if((seFlags & StyleElementFlags.TextAlign) != 0)
				str += string.Format("TextAlign:{0};", Types.ToString(TextAlign));

			if((seFlags & StyleElementFlags.TextEffect) != 0)
				str += string.Format("TextEffect:{0};", Types.ToString(TextEffect));

			if((seFlags & StyleElementFlags.ImageAlign) != 0)
				str += string.Format("ImageAlign:{0};", Types.ToString(ImageAlign));

			if((seFlags & StyleElementFlags.ImageSpacing) != 0)
				str += string.Format("ImageSpacing:{0};", Types.ToString(ImageSpacing));

			if((seFlags & StyleElementFlags.Trimming) != 0)
				str += string.Format("Trimming:{0};", Types.ToString(Trimming));

			if((seFlags & StyleElementFlags.WordWrap) != 0)
				str += string.Format("WordWrap:{0};", Types.ToString(WordWrap));

			// Written as style, width, color and direction separated by commas; ParseString splits
			// on those commas.
			if((seFlags & StyleElementFlags.Border) != 0)
			{
				CellBorder cb = Border;
				str += string.Format("Border:{0},{1},{2},{3};", Types.ToString(cb.Style), cb.Width, Types.ToString(cb.Color), Types.ToString(cb.Direction));
			}

			return str;
		}
		
		/// <summary>
		/// Parses a string, treating it as code that defines a <see cref="CellStyle"/>.
		/// </summary>
		public bool ParseString(string str)
		{
			// Each element found is assigned through its property at once, so values take effect
			// as they are parsed; any exception makes the method return false, but elements
			// assigned before it remain in the style.
			try
			{
				string s = GetStyleElement(str, "Font");
				if(s != null)
				{
					Font = (Font)Types.FromString(s, typeof(Font));
				}
				s = GetStyleElement(str, "BackColor");
				if(s != null)
				{
					BackColor = (Color)(Types.FromString(s, typeof(Color)));
				}
				s = GetStyleElement(str, "ForeColor");
				if(s != null)
				{
					ForeColor = (Color)Types.FromString(s, typeof(Color));
				}
				s = GetStyleElement(str, "Margins");
				if(s != null)
				{
					// Only the first four comma parts are used; fewer parts throw and end the
					// parse through the catch below.
					string[] m = s.Split(',');
					Margins = new Margins(int.Parse(m[0]), int.Parse(m[1]), int.Parse(m[2]), int.Parse(m[3]));
				}
				s = GetStyleElement(str, "ImageAlign");
				if(s != null)
				{
					ImageAlign = (ImageAlignEnum)Types.FromString(s, typeof(ImageAlignEnum));
				}
				s = GetStyleElement(str, "ImageSpacing");
				if(s != null)
				{
					ImageSpacing = (int)Types.FromString(s, typeof(int));
				}
				s = GetStyleElement(str, "TextEffect");
				if(s != null)
				{
					TextEffect = (TextEffectEnum)Types.FromString(s, typeof(TextEffectEnum));
				}
				s = GetStyleElement(str, "TextAlign");
				if(s != null)
				{
					TextAlign = (TextAlignEnum)Types.FromString(s, typeof(TextAlignEnum));
				}
				s = GetStyleElement(str, "Trimming");
				if(s != null)
				{
					Trimming = (StringTrimming)Types.FromString(s, typeof(StringTrimming));
				}
				// GetStyleElement searches for plain substrings, so the "Wrap:" tag also matches
				// inside the "WordWrap:" text that BuildString writes.
				s = GetStyleElement(str, "Wrap");
				if(s != null)
				{
					WordWrap = (bool)Types.FromString(s, typeof(bool));
				}
				s = GetStyleElement(str, "Border");
				if(s != null)
				{
					// Color text may contain commas: with four parts the color is part 2, with six
					// it is parts 2 to 4 joined back with commas, and direction is always the last
					// part. Example: "Flat,2,10,20,30,Both" gives color text "10,20,30".
					string[] strs = s.Split(',');
					string ss = "";
					if(strs.Length == 4)
						ss = strs[2];
					if(strs.Length == 6)
						ss = strs[2] + "," + strs[3] + "," + strs[4];
					// Each of the four setters below rebuilds and writes the border immediately,
					// so the style passes through intermediate borders in this order.
					CellBorder cb = Border;
					cb.Style = (BorderStyleEnum)Types.FromString(strs[0], typeof(BorderStyleEnum));
					cb.Width = (int)Types.FromString(strs[1], typeof(int));
					cb.Color = (Color)Types.FromString(ss, typeof(Color));
					cb.Direction = (BorderDirEnum)Types.FromString(strs[strs.Length-1], typeof(BorderDirEnum));
				}
				return true;
			}
			catch(Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Returns the text between "tag:" and the next semicolon, or null when either is missing;
		/// the first occurrence of the tag wins, even inside a longer tag name.
		/// </summary>
		internal string GetStyleElement(string str, string tag)
		{
			int i = str.IndexOf(tag+":");
			if(i < 0) return null;
			// i now points at the colon, so the value starts at i+1. Example: "Font:Arial;" with
			// tag "Font" gives i=4, j=10 and Substring(5, 5), which is "Arial".
			i += tag.Length;
			int j = str.IndexOf(";", i);
			if(j < 0) return null;
			return str.Substring(i + 1, j-i-1);
		}

		public override bool Equals(object o)
		{
			CellStyle cs = o as CellStyle;
			// Equality is identity of the wrapped Style, not a comparison of attribute values, so
			// separate wrappers of one style are equal; GetHashCode hashes that same object to
			// match.
			return cs != null && (Object)cs._style == _style;
		}

		public override int GetHashCode()
		{
			return _style.GetHashCode();
		}
		#endregion

		#region Internal Code
		/// <summary>
		/// Maps the stored horizontal alignment to an editor alignment; General depends on the text
		/// s, putting numeric text on the right and other text on the left.
		/// </summary>
		internal HorizontalAlignment GetEditorAlign(string s)
		{
			switch((AlignHorzEnum)_style.GetAttribute("AlignHorz"))
			{
				case AlignHorzEnum.Near:	return HorizontalAlignment.Left;
				case AlignHorzEnum.Far:		return HorizontalAlignment.Right;
				case AlignHorzEnum.Center:	return HorizontalAlignment.Center;
				case AlignHorzEnum.General:
					if(!Types.IsNumeric(s))	return HorizontalAlignment.Left;
					else					return HorizontalAlignment.Right;
			}
			// Any alignment not handled above falls back to Left.
			return HorizontalAlignment.Left;
		}

		internal Rectangle GetContentRectangle(Rectangle rc)
		{
			return _style.GetContentRectangle(rc); 
		}

		internal Brush BackColorBrush
		{
			get
			{
				// Null when the stored BackColor attribute is not a Brush.
				return _style.GetAttribute("BackColor") as Brush;
			}
		}

		internal Brush BorderBrush
		{
			get
			{
				Border b = (Border)_style.GetAttribute("Border");
				return b._brush;
			}
		}

		private Color GetColor(string sAtt)
		{
			object o = _style.GetAttribute(sAtt);
			// Colors are stored as SolidBrush, so the cast throws if the attribute holds any other
			// brush type.
			return ((SolidBrush)o).Color;
		}

		private void SetColor(string sAtt, Color newColor)
		{
			// An unchanged color skips creating a new brush; otherwise a new SolidBrush replaces
			// the stored one.
			if(newColor == GetColor(sAtt)) return;
			_style.SetAttributeIfNeeded(sAtt, new SolidBrush(newColor));
		}
		#endregion

		#region Private Methods and Data
		/// <summary>
		/// Twelve entries, one for each pair of the four horizontal and three vertical alignments;
		/// the TextAlign getter and setter scan it linearly in opposite directions of the mapping.
		/// </summary>
		static private TextAlignMap[] _taMap = new TextAlignMap[]{
			new TextAlignMap(TextAlignEnum.LeftTop,			AlignHorzEnum.Near, AlignVertEnum.Top),
			new TextAlignMap(TextAlignEnum.LeftCenter,		AlignHorzEnum.Near, AlignVertEnum.Center),
			new TextAlignMap(TextAlignEnum.LeftBottom,		AlignHorzEnum.Near, AlignVertEnum.Bottom),
			new TextAlignMap(TextAlignEnum.CenterTop,		AlignHorzEnum.Center,AlignVertEnum.Top),
			new TextAlignMap(TextAlignEnum.CenterCenter,	AlignHorzEnum.Center,AlignVertEnum.Center),
			new TextAlignMap(TextAlignEnum.CenterBottom,	AlignHorzEnum.Center,AlignVertEnum.Bottom),
			new TextAlignMap(TextAlignEnum.RightTop,		AlignHorzEnum.Far,	AlignVertEnum.Top),
			new TextAlignMap(TextAlignEnum.RightCenter,		AlignHorzEnum.Far,	AlignVertEnum.Center),
			new TextAlignMap(TextAlignEnum.RightBottom,		AlignHorzEnum.Far,	AlignVertEnum.Bottom),
			new TextAlignMap(TextAlignEnum.GeneralTop,		AlignHorzEnum.General,AlignVertEnum.Top),
			new TextAlignMap(TextAlignEnum.GeneralCenter,	AlignHorzEnum.General,AlignVertEnum.Center),
			new TextAlignMap(TextAlignEnum.GeneralBottom,	AlignHorzEnum.General,AlignVertEnum.Bottom)
			};

		/// <summary>
		/// One row of _taMap, linking a public TextAlignEnum to its horizontal and vertical parts.
		/// </summary>
		private struct TextAlignMap
		{
			internal TextAlignEnum		_ta;
			internal AlignHorzEnum		_ah;
			internal AlignVertEnum		_av;

			internal TextAlignMap(TextAlignEnum ta, AlignHorzEnum ah, AlignVertEnum av)
			{
				_ta = ta;
				_ah = ah;
				_av = av;
			}
		}
		#endregion
	}
}
