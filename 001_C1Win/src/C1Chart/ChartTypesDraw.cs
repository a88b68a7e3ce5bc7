using System;
using System.Collections;
using System.Drawing;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The drawing of the chart types besides the flat XY plot: bars, areas, pies, polar and radar
	/// charts on circular axes, bubbles, HiLo, HiLoOpenClose and candles, the 3D look of XY, bar
	/// and area groups (the plot area's View3D), and what each leaves in the plot cache (the pixel
	/// position of every data point).
	/// </summary>
	internal partial class PlotCache
	{
		#region helpers
		ChartDataSeriesCollection Series { get { return m_group.ChartData.SeriesList; } }
		bool Hole(double d) { return m_group.ChartData.IsHole(d); }
		static bool Drawn(ChartDataSeries s) { return s.Display != SeriesDisplayEnum.Hide && s.Display != SeriesDisplayEnum.Exclude; }
		double XP(double x) { return m_x.ToPixel(x, m_plot); }
		double YP(double y) { return m_y.ToPixel(y, m_plot); }
		/// <summary>The client point of a pixel along the X axis and one along the Y axis (swapped in an inverted area).</summary>
		PointF At(double xp, double yp) { return m_x.isVertical ? new PointF((float)yp, (float)xp) : new PointF((float)xp, (float)yp); }
		static Point Pt(PointF p) { return new Point(CFTools.Round(p.X), CFTools.Round(p.Y)); }
		static PointF Shift(PointF p, Size d) { return new PointF(p.X + d.Width, p.Y + d.Height); }
		static Color Darker(Color c) { return Color.FromArgb(c.A, c.R * 3 / 4, c.G * 3 / 4, c.B * 3 / 4); }
		Pen Outline() { return m_group.ShowOutline ? new Pen(m_group._chart._chartarea._plotarea.Style.ForeColor) : null; }

		/// <summary>Fills and outlines one polygon of data point (s, p) as an IndexedPoly.</summary>
		static void Poly(Graphics g, int s, int p, Brush b, Pen pen, params PointF[] pts)
		{
			IndexedPoly ip = new IndexedPoly(s, p, pts);
			ip.brush = b; ip.pen = pen;
			ip.Draw(g);
		}

		/// <summary>Stacks pd on the series before it (a hole counting as 0), at the same X or, byIndex, the same point index.</summary>
		PointD[] Stack(DataStacker st, PointD[] pd, bool byIndex)
		{
			PointD[] z = new PointD[pd.Length];
			for (int i = 0; i < pd.Length; i++) z[i] = new PointD(byIndex ? i : pd[i].X, Hole(pd[i].Y) ? 0 : pd[i].Y);
			st.StacksPoints(z, false);
			return st.PointDs;
		}

		/// <summary>The value bars and areas grow from: 0 held inside the axis range (the axis minimum on a log axis).</summary>
		double BaseValue()
		{
			double lo = Math.Min(m_y.Min, m_y.Max), hi = Math.Max(m_y.Min, m_y.Max);
			return m_y.IsLogarithmic ? lo : Math.Max(lo, Math.Min(hi, 0));
		}

		/// <summary>The smallest gap between distinct X values of the group (1 when there is none).</summary>
		static double MinSpacing(ChartGroup cg)
		{
			ArrayList xs = new ArrayList();
			foreach (ChartDataSeries s in cg.ChartData.SeriesList)
				if (s.Display != SeriesDisplayEnum.Exclude)
					foreach (PointD p in s.getXSortedPoints()) xs.Add(p.X);
			xs.Sort();
			double m = double.MaxValue;
			for (int i = 1; i < xs.Count; i++)
			{
				double d = (double)xs[i] - (double)xs[i - 1];
				if (d > 0 && d < m) m = d;
			}
			return m == double.MaxValue ? 1 : m;
		}

		/// <summary>
		/// Widens an axis' data range for the chart type of group cg: X by half a bar (bubble, candle) on
		/// both ends, Y of bars, areas, polar and radar charts down (or up) to 0 on a linear axis, and
		/// linear Y of bubbles on both ends by the largest bubble's share of the plot, so that bubbles up
		/// to half the plot stay whole at the top and bottom.
		/// </summary>
		internal static void AdjustRange(ChartGroup cg, bool isX, bool log, ref double lo, ref double hi)
		{
			Chart2DTypeEnum t = cg.ChartType;
			if (isX && (t == Chart2DTypeEnum.Bar || t == Chart2DTypeEnum.Bubble || t == Chart2DTypeEnum.HiLo || t == Chart2DTypeEnum.HiLoOpenClose || t == Chart2DTypeEnum.Candle))
			{
				double h = MinSpacing(cg) / 2;
				if (!log || lo - h > 0) { lo -= h; hi += h; }
			}
			else if (!isX && !log && (t == Chart2DTypeEnum.Bar || t == Chart2DTypeEnum.Area || t == Chart2DTypeEnum.Polar || t == Chart2DTypeEnum.Radar))
			{
				lo = Math.Min(lo, 0); hi = Math.Max(hi, 0);
			}
			else if (!isX && !log && t == Chart2DTypeEnum.Bubble)
			{
				double h = (hi - lo) * Math.Max(cg.Bubble.MinimumSize, cg.Bubble.MaximumSize) / 100;
				lo -= h; hi += h;
			}
		}
		#endregion

		#region area kind, 3D walls
		/// <summary>The group that shapes the plot area: the first group with series (else the first).</summary>
		static ChartGroup AreaGroup(C1Chart c)
		{
			ChartGroups gs = c.ChartGroups;
			for (int i = 0; i < gs.Count; i++) if (gs[i].ChartData.SeriesList.Count > 0) return gs[i];
			return gs[0];
		}

		static Chart2DTypeEnum AreaKind(C1Chart c) { return AreaGroup(c).ChartType; }

		internal static bool IsCircular(C1Chart c) { return IsCircular(AreaGroup(c)); }
		/// <summary>Whether group cg is drawn on the circle (polar or radar).</summary>
		static bool IsCircular(ChartGroup cg) { return cg.ChartType == Chart2DTypeEnum.Polar || cg.ChartType == Chart2DTypeEnum.Radar; }
		internal static bool IsCartesian(C1Chart c) { return !IsCircular(c) && AreaKind(c) != Chart2DTypeEnum.Pie; }

		/// <summary>Where the back of a 3D plot lies from its front: Depth pixels turned by Rotation (sideways) and Elevation (up).</summary>
		internal static Size Offset3D(C1Chart c)
		{
			View3D v = c._chartarea._plotarea.m_view3d;
			if (v.Depth <= 0) return Size.Empty;
			return new Size(CFTools.Round(v.Depth * Math.Sin(v.Rotation * baseChartUtils.toRadian)), -CFTools.Round(v.Depth * Math.Sin(v.Elevation * baseChartUtils.toRadian)));
		}

		/// <summary>The depth offset this group is drawn with (empty when it is flat).</summary>
		Size Depth3D { get { return m_group.Is3DPlot && IsCartesian(m_group._chart) ? Offset3D(m_group._chart) : Size.Empty; } }

		/// <summary>
		/// For a 3D cartesian chart, draws the back wall, floor and side wall behind the data and
		/// gives the front rectangle the axes and data use; otherwise gives plot back.
		/// </summary>
		internal static Rectangle DrawBackWalls(Graphics g, C1Chart c, Rectangle plot)
		{
			Size d = Offset3D(c);
			if (d.IsEmpty || !IsCartesian(c) || !c.ChartGroups.Is3DPlot) return plot;
			int ax = Math.Abs(d.Width), ay = Math.Abs(d.Height);
			if (ax >= plot.Width - 1 || ay >= plot.Height - 1) return plot;
			Rectangle front = new Rectangle(plot.X + (d.Width < 0 ? ax : 0), plot.Y + (d.Height < 0 ? ay : 0), plot.Width - ax, plot.Height - ay);
			Rectangle back = front; back.Offset(d.Width, d.Height);
			float fy = d.Height < 0 ? front.Bottom : front.Top, sx = d.Width > 0 ? front.Left : front.Right;
			using (Pen pen = new Pen(c._chartarea._plotarea.Style.ForeColor))
			using (Brush wall = new SolidBrush(Color.FromArgb(40, c._chartarea._plotarea.Style.ForeColor)))
			{
				Poly(g, -1, -1, wall, pen, new PointF(front.Left, fy), new PointF(front.Right, fy), new PointF(back.Right, fy + d.Height), new PointF(back.Left, fy + d.Height));
				Poly(g, -1, -1, wall, pen, new PointF(sx, front.Top), new PointF(sx, front.Bottom), new PointF(sx + d.Width, back.Bottom), new PointF(sx + d.Width, back.Top));
				g.DrawRectangle(pen, back);
			}
			return front;
		}
		#endregion

		/// <summary>Draws the group as its chart type gives (all but the flat XY plot).</summary>
		void DrawType(Graphics g)
		{
			Region clip = g.Clip;
			if (IsCartesian(m_group._chart)) g.SetClip(Rectangle.Inflate(m_plot, 1 + Math.Abs(Depth3D.Width), 1 + Math.Abs(Depth3D.Height)));
			try
			{
				switch (m_group.ChartType)
				{
					case Chart2DTypeEnum.Bar: DrawBars(g); break;
					case Chart2DTypeEnum.Area: DrawAreas(g); break;
					case Chart2DTypeEnum.Pie: DrawPies(g); break;
					case Chart2DTypeEnum.Polar: case Chart2DTypeEnum.Radar: DrawCircular(g); break;
					case Chart2DTypeEnum.Bubble: DrawBubbles(g); break;
					default: DrawHiLo(g); break;
				}
			}
			finally { g.Clip = clip; }
		}

		#region XY ribbons
		/// <summary>An XY plot in 3D: each line as a ribbon running back by the depth, then the lines and symbols.</summary>
		void DrawRibbons(Graphics g)
		{
			Size d = Depth3D;
			using (Pen pen = Outline())
				for (int si = 0; si < Series.Count; si++)
				{
					if (!Drawn(Series[si])) continue;
					using (Brush b = new SolidBrush(Darker(Series[si].LineStyle.Color)))
					{
						Point[] ps = m_pos[si];
						for (int i = 0; i + 1 < ps.Length; i++)
							if (PointD.isPoint(ps[i]) && PointD.isPoint(ps[i + 1]))
								Poly(g, si, i, b, pen, ps[i], ps[i + 1], Shift(ps[i + 1], d), Shift(ps[i], d));
					}
				}
			DrawXY(g);
		}
		#endregion

		#region bars
		/// <summary>
		/// Bars: each X gets a cluster ClusterWidth percent of the smallest X gap wide; its series
		/// stand side by side, overlapping by ClusterOverlap percent of a bar, or one on the other
		/// when stacked. A bar runs from the base value (the running total when stacked) to Y.
		/// </summary>
		void DrawBars(Graphics g)
		{
			ChartDataSeriesCollection sl = Series;
			bool stacked = m_group._isStacked;
			int n = 0;
			foreach (ChartDataSeries s in sl) if (s.Display != SeriesDisplayEnum.Exclude) n++;
			if (n == 0) return;
			double gap = MinSpacing(m_group), o = m_group.Bar.ClusterOverlap / 100.0, baseY = BaseValue();
			int k = stacked ? 1 : n;
			DataStacker st = new DataStacker();
			Size d = Depth3D;
			using (Pen pen = Outline())
				for (int si = 0, slot = 0; si < sl.Count; si++)
				{
					ChartDataSeries s = sl[si];
					if (s.Display == SeriesDisplayEnum.Exclude) continue;
					PointD[] pd = s.PointData.CopyDataOutPD(), tops = stacked ? Stack(st, pd, false) : pd;
					using (Brush b = new SolidBrush(s.LineStyle.Color))
						for (int i = 0; i < pd.Length; i++)
						{
							m_pos[si][i] = PointD.nopoint;
							if (Hole(pd[i].X) || Hole(pd[i].Y)) continue;
							double cw = Math.Abs(XP(pd[i].X + gap / 2) - XP(pd[i].X - gap / 2)) * m_group.Bar.ClusterWidth / 100.0;
							double bw = cw / (1 + (k - 1) * (1 - o)), left = XP(pd[i].X) - cw / 2 + (stacked ? 0 : slot * bw * (1 - o));
							if (double.IsNaN(left)) continue;
							double y0 = YP(stacked ? tops[i].Y - pd[i].Y : baseY), y1 = YP(tops[i].Y);
							m_pos[si][i] = Pt(At(left + bw / 2, y1));
							if (Drawn(s)) Box(g, si, i, At(left, y0), At(left + bw, y1), b, pen, d);
						}
					slot++;
				}
		}

		/// <summary>A bar between corners a and b, with its top and side faces when d is a 3D depth.</summary>
		static void Box(Graphics g, int si, int i, PointF a, PointF b, Brush br, Pen pen, Size d)
		{
			RectangleF r = RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
			if (!d.IsEmpty)
				using (Brush dark = new SolidBrush(Darker(((SolidBrush)br).Color)))
				{
					float sx = d.Width > 0 ? r.Right : r.Left, ty = d.Height < 0 ? r.Top : r.Bottom;
					Poly(g, si, i, dark, pen, new PointF(sx, r.Top), new PointF(sx, r.Bottom), new PointF(sx + d.Width, r.Bottom + d.Height), new PointF(sx + d.Width, r.Top + d.Height));
					Poly(g, si, i, dark, pen, new PointF(r.Left, ty), new PointF(r.Right, ty), new PointF(r.Right + d.Width, ty + d.Height), new PointF(r.Left + d.Width, ty + d.Height));
				}
			Poly(g, si, i, br, pen, new PointF(r.Left, r.Top), new PointF(r.Right, r.Top), new PointF(r.Right, r.Bottom), new PointF(r.Left, r.Bottom));
		}
		#endregion

		#region areas
		/// <summary>
		/// Areas: each run of points between holes is filled down to the base value, or, when
		/// stacked, down to the series below (a hole then counts as 0).
		/// </summary>
		void DrawAreas(Graphics g)
		{
			bool stacked = m_group._isStacked;
			DataStacker st = new DataStacker();
			double baseY = BaseValue();
			Size d = Depth3D;
			using (Pen pen = Outline())
				for (int si = 0; si < Series.Count; si++)
				{
					ChartDataSeries s = Series[si];
					if (s.Display == SeriesDisplayEnum.Exclude) continue;
					PointLists pl = new PointLists(m_group.ChartData.Hole, s.PointData.CopyDataOutPD());
					pl.ZeroHolesEx = stacked;
					pl.makeLists();
					using (Brush b = new SolidBrush(s.LineStyle.Color), dark = new SolidBrush(Darker(s.LineStyle.Color)))
						for (int r = 0; r < pl.Count; r++)
						{
							PointD[] run = pl[r], top = run;
							if (stacked) { st.StacksPoints(run, false); top = st.PointDs; }
							if (!Drawn(s) || run.Length == 0) continue;
							PointF[] poly = new PointF[run.Length * 2];
							for (int i = 0; i < run.Length; i++)
							{
								poly[i] = At(XP(top[i].X), YP(top[i].Y));
								poly[poly.Length - 1 - i] = At(XP(top[i].X), YP(stacked ? top[i].Y - run[i].Y : baseY));
							}
							if (!d.IsEmpty)
								for (int i = 0; i < run.Length; i++)
								{
									PointF p = poly[i], q = i + 1 < run.Length ? poly[i + 1] : poly[poly.Length - 1 - i];
									Poly(g, si, -1, dark, pen, p, q, Shift(q, d), Shift(p, d));
								}
							Poly(g, si, -1, b, pen, poly);
						}
				}
		}
		#endregion

		#region pies
		/// <summary>
		/// Pies: one pie per point index, laid out in a grid; each series is a slice of
		/// Y / (sum of the pie's Y) of the circle, the first starting at Pie.Start degrees
		/// (clockwise from 3 o'clock). A slice is pushed out from the centre by Offset percent of
		/// the radius. The pies after the first are Pie.OtherOffset percent smaller across. With Use3D
		/// and a View3D depth the pie is tilted by the elevation and gets side walls Depth pixels high.
		/// </summary>
		void DrawPies(Graphics g)
		{
			ChartDataSeriesCollection sl = Series;
			int np = 0, maxOff = 0;
			for (int si = 0; si < sl.Count; si++)
			{
				for (int i = 0; i < m_pos[si].Length; i++) m_pos[si][i] = PointD.nopoint;
				if (sl[si].Display == SeriesDisplayEnum.Exclude) continue;
				np = Math.Max(np, sl[si].Length);
				maxOff = Math.Max(maxOff, sl[si].Offset);
			}
			if (np == 0) return;
			View3D v = m_group._chart._chartarea._plotarea.m_view3d;
			bool is3d = m_group.Use3D && v.Depth > 0;
			float tilt = is3d && v.Elevation > 0 ? (float)Math.Sin(v.Elevation * baseChartUtils.toRadian) : 1f, depth = is3d ? v.Depth : 0;
			int cols = (int)Math.Ceiling(Math.Sqrt(np)), rows = (np + cols - 1) / cols;
			float cw = m_plot.Width / (float)cols, ch = m_plot.Height / (float)rows;
			float first = Math.Max(1f, Math.Min(cw / 2, (ch - depth) / (2 * tilt)) / (1 + maxOff / 100f) - 2);
			ArrayList tops = new ArrayList(), sides = new ArrayList();
			using (Pen pen = Outline())
			{
				for (int p = 0; p < np; p++)
				{
					double total = 0;
					foreach (ChartDataSeries s in sl) total += SliceValue(s, p);
					if (total <= 0) continue;
					float rad = p == 0 ? first : Math.Max(1f, first * (100 - m_group.Pie.OtherOffset) / 100f);
					PointF c = new PointF(m_plot.X + cw * (p % cols + 0.5f), m_plot.Y + ch * (p / cols + 0.5f) - depth / 2);
					float a = m_group.Pie.Start;
					for (int si = 0; si < sl.Count; si++)
					{
						double val = SliceValue(sl[si], p);
						if (val <= 0) continue;
						float sweep = (float)(360 * val / total), mid = (a + sweep / 2) * (float)baseChartUtils.toRadian;
						float off = rad * sl[si].Offset / 100f;
						RectangleF rf = new RectangleF(c.X + off * (float)Math.Cos(mid) - rad, c.Y + off * tilt * (float)Math.Sin(mid) - rad * tilt, 2 * rad, 2 * rad * tilt);
						m_pos[si][p] = Pt(new PointF(rf.X + rad + rad * 0.6f * (float)Math.Cos(mid), rf.Y + rad * tilt + rad * tilt * 0.6f * (float)Math.Sin(mid)));
						if (Drawn(sl[si]))
						{
							Color col = sl[si].LineStyle.Color;
							tops.Add(new IndexedPie(si, p, pen, new SolidBrush(col), Rectangle.Round(rf), a, sweep));
							((IndexedPie)tops[tops.Count - 1]).rectf = rf;
							if (is3d)
								for (float lo = 0; lo < 720; lo += 360)
								{
									float s0 = Math.Max(a % 360 + (a < 0 ? 360 : 0), lo), s1 = Math.Min(a % 360 + (a < 0 ? 360 : 0) + sweep, lo + 180);
									if (s1 - s0 < 0.5f) continue;
									PieCylindricSide side = new PieCylindricSide(si, p, rf, s0 % 360, s1 - s0, depth);
									side.pen = pen; side.brush = new SolidBrush(Darker(col));
									sides.Add(side);
								}
						}
						a += sweep;
					}
				}
				foreach (PieCylindricSide s in sides) { s.Draw(g); s.brush.Dispose(); }
				foreach (IndexedPie ip in tops)
				{
					g.FillPie(ip.brush, ip.rectf.X, ip.rectf.Y, ip.rectf.Width, ip.rectf.Height, ip.start, ip.sweep);
					if (ip.pen != null) g.DrawPie(ip.pen, ip.rectf.X, ip.rectf.Y, ip.rectf.Width, ip.rectf.Height, ip.start, ip.sweep);
					ip.brush.Dispose();
				}
			}
		}

		/// <summary>A series' slice of pie p: its Y there, nothing for a hole, a negative value or an excluded series.</summary>
		double SliceValue(ChartDataSeries s, int p)
		{
			if (s.Display == SeriesDisplayEnum.Exclude) return 0;
			double y = m_group.ChartData.Hole;
			s.m_cpdata.getArrayElementValue(ChartPointData._arrayIndexEnum.Y, p, ref y);
			return Hole(y) || y < 0 ? 0 : y;
		}
		#endregion

		#region polar and radar
		/// <summary>The centre and radius of the circle of a polar or radar plot inside plot.</summary>
		internal static void Circle(ChartArea area, Rectangle plot, out PointF c, out float r)
		{
			c = new PointF(plot.X + plot.Width / 2f, plot.Y + plot.Height / 2f);
			float m = area.AxisX.Visible ? area.AxisX.Style.Font.GetHeight() * 2.5f : 4;
			r = Math.Max(1, Math.Min(plot.Width, plot.Height) / 2f - m);
		}

		/// <summary>The settings object of a polar or radar group.</summary>
		static Circular Settings(ChartGroup cg) { return cg.ChartType == Chart2DTypeEnum.Radar ? (Circular)cg.Radar : cg.Polar; }

		/// <summary>The number of spokes of a radar group: its longest series.</summary>
		static int Spokes(ChartGroup cg)
		{
			int n = 0;
			foreach (ChartDataSeries s in cg.ChartData.SeriesList) if (s.Display != SeriesDisplayEnum.Exclude) n = Math.Max(n, s.Length);
			return Math.Max(n, 1);
		}

		/// <summary>The client point at angle (degrees, counter-clockwise from 3 o'clock) and radius fraction f of the circle.</summary>
		static PointF OnCircle(PointF c, float r, double deg, double f)
		{
			double a = deg * baseChartUtils.toRadian;
			return new PointF((float)(c.X + r * f * Math.Cos(a)), (float)(c.Y - r * f * Math.Sin(a)));
		}

		/// <summary>Where Y lies along the radius: 0 at the centre (axis minimum), 1 on the circle.</summary>
		double RadiusFraction(double y) { double f = m_y.Fraction(y); return double.IsNaN(f) ? 0 : Math.Max(0, Math.Min(1, f)); }

		/// <summary>The client point of data (x, y) on the circle: x the angle from the start (degrees or radians as set), y along the radius.</summary>
		PointF CircularPoint(double x, double y)
		{
			PointF c; float r;
			Circle(m_group._chart._chartarea, m_plot, out c, out r);
			return OnCircle(c, r, Settings(m_group).GetStartDegrees() + Settings(m_group)._toDegrees(x), RadiusFraction(y));
		}

		/// <summary>The inverse of CircularPoint: the angle from the start (within one turn) and the Y value at that distance from the centre.</summary>
		PointD CircularData(int x, int y)
		{
			PointF c; float r;
			Circle(m_group._chart._chartarea, m_plot, out c, out r);
			double dx = x - c.X, dy = c.Y - y, deg = Math.Atan2(dy, dx) / baseChartUtils.toRadian - Settings(m_group).GetStartDegrees();
			return new PointD(Settings(m_group)._fromDegrees((deg % 360 + 360) % 360), m_y.FromFraction(Math.Sqrt(dx * dx + dy * dy) / r));
		}

		/// <summary>
		/// Polar: X is the angle (degrees or radians as Polar.Degrees says) added to the start angle,
		/// Y the distance from the centre. Radar: point i stands on spoke i of as many spokes as
		/// the longest series has, the series closed into a polygon (filled when Radar.Filled).
		/// Stacked groups add each series to those before it at the same X (radar: same spoke).
		/// </summary>
		void DrawCircular(Graphics g)
		{
			bool radar = m_group.ChartType == Chart2DTypeEnum.Radar, stacked = m_group._isStacked;
			Circular cs = Settings(m_group);
			int n = Spokes(m_group);
			PointF c; float r;
			Circle(m_group._chart._chartarea, m_plot, out c, out r);
			DataStacker st = new DataStacker();
			for (int si = 0; si < Series.Count; si++)
			{
				ChartDataSeries s = Series[si];
				if (s.Display == SeriesDisplayEnum.Exclude) { for (int i = 0; i < m_pos[si].Length; i++) m_pos[si][i] = PointD.nopoint; continue; }
				PointD[] pd = s.PointData.CopyDataOutPD(), ys = stacked ? Stack(st, pd, radar) : pd;
				for (int i = 0; i < pd.Length; i++)
				{
					bool hole = Hole(pd[i].Y) || (!radar && Hole(pd[i].X));
					double deg = cs.GetStartDegrees() + (radar ? 360.0 * i / n : cs._toDegrees(pd[i].X));
					m_pos[si][i] = hole ? PointD.nopoint : Pt(OnCircle(c, r, deg, RadiusFraction(ys[i].Y)));
				}
				if (!Drawn(s)) continue;
				Point[] ps = m_pos[si];
				bool closed = radar && Array.IndexOf(ps, PointD.nopoint) < 0 && ps.Length > 2;
				if (closed && m_group.Radar.Filled)
					using (Brush b = new SolidBrush(Color.FromArgb(128, s.LineStyle.Color))) g.FillPolygon(b, ps);
				using (Pen pen = s.LineStyle._createPen())
					if (pen != null)
					{
						if (closed) g.DrawPolygon(pen, ps);
						else
							for (int i = 0; i + 1 < ps.Length; i++)
								if (PointD.isPoint(ps[i]) && PointD.isPoint(ps[i + 1])) g.DrawLine(pen, ps[i], ps[i + 1]);
					}
				s.SymbolStyle.Draw(g, ps);
			}
		}

		/// <summary>A polar angle annotation: degrees, or radians as multiples of pi when Polar.PiRatioAnnotations.</summary>
		static string AngleText(Circular cs, ChartAxis x, double deg)
		{
			if (cs.Degrees) return x.Format(deg);
			Polar p = cs as Polar;
			if (p == null || !p.PiRatioAnnotations) return x.Format(Math.Round(deg * baseChartUtils.toRadian, 2));
			int num = (int)Math.Round(deg / 30), den = 6;
			for (int k = 2; k <= 3; k++) while (num % k == 0 && den % k == 0) { num /= k; den /= k; }
			if (num == 0) return "0";
			string t = (num == 1 ? "" : num.ToString()) + "\u03C0";
			return den == 1 ? t : t + "/" + den;
		}

		/// <summary>A radar spoke's annotation: X formatted, or the text of its value label when the X axis annotates by value labels.</summary>
		static string SpokeText(ChartAxis x, double v)
		{
			if (x.AnnoMethod == AnnotationMethodEnum.ValueLabels)
			{
				foreach (ValueLabel vl in x.ValueLabels) if (vl.Value == v) return vl.Text;
				return string.Empty;
			}
			return x.Format(v);
		}

		/// <summary>
		/// The circular axes of a polar or radar area: rings (polar) or webs (radar) at the Y
		/// axis' major values with their annotations along the start spoke, and spokes with the
		/// angle (polar, every 30 degrees) or X (radar) annotations around the circle.
		/// </summary>
		internal static void DrawCircularGrid(Graphics g, ChartArea area, Rectangle plot)
		{
			C1Chart chart = area.Chart;
			if (!IsCircular(chart)) return;
			ChartGroup cg = AreaGroup(chart);
			bool radar = cg.ChartType == Chart2DTypeEnum.Radar;
			Circular cs = Settings(cg);
			ChartAxis ax = area.AxisX, ay = area.AxisY;
			ay.calculateParameters(g);
			PointF c; float r;
			Circle(area, plot, out c, out r);
			ax._circularRect = Rectangle.Round(new RectangleF(c.X - r, c.Y - r, 2 * r, 2 * r));
			int n = radar ? Spokes(cg) : 12;
			double start = cs.GetStartDegrees();
			PointD[] xs = radar && cg.ChartData.SeriesList.Count > 0 ? cg.ChartData.SeriesList[0].PointData.CopyDataOutPD() : new PointD[0];
			using (Pen grid = ay.GridMajor._createPen() ?? new Pen(Color.LightGray))
			using (Pen axis = new Pen(ax.Style.ForeColor))
			using (Brush tb = new SolidBrush(ay.Style.ForeColor))
			using (StringFormat sf = new StringFormat())
			{
				sf.Alignment = sf.LineAlignment = StringAlignment.Center;
				foreach (double v in ay.TickValues(true))
				{
					double f = ay.Fraction(v);
					if (double.IsNaN(f) || f <= 0 || f > 1 + 1e-9) continue;
					if (radar)
					{
						PointF[] web = new PointF[n];
						for (int i = 0; i < n; i++) web[i] = OnCircle(c, r, start + 360.0 * i / n, f);
						if (n > 2) g.DrawPolygon(grid, web);
					}
					else g.DrawEllipse(grid, (float)(c.X - r * f), (float)(c.Y - r * f), (float)(2 * r * f), (float)(2 * r * f));
				}
				if (!ax.Visible) { }
				else if (radar)
				{
					PointF[] rim = new PointF[n];
					for (int i = 0; i < n; i++) rim[i] = OnCircle(c, r, start + 360.0 * i / n, 1);
					if (n > 2) g.DrawPolygon(axis, rim);
				}
				else g.DrawEllipse(axis, c.X - r, c.Y - r, 2 * r, 2 * r);
				for (int i = 0; i < n && ax.Visible; i++)
				{
					double deg = radar ? start + 360.0 * i / n : start + 30 * i;
					g.DrawLine(axis, c, OnCircle(c, r, deg, 1));
					string t = radar ? (i < xs.Length ? SpokeText(ax, xs[i].X) : (i + 1).ToString()) : AngleText(cs, ax, 30 * i);
					PointF at = OnCircle(c, r + ax.Style.Font.GetHeight() * 1.2f, deg, 1);
					g.DrawString(t, ax.Style.Font, tb, at, sf);
				}
				if (ay.Visible)
				{
					double[] vals; string[] texts;
					ay.Annotations(out vals, out texts);
					sf.Alignment = StringAlignment.Near; sf.LineAlignment = StringAlignment.Near;
					for (int i = 0; i < vals.Length; i++)
					{
						double f = ay.Fraction(vals[i]);
						if (!double.IsNaN(f) && f >= 0 && f <= 1 + 1e-9) g.DrawString(texts[i], ay.Style.Font, tb, OnCircle(c, r, start, f), sf);
					}
				}
			}
		}
		#endregion

		#region bubbles
		/// <summary>
		/// Bubbles: a circle at (X, Y) whose size grows with Y1 from MinimumSize to MaximumSize
		/// percent of the plot's smaller side, as the diameter or the area says (EncodingMethod).
		/// </summary>
		void DrawBubbles(Graphics g)
		{
			double lo = double.MaxValue, hi = double.MinValue;
			foreach (ChartDataSeries s in Series)
				if (s.Display != SeriesDisplayEnum.Exclude && s.m_cpdata.Y1 != null)
					foreach (double v in s.m_cpdata.Y1) if (!Hole(v)) { lo = Math.Min(lo, v); hi = Math.Max(hi, v); }
			Bubble bb = m_group.Bubble;
			float side = Math.Min(m_plot.Width, m_plot.Height) / 100f;
			using (Pen pen = Outline())
				for (int si = 0; si < Series.Count; si++)
				{
					ChartDataSeries s = Series[si];
					if (!Drawn(s)) continue;
					using (Brush b = new SolidBrush(s.SymbolStyle.Color))
						for (int i = 0; i < m_pos[si].Length; i++)
						{
							double[] v = s.m_cpdata[i];
							if (!PointD.isPoint(m_pos[si][i]) || Hole(v[2])) continue;
							float d = BubbleSize(bb, v[2], lo, hi) * side;
							RectangleF rf = new RectangleF(m_pos[si][i].X - d / 2, m_pos[si][i].Y - d / 2, d, d);
							g.FillEllipse(b, rf);
							if (pen != null) g.DrawEllipse(pen, rf.X, rf.Y, rf.Width, rf.Height);
						}
				}
		}

		/// <summary>The diameter (in percent of the plot) of a bubble of size v among sizes lo..hi.</summary>
		internal static float BubbleSize(Bubble bb, double v, double lo, double hi)
		{
			double f = hi > lo ? (v - lo) / (hi - lo) : 1;
			if (bb.EncodingMethod == BubbleMethodEnum.Diameter) return (float)(bb.MinimumSize + f * bb._bubSizeDiff);
			double a0 = bb.MinimumSize * bb.MinimumSize, a1 = bb.MaximumSize * bb.MaximumSize;
			return (float)Math.Sqrt(a0 + f * (a1 - a0));
		}
		#endregion

		#region HiLo, HiLoOpenClose, candles
		/// <summary>
		/// HiLo: a line from Y (high) to Y1 (low) at X. HiLoOpenClose adds ticks at Y2 (open, to the
		/// left) and Y3 (close, to the right), or across the whole width with FullWidth. Candle: a
		/// body from open to close over the high-low line; the falling (or, without FillFalling,
		/// the rising) bodies are left hollow when FillTransparent. Widths come from the symbol size.
		/// </summary>
		void DrawHiLo(Graphics g)
		{
			Chart2DTypeEnum t = m_group.ChartType;
			HiLoData h = m_group.HiLoData;
			for (int si = 0; si < Series.Count; si++)
			{
				ChartDataSeries s = Series[si];
				if (!Drawn(s)) continue;
				float w = Math.Max(s.SymbolStyle.Size, 2);
				using (Pen pen = s.LineStyle._createPen() ?? new Pen(s.LineStyle.Color))
				using (Brush fill = new SolidBrush(s.SymbolStyle.Color))
					for (int i = 0; i < m_pos[si].Length; i++)
					{
						double[] v = s.m_cpdata[i];
						if (Hole(v[0]) || Hole(v[1]) || Hole(v[2])) continue;
						double xp = XP(v[0]);
						g.DrawLine(pen, At(xp, YP(v[1])), At(xp, YP(v[2])));
						if (t == Chart2DTypeEnum.HiLo || Hole(v[3]) || Hole(v[4])) continue;
						double yo = YP(v[3]), yc = YP(v[4]);
						if (t == Chart2DTypeEnum.Candle)
						{
							bool falling = v[4] < v[3], hollow = h.FillTransparent && falling == h.FillFalling;
							PointF a = At(xp - w / 2, yo), b = At(xp + w / 2, yc);
							RectangleF r = RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
							if (!hollow) g.FillRectangle(fill, r);
							g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
							continue;
						}
						float half = h.FullWidth ? w / 2 : 0;
						if (h.ShowOpen) g.DrawLine(pen, At(xp - w / 2, yo), At(xp + half, yo));
						if (h.ShowClose) g.DrawLine(pen, At(xp - half, yc), At(xp + w / 2, yc));
					}
			}
		}
		#endregion
	}
}
