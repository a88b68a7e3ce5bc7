/*
 * Builds the hit-testable shapes used for pie and polygon chart elements, and the designer-facing
 * wrappers for style, border, title and legend settings. PieCylindricSide and IndexedPoly derive
 * from SortablePoly. Each supplies outline points, draws them with the inherited brush and pen,
 * and reports a distance from a point. The list classes scan those distances to find the nearest
 * series and point index under a threshold. IndexedPie holds a slice normalised to a non-negative
 * sweep and maps angles onto its ellipse. Border, Style, Title and Legend keep a reference to a
 * chart-base object and forward their properties to it, with ShouldSerialize/Reset pairs deciding
 * what the designer writes.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Collections;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The side wall of a pie slice drawn with depth: the arc of the ellipse joined to the same arc
	/// pushed down by offsety.
	/// </summary>
	internal class PieCylindricSide : SortablePoly
	{
		/// <summary>
		/// Bounding rectangle of the slice's ellipse; calcArcPoint and the centre and radius maths
		/// all read from it.
		/// </summary>
		internal RectangleF rf;
		private float start;
		/// <summary>
		/// Sweep in degrees, added to start; Distance wraps the sum by one turn when it passes 360.
		/// </summary>
		private float sweep;
		/// <summary>
		/// Vertical depth of the wall in pixels, added to every lower-edge point.
		/// </summary>
		private float offsety;

		internal PieCylindricSide(int s, int p, RectangleF r, float sta, float swe, float y)
		{
			_series = s;
			_point = p;
			rf = r;
			start = sta;
			sweep = swe;
			offsety = y;
		}
		/// <summary>
		/// The fill goes first so the outline drawn afterwards stays visible over it; a null brush
		/// or pen skips that step.
		/// </summary>
		public override void Draw(Graphics g)
		{
			PointF[] b = GetPointsOfPoly();
			if (brush != null)
				C1.Win.C1ChartBase.CFGraphics.FillPolygon(g, brush, b);
			if (pen != null)
				C1.Win.C1ChartBase.CFGraphics.DrawPolygon(g, pen, b);
		}

		/// <summary>
		/// Gives the pixel gap from (x, y) to the wall in three horizontal zones. Left of the end
		/// point it measures to the vertical edge under that point, right of the start point to the
		/// edge under the start point, and between them to the band below the ellipse.
		/// </summary>
		public override double Distance(float x, float y)
		{
			double mind = double.MaxValue;
			PointF pb = IndexedPie.calcArcPoint(rf, start);
			// Only one turn is removed, so calcArcPoint receives an end angle in the range it
			// tests for quadrants when start and sweep each stay within one turn.
			float end = start + sweep;
			if (end > 360f)
				end -= 360;
			PointF pe = IndexedPie.calcArcPoint(rf, end);
			// x lies beyond the end point, so the nearest part is the end edge running from the
			// arc point down offsety pixels.
			if (x < pe.X)
				mind = C1.Win.C1ChartBase.baseChartUtils.MinDistanceToSegment(pe.X, pe.Y, pe.X, pe.Y+offsety, x, y);
			else if (x > pb.X)
				mind = C1.Win.C1ChartBase.baseChartUtils.MinDistanceToSegment(pb.X, pb.Y, pb.X, pb.Y+offsety, x, y);
			else 
			{
				// a and b are the semi-axes and (cx, cy) the centre of the ellipse in rf.
				float a = rf.Width * 0.5f;
				float b = rf.Height* 0.5f;
				float cx = rf.X + a;
				float cy = rf.Y + b;
				float dx = x - cx;
				// y1 is the lower half of the ellipse at x, since screen y grows downward. For rf
				// = (0, 0, 100, 50) and x = 50, dx = 0 gives y1 = 25 + 25 = 50.
				float y1 = (float)(cy + b*Math.Sqrt(1f - dx*dx/(a*a)));
				// The wall fills y1 to y1 + offsety. With y1 = 50 and offsety = 10, a y of 40
				// gives 10, a y of 65 gives 5, and a y of 55 falls inside and gives 0.
				if (y < y1)
				{
					mind = y1 - y;
				}
				else if (y > y1 + offsety)
				{
					mind = y - y1 - offsety;
				}
				else
				{
					mind = 0;
				}
			}
			return mind;
		}
		/// <summary>
		/// Returns a closed outline: the arc points from start to start + sweep, then the same
		/// points in reverse order shifted down by offsety.
		/// </summary>
		public override PointF[] GetPointsOfPoly()
		{
			// Centre and radii are rounded to whole pixels because PieToPolygon takes an integer
			// Point and integer radii.
			int cx = C1.Win.C1ChartBase.CFTools.Round(rf.X + rf.Width * 0.5f);
			int cy = C1.Win.C1ChartBase.CFTools.Round(rf.Y + rf.Height * 0.5f);
			int dx = C1.Win.C1ChartBase.CFTools.Round(rf.Width * 0.5f);
			int dy = C1.Win.C1ChartBase.CFTools.Round(rf.Height * 0.5f);
			float start = this.start;
			float end = this.start + sweep;
			Point[] pts = C1.Win.C1ChartBase.baseChartUtils.PieToPolygon(new Point(cx, cy), start, end, dx, dy, 2);
			PointF[] rslt = new PointF[pts.Length * 2 - 2]; // 2 adjacent connecting lines become 1 line
			// pts[0] is left out; entries 1 to n-1 fill the first half of rslt in order.
			for (int i = 1; i < pts.Length; i ++)
			{
				rslt[i - 1].X = pts[i].X;
				rslt[i - 1].Y = pts[i].Y;
			}
			// Fills rslt from the back, so the lower edge runs backwards and meets the upper edge.
			// With n = 4 the array has 6 slots: slots 0–2 take pts[1..3], and slots 5, 4, 3 take
			// pts[1], pts[2], pts[3] moved down.
			for (int i = 1; i < pts.Length; i ++)
			{
				rslt[rslt.Length - i].X = pts[i].X;
				rslt[rslt.Length - i].Y = C1.Win.C1ChartBase.CFTools.Round(pts[i].Y + offsety);
			}
			return rslt;
		}
	}

	#region Must be accessible from ChartData.cs
	/// <summary>
	/// A pie slice with its series and point index, drawing resources, and sines that summarise
	/// where the slice sits vertically.
	/// </summary>
	internal class IndexedPie
	{
		internal float start;
		internal float sweep;
		internal Rectangle rect;
		internal RectangleF rectf;
		internal Pen pen;
		internal Brush brush;
		/// <summary>
		/// Set only when the brush is a SolidBrush; it lets the colour be changed in place and put
		/// back.
		/// </summary>
		private SolidBrush sbr;
		internal int series;
		internal int point;
		/// <summary>
		/// dist is -1 or 1 when the slice spans the 270° or 90° direction, otherwise the sine of
		/// its middle angle; distSta and distEnd are the sines of its two edge angles.
		/// </summary>
		private double dist;
		private double distSta;
		private double distEnd;
		/// <summary>
		/// Colour of the SolidBrush at construction, used by RestoreBrushColor; stays Empty for
		/// other brush types.
		/// </summary>
		internal Color clr = Color.Empty;
		/// <summary>
		/// Recolours the shared SolidBrush itself, so every user of that brush sees the change
		/// until RestoreBrushColor runs. With a non-solid brush this does nothing.
		/// </summary>
		internal void ChangeBrushColor(Color c)
		{
			if (sbr != null)
				sbr.Color = c;
		}
		internal void RestoreBrushColor()
		{
			if (sbr != null)
				sbr.Color = clr;
		}

		internal IndexedPie(int s, int pnt, Pen p, Brush br, Rectangle r, float st, float sw)
		{
			series = s;
			point = pnt;
			pen = p;
			brush = br;
			sbr = null;
			if (brush is SolidBrush)
			{
				sbr = (SolidBrush)brush;
				clr = sbr.Color;
			}
			start = st;
			sweep = sw;
			rect = r;
			dist = 0;
			// A negative sweep is turned around so the slice runs forward from its other edge. For
			// example, st = 80 and sw = -100 give start = -20 and sweep = 100.
			if (sweep < 0)
			{
				start += sweep;
				sweep = -sweep;
			}
			// Only negatives are lifted by whole turns, so start ends up at 0 or more and may stay
			// above 360. That is why the tests below also check 630 (270 + 360) and 450 (90 +
			// 360).
			while (start < 0)
				start += 360f;
			float end = start + sweep;
			if (start <= 270 && end >= 270)
				dist = -1;
			if (start <= 630 && end >= 630)
				dist = -1;
			// The 90° tests run after the 270° ones, so a slice that spans both ends with dist =
			// 1.
			if (start <= 90 && end >= 90)
				dist = 1;
			if (start <= 450 && end >= 450)
				dist = 1;
			// No extreme direction is spanned. Continuing the example, start = 340 and end = 440
			// give the middle angle 390 and dist = sin 390° = 0.5.
			if (dist == 0)
			{
				double a = start + sweep/2f;
				dist = (float)Math.Sin(a*baseChartUtils.toRadian);
			}
			distSta = (float)Math.Sin((double)start*baseChartUtils.toRadian);
			distEnd = (float)Math.Sin((double)end  *baseChartUtils.toRadian);
		}

		/// <summary>
		/// Returns the point on the ellipse inscribed in rf that lies on the ray from its centre at
		/// the given angle in degrees. The angle is turned into the ellipse's own parameter rather
		/// than used directly on the radii.
		/// </summary>
		public static PointF calcArcPoint(RectangleF rf, float angle)
		{
			float cx = rf.Width / 2;
			float cy = rf.Height / 2;
			float angler = (float)(angle * baseChartUtils.toRadian);
			float ratio = cx / cy;
			// For the point (cx·cos t, cy·sin t) to lie on a ray at angle θ, tan t must equal
			// (cx/cy)·tan θ. For rf = (0, 0, 100, 50) and θ = 45°, t = atan 2 ≈ 63.4°, giving
			// about (72.4, 47.4), which sits on the 45° diagonal from the centre (50, 25).
			double p1 = Math.Atan ((double)ratio * Math.Tan(angler));
			// Math.Atan only returns angles between -90° and 90°, so angles in the second and
			// third quadrants get 180° added to land on the correct side.
			if (angler > Math.PI / 2 && angler <= 3 * Math.PI / 2)
				p1 += Math.PI;
			PointF center = new PointF(rf.X + cx, rf.Y + cy);
			return new PointF(center.X + cx * (float)Math.Cos(p1), center.Y + cy * (float)Math.Sin(p1));
		}
	}
	#endregion Must be accessible from ChartData.cs

	/// <summary>
	/// An ArrayList of SortablePoly shapes with a typed indexer; the cast throws if some other type
	/// was added through the base methods.
	/// </summary>
	internal class SortablePolyList : ArrayList
	{
		public SortablePoly this[int index]
		{
			get
			{
				return (SortablePoly)(base[index]);
			}
		}
		/// <summary>
		/// Skips null entries, so arrays with unused slots can be added without checking them
		/// first.
		/// </summary>
		public void AddRange(SortablePoly[] pls)
		{
			foreach(SortablePoly g in pls)
			{
				if (g == null)
					continue;
				Add(g);
			}
		}
		/// <summary>
		/// Scans every shape in order, treating minDist as a strict upper bound that shrinks to
		/// each closer hit. Among equal distances the first shape found wins. When nothing is under
		/// the bound, it returns false with all outputs at -1.
		/// </summary>
		public bool GetNearestDataPoint(double x, double y, double minDist,
			out int seriesIndex  , out int pointIndex, out double distance)
		{
			bool retVal = false;
			seriesIndex  = -1;
			pointIndex   = -1;
			distance = -1;
			double d;
			foreach(SortablePoly g in this)
			{
				d = g.Distance((float)x, (float)y);
				if (d < minDist)
				{
					retVal = true;
					minDist = d;
					// distance reports d passed through baseChartUtils.AsInt, while minDist keeps
					// the exact double for later comparisons.
					distance = baseChartUtils.AsInt(d);
					seriesIndex  = g._series;
					pointIndex  = g._point;
					// Ends the scan as soon as the reported distance is 0, since no later shape
					// can be closer.
					if (distance == 0)
						return retVal;
				}
			}
			return retVal;
		}
	}

	#region Must be accessible from ChartData.cs
	/// <summary>
	/// An ArrayList of IndexedPie slices with a typed indexer; a stored item of any other type
	/// makes the cast throw.
	/// </summary>
	internal class IndexedPieList : ArrayList
	{
		public IndexedPie this[int index]
		{
			get
			{
				return (IndexedPie)(base[index]);
			}
		}
	}
	/// <summary>
	/// A polygon shape given directly by its point array, which is used as stored for drawing,
	/// hit-testing and GetPointsOfPoly.
	/// </summary>
	internal class IndexedPoly : SortablePoly
	{
		internal PointF[] pts = null;
		internal IndexedPoly(int s, int p, PointF[] ps) 
		{
			_series = s;
			_point = p;
			pts = ps;
		}
		/// <summary>
		/// Leaves _series and _point at their defaults, so a hit on this shape reports those
		/// values.
		/// </summary>
		internal IndexedPoly(PointF[] ps) 
		{
			pts = ps;
		}
		/// <summary>
		/// Treats a null point array as not containing the point.
		/// </summary>
		internal bool Contains(float x, float y)
		{
			return (pts != null && baseChartUtils.IsOnPolygon(pts.Length, pts, x, y));
		}

		/// <summary>
		/// Returns 0 when the point is inside; otherwise returns the smallest distance to the
		/// segments between consecutive array entries.
		/// </summary>
		public override double Distance(float x, float y)
		{
			if (Contains(x,y))
				return 0;
			double mind = double.MaxValue;
			for (int i = 0; i < pts.Length-1; i ++)
			{
				double d = baseChartUtils.MinDistanceToSegment(pts[i].X, pts[i].Y, pts[i+1].X, pts[i+1].Y, x, y);
				if (d < mind)
					mind = d;
			}
			return mind;
		}
		
		public override void Draw(System.Drawing.Graphics g)
		{
			if (brush != null)
				C1.Win.C1ChartBase.CFGraphics.FillPolygon(g, brush, pts);
			if (pen != null)
				C1.Win.C1ChartBase.CFGraphics.DrawPolygon(g, pen, pts);
		}

		public override PointF[] GetPointsOfPoly()
		{
			return pts;
		}
	}
			
	internal class IndexedPolyList : ArrayList
	{
		public IndexedPolyList(): base()
		{
		}
		public IndexedPolyList(int capacity): base(capacity)
		{
		}
		public IndexedPoly this[int index]
		{
			get
			{
				return (IndexedPoly)(base[index]);
			}
		}
		/// <summary>
		/// Adds the array as given; unlike SortablePolyList.AddRange, null entries are not filtered
		/// out.
		/// </summary>
		public void AddRange(IndexedPoly[] pls)
		{
			base.AddRange(pls);
		}
		/// <summary>
		/// Works like SortablePolyList.GetNearestDataPoint, but with integer coordinates and an int
		/// distance. It stops early once the rounded distance reaches 0.
		/// </summary>
		public bool GetNearestDataPoint(int x, int y, double minDist,
			out int seriesIndex  , out int pointIndex, out int distance)
		{
			bool retVal = false;
			seriesIndex  = -1;
			pointIndex   = -1;
			distance = -1;
			double d;
			foreach(IndexedPoly g in this)
			{
				d = g.Distance(x, y);
				if (d < minDist)
				{
					retVal = true;
					minDist = d;
					distance = baseChartUtils.AsInt(d);
					seriesIndex  = g._series;
					pointIndex  = g._point;
					if (distance == 0)
						return retVal;
				}
			}
			return retVal;
		}
	}
	#endregion Must be accessible from ChartData.cs
	/// <summary>
	/// A view over the border of a baseChartStyle; every property reads and writes that style, so
	/// changes apply to it at once.
	/// </summary>
	[TypeConverterAttribute(typeof(c1ChartTypeConverter))]
	public class Border
	{
		private baseChartStyle m_style;
		internal Border(baseChartStyle style)
		{
			m_style = style;
		}
		[Description("Gets or sets the border style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(BorderStyleEnum.None)]
		public BorderStyleEnum BorderStyle
		{
			get 
			{ 
				// The enum casts convert by numeric value, so this BorderStyleEnum and the
				// chart-base one must keep matching numbers.
				return (BorderStyleEnum)m_style.Border.BorderStyle; 
			}
			set 
			{ 
				m_style.Border.BorderStyle = (C1.Win.C1ChartBase.BorderStyleEnum)value;
			}
		}

		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets the border color")]	
		public Color Color
		{
			get { return m_style.Border.Color; }
			set { m_style.Border.Color = value; }
		}
		/// <summary>
		/// Transparent counts as the default colour; Style.ResetBorder writes the same value, so a
		/// reset border is not serialised.
		/// </summary>
		public bool ShouldSerializeColor()
		{
			return (!m_style.Border.Color.Equals(Color.Transparent));
		}

		[Description("Gets or sets the border thickness")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(1)] 
		public int Thickness
		{
			get { return m_style.Border.Thickness; }
			set { m_style.Border.Thickness = value; }
		}
	}
	/// <summary>
	/// A designer-facing wrapper that forwards each property to a shared baseChartStyle. By
	/// component-model convention, each ShouldSerializeX/ResetX pair controls whether property X is
	/// saved and how it is reset.
	/// </summary>
	[TypeConverterAttribute(typeof(c1ChartTypeConverter))]
	public class Style
	{
		private baseChartStyle m_style;
		private Border m_border;
		internal Style(baseChartStyle style)
		{
			m_style = style;
			m_border = new Border(m_style);
		}
		internal baseChartStyle _style
		{
			get { return m_style; }
		}
		#region Some Methods
		/// <summary>
		/// Returns null for a null base style, so callers can wrap a missing style without checking
		/// first.
		/// </summary>
		internal static Style newStyleFromBaseStyle(baseChartStyle style)
		{
			if (style == null)
				return null;
			return new Style(style);
		}
		#endregion Some Methods
		#region Stlyle Properties
		[Description("Gets or sets the backcolor")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor
		{
			get { return m_style.BackColor; }
			set { m_style.BackColor = value; }
		}
		/// <summary>
		/// Serialises BackColor only when the base style reports it as set on this style rather
		/// than inherited.
		/// </summary>
		public bool ShouldSerializeBackColor()
		{
			return m_style._BackColorSpecialized();
		}
		public void ResetBackColor()
		{
			m_style._BackColorReset();
		}
		[Description("Gets or sets the forecolor")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color ForeColor
		{
			get { return m_style.ForeColor; }
			set { m_style.ForeColor = value; }
		}
		public bool ShouldSerializeForeColor()
		{
			return m_style._ForeColorSpecialized();
		}
		public void ResetForeColor()
		{
			m_style._ForeColorReset();
		}
		[Description("Gets or sets the font object")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		public Font Font
		{
			get { return m_style.Font; }
			set { m_style.Font = value; }
		}
		public bool ShouldSerializeFont()
		{
			return m_style._FontSpecialized();
		}
		public void ResetFont()
		{
			m_style._FontReset();
		}
		[Description("Gets or sets the whether the background is opaque")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Opaque
		{
			get { return m_style.Opaque; }
			set { m_style.Opaque = value; }
		}
		public bool ShouldSerializeOpaque()
		{
			return m_style._OpaqueSpecialized();
		}
		public void ResetOpaque()
		{
			m_style._OpaqueReset();
		}
		[Description("Gets or sets the text horizontal alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public AlignHorzEnum HorizontalAlignment
		{
			get { return (AlignHorzEnum)m_style.HorizontalAlignment; }
			set { m_style.HorizontalAlignment = (C1.Util.Styles.AlignHorzEnum)value; }
		}
		public bool ShouldSerializeHorizontalAlignment()
		{
			return m_style._HorizontalAlignmentSpecialized();
		}
		public void ResetHorizontalAlignment()
		{
			m_style._HorizontalAlignmentReset();
		}
		[Description("Gets or sets the text vertical alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public AlignVertEnum VerticalAlignment
		{
			get { return (AlignVertEnum)m_style.VerticalAlignment; }
			set { m_style.VerticalAlignment = (C1.Util.Styles.AlignVertEnum)value; }
		}
		public bool ShouldSerializeVerticalAlignment()
		{
			return m_style._VerticalAlignmentSpecialized();
		}
		public void ResetVerticalAlignment()
		{
			m_style._VerticalAlignmentReset();
		}
		[Description("Gets or sets the image alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal AlignImageEnum ImageAlignment
		{
			get { return (AlignImageEnum)m_style.ImageAlignment; }
			set { m_style.ImageAlignment = (C1.Util.Styles.AlignImageEnum)value; }
		}
		public bool ShouldSerializeImageAlignment()
		{
			return m_style._ImageAlignmentSpecialized();
		}
		public void ResetImageAlignment()
		{
			m_style._ImageAlignmentReset();
		}
		[Description("Gets or sets the text rotational orientation")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal RotationEnum Rotation
		{
			get { return (RotationEnum)m_style.Rotation; }
			set { m_style.Rotation = (C1.Util.Styles.RotationEnum)value; }
		}
		public bool ShouldSerializeRotation()
		{
			return m_style._RotationSpecialized();
		}
		public void ResetRotation()
		{
			m_style._RotationReset();
		}
		[Description("Gets the border object")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Border Border
		{
			get
			{
				return m_border;
			}
		}
		public bool ShouldSerializeBorder()
		{
			return m_style._BorderSpecialized();
		}
		/// <summary>
		/// Writes the same defaults the Border wrapper declares: no style, a transparent colour and
		/// a thickness of 1.
		/// </summary>
		public void ResetBorder()
		{
			Border.BorderStyle = BorderStyleEnum.None;
			Border.Color = Color.Transparent;
			Border.Thickness = 1;
		}
		[Description("Gets or sets the second backcolor.")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public Color BackColor2
		{
			get { return m_style.BackColor2; }
			set { m_style.BackColor2 = value; }
		}
		/// <summary>
		/// BackColor2 has no reset method; an Empty colour is treated as its unset state.
		/// </summary>
		public bool ShouldSerializeBackColor2()
		{
			return (!BackColor2.IsEmpty);
		}
		[Description("Gets or sets the type of gradient background filling.")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DefaultValue(GradientStyleEnum.None)]
		[Browsable(false)]
		internal GradientStyleEnum GradientStyle
		{
			get { return (GradientStyleEnum)m_style.GradientStyle; }
			set { m_style.GradientStyle = (C1.Util.Styles.GradientStyleEnum)value; }
		}
		[Description("Gets or sets the type of hatch background filling.")]	
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DefaultValue(HatchStyleEnum.None)]
		[Browsable(false)]
		internal HatchStyleEnum HatchStyle
		{
			get { return (HatchStyleEnum)m_style.HatchStyle; }
			set { m_style.HatchStyle = (C1.Util.Styles.HatchStyleEnum)value; }
		}
		[Description("Gets or sets whether text automatically wraps")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal bool Autowrap
		{
			get { return m_style.Autowrap; }
			set { m_style.Autowrap = value; }
		}
		public bool ShouldSerializeAutowrap()
		{
			return m_style._AutowrapSpecialized();
		}
		public void ResetAutowrap()
		{
			m_style._AutowrapReset();
		}
		#endregion Stlyle Properties
	}
	/// <summary>
	/// A designer-facing wrapper over a baseChartTitle; positioning, text, style and visibility all
	/// pass through to it.
	/// </summary>
	[TypeConverterAttribute(typeof(c1ChartTypeConverter))]
	public class Title
	{
		internal baseChartTitle m_title = null;
		/// <summary>
		/// Creates its own detached baseChartTitle, so this Title is not tied to any chart's title.
		/// </summary>
		internal Title()
		{
			m_title = new baseChartTitle(null, null);
 		}
		internal Title(baseChartTitle title)
		{
			m_title = title;
		}

		#region Some Methods
		internal static Title newTitleFromBaseTitle(baseChartTitle title)
		{
			if (title == null)
				return null;
			return new Title(title);
		}
		#endregion Some Methods

		#region Object Properties
		[XmlAttribute]
		[Description("Gets or sets the general positioning of the object")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public CompassEnum Compass
		{
			get { return (CompassEnum)m_title.Compass; }
			set { m_title.Compass = (C1.Win.C1ChartBase.CompassEnum)value; }
		}
		[Description("Gets or sets the location of the object in chart control client coordinates.  Modifying this value will change LocationDefault")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point Location
		{
			get { return m_title.Location; }
			set { m_title.Location = value; }
		}
		[Description("Gets or sets the size of the object in chart control client coordinates.  Modifying this value will change SizeDefault.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size Size
		{
			get { return m_title.Size; }
			set { m_title.Size = value; }
		}
		[Description("Gets or sets the default location of the object.  Negative values will allow autopositioning.")]
		[XmlAttribute]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Point LocationDefault
		{
			get { return m_title.LocationDefault; }
			set { m_title.LocationDefault = value; }
		}
		/// <summary>
		/// (-1, -1) means the default location is unset and positioning is automatic. Only that
		/// exact pair skips serialisation, so a value such as (-1, 5) is still written.
		/// </summary>
		public bool ShouldSerializeLocationDefault()
		{
			return (!(m_title.LocationDefault.X == -1 && m_title.LocationDefault.Y == -1));
		}
		public void ResetLocationDefault()
		{
			m_title.LocationDefault = new Point(-1, -1);
		}
		[XmlAttribute]
		[Description("Gets or sets the default size of the object.  Negative values will allow autopositioning.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Size SizeDefault
		{
			get { return m_title.SizeDefault; }
			set { m_title.SizeDefault = value; }
		}
		public bool ShouldSerializeSizeDefault()
		{
			return (!(m_title.SizeDefault.Width == -1 && m_title.SizeDefault.Height == -1));
		}
		public void ResetSizeDefault()
		{
			m_title.SizeDefault = new Size(-1, -1);
		}
		[Description("Gets or sets the primary text of the object")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public string Text
		{
			get { return m_title.Text; }
			set { m_title.Text = value; }
		}
		[Description("Gets the object style.  A object's style usually inherits from its parent object ")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			// Builds a new Style wrapper on each read; separate reads give different objects that
			// share the same base style, so a change through any of them applies to the title.
			get { return Style.newStyleFromBaseStyle(m_title.Style); }
		}
		public bool ShouldSerializeStyle()
		{
			// Serialisation and reset depend on whether the title's base style holds its own
			// settings.
			return m_title.Style.isSpecialized();
		}
		public void ResetStyle()
		{
			m_title.Style.clearSpecialization();
		}
		[Description("Gets or sets the object visibility")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(true)]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_title.Visible; }
			set { m_title.Visible = value; }
		}
		#endregion Object Properties
	}
	
	/// <summary>
	/// A designer-facing wrapper over a ChartLegend that forwards layout, text, style and
	/// orientation, plus hit-testing of legend entries.
	/// </summary>
	[TypeConverterAttribute(typeof(c1ChartTypeConverter))]
	public class Legend
	{
		#region Some Methods
		internal static Legend newLegendFromChartLegend(ChartLegend legend)
		{
			if (legend == null)
				return null;
			return new Legend(legend);
		}
		#endregion Some Methods

		#region Interface Methods
		/// <summary>
		/// Passes both ref indices through to the ChartLegend, which fills them; the bool result
		/// reports whether an entry was found.
		/// </summary>
		[Description("Obtains the group and series indicies of the legend entry nearest to the specified client coordinates.  Mouse coordinates are specified in client coordinates.  The return value indicates successful calculation")]
		public bool SeriesFromCoord(int XCoord, int YCoord, ref int GroupIndex, ref int SeriesIndex)
		{
			return m_legend.SeriesFromCoord(XCoord, YCoord, ref GroupIndex, ref SeriesIndex);
		}
		[Description("Obtains the legend entry rectangle of specified group and series indicies.")]
		public System.Drawing.Rectangle RectFromSeries(int GroupIndex, int SeriesIndex)
		{
			return m_legend.RectFromSeries(GroupIndex, SeriesIndex);
		}
		#endregion Interface Methods

		internal ChartLegend m_legend = null;
		internal Legend()
		{
			// Creates a detached ChartLegend, so this Legend is not tied to a chart.
			m_legend = new ChartLegend(null, null);
		}
		internal Legend(ChartLegend legend)
		{
			m_legend = legend;
		}

		#region Properties
		[Description("Gets or sets the general positioning of the legend")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public CompassEnum Compass
		{
			get { return (CompassEnum)m_legend.Compass; }
			set { m_legend.Compass = (C1.Win.C1ChartBase.CompassEnum)value; }
		}
		[Description("Gets or sets the location of the legend in chart control client coordinates.  Modifying this value will change LocationDefault")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point Location
		{
			get { return m_legend.Location; }
			set { m_legend.Location = value; }
		}
		[Description("Gets or sets the size of the legend in chart control client coordinates.  Modifying this value will change SizeDefault.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size Size
		{
			get { return m_legend.Size; }
			set { m_legend.Size = value; }
		}
		[Description("Gets or sets the default location of the legend.  Negative values will allow autopositioning.")]
		[XmlAttribute]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Point LocationDefault
		{
			get { return m_legend.LocationDefault; }
			set { m_legend.LocationDefault = value; }
		}
		public bool ShouldSerializeLocationDefault()
		{
			return (!(m_legend.LocationDefault.X == -1 && m_legend.LocationDefault.Y == -1));
		}
		public void ResetLocationDefault()
		{
			m_legend.LocationDefault = new Point(-1, -1);
		}
		[XmlAttribute]
		[Description("Gets or sets the default size of the legend.  Negative values will allow autopositioning.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Size SizeDefault
		{
			get { return m_legend.SizeDefault; }
			set { m_legend.SizeDefault = value; }
		}
		public bool ShouldSerializeSizeDefault()
		{
			return (!(m_legend.SizeDefault.Width == -1 && m_legend.SizeDefault.Height == -1));
		}
		public void ResetSizeDefault()
		{
			m_legend.SizeDefault = new Size(-1, -1);
		}
		[Description("Gets or sets the primary text of the legend")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public string Text
		{
			get { return m_legend.Text; }
			set { m_legend.Text = value; }
		}
		[Description("Gets the legend style. The legend style inherits from the C1Chart style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			// As with Title.Style, each read returns a new wrapper around the same legend style.
			get { return Style.newStyleFromBaseStyle(m_legend.Style); }
		}
		public bool ShouldSerializeStyle()
		{
			return m_legend.Style.isSpecialized();
		}
		public void ResetStyle()
		{
			m_legend.Style.clearSpecialization();
		}
		[Description("Gets or sets the legend visibility")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_legend.Visible; }
			set { m_legend.Visible = value; }
		}
		[XmlAttribute]
		[Description("Gets or sets the legend orientation")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public LegendOrientationEnum Orientation
		{
			get { return (LegendOrientationEnum)m_legend.Orientation; }
			set { m_legend.Orientation = (C1.Win.C1ChartBase.LegendOrientationEnum)value; }
		}
		#endregion Properties
	}

}
