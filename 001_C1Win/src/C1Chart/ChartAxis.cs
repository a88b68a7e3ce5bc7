using System;
using System.Drawing;
using System.Globalization;
using C1.Util.Styles;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// An axis of the chart area: its scale (chosen from the data or set), ticks, annotations,
	/// grid lines and title. X runs along the bottom (top when OnTop/North), Y on the left,
	/// Y2 on the right; Inverted areas swap X with the Y axes.
	/// </summary>
	internal class ChartAxis : iNotifyChanges
	{
		internal const int TickMajorLength = 5, TickMinorLength = 3, Gap = 2;

		readonly ChartArea m_area;
		readonly AxisIdEnum m_id;
		baseChartStyle m_style;
		string m_text = string.Empty;
		double m_min = 0, m_max = 1, m_unitMajor = 0.2, m_unitMinor = 0.1;
		bool m_autoMin = true, m_autoMax = true, m_autoMajor = true, m_autoMinor = true;
		FormatEnum m_annoFormat = FormatEnum.NumericGeneral;
		string m_annoFormatString = string.Empty;
		int m_annoRotation, m_thickness = 1;
		bool m_reversed, m_visible = true, m_isLog, m_onTop;
		TickMarksEnum m_tickMajor = TickMarksEnum.Outside, m_tickMinor = TickMarksEnum.None;
		TickLabelsEnum m_tickLabels = TickLabelsEnum.NextToAxis;
		ChartGridStyle m_gridMajor, m_gridMinor;
		AnnotationMethodEnum m_annoMethod = AnnotationMethodEnum.Values;
		ValueLabelsCollection m_valueLabels;
		CompassEnum m_compass;
		internal int _onTop;
		internal StringAlignment _alignment = StringAlignment.Center;
		internal Rectangle _rect;
		internal Rectangle _circularRect;

		/// <summary>An axis of no chart (with a style of its own).</summary>
		public ChartAxis() : this(null, AxisIdEnum.X, new baseChartStyle(new StyleContext().AddStyle("Axis", null))) { }

		internal ChartAxis(ChartArea area, AxisIdEnum id, baseChartStyle style)
		{
			m_area = area; m_id = id; m_style = style;
			m_gridMajor = new ChartGridStyle(this);
			m_gridMinor = new ChartGridStyle(this);
			m_valueLabels = new ValueLabelsCollection(this);
			m_compass = id == AxisIdEnum.X ? CompassEnum.South : id == AxisIdEnum.Y ? CompassEnum.West : CompassEnum.East;
			if (id == AxisIdEnum.Y2) m_visible = false;
		}

		public void NotifyChanges() { if (m_area != null) m_area.Invalidate(); }

		#region properties
		public baseChartStyle Style { get { return m_style; } }
		public string Name { get { return m_id == AxisIdEnum.X ? "AxisX" : m_id == AxisIdEnum.Y ? "AxisY" : "AxisY2"; } }
		public string Text { get { return m_text; } set { m_text = value ?? string.Empty; NotifyChanges(); } }

		/// <summary>The smallest value shown; reading it brings an automatic scale up to date with the data.</summary>
		public double Min { get { Update(); return m_min; } set { m_min = value; m_autoMin = false; NotifyChanges(); } }
		public double Max { get { Update(); return m_max; } set { m_max = value; m_autoMax = false; NotifyChanges(); } }
		public double UnitMajor { get { Update(); return m_unitMajor; } set { m_unitMajor = value; m_autoMajor = false; NotifyChanges(); } }
		public double UnitMinor { get { Update(); return m_unitMinor; } set { m_unitMinor = value; m_autoMinor = false; NotifyChanges(); } }
		public bool AutoMin { get { return m_autoMin; } set { m_autoMin = value; NotifyChanges(); } }
		public bool AutoMax { get { return m_autoMax; } set { m_autoMax = value; NotifyChanges(); } }
		public bool AutoMajor { get { return m_autoMajor; } set { m_autoMajor = value; NotifyChanges(); } }
		public bool AutoMinor { get { return m_autoMinor; } set { m_autoMinor = value; NotifyChanges(); } }
		public FormatEnum AnnoFormat { get { return m_annoFormat; } set { m_annoFormat = value; NotifyChanges(); } }
		public string AnnoFormatString { get { return m_annoFormatString; } set { m_annoFormatString = value ?? string.Empty; NotifyChanges(); } }
		public int AnnotationRotation { get { return m_annoRotation; } set { m_annoRotation = value; NotifyChanges(); } }
		public int Thickness { get { return m_thickness; } set { m_thickness = Math.Max(value, 0); NotifyChanges(); } }
		public bool Reversed { get { return m_reversed; } set { m_reversed = value; NotifyChanges(); } }
		public TickMarksEnum TickMajor { get { return m_tickMajor; } set { m_tickMajor = value; NotifyChanges(); } }
		public TickMarksEnum TickMinor { get { return m_tickMinor; } set { m_tickMinor = value; NotifyChanges(); } }
		public TickLabelsEnum TickLabels { get { return m_tickLabels; } set { m_tickLabels = value; NotifyChanges(); } }
		public ChartGridStyle GridMajor { get { return m_gridMajor; } set { m_gridMajor = value; value.m_notify = this; NotifyChanges(); } }
		public ChartGridStyle GridMinor { get { return m_gridMinor; } set { m_gridMinor = value; value.m_notify = this; NotifyChanges(); } }
		public AnnotationMethodEnum AnnoMethod { get { return m_annoMethod; } set { m_annoMethod = value; NotifyChanges(); } }
		public ValueLabelsCollection ValueLabels { get { return m_valueLabels; } }
		public bool OnTop { get { return m_onTop; } set { m_onTop = value; NotifyChanges(); } }
		public CompassEnum Compass { get { return m_compass; } set { m_compass = value; NotifyChanges(); } }
		public bool Visible { get { return m_visible; } set { m_visible = value; NotifyChanges(); } }
		public bool IsLogarithmic { get { return m_isLog; } set { m_isLog = value; NotifyChanges(); } }

		internal bool _isAxisX { get { return m_id == AxisIdEnum.X; } }
		/// <summary>Polar and radar charts draw their axes around a circle.</summary>
		internal bool _isCircular { get { return m_area != null && m_area.Chart != null && PlotCache.IsCircular(m_area.Chart); } }
		internal bool _isCartesian { get { return !_isCircular; } }
		internal bool isVertical { get { return _isAxisX == (m_area != null && m_area.Inverted); } }
		/// <summary>
		/// Whether the axis stands on the plot's far side (right or top): East for a vertical axis,
		/// North for a horizontal one; a compass of the other orientation (an inverted area) puts Y2 far.
		/// </summary>
		internal bool FarSide
		{
			get
			{
				bool ew = m_compass == CompassEnum.East || m_compass == CompassEnum.West;
				if (isVertical == ew) return m_compass == (isVertical ? CompassEnum.East : CompassEnum.North);
				return m_id == AxisIdEnum.Y2;
			}
		}
		#endregion

		#region scale
		void Update() { if (m_area != null && (m_autoMin || m_autoMax || m_autoMajor || m_autoMinor)) calculateParameters(null); }

		/// <summary>The data range this axis shows: X of all groups, Y of the group made first, Y2 of the second (Y's when it has none).</summary>
		bool DataRange(out double min, out double max)
		{
			min = double.MaxValue; max = double.MinValue;
			C1Chart chart = m_area == null ? null : m_area.Chart;
			if (chart == null) return false;
			for (int gi = 0; gi < chart.ChartGroups.Count; gi++)
			{
				if (m_id == AxisIdEnum.Y && gi != 0) continue;
				if (m_id == AxisIdEnum.Y2 && gi != 1) continue;
				ChartGroup cg = (ChartGroup)chart.ChartGroups.m_groups.m_byAxis[gi];
				ChartData cd = cg.ChartData;
				if (cd.SeriesList.Count == 0) continue;
				double xx = 0, xn = 0, yx = 0, yn = 0;
				if (m_isLog) cd.getDataExtremesPos(ref xx, ref xn, ref yx, ref yn, _isAxisX, !_isAxisX);
				else cd.getDataExtremes(ref xx, ref xn, ref yx, ref yn);
				double hi = _isAxisX ? xx : yx, lo = _isAxisX ? xn : yn;
				if (cd.IsHole(hi) || cd.IsHole(lo) || hi < lo) continue;
				PlotCache.AdjustRange(cg, _isAxisX, m_isLog, ref lo, ref hi);
				min = Math.Min(min, lo); max = Math.Max(max, hi);
			}
			if (min <= max) return true;
			if (m_id == AxisIdEnum.Y2 && m_area.AxisY != null)
			{
				min = m_area.AxisY.Min; max = m_area.AxisY.Max;
				return true;
			}
			return false;
		}

		/// <summary>A round step near range/n: 1, 2 or 5 times a power of ten.</summary>
		internal static double NiceStep(double range, int n)
		{
			if (!(range > 0)) return 1;
			double raw = range / n, p = Math.Pow(10, Math.Floor(Math.Log10(raw))), m = raw / p;
			return (m <= 1 ? 1 : m <= 2 ? 2 : m <= 5 ? 5 : 10) * p;
		}

		/// <summary>Chooses min, max and units where they are automatic: min and max from the data, widened to whole major units.</summary>
		internal void calculateParameters(Graphics g)
		{
			double lo, hi;
			if (!DataRange(out lo, out hi)) { lo = 0; hi = 1; }
			if (!m_autoMin) lo = m_min;
			if (!m_autoMax) hi = m_max;
			if (m_isLog)
			{
				if (lo <= 0) lo = hi > 0 ? hi / 10 : 1;
				if (hi <= lo) hi = lo * 10;
				if (m_autoMin) lo = Math.Pow(10, Math.Floor(Math.Log10(lo) + 1e-9));
				if (m_autoMax) hi = Math.Pow(10, Math.Ceiling(Math.Log10(hi) - 1e-9));
				if (hi <= lo) hi = lo * 10;
				m_min = lo; m_max = hi;
				if (m_autoMajor) m_unitMajor = 1;
				if (m_autoMinor) m_unitMinor = 1;
				return;
			}
			if (hi == lo)
			{
				double d = lo == 0 ? 1 : Math.Abs(lo) * 0.1;
				if (m_autoMin) lo -= d;
				if (m_autoMax) hi += d;
				if (hi <= lo) hi = lo + 1;
			}
			if (hi < lo) { double t = lo; lo = hi; hi = t; }
			double step = m_autoMajor ? NiceStep(hi - lo, 5) : m_unitMajor;
			if (!(step > 0)) step = NiceStep(hi - lo, 5);
			if (m_autoMin) lo = Math.Floor(lo / step + 1e-9) * step;
			if (m_autoMax) hi = Math.Ceiling(hi / step - 1e-9) * step;
			if (hi <= lo) hi = lo + step;
			m_min = lo; m_max = hi;
			if (m_autoMajor) m_unitMajor = NiceStep(hi - lo, 5);
			if (m_autoMinor) m_unitMinor = m_unitMajor / 2;
		}

		/// <summary>Where v lies between min (0) and max (1), on the log scale for a logarithmic axis.</summary>
		internal double Fraction(double v)
		{
			double f;
			if (m_isLog) f = v <= 0 ? double.NaN : (Math.Log10(v) - Math.Log10(m_min)) / (Math.Log10(m_max) - Math.Log10(m_min));
			else f = (v - m_min) / (m_max - m_min);
			return m_reversed ? 1 - f : f;
		}

		internal double FromFraction(double f)
		{
			if (m_reversed) f = 1 - f;
			if (m_isLog) return Math.Pow(10, Math.Log10(m_min) + f * (Math.Log10(m_max) - Math.Log10(m_min)));
			return m_min + f * (m_max - m_min);
		}

		/// <summary>The pixel of v along this axis in the plot rectangle (x for a horizontal axis, y for a vertical one).</summary>
		internal double ToPixel(double v, Rectangle plot)
		{
			double f = Fraction(v);
			return isVertical ? plot.Bottom - f * plot.Height : plot.Left + f * plot.Width;
		}

		internal double FromPixel(double p, Rectangle plot)
		{
			return FromFraction(isVertical ? (plot.Bottom - p) / plot.Height : (p - plot.Left) / plot.Width);
		}

		/// <summary>The values of major (or minor) ticks from min to max.</summary>
		internal double[] TickValues(bool major)
		{
			System.Collections.ArrayList l = new System.Collections.ArrayList();
			if (m_isLog)
			{
				for (double d = m_min; d <= m_max * (1 + 1e-9); d *= 10)
				{
					if (major) l.Add(d);
					else for (int k = 2; k < 10 && d * k < m_max; k++) l.Add(d * k);
				}
				return (double[])l.ToArray(typeof(double));
			}
			double step = major ? m_unitMajor : m_unitMinor;
			if (!(step > 0) || (m_max - m_min) / step > 1000) return new double[0];
			int digits = Math.Max(0, Math.Min(15, 1 - (int)Math.Floor(Math.Log10(step))));
			for (double k = Math.Ceiling(m_min / step - 1e-9); k * step <= m_max + step * 1e-9; k++)
				l.Add(Math.Round(k * step, digits));
			return (double[])l.ToArray(typeof(double));
		}

		internal string Format(double v)
		{
			string f = null;
			switch (m_annoFormat)
			{
				case FormatEnum.NumericManual: return v.ToString(m_annoFormatString);
				case FormatEnum.NumericCurrency: return v.ToString("C");
				case FormatEnum.NumericGeneral: return v.ToString("G");
				case FormatEnum.NumericExponential: return v.ToString("E");
				case FormatEnum.NumericPercentage: return v.ToString("P");
				case FormatEnum.NumericRoundtrip: return v.ToString("R");
				case FormatEnum.NumericHexadecimal: return ((long)Math.Round(v)).ToString("X");
				case FormatEnum.DateManual: f = m_annoFormatString; break;
				case FormatEnum.DateShort: f = "d"; break;
				case FormatEnum.DateLong: f = "D"; break;
				case FormatEnum.DateFullShortTime: f = "f"; break;
				case FormatEnum.DateFull: f = "F"; break;
				case FormatEnum.DateGeneralShortTime: f = "g"; break;
				case FormatEnum.DateGeneral: f = "G"; break;
				case FormatEnum.DateMonth: f = "M"; break;
				case FormatEnum.DateRFC1123: f = "R"; break;
				case FormatEnum.DateSortable: f = "s"; break;
				case FormatEnum.DateShortTime: f = "t"; break;
				case FormatEnum.DateLongTime: f = "T"; break;
				case FormatEnum.DateUniversalSortable: f = "u"; break;
				case FormatEnum.DateUniversal: f = "U"; break;
				case FormatEnum.DateYear: f = "yyyy"; break;
			}
			try { return CFDateTime.FromOADate(v).ToString(f); }
			catch (ArgumentException) { return string.Empty; }
		}

		/// <summary>The annotated values and their texts.</summary>
		internal void Annotations(out double[] vals, out string[] texts)
		{
			if (m_annoMethod == AnnotationMethodEnum.ValueLabels)
			{
				vals = m_valueLabels.getSortedDataValues(Math.Min(m_min, m_max), Math.Max(m_min, m_max));
				if (vals == null) { vals = new double[0]; texts = new string[0]; return; }
				texts = new string[vals.Length];
				for (int i = 0; i < vals.Length; i++) texts[i] = m_valueLabels.getStringValue(i);
				return;
			}
			vals = TickValues(true);
			texts = new string[vals.Length];
			for (int i = 0; i < vals.Length; i++) texts[i] = Format(vals[i]);
		}
		#endregion

		#region layout and drawing
		int TickOut(TickMarksEnum t, int len) { return (t == TickMarksEnum.Outside || t == TickMarksEnum.Cross) ? len : 0; }

		/// <summary>How far the annotations stand from the plot: the axis line, the outer ticks and a gap.</summary>
		int AnnoOffset { get { return Math.Max(m_thickness, 1) + Math.Max(TickOut(m_tickMajor, TickMajorLength), TickOut(m_tickMinor, TickMinorLength)) + Gap; } }

		SizeF MaxAnnoSize(Graphics g)
		{
			SizeF m = SizeF.Empty;
			if (m_tickLabels == TickLabelsEnum.None) return m;
			double[] v; string[] t;
			Annotations(out v, out t);
			foreach (string s in t)
			{
				SizeF z = g.MeasureString(s, m_style.Font);
				m = new SizeF(Math.Max(m.Width, z.Width), Math.Max(m.Height, z.Height));
			}
			return m;
		}

		SizeF TitleSize(Graphics g)
		{
			if (m_text.Length == 0) return SizeF.Empty;
			SizeF z = g.MeasureString(m_text, m_style.Font);
			return isVertical ? new SizeF(z.Height, z.Width) : z;
		}

		/// <summary>The space this axis takes beside the plot (across the axis), in pixels.</summary>
		internal int Extent(Graphics g)
		{
			if (!m_visible) return 0;
			calculateParameters(g);
			SizeF a = MaxAnnoSize(g), t = TitleSize(g);
			int e = AnnoOffset + (int)Math.Ceiling(isVertical ? a.Width : a.Height) + Gap;
			if (t.Width > 0) e += (int)Math.Ceiling(isVertical ? t.Width : t.Height) + Gap;
			return e;
		}

		/// <summary>Half the largest annotation along the axis: what overhangs the plot's ends.</summary>
		internal int Overhang(Graphics g)
		{
			if (!m_visible) return 0;
			SizeF a = MaxAnnoSize(g);
			return (int)Math.Ceiling((isVertical ? a.Height : a.Width) / 2);
		}

		/// <summary>Draws the grid lines of this axis across the plot.</summary>
		internal void DrawGrid(Graphics g, Rectangle plot)
		{
			DrawGridLines(g, plot, m_gridMinor, false);
			DrawGridLines(g, plot, m_gridMajor, true);
		}

		void DrawGridLines(Graphics g, Rectangle plot, ChartGridStyle gs, bool major)
		{
			using (Pen p = gs._createPen())
			{
				if (p == null) return;
				double[] vals;
				if (gs.AutoSpace || !(gs.Spacing > 0)) vals = TickValues(major);
				else
				{
					System.Collections.ArrayList l = new System.Collections.ArrayList();
					for (double k = Math.Ceiling(m_min / gs.Spacing - 1e-9); k * gs.Spacing <= m_max + 1e-9 * gs.Spacing && l.Count < 1000; k++) l.Add(k * gs.Spacing);
					vals = (double[])l.ToArray(typeof(double));
				}
				foreach (double v in vals)
				{
					float c = (float)ToPixel(v, plot);
					if (isVertical) g.DrawLine(p, plot.Left, c, plot.Right, c);
					else g.DrawLine(p, c, plot.Top, c, plot.Bottom);
				}
			}
		}

		/// <summary>Draws the axis line, ticks, annotations and title at the side of plot the axis stands on.</summary>
		internal void Draw(Graphics g, Rectangle plot)
		{
			if (!m_visible) return;
			bool far = FarSide, vert = isVertical;
			int sign = far ? -1 : 1;
			int basePos = vert ? (far ? plot.Right : plot.Left) : (far ? plot.Top : plot.Bottom);
			Color fc = m_style.ForeColor;
			int ext = Extent(g);
			_rect = vert ? new Rectangle(far ? basePos : basePos - ext, plot.Top, ext, plot.Height)
						 : new Rectangle(plot.Left, far ? basePos - ext : basePos, plot.Width, ext);
			using (Pen pen = new Pen(fc, Math.Max(m_thickness, 1)))
			using (Pen thin = new Pen(fc))
			using (Brush br = new SolidBrush(fc))
			{
				if (m_thickness > 0)
				{
					if (vert) g.DrawLine(pen, basePos, plot.Top, basePos, plot.Bottom);
					else g.DrawLine(pen, plot.Left, basePos, plot.Right, basePos);
				}
				DrawTicks(g, thin, plot, basePos, sign, m_tickMinor, TickMinorLength, TickValues(false));
				DrawTicks(g, thin, plot, basePos, sign, m_tickMajor, TickMajorLength, TickValues(true));
				int off = AnnoOffset;
				SizeF amax = MaxAnnoSize(g);
				if (m_tickLabels != TickLabelsEnum.None)
				{
					double[] vals; string[] texts;
					Annotations(out vals, out texts);
					using (StringFormat sf = new StringFormat())
					{
						for (int i = 0; i < vals.Length; i++)
						{
							float c = (float)ToPixel(vals[i], plot);
							if (vert)
							{
								sf.Alignment = far ? StringAlignment.Near : StringAlignment.Far; sf.LineAlignment = StringAlignment.Center;
								g.DrawString(texts[i], m_style.Font, br, basePos - sign * off, c, sf);
							}
							else
							{
								sf.Alignment = StringAlignment.Center; sf.LineAlignment = far ? StringAlignment.Far : StringAlignment.Near;
								g.DrawString(texts[i], m_style.Font, br, c, basePos + sign * off, sf);
							}
						}
					}
				}
				if (m_text.Length > 0)
				{
					int toff = off + (int)Math.Ceiling(vert ? amax.Width : amax.Height) + Gap;
					SizeF ts = g.MeasureString(m_text, m_style.Font);
					using (StringFormat sf = new StringFormat())
					{
						sf.Alignment = _alignment; sf.LineAlignment = StringAlignment.Center;
						if (vert)
						{
							float x = basePos - sign * (toff + ts.Height / 2);
							System.Drawing.Drawing2D.GraphicsState st = g.Save();
							g.TranslateTransform(x, plot.Top + plot.Height / 2f);
							g.RotateTransform(far ? 90 : 270);
							g.DrawString(m_text, m_style.Font, br, new RectangleF(-plot.Height / 2f, -ts.Height / 2, plot.Height, ts.Height), sf);
							g.Restore(st);
						}
						else
						{
							float y = basePos + sign * (toff + ts.Height / 2);
							g.DrawString(m_text, m_style.Font, br, new RectangleF(plot.Left, y - ts.Height / 2, plot.Width, ts.Height), sf);
						}
					}
				}
			}
		}

		void DrawTicks(Graphics g, Pen p, Rectangle plot, int basePos, int sign, TickMarksEnum kind, int len, double[] vals)
		{
			if (kind == TickMarksEnum.None) return;
			int outer = kind == TickMarksEnum.Inside ? 0 : len, inner = kind == TickMarksEnum.Outside ? 0 : len;
			foreach (double v in vals)
			{
				float c = (float)ToPixel(v, plot);
				if (isVertical) g.DrawLine(p, basePos - sign * outer, c, basePos + sign * inner, c);
				else g.DrawLine(p, c, basePos + sign * outer, c, basePos - sign * inner);
			}
		}
		#endregion
	}
}
