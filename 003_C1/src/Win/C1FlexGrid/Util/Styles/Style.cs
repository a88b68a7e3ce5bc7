using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid.Util.Styles
{
	internal enum AlignHorzEnum { General, Near, Center, Far }
	internal enum AlignVertEnum { Top, Center, Bottom }
	/// <summary>Image position; numerically equal to the grid's ImageAlignEnum.</summary>
	internal enum AlignImageEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom }
	/// <summary>Text effect; numerically equal to the grid's TextEffectEnum.</summary>
	internal enum TextEffectEnum { Flat, Raised, Inset }
	/// <summary>Parts of a cell to render; numerically equal to the grid's DrawCellFlags.</summary>
	[Flags]
	internal enum RenderFlags { Background = 1, Border = 2, Content = 4, All = Background | Border | Content }

	/// <summary>
	/// A set of named styles; tells its listener when any of them changes.
	/// </summary>
	internal class StyleContext
	{
		internal ArrayList _styles = new ArrayList();
		internal event EventHandler Changed;

		public Style AddStyle(string name)
		{
			Style s = new Style(this, name);
			_styles.Add(s);
			return s;
		}
		internal Style Find(string name)
		{
			foreach (Style s in _styles)
				if (s._name == name)
					return s;
			return null;
		}
		internal void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// A style: attributes of its own, the rest inherited from its parent (and at the root from
	/// the built-in defaults); measures and renders text and images with them.
	/// </summary>
	internal class Style
	{
		internal Hashtable _atts = new Hashtable();
		internal StyleContext _context;
		internal string _name;
		internal Style _parent;

		static Hashtable _defaults;

		internal Style(StyleContext context, string name)
		{
			_context = context;
			_name = name;
		}

		static Hashtable Defaults
		{
			get
			{
				if (_defaults == null)
				{
					Hashtable d = new Hashtable();
					d["BackColor"] = new SolidBrush(SystemColors.Window);
					d["ForeColor"] = new SolidBrush(SystemColors.WindowText);
					d["Font"] = Control.DefaultFont;
					d["Padding"] = new Margins(2, 2, 0, 0);
					d["Wrap"] = false;
					d["Trimming"] = StringTrimming.None;
					d["AlignHorz"] = AlignHorzEnum.General;
					d["AlignVert"] = AlignVertEnum.Center;
					d["AlignImage"] = AlignImageEnum.LeftCenter;
					d["TextEffect"] = TextEffectEnum.Flat;
					d["Spacing"] = 2;
					d["Border"] = new BorderEmpty();
					d["Opaque"] = true;
					_defaults = d;
				}
				return _defaults;
			}
		}

		#region attributes
		public object GetAttribute(string name)
		{
			for (Style s = this; s != null; s = s._parent)
			{
				object o = s._atts[name];
				if (o != null)
					return o;
			}
			return Defaults[name];
		}
		public void SetAttribute(string name, object value)
		{
			if (value == null)
				_atts.Remove(name);
			else
				_atts[name] = value;
			_context.OnChanged();
		}
		/// <summary>
		/// Sets the attribute only where it differs from what the style would inherit; a value
		/// equal to the inherited one (or null) removes the style's own setting.
		/// </summary>
		public void SetAttributeIfNeeded(string name, object value)
		{
			object inherited = _parent != null ? _parent.GetAttribute(name) : Defaults[name];
			if (value == null || Same(value, inherited))
			{
				if (!_atts.ContainsKey(name)) return;
				_atts.Remove(name);
				_context.OnChanged();
				return;
			}
			if (Same(value, _atts[name])) return;
			SetAttribute(name, value);
		}
		// equal values; colours are held as brushes, equal by their colour
		static bool Same(object a, object b)
		{
			if (a is SolidBrush && b is SolidBrush)
				return ((SolidBrush)a).Color == ((SolidBrush)b).Color;
			return a.Equals(b);
		}
		public bool HasAttribute(string name)
		{
			return _atts.ContainsKey(name);
		}
		public void RemoveAttribute(string name)
		{
			if (!_atts.ContainsKey(name)) return;
			_atts.Remove(name);
			_context.OnChanged();
		}
		public string GetName()
		{
			return _name;
		}
		/// <summary>Renames the style; false if another style of the context has that name.</summary>
		public bool SetName(string name)
		{
			Style other = _context.Find(name);
			if (other != null && other != this) return false;
			_name = name;
			return true;
		}
		/// <summary>
		/// Sets the style this one inherits from (a parent that would make a loop is refused);
		/// notify tells the context's listener. Returns this style.
		/// </summary>
		public Style SetParent(Style parent, bool notify)
		{
			for (Style s = parent; s != null; s = s._parent)
				if (s == this) return this;
			_parent = parent;
			if (notify) _context.OnChanged();
			return this;
		}
		#endregion

		#region geometry
		Border GetBorder() { return (Border)GetAttribute("Border"); }
		Margins GetPadding() { return (Margins)GetAttribute("Padding"); }

		/// <summary>The rectangle inside the border and the padding.</summary>
		public Rectangle GetContentRectangle(Rectangle rc)
		{
			Margins b = GetBorder().GetInsets();
			Margins p = GetPadding();
			rc.X += b.Left + p.Left;
			rc.Y += b.Top + p.Top;
			rc.Width -= b.Left + b.Right + p.Left + p.Right;
			rc.Height -= b.Top + b.Bottom + p.Top + p.Bottom;
			if (rc.Width < 0) rc.Width = 0;
			if (rc.Height < 0) rc.Height = 0;
			return rc;
		}
		/// <summary>Where the image goes in a cell rectangle, by AlignImage.</summary>
		public Rectangle GetImageRectangle(Rectangle rc, Image img)
		{
			rc = GetContentRectangle(rc);
			if (img == null) return new Rectangle(rc.X, rc.Y, 0, 0);
			int a = (int)GetAttribute("AlignImage");
			int w = Math.Min(img.Width, rc.Width), h = Math.Min(img.Height, rc.Height);
			int x = rc.X + (a / 3 == 0 ? 0 : a / 3 == 1 ? (rc.Width - w) / 2 : rc.Width - w);
			int y = rc.Y + (a % 3 == 0 ? 0 : a % 3 == 1 ? (rc.Height - h) / 2 : rc.Height - h);
			return new Rectangle(x, y, w, h);
		}
		/// <summary>The text's part of a cell rectangle: the content less the image and spacing beside it.</summary>
		public Rectangle GetTextRectangle(Rectangle rc, Image img)
		{
			rc = GetContentRectangle(rc);
			if (img == null) return rc;
			int a = (int)GetAttribute("AlignImage");
			int w = img.Width + (int)GetAttribute("Spacing");
			if (a / 3 == 0) { rc.X += w; rc.Width -= w; }
			else if (a / 3 == 2) rc.Width -= w;
			if (rc.Width < 0) rc.Width = 0;
			return rc;
		}
		StringFormat GetStringFormat(string text)
		{
			StringFormat sf = new StringFormat();
			switch ((AlignHorzEnum)GetAttribute("AlignHorz"))
			{
				case AlignHorzEnum.Near: sf.Alignment = StringAlignment.Near; break;
				case AlignHorzEnum.Center: sf.Alignment = StringAlignment.Center; break;
				case AlignHorzEnum.Far: sf.Alignment = StringAlignment.Far; break;
				default: sf.Alignment = Types.IsNumeric(text) ? StringAlignment.Far : StringAlignment.Near; break;
			}
			switch ((AlignVertEnum)GetAttribute("AlignVert"))
			{
				case AlignVertEnum.Top: sf.LineAlignment = StringAlignment.Near; break;
				case AlignVertEnum.Center: sf.LineAlignment = StringAlignment.Center; break;
				default: sf.LineAlignment = StringAlignment.Far; break;
			}
			if (!(bool)GetAttribute("Wrap"))
				sf.FormatFlags |= StringFormatFlags.NoWrap;
			sf.Trimming = (StringTrimming)GetAttribute("Trimming");
			return sf;
		}
		#endregion

		#region measure
		/// <summary>Width needed to show the text and image on one line, with border and padding.</summary>
		public int GetWidth(Graphics g, string text, Image img)
		{
			int w = 0;
			if (text != null && text.Length > 0)
				w = (int)Math.Ceiling(g.MeasureString(text, (Font)GetAttribute("Font")).Width);
			if (img != null)
				w += img.Width + (w > 0 ? (int)GetAttribute("Spacing") : 0);
			Margins b = GetBorder().GetInsets();
			Margins p = GetPadding();
			return w + b.Left + b.Right + p.Left + p.Right;
		}
		/// <summary>Height needed in a cell of the given width (wrapped text grows it).</summary>
		public int GetHeight(Graphics g, int width, string text, Image img)
		{
			int h = 0;
			if (text != null && text.Length > 0)
			{
				Rectangle rc = GetTextRectangle(new Rectangle(0, 0, width, 0), img);
				Font f = (Font)GetAttribute("Font");
				SizeF sz = (bool)GetAttribute("Wrap") && rc.Width > 0
					? g.MeasureString(text, f, rc.Width) : g.MeasureString(text, f);
				h = (int)Math.Ceiling(sz.Height);
			}
			if (img != null && img.Height > h)
				h = img.Height;
			Margins b = GetBorder().GetInsets();
			Margins p = GetPadding();
			return h + b.Top + b.Bottom + p.Top + p.Bottom;
		}
		#endregion

		#region render
		public void Render(Graphics g, Rectangle rc, Image img)
		{
			Render(g, rc, null, img, RenderFlags.All);
		}
		public void Render(Graphics g, Rectangle rc, string text)
		{
			Render(g, rc, text, null, RenderFlags.All);
		}
		/// <summary>Paints the background (when opaque), the border, then the image and the text.</summary>
		public void Render(Graphics g, Rectangle rc, string text, Image img, RenderFlags flags)
		{
			if ((flags & RenderFlags.Background) != 0 && (bool)GetAttribute("Opaque"))
				g.FillRectangle((Brush)GetAttribute("BackColor"), rc);
			if ((flags & RenderFlags.Border) != 0)
				GetBorder().Render(g, rc);
			if ((flags & RenderFlags.Content) == 0)
				return;
			if (img != null)
			{
				Rectangle ri = GetImageRectangle(rc, img);
				if (ri.Width > 0 && ri.Height > 0)
					g.DrawImage(img, ri, 0, 0, ri.Width, ri.Height, GraphicsUnit.Pixel);
			}
			if (text == null || text.Length == 0)
				return;
			Rectangle rt = GetTextRectangle(rc, img);
			if (rt.Width <= 0 || rt.Height <= 0)
				return;
			Font font = (Font)GetAttribute("Font");
			using (StringFormat sf = GetStringFormat(text))
			{
				switch ((TextEffectEnum)GetAttribute("TextEffect"))
				{
					case TextEffectEnum.Raised:
						g.DrawString(text, font, SystemBrushes.ControlLightLight, new RectangleF(rt.X - 1, rt.Y - 1, rt.Width, rt.Height), sf);
						break;
					case TextEffectEnum.Inset:
						g.DrawString(text, font, SystemBrushes.ControlLightLight, new RectangleF(rt.X + 1, rt.Y + 1, rt.Width, rt.Height), sf);
						break;
				}
				g.DrawString(text, font, (Brush)GetAttribute("ForeColor"), rt, sf);
			}
		}
		#endregion
	}
}
