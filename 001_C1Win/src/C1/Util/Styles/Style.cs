using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Util.Styles.Borders;

namespace C1.Util.Styles
{
	/// <summary>Hatch pattern of a background; the values past None are those of System.Drawing's HatchStyle.</summary>
	public enum HatchStyleEnum
	{
		None = -1, Horizontal = 0, Vertical = 1, ForwardDiagonal = 2, BackwardDiagonal = 3, Cross = 4, DiagonalCross = 5
	}

	/// <summary>Tells which style changed and which attribute (null: several).</summary>
	public class StyleEventArgs : EventArgs
	{
		public readonly Style Style;
		public readonly object Attribute;
		public StyleEventArgs(Style style, object attribute) { Style = style; Attribute = attribute; }
	}

	/// <summary>The value of the Border attribute.</summary>
	internal sealed class BorderSpec
	{
		internal readonly BorderStyleEnum Style;
		internal readonly Color Color;
		internal readonly int Thickness;
		internal BorderSpec(BorderStyleEnum style, Color color, int thickness) { Style = style; Color = color; Thickness = thickness; }
	}

	/// <summary>
	/// A named set of style attributes held in a StyleContext. An attribute the style does not set
	/// is taken from its parent, up to the context's defaults. A change raises StyleChanged on the
	/// style and on every style that inherits that attribute from it.
	/// </summary>
	public class Style
	{
		internal string m_Name;
		StyleContext m_context;
		Style m_parent;
		readonly Hashtable m_attrs = new Hashtable();
		const int TextPadding = 1;

		public event StyleEventHandler StyleChanged;

		internal Style(StyleContext context, string name, Style parent)
		{
			m_context = context; m_Name = name; m_parent = parent;
		}

		public string GetName() { return m_Name; }
		public StyleContext GetContext() { return m_context; }
		public Style GetParent() { return m_parent; }

		public void SetParent(Style parent, bool notify)
		{
			for (Style p = parent; p != null; p = p.m_parent)
				if (p == this) throw new ArgumentException("A style cannot inherit from itself");
			m_parent = parent;
			if (notify) OnChanged(null);
		}

		public object GetAttribute(StyleAttributesEnum attr)
		{
			for (Style s = this; s != null; s = s.m_parent)
				if (s.m_attrs.ContainsKey(attr)) return s.m_attrs[attr];
			return StyleContext.Default(attr);
		}

		public bool HasAttribute(StyleAttributesEnum attr) { return m_attrs.ContainsKey(attr); }
		public int HasAttributes() { return m_attrs.Count; }

		public void SetAttribute(StyleAttributesEnum attr, object value)
		{
			m_attrs[attr] = value;
			OnChanged(attr);
		}

		public void RemoveAttribute(StyleAttributesEnum attr)
		{
			if (!m_attrs.ContainsKey(attr)) return;
			m_attrs.Remove(attr);
			OnChanged(attr);
		}

		public void Clear()
		{
			if (m_attrs.Count == 0) return;
			m_attrs.Clear();
			OnChanged(null);
		}

		public void ClearQuietly() { m_attrs.Clear(); }

		/// <summary>Copies the attributes this style sets itself into another style.</summary>
		public void ApplySpecializedAttributes(Style target)
		{
			foreach (DictionaryEntry de in m_attrs) target.m_attrs[de.Key] = de.Value;
			target.OnChanged(null);
		}

		void OnChanged(object attr)
		{
			if (StyleChanged != null) StyleChanged(this, new StyleEventArgs(this, attr));
			if (m_context == null) return;
			foreach (Style s in m_context.Styles())
				if (s.m_parent == this && (attr == null || !s.m_attrs.ContainsKey(attr)))
					s.OnChanged(attr);
		}

		#region attribute helpers
		Color BackColor { get { return ((SolidBrush)GetAttribute(StyleAttributesEnum.BackColor)).Color; } }
		Color ForeColor { get { return ((SolidBrush)GetAttribute(StyleAttributesEnum.ForeColor)).Color; } }
		Font Font { get { return (Font)GetAttribute(StyleAttributesEnum.Font); } }
		RotationEnum Rotation { get { return (RotationEnum)GetAttribute(StyleAttributesEnum.Rotation); } }
		bool Vertical { get { RotationEnum r = Rotation; return r == RotationEnum.Rotate90 || r == RotationEnum.Rotate270; } }
		internal BorderSpec Border { get { return (BorderSpec)GetAttribute(StyleAttributesEnum.Border); } }
		int BorderWidth
		{
			get
			{
				BorderSpec b = Border;
				switch (b.Style)
				{
					case BorderStyleEnum.NotSet: case BorderStyleEnum.None: return 0;
					case BorderStyleEnum.Solid: case BorderStyleEnum.Dashed: case BorderStyleEnum.Empty: return Math.Max(b.Thickness, 0);
					default: return Math.Max(b.Thickness, 2);
				}
			}
		}
		int Inset { get { return BorderWidth + TextPadding; } }

		StringFormat Format(string str)
		{
			StringFormat sf = new StringFormat();
			if (!(bool)GetAttribute(StyleAttributesEnum.Wrap)) sf.FormatFlags |= StringFormatFlags.NoWrap;
			switch (GetGeneralAlignment(str))
			{
				case AlignHorzEnum.Center: sf.Alignment = StringAlignment.Center; break;
				case AlignHorzEnum.Far: sf.Alignment = StringAlignment.Far; break;
				default: sf.Alignment = StringAlignment.Near; break;
			}
			switch ((AlignVertEnum)GetAttribute(StyleAttributesEnum.AlignVert))
			{
				case AlignVertEnum.Top: sf.LineAlignment = StringAlignment.Near; break;
				case AlignVertEnum.Bottom: sf.LineAlignment = StringAlignment.Far; break;
				default: sf.LineAlignment = StringAlignment.Center; break;
			}
			return sf;
		}
		#endregion

		#region measuring
		/// <summary>General alignment answers Far for numbers and Near for other text.</summary>
		public AlignHorzEnum GetGeneralAlignment(string str)
		{
			AlignHorzEnum a = (AlignHorzEnum)GetAttribute(StyleAttributesEnum.AlignHorz);
			if (a != AlignHorzEnum.General) return a;
			double d;
			return (str != null && double.TryParse(str, out d)) ? AlignHorzEnum.Far : AlignHorzEnum.Near;
		}

		/// <summary>Size of the text and image alone; a zero dimension of sz is computed, a given one kept.</summary>
		public SizeF GetContentSize(Graphics g, SizeF sz, string str, Image img)
		{
			bool vert = Vertical;
			float along = vert ? sz.Height : sz.Width;
			SizeF t = SizeF.Empty;
			if (str != null && str.Length > 0)
			{
				using (StringFormat sf = Format(str))
					t = along > 0 ? g.MeasureString(str, Font, new SizeF(along, 100000f), sf) : g.MeasureString(str, Font, new PointF(0, 0), sf);
				t = new SizeF((float)Math.Ceiling(t.Width), (float)Math.Ceiling(t.Height));
				if (vert) t = new SizeF(t.Height, t.Width);
			}
			if (img != null && (AlignImageEnum)GetAttribute(StyleAttributesEnum.AlignImage) != AlignImageEnum.Hide)
				t = new SizeF(t.Width + img.Width, Math.Max(t.Height, img.Height));
			return new SizeF(sz.Width > 0 ? sz.Width : t.Width, sz.Height > 0 ? sz.Height : t.Height);
		}

		/// <summary>Size of the whole box: content, padding and border.</summary>
		public SizeF GetSize(Graphics g, SizeF sz, string str, Image img)
		{
			int d = 2 * Inset;
			SizeF inner = new SizeF(sz.Width > 0 ? Math.Max(sz.Width - d, 1) : 0, sz.Height > 0 ? Math.Max(sz.Height - d, 1) : 0);
			SizeF c = GetContentSize(g, inner, str, img);
			return new SizeF(sz.Width > 0 ? sz.Width : c.Width + d, sz.Height > 0 ? sz.Height : c.Height + d);
		}

		public int GetWidth(Graphics g, int height, string str, Image img) { return (int)Math.Ceiling(GetSize(g, new SizeF(0, height), str, img).Width); }
		public int GetHeight(Graphics g, int width, string str, Image img) { return (int)Math.Ceiling(GetSize(g, new SizeF(width, 0), str, img).Height); }
		public int GetContentWidth(Graphics g, int height, string str, Image img) { return (int)Math.Ceiling(GetContentSize(g, new SizeF(0, height), str, img).Width); }
		public int GetContentHeight(Graphics g, int width, string str, Image img) { return (int)Math.Ceiling(GetContentSize(g, new SizeF(width, 0), str, img).Height); }

		/// <summary>The rectangle left for the content inside border and padding.</summary>
		public Rectangle GetInnermostRect(Rectangle r)
		{
			int d = Inset;
			return new Rectangle(r.X + d, r.Y + d, Math.Max(r.Width - 2 * d, 0), Math.Max(r.Height - 2 * d, 0));
		}
		#endregion

		#region rendering
		/// <summary>Draws background, border and content into r.</summary>
		public void Render(Graphics g, Rectangle r, string str, Image img)
		{
			if (r.Width <= 0 || r.Height <= 0) return;
			if ((bool)GetAttribute(StyleAttributesEnum.Opaque))
				using (Brush b = CreateBackBrush(r)) g.FillRectangle(b, r);
			RenderBorder(g, r);
			RenderContent(g, GetInnermostRect(r), str, img);
		}

		internal Brush CreateBackBrush(Rectangle r)
		{
			Color c1 = BackColor, c2 = (Color)GetAttribute(StyleAttributesEnum.BackColor2);
			GradientStyleEnum gs = (GradientStyleEnum)GetAttribute(StyleAttributesEnum.GradientStyle);
			HatchStyleEnum hs = (HatchStyleEnum)GetAttribute(StyleAttributesEnum.HatchStyle);
			if (gs != GradientStyleEnum.None && !c2.IsEmpty && r.Width > 0 && r.Height > 0)
			{
				switch (gs)
				{
					case GradientStyleEnum.Radial:
					case GradientStyleEnum.FromCenter:
						GraphicsPath p = new GraphicsPath();
						if (gs == GradientStyleEnum.Radial) p.AddEllipse(r); else p.AddRectangle(r);
						PathGradientBrush pb = new PathGradientBrush(p);
						pb.CenterColor = c2;
						pb.SurroundColors = new Color[] { c1 };
						return pb;
				}
				float angle = 0;
				bool center = false;
				switch (gs)
				{
					case GradientStyleEnum.HorizontalCenter: center = true; break;
					case GradientStyleEnum.Vertical: angle = 90; break;
					case GradientStyleEnum.VerticalCenter: angle = 90; center = true; break;
					case GradientStyleEnum.Diagonal: angle = 45; break;
					case GradientStyleEnum.DiagonalCenter: angle = 45; center = true; break;
					case GradientStyleEnum.DiagonalBack: angle = 135; break;
					case GradientStyleEnum.DiagonalBackCenter: angle = 135; center = true; break;
				}
				LinearGradientBrush lb = new LinearGradientBrush(r, c1, c2, angle);
				if (center) lb.SetBlendTriangularShape(0.5f);
				return lb;
			}
			if (hs != HatchStyleEnum.None)
				return new HatchBrush((HatchStyle)hs, c2.IsEmpty ? ForeColor : c2, c1);
			return new SolidBrush(c1);
		}

		internal void RenderBorder(Graphics g, Rectangle r)
		{
			BorderSpec b = Border;
			int w = BorderWidth;
			if (w <= 0 || b.Style == BorderStyleEnum.Empty) return;
			switch (b.Style)
			{
				case BorderStyleEnum.Solid:
				case BorderStyleEnum.Dashed:
					using (Pen p = new Pen(b.Color, w))
					{
						p.Alignment = PenAlignment.Inset;
						if (b.Style == BorderStyleEnum.Dashed) p.DashStyle = DashStyle.Dash;
						g.DrawRectangle(p, r.X + w / 2, r.Y + w / 2, r.Width - w, r.Height - w);
					}
					break;
				case BorderStyleEnum.Double:
					using (Pen p = new Pen(b.Color))
					{
						g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1);
						g.DrawRectangle(p, r.X + w - 1, r.Y + w - 1, r.Width - 2 * w + 1, r.Height - 2 * w + 1);
					}
					break;
				default:
					bool raised = b.Style == BorderStyleEnum.Raised || b.Style == BorderStyleEnum.RaisedBevel || b.Style == BorderStyleEnum.Fillet;
					Color bc = b.Color.A != 0 ? b.Color : BackColor.A != 0 ? BackColor : SystemColors.Control;
					Color lt = ControlLight(bc), dk = ControlDark(bc);
					Color tl = raised ? lt : dk, br = raised ? dk : lt;
					int n = (b.Style == BorderStyleEnum.Groove || b.Style == BorderStyleEnum.Fillet) ? w / 2 : w;
					for (int i = 0; i < w; i++)
					{
						bool outer = i < n;
						using (Pen p1 = new Pen(outer ? tl : br)) using (Pen p2 = new Pen(outer ? br : tl))
						{
							g.DrawLine(p1, r.Left + i, r.Bottom - 1 - i, r.Left + i, r.Top + i);
							g.DrawLine(p1, r.Left + i, r.Top + i, r.Right - 1 - i, r.Top + i);
							g.DrawLine(p2, r.Right - 1 - i, r.Top + i, r.Right - 1 - i, r.Bottom - 1 - i);
							g.DrawLine(p2, r.Right - 1 - i, r.Bottom - 1 - i, r.Left + i, r.Bottom - 1 - i);
						}
					}
					break;
			}
		}

		static Color ControlLight(Color c) { return Color.FromArgb(c.A, (c.R + 255) / 2, (c.G + 255) / 2, (c.B + 255) / 2); }
		static Color ControlDark(Color c) { return Color.FromArgb(c.A, c.R / 2, c.G / 2, c.B / 2); }

		/// <summary>Draws the text and image into r (no background, no border).</summary>
		public void RenderContent(Graphics g, Rectangle r, string str, Image img)
		{
			if (r.Width <= 0 || r.Height <= 0) return;
			if (img != null && (AlignImageEnum)GetAttribute(StyleAttributesEnum.AlignImage) != AlignImageEnum.Hide)
			{
				g.DrawImage(img, r.X, r.Y + (r.Height - img.Height) / 2, img.Width, img.Height);
				r = new Rectangle(r.X + img.Width, r.Y, Math.Max(r.Width - img.Width, 0), r.Height);
			}
			if (str == null || str.Length == 0) return;
			using (StringFormat sf = Format(str))
			using (Brush fb = new SolidBrush(ForeColor))
			{
				RotationEnum rot = Rotation;
				if (rot == RotationEnum.Rotate0) { g.DrawString(str, Font, fb, r, sf); return; }
				GraphicsState st = g.Save();
				g.TranslateTransform(r.X + r.Width / 2f, r.Y + r.Height / 2f);
				g.RotateTransform(rot == RotationEnum.Rotate90 ? 90 : rot == RotationEnum.Rotate180 ? 180 : 270);
				bool vert = Vertical;
				float w = vert ? r.Height : r.Width, h = vert ? r.Width : r.Height;
				g.DrawString(str, Font, fb, new RectangleF(-w / 2, -h / 2, w, h), sf);
				g.Restore(st);
			}
		}
		#endregion
	}

	/// <summary>The styles of one control, by name, with the defaults every root style inherits.</summary>
	public class StyleContext
	{
		readonly Hashtable m_styles = new Hashtable();
		readonly ArrayList m_order = new ArrayList();
		int m_unnamed;

		static readonly SolidBrush DefaultBack = new SolidBrush(SystemColors.Control), DefaultFore = new SolidBrush(SystemColors.ControlText);

		internal static object Default(StyleAttributesEnum attr)
		{
			switch (attr)
			{
				case StyleAttributesEnum.BackColor: return DefaultBack;
				case StyleAttributesEnum.ForeColor: return DefaultFore;
				case StyleAttributesEnum.Opaque: return false;
				case StyleAttributesEnum.Font: return System.Windows.Forms.Control.DefaultFont;
				case StyleAttributesEnum.Trimming: return StringTrimming.None;
				case StyleAttributesEnum.Wrap: return true;
				case StyleAttributesEnum.Border: return new BorderSpec(BorderStyleEnum.None, Color.Transparent, 1);
				case StyleAttributesEnum.AlignHorz: return AlignHorzEnum.General;
				case StyleAttributesEnum.AlignVert: return AlignVertEnum.Center;
				case StyleAttributesEnum.AlignImage: return AlignImageEnum.Hide;
				case StyleAttributesEnum.Rotation: return RotationEnum.Rotate0;
				case StyleAttributesEnum.BackColor2: return Color.Empty;
				case StyleAttributesEnum.GradientStyle: return GradientStyleEnum.None;
				case StyleAttributesEnum.HatchStyle: return HatchStyleEnum.None;
				default: return 0;
			}
		}

		internal ICollection Styles() { return (ICollection)m_order.Clone(); }

		public bool HasStyle(string name) { return name != null && m_styles.ContainsKey(name); }
		public Style GetStyle(string name) { return name == null ? null : (Style)m_styles[name]; }

		/// <summary>Adds a style under name (a fresh name when null or taken) inheriting from parent.</summary>
		public Style AddStyle(string name, Style parent)
		{
			while (name == null || m_styles.ContainsKey(name)) name = (name ?? "Style") + "." + (m_unnamed++);
			Style s = new Style(this, name, parent);
			m_styles[name] = s;
			m_order.Add(s);
			return s;
		}

		/// <summary>Removes a style; the styles that inherited from it inherit from its parent.</summary>
		public void RemoveStyle(Style s)
		{
			if (s == null || !m_styles.ContainsKey(s.m_Name)) return;
			m_styles.Remove(s.m_Name);
			m_order.Remove(s);
			foreach (Style c in m_order)
				if (c.GetParent() == s) c.SetParent(s.GetParent(), true);
		}
	}
}
