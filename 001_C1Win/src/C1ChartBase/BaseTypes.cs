using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using C1.Util.Styles;
using C1.Win.C1Chart;

namespace XmlC1ChartUpdater { }
namespace C1.Win.C1ChartForms { }

namespace C1.Win.C1ChartBase
{
	#region type converters
	/// <summary>Shows a chart object's properties expanded in a property grid.</summary>
	public class c1ChartTypeConverter : ExpandableObjectConverter { }

	/// <summary>
	/// Shows an object as its ToString() text and reads it back: the text is a list of
	/// Name=Value items, each set on a new object's property of that name.
	/// </summary>
	public class c1ChartToStringTypeConverter : ExpandableObjectConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			if (value is string) return ObjFromString(context == null ? null : context.PropertyDescriptor, (string)value);
			return base.ConvertFrom(context, culture, value);
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string) && value != null) return value.ToString();
			return base.ConvertTo(context, culture, value, destinationType);
		}

		/// <summary>Sets the Name=Value items of str on obj and returns obj.</summary>
		protected virtual object ObjFromString(object obj, string str)
		{
			if (obj == null || str == null) return obj;
			PropertyDescriptorCollection props = TypeDescriptor.GetProperties(obj);
			foreach (string item in str.Split(',', ';'))
			{
				int eq = item.IndexOf('=');
				if (eq <= 0) continue;
				PropertyDescriptor p = props.Find(item.Substring(0, eq).Trim(), true);
				if (p == null || p.IsReadOnly) continue;
				p.SetValue(obj, p.Converter.ConvertFromInvariantString(item.Substring(eq + 1).Trim()));
			}
			return obj;
		}
	}
	#endregion

	#region event args
	/// <summary>A style of the chart changed.</summary>
	public class baseChartStyleEventArgs : EventArgs
	{
		public readonly baseChartStyle ChartStyle;
		public readonly StyleEventArgs StyleArgs;
		public baseChartStyleEventArgs(baseChartStyle style, StyleEventArgs e) { ChartStyle = style; StyleArgs = e; }
	}

	/// <summary>A rectangle of the chart changed.</summary>
	public class baseChartRectEventArgs : EventArgs
	{
		public readonly baseChartRect Rect;
		public baseChartRectEventArgs(baseChartRect rect) { Rect = rect; }
	}

	/// <summary>A long operation is running; a handler may cancel it.</summary>
	public class LongOpInProgressArgs : CancelEventArgs { }
	#endregion

	/// <summary>Marks the element type of a collection property for serialization.</summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class CollectionElementTypeAttribute : Attribute
	{
		public readonly Type ElementType;
		public CollectionElementTypeAttribute(Type t) { ElementType = t; }
	}

	#region baseChartBorder
	/// <summary>The border of a baseChartStyle: kept as the Border attribute of that style.</summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartBorder
	{
		readonly baseChartStyle m_owner;
		internal readonly bool inherits;

		public baseChartBorder(baseChartStyle owner) : this(owner, true) { }
		public baseChartBorder(baseChartStyle owner, bool inherits) { m_owner = owner; this.inherits = inherits; }

		BorderSpec Spec { get { return (BorderSpec)m_owner.utilStyle().GetAttribute(StyleAttributesEnum.Border); } }
		void Set(BorderStyleEnum s, Color c, int t)
		{
			m_owner.utilStyle().SetAttribute(StyleAttributesEnum.Border, new BorderSpec((C1.Util.Styles.Borders.BorderStyleEnum)s, c, t));
		}

		public BorderStyleEnum BorderStyle
		{
			get { return (BorderStyleEnum)Spec.Style; }
			set { BorderSpec b = Spec; Set(value, b.Color, b.Thickness); }
		}
		public Color Color
		{
			get { return Spec.Color; }
			set { BorderSpec b = Spec; Set((BorderStyleEnum)b.Style, value, b.Thickness); }
		}
		public int Thickness
		{
			get { return Spec.Thickness; }
			set { BorderSpec b = Spec; Set((BorderStyleEnum)b.Style, b.Color, Math.Max(value, 0)); }
		}

		/// <summary>
		/// A transparent border colour is derived from the style's colours when the border is drawn
		/// (C1.Util.Styles.Style.RenderBorder), and the border reads its values from the style each
		/// time, so there is nothing kept here to bring up to date.
		/// </summary>
		internal void UpdateTransparentColor() { }
		internal void refreshBorderInternals() { }

		public override string ToString() { return BorderStyle + "," + Color.Name + "," + Thickness; }
	}
	#endregion

	#region baseChartMargin
	/// <summary>Margins in pixels.</summary>
	public class baseChartMargin
	{
		int m_top, m_left, m_bottom, m_right;
		readonly iChartRect m_owner;
		public baseChartMargin(iChartRect owner) { m_owner = owner; }

		void Changed() { if (m_owner != null) m_owner.Invalidate(); }
		public int Top { get { return m_top; } set { m_top = value; Changed(); } }
		public int Left { get { return m_left; } set { m_left = value; Changed(); } }
		public int Bottom { get { return m_bottom; } set { m_bottom = value; Changed(); } }
		public int Right { get { return m_right; } set { m_right = value; Changed(); } }
		internal bool isDefault { get { return m_top == 0 && m_left == 0 && m_bottom == 0 && m_right == 0; } }
		internal void fromOther(baseChartMargin o)
		{
			m_top = o.m_top; m_left = o.m_left; m_bottom = o.m_bottom; m_right = o.m_right; Changed();
		}
	}
	#endregion

	#region baseChartRect, baseChartTitle
	/// <summary>
	/// A rectangle of the chart with a style and a text: location and size in client
	/// coordinates, with defaults (-1: placed by the chart).
	/// </summary>
	public class baseChartRect : iChartRect
	{
		internal iChartRect m_owner;
		internal baseChartStyle m_ChartStyle;
		internal string m_text = string.Empty;
		internal Point m_location;
		internal Size m_size;
		internal Point m_locationDefault = new Point(-1, -1);
		internal Size m_sizeDefault = new Size(-1, -1);
		internal bool m_visible = true;
		internal int m_regionCode;

		public baseChartRect(baseChartStyle style) : this(style, null) { }
		public baseChartRect(baseChartStyle style, iChartRect owner) { m_ChartStyle = style; m_owner = owner; }

		internal void fromOther(baseChartRect o)
		{
			m_text = o.m_text; m_location = o.m_location; m_size = o.m_size; m_locationDefault = o.m_locationDefault;
			m_sizeDefault = o.m_sizeDefault; m_visible = o.m_visible; m_regionCode = o.m_regionCode;
			if (m_ChartStyle != null && o.m_ChartStyle != null && m_ChartStyle != o.m_ChartStyle)
			{
				m_ChartStyle.clearSpecialization();
				o.m_ChartStyle.utilStyle().ApplySpecializedAttributes(m_ChartStyle.utilStyle());
			}
		}

		internal void setStyle(baseChartStyle style) { m_ChartStyle = style; NotifyChanges(); }

		public baseChartStyle Style { get { return m_ChartStyle; } }

		internal void NotifyChanges() { Invalidate(); }
		public void Invalidate() { if (m_owner != null) m_owner.Invalidate(); }
		public void Invalidate(Rectangle r) { if (m_owner != null) m_owner.Invalidate(r); }

		public Point Location
		{
			get { return m_location; }
			set { m_location = value; m_locationDefault = value; NotifyChanges(); }
		}
		public Size Size
		{
			get { return m_size; }
			set { m_size = value; m_sizeDefault = value; NotifyChanges(); }
		}
		public Point LocationDefault { get { return m_locationDefault; } set { m_locationDefault = value; NotifyChanges(); } }
		public Size SizeDefault { get { return m_sizeDefault; } set { m_sizeDefault = value; NotifyChanges(); } }
		public string Text { get { return m_text; } set { m_text = value ?? string.Empty; NotifyChanges(); } }
		public bool Visible { get { return m_visible; } set { m_visible = value; NotifyChanges(); } }
		internal Rectangle Bounds { get { return new Rectangle(m_location, m_size); } }

		internal static int asInt(double d) { return baseChartUtils.AsInt(d); }
		internal static PointF asPointF(Point p) { return PointD.isPoint(p) ? new PointF(p.X, p.Y) : PointD.nopointf; }

		/// <summary>Size of the whole box for the text; -1 or 0 in sz is computed.</summary>
		internal Size GetContentSize(Graphics g, Size sz)
		{
			return m_ChartStyle.GetSize(g, new Size(Math.Max(sz.Width, 0), Math.Max(sz.Height, 0)), m_text, null);
		}

		/// <summary>0 outside; otherwise m_regionCode.</summary>
		internal int getRegionCode(int x, int y) { return (m_visible && Bounds.Contains(x, y)) ? m_regionCode : 0; }

		/// <summary>Sets location and size where their defaults leave them to the chart; r is the space offered.</summary>
		public virtual void AutoPosition(Graphics g, Rectangle r)
		{
			m_size = m_sizeDefault;
			if (m_size.Width < 0 || m_size.Height < 0) m_size = GetContentSize(g, m_size);
			m_location = (m_locationDefault.X < 0 || m_locationDefault.Y < 0) ? r.Location : m_locationDefault;
		}

		public virtual void Draw(Graphics g, Rectangle r)
		{
			if (m_visible && m_ChartStyle != null) m_ChartStyle.Draw(g, Bounds, m_text, null);
		}

		/// <summary>Places this box (of its size) against side c of r, centred along it.</summary>
		internal void PlaceAt(CompassEnum c, Rectangle r)
		{
			switch (c)
			{
				case CompassEnum.North: m_location = new Point(r.X + (r.Width - m_size.Width) / 2, r.Y); break;
				case CompassEnum.South: m_location = new Point(r.X + (r.Width - m_size.Width) / 2, r.Bottom - m_size.Height); break;
				case CompassEnum.East: m_location = new Point(r.Right - m_size.Width, r.Y + (r.Height - m_size.Height) / 2); break;
				default: m_location = new Point(r.X, r.Y + (r.Height - m_size.Height) / 2); break;
			}
		}

		/// <summary>What is left of r once this box took side c; all of r when it is not shown or is placed by hand.</summary>
		internal Rectangle Remaining(CompassEnum c, Rectangle r, bool shown)
		{
			if (!shown || (m_locationDefault.X >= 0 && m_locationDefault.Y >= 0)) return r;
			switch (c)
			{
				case CompassEnum.North: return Rectangle.FromLTRB(r.Left, Math.Min(m_location.Y + m_size.Height, r.Bottom), r.Right, r.Bottom);
				case CompassEnum.South: return Rectangle.FromLTRB(r.Left, r.Top, r.Right, Math.Max(m_location.Y, r.Top));
				case CompassEnum.East: return Rectangle.FromLTRB(r.Left, r.Top, Math.Max(m_location.X, r.Left), r.Bottom);
				default: return Rectangle.FromLTRB(Math.Min(m_location.X + m_size.Width, r.Right), r.Top, r.Right, r.Bottom);
			}
		}
	}

	/// <summary>A header or footer: a text placed at one side of the chart (Compass).</summary>
	public class baseChartTitle : baseChartRect
	{
		CompassEnum m_compass = CompassEnum.North;
		public baseChartTitle(baseChartStyle style, iChartRect owner) : base(style, owner) { }
		public CompassEnum Compass { get { return m_compass; } set { m_compass = value; NotifyChanges(); } }

		/// <summary>True when the title shows (visible, with text).</summary>
		internal bool Shown { get { return m_visible && m_text.Length > 0; } }

		/// <summary>Measures the title and places it against its side of r, centred along it.</summary>
		public override void AutoPosition(Graphics g, Rectangle r)
		{
			bool horz = m_compass == CompassEnum.North || m_compass == CompassEnum.South;
			m_size = m_sizeDefault;
			if (m_size.Width < 0 || m_size.Height < 0)
			{
				m_size = GetContentSize(g, Size.Empty);
				if (horz && m_size.Width > r.Width) m_size = GetContentSize(g, new Size(r.Width, 0));
			}
			if (m_locationDefault.X >= 0 && m_locationDefault.Y >= 0) m_location = m_locationDefault;
			else PlaceAt(m_compass, r);
		}

		/// <summary>What is left of r once this title took its side.</summary>
		internal Rectangle Remaining(Rectangle r) { return Remaining(m_compass, r, Shown); }

		public override void Draw(Graphics g, Rectangle r)
		{
			if (Shown) base.Draw(g, r);
		}
	}
	#endregion

	#region utilities
	/// <summary>Number and geometry helpers of the chart.</summary>
	public sealed class baseChartUtils
	{
		baseChartUtils() { }
		public const double toRadian = Math.PI / 180.0;

		public static int AsInt(float f) { return AsInt((double)f); }
		public static int AsInt(double d)
		{
			if (double.IsNaN(d)) return 0;
			if (d >= int.MaxValue) return int.MaxValue;
			if (d <= int.MinValue) return int.MinValue;
			return (int)Math.Round(d, MidpointRounding.AwayFromZero);
		}

		public static string DoubleArrayToString(double[] da, char sep)
		{
			if (da == null) return null;
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i < da.Length; i++)
			{
				if (i > 0) sb.Append(sep);
				sb.Append(da[i].ToString("R", CultureInfo.InvariantCulture));
			}
			return sb.ToString();
		}

		public static double[] StringToDoubleArray(string s, char sep)
		{
			// an empty text is no array, as a missing array is written as none
			if (string.IsNullOrEmpty(s)) return null;
			string[] parts = s.Split(sep);
			double[] da = new double[parts.Length];
			for (int i = 0; i < parts.Length; i++) da[i] = double.Parse(parts[i], CultureInfo.InvariantCulture);
			return da;
		}

		/// <summary>Whether (x, y) lies inside the polygon of its first n points (even-odd rule).</summary>
		public static bool IsOnPolygon(int n, PointF[] pts, float x, float y)
		{
			bool inside = false;
			for (int i = 0, j = n - 1; i < n; j = i++)
			{
				if (((pts[i].Y > y) != (pts[j].Y > y)) &&
					(x < (pts[j].X - pts[i].X) * (y - pts[i].Y) / (pts[j].Y - pts[i].Y) + pts[i].X))
					inside = !inside;
			}
			return inside;
		}

		/// <summary>Distance from (x, y) to the segment (x1, y1)-(x2, y2).</summary>
		public static double MinDistanceToSegment(float x1, float y1, float x2, float y2, float x, float y)
		{
			double dx = x2 - x1, dy = y2 - y1, len2 = dx * dx + dy * dy;
			double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((x - x1) * dx + (y - y1) * dy) / len2));
			double px = x1 + t * dx - x, py = y1 + t * dy - y;
			return Math.Sqrt(px * px + py * py);
		}

		/// <summary>Points of the elliptic arc from start to end degrees (step degrees apart), centre first.</summary>
		public static Point[] PieToPolygon(Point c, float start, float end, int rx, int ry, int step)
		{
			if (step <= 0) step = 1;
			ArrayList pts = new ArrayList();
			pts.Add(c);
			for (float a = start; ; a += step)
			{
				if (a > end) a = end;
				double r = a * toRadian;
				pts.Add(new Point(AsInt(c.X + rx * Math.Cos(r)), AsInt(c.Y + ry * Math.Sin(r))));
				if (a >= end) break;
			}
			return (Point[])pts.ToArray(typeof(Point));
		}
	}

	/// <summary>Rounding as the chart does it.</summary>
	public sealed class CFTools
	{
		CFTools() { }
		public static int Round(float f) { return baseChartUtils.AsInt(f); }
		public static int Round(double d) { return baseChartUtils.AsInt(d); }
	}

	/// <summary>OLE automation dates.</summary>
	public sealed class CFDateTime
	{
		CFDateTime() { }
		public static double ToOADate(DateTime dt) { return dt.ToOADate(); }
		public static DateTime FromOADate(double d) { return DateTime.FromOADate(d); }
	}

	/// <summary>Line and polygon drawing that skips what cannot be drawn (fewer than two points).</summary>
	public sealed class CFGraphics
	{
		CFGraphics() { }
		public static void DrawLine(Graphics g, Pen p, Point a, Point b) { g.DrawLine(p, a, b); }
		public static void DrawLine(Graphics g, Pen p, PointF a, PointF b) { g.DrawLine(p, a, b); }
		public static void DrawLines(Graphics g, Pen p, Point[] pts) { if (pts != null && pts.Length > 1) g.DrawLines(p, pts); }
		public static void DrawLines(Graphics g, Pen p, PointF[] pts) { if (pts != null && pts.Length > 1) g.DrawLines(p, pts); }
		public static void DrawPolygon(Graphics g, Pen p, PointF[] pts) { if (pts != null && pts.Length > 1) g.DrawPolygon(p, pts); }
		public static void FillPolygon(Graphics g, Brush b, PointF[] pts) { if (pts != null && pts.Length > 2) g.FillPolygon(b, pts); }
	}

	#endregion
}
