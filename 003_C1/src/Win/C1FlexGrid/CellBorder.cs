/*
 * Presents a cell style's "Border" attribute as four editable values (style, direction, color and
 * width), decoded from the stored Border object when the wrapper is built. Each property setter
 * ignores an unchanged value and otherwise calls SetBorder. SetBorder builds a fresh Border
 * subclass from all four cached fields and writes it back into the shared Style, so every edit
 * replaces the whole border. The cached fields are decoded here only by GetCellBorder.
 * GridBorderDotted and GridBorderDouble are the two border shapes this mapping adds to the
 * library's own border classes.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.ComponentModel;
using C1.Win.C1FlexGrid.Util.Styles;
using C1.Win.C1FlexGrid.Util;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// Summary description for CellBorder.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class CellBorder
	{
		/// <summary>
		/// Style whose "Border" attribute GetCellBorder reads and SetBorder overwrites; the other
		/// four fields are a decoded copy of that attribute.
		/// </summary>
		internal Style				_style;
		internal BorderStyleEnum	_borderStyle;
		internal BorderDirEnum		_dir;
		internal Color				_color;
		internal int				_width;

		/// <summary>
		/// Initializes a new instance of the <see cref="CellBorder"/> class with the specified style.
		/// </summary>
		/// <param name="style">Underlying <see cref="C1.Win.C1FlexGrid.Util.Styles.Style"/> object.</param>
		internal CellBorder(Style style)
		{
			_style = style;
			// Decodes the current border at construction so the getters report it before any
			// setter runs.
			GetCellBorder();			
		}

		/// <summary>
		/// Specifies the border style.
		/// </summary>
		[DefaultValue(BorderStyleEnum.Flat)]
		[RefreshProperties(RefreshProperties.All)]
		public BorderStyleEnum Style
		{
			get {return _borderStyle;}
			set
			{
				// Returning on an unchanged value avoids rebuilding and rewriting the border; each
				// of the four setters has the same guard.
				if(_borderStyle == value)	return;
				_borderStyle = value;
				SetBorder();
			}
		}

		/// <summary>
		/// Sets borders based on direction, Vertical, Horizontal or Both.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(BorderDirEnum.Both)]
		public BorderDirEnum Direction
		{
			get {return _dir;}
			set
			{
				if(_dir == value)	return;
                _dir = value;
				SetBorder();
			}
		}

		/// <summary>
		/// Border color.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(typeof(Color), "Control")]
		public Color Color
		{
			get {return _color;}
			set
			{
				if(_color == value) return;
				_color = value;
				SetBorder();
			}
		}

		/// <summary>
		/// Border width.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(1)]
		public int Width
		{
			get {return _width;}
			set
			{
				if(_width == value) return;
				_width = value;
				SetBorder();
			}
		}

		/// <summary>
		/// Maps the stored border's concrete type to a BorderStyleEnum, starting from Black and
		/// width 1, which None, Raised, Inset, Groove and Fillet keep; the final Flat branch treats
		/// any other type as a plain Border with a SolidBrush.
		/// </summary>
		internal void GetCellBorder()
		{
			Border b = (Border)_style.GetAttribute("Border");
			_color = Color.Black;
			_width = 1;

			if(b is BorderEmpty)
			{
				_borderStyle = BorderStyleEnum.None;
			}
			else if(b is BorderRaised)
			{
				_borderStyle = BorderStyleEnum.Raised;
			}
			else if(b is BorderInset)
			{
				_borderStyle = BorderStyleEnum.Inset;
			}
			else if(b is BorderGroove)
			{
				_borderStyle = BorderStyleEnum.Groove;
			}
			else if(b is BorderFillet)
			{
				_borderStyle = BorderStyleEnum.Fillet;
			}
			else if(b is GridBorderDotted)
			{
				_borderStyle = BorderStyleEnum.Dotted;
				_color = ((GridBorderDotted)b)._color;
			}
			else if(b is GridBorderDouble)
			{
				_borderStyle = BorderStyleEnum.Double;
				// For Double, color and width come from the inner solid border, and b is replaced
				// by it so the direction test below reads the inner insets too; a missing brush
				// falls back to Black.
				b = ((GridBorderDouble)b)._inner;
				SolidBrush br = (SolidBrush)b._brush;
				_color = (br != null) ? br.Color : Color.Black;
				_width = Math.Max(b._insets.Right, b._insets.Bottom);
			}
			else
			{
				_borderStyle = BorderStyleEnum.Flat;
				_color = ((SolidBrush)b._brush).Color;
				_width = Math.Max(b._insets.Right, b._insets.Bottom);
			}

			// Direction follows which insets are nonzero: right only gives Vertical, bottom only
			// gives Horizontal, and both set or both zero leave Both.
			_dir = BorderDirEnum.Both;
			Margins m = b.GetInsets();
			if(m.Right > 0 && m.Bottom == 0)		_dir = BorderDirEnum.Vertical;
			if(m.Right == 0 && m.Bottom > 0)		_dir = BorderDirEnum.Horizontal;
		}

		internal void SetBorder()
		{
			// Direction zeroes one width: Vertical zeroes w, Horizontal zeroes h. Example: Width 3
			// with Horizontal gives w=3, h=0, nRight=1, nBottom=0.
			int w = _dir == BorderDirEnum.Vertical ? 0 : _width;
			int h = _dir == BorderDirEnum.Horizontal ? 0 : _width;
			// Styles other than Flat and Double take only 0 or 1 per side, so the widths collapse
			// to presence flags here.
			int nRight = w > 0 ? 1 : 0;
			int nBottom = h > 0 ? 1 : 0;

			Border newBorder = null;
			switch(_borderStyle)
			{
				case BorderStyleEnum.None:
					newBorder = new BorderEmpty();
					break;
				case BorderStyleEnum.Flat:
					newBorder = new Border(_color, 0, h, 0, w);
					break;
				case BorderStyleEnum.Raised:
					newBorder = new BorderRaised(nRight, nBottom);
					break;
				case BorderStyleEnum.Inset:
					newBorder = new BorderInset(nRight, nBottom);
					break;
				case BorderStyleEnum.Groove:
					newBorder = new BorderGroove(nRight, nBottom);
					break;
				case BorderStyleEnum.Fillet:
					newBorder = new BorderFillet(nRight, nBottom);
					break;
				case BorderStyleEnum.Double:
					newBorder = new GridBorderDouble(_color,w, h);
					break;
				case BorderStyleEnum.Dotted:
					newBorder = new GridBorderDotted(_color, nRight, nBottom);
					break;
			}
			// Every rebuilt border, including BorderEmpty for None, is handed to the style as the
			// new "Border" attribute.
			_style.SetAttributeIfNeeded("Border", newBorder);
		}
	}	//CellBorder

	/// <summary>
	/// Summary description for GridBorderDotted.
	/// </summary>
	class GridBorderDotted : Border
	{
		internal Color _color;
		/// <summary>
		/// The color is kept in _color, where GetCellBorder reads it back; the insets built from
		/// the two counts mark the sides Render draws.
		/// </summary>
		public GridBorderDotted(Color color, int horz, int vert) : base()
		{
			_color = color;
			_insets = new Margins(0, vert, 0, horz);
			_brush = new SolidBrush(Color.LightGray);
		}

		/// <summary>
		/// Draws a one-pixel line along the bottom edge, the right edge, or both, each only when
		/// its inset is positive.
		/// </summary>
		public override void Render(Graphics g, Rectangle r)
		{
			if(_insets.Bottom > 0)
			{
				g.FillRectangle(_brush, r.X, r.Bottom-1, r.Width, 1);
			}
			if(_insets.Right > 0)
			{
				g.FillRectangle(_brush, r.Right-1, r.Y, 1, r.Height);
			}
		}
	}

	/// <summary>
	/// Summary description for GridBorderDouble.
	/// </summary>
	class GridBorderDouble : BorderCompound
	{
		/// <summary>
		/// Each width becomes a 0/1 flag for the outer empty border, while the inner solid border
		/// gets the color and full widths; GetCellBorder reads color and width back from that inner
		/// border.
		/// </summary>
		public GridBorderDouble(Color color, int horz, int vert)
			: base()
		{
			int h = horz > 0 ? 1 : 0;
			int v = vert > 0 ? 1 : 0;

			_outer = new BorderEmpty(0, v, 0, h);
			AddInner(new Border(color, vert, vert, horz, horz));
		}
	}
}
