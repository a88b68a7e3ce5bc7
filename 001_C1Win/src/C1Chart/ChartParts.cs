/*
 * Lays out and draws the plot region and the series legend. ChartArea.Draw first runs
 * AutoPosition, which places the area, insets it by the style and margins, and shrinks the plot
 * rectangle to leave room for each axis. It then paints the background, back walls and grid, then
 * each group's data through a new PlotCache stored on the group, then the plot border and the
 * axes. ChartLegend.AutoPosition gathers one entry per series shown in the legend, measures the
 * labels to size and place the legend, and records each entry's rectangle. Draw, SeriesFromCoord
 * and RectFromSeries all use those rectangles, so they reflect only the most recent layout.
 */
using System;
using System.Collections;
using System.Drawing;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>The plot rectangle of the chart area: where the data are drawn.</summary>
	internal class ChartPlot : baseChartRect
	{
		internal View3D m_view3d;
		readonly AlarmZonesCollection m_alarmZones = new AlarmZonesCollection();
		internal readonly ChartArea m_area;

		public ChartPlot(baseChartStyle style, iChartRect owner, ChartArea area) : base(style, owner)
		{
			m_area = area;
			// The 3D view is given the chart owner, not this plot, so a change to it invalidates
			// the owner.
			m_view3d = new View3D(owner);
		}

		public AlarmZonesCollection AlarmZones { get { return m_alarmZones; } }
		internal int _left { get { return m_location.X; } }
		internal int _top { get { return m_location.Y; } }
		/// <summary>
		/// As with Rectangle.Right, this edge lies just outside the plot.
		/// </summary>
		internal int _right { get { return m_location.X + m_size.Width; } }
		internal int _bottom { get { return m_location.Y + m_size.Height; } }
	}

	/// <summary>The chart area: axes around the plot area, inside margins.</summary>
	internal class ChartArea : baseChartRect
	{
		readonly C1Chart m_chart;
		internal ChartPlot _plotarea;
		internal ChartAxis AxisX, AxisY, AxisY2;
		readonly baseChartMargin m_margins;
		AxesCollection m_axes;
		bool m_inverted;

		public ChartArea(baseChartStyle style, C1Chart chart, baseChartStyle plotStyle, baseChartStyle[] axisStyles) : base(style, chart)
		{
			m_chart = chart;
			m_margins = new baseChartMargin(chart);
			_plotarea = new ChartPlot(plotStyle, chart, this);
			AxisX = new ChartAxis(this, AxisIdEnum.X, axisStyles[0]);
			AxisY = new ChartAxis(this, AxisIdEnum.Y, axisStyles[1]);
			AxisY2 = new ChartAxis(this, AxisIdEnum.Y2, axisStyles[2]);
		}

		internal C1Chart Chart { get { return m_chart; } }
		public ChartPlot PlotArea { get { return _plotarea; } }
		public baseChartMargin Margins { get { return m_margins; } }
		public bool Inverted { get { return m_inverted; } set { m_inverted = value; NotifyChanges(); } }
		public AxesCollection Axes
		{
			get
			{
				// The collection is built once and cached. If AxisX, AxisY or AxisY2 are later
				// replaced, the cached collection still holds its original wrappers.
				if (m_axes == null) m_axes = new AxesCollection(new Axis(AxisX), new Axis(AxisY), new Axis(AxisY2));
				return m_axes;
			}
		}

		/// <summary>The axes along the plot's bottom/top (horizontal) and sides (vertical).</summary>
		ChartAxis[] AllAxes { get { return new ChartAxis[] { AxisX, AxisY, AxisY2 }; } }

		/// <summary>Places the area in r (unless set) and the plot inside it, leaving room for the axes.</summary>
		public override void AutoPosition(Graphics g, Rectangle r)
		{
			// A default location or size is used only when both of its coordinates are
			// non-negative. Otherwise the area takes the matching value from r.
			m_location = (m_locationDefault.X >= 0 && m_locationDefault.Y >= 0) ? m_locationDefault : r.Location;
			m_size = (m_sizeDefault.Width >= 0 && m_sizeDefault.Height >= 0) ? m_sizeDefault : r.Size;
			Rectangle inner = m_ChartStyle.GetInnermostRect(Bounds);
			inner = Rectangle.FromLTRB(inner.Left + m_margins.Left, inner.Top + m_margins.Top, inner.Right - m_margins.Right, inner.Bottom - m_margins.Bottom);
			int left = 0, right = 0, top = 0, bottom = 0, hOver = 0, vOver = 0;
			// Non-Cartesian charts reserve no room for axes.
			foreach (ChartAxis a in PlotCache.IsCartesian(m_chart) ? AllAxes : new ChartAxis[0])
			{
				int e = a.Extent(g);
				bool far = a.FarSide;
				// Each side takes the largest extent among the axes on it: vertical axes go left
				// or right (far side), and horizontal axes go bottom or top (far side).
				if (a.isVertical) { if (far) right = Math.Max(right, e); else left = Math.Max(left, e); vOver = Math.Max(vOver, a.Overhang(g)); }
				else { if (far) top = Math.Max(top, e); else bottom = Math.Max(bottom, e); hOver = Math.Max(hOver, a.Overhang(g)); }
			}
			// Horizontal axes can overhang the plot's left and right ends, and vertical axes its
			// top and bottom. For example, a left extent of 5 with an overhang of 12 reserves 12.
			left = Math.Max(left, hOver); right = Math.Max(right, hOver);
			top = Math.Max(top, vOver); bottom = Math.Max(bottom, vOver);
			Rectangle p = Rectangle.FromLTRB(inner.Left + left, inner.Top + top, inner.Right - right, inner.Bottom - bottom);
			// The size is clamped so the plot is never empty or negative, even when the axes take
			// more room than exists.
			if (p.Width < 1) p.Width = 1;
			if (p.Height < 1) p.Height = 1;
			_plotarea.m_location = p.Location;
			_plotarea.m_size = p.Size;
		}

		/// <summary>Draws area, plot background, grid, the groups' data, plot border and axes.</summary>
		public override void Draw(Graphics g, Rectangle r)
		{
			// Layout is recomputed on every draw, before the visibility check.
			AutoPosition(g, r);
			if (!m_visible) return;
			m_ChartStyle.Draw(g, Bounds, null, null);
			Rectangle plot = _plotarea.Bounds;
			baseChartStyle ps = _plotarea.Style;
			if (_plotarea.Visible && ps.Opaque)
				using (Brush b = ps.utilStyle().CreateBackBrush(plot)) g.FillRectangle(b, plot);
			// The rectangle that comes back, not the original plot bounds, is used for the grid,
			// the data and the border.
			plot = PlotCache.DrawBackWalls(g, m_chart, plot);
			bool cart = PlotCache.IsCartesian(m_chart);
			if (!cart) PlotCache.DrawCircularGrid(g, this, plot);
			else foreach (ChartAxis a in AllAxes) if (a.Visible) a.DrawGrid(g, plot);
			for (int i = 0; i < m_chart.ChartGroups.Count; i++)
			{
				ChartGroup cg = m_chart.ChartGroups[i];
				// The group at index 0 of m_byAxis plots against AxisY and every other group
				// against AxisY2. A new PlotCache replaces the group's old one on every draw, even
				// when the plot is hidden.
				PlotCache pc = new PlotCache(cg, AxisX, m_chart.ChartGroups.m_groups.m_byAxis.IndexOf(cg) == 0 ? AxisY : AxisY2, plot);
				cg._plotCache = pc;
				if (_plotarea.Visible) pc.Draw(g);
			}
			if (_plotarea.Visible && ps.Border.BorderStyle != C1.Win.C1ChartBase.BorderStyleEnum.None)
				ps.utilStyle().RenderBorder(g, plot);
			// The axes come last, so they draw over the data and the plot border.
			if (cart) foreach (ChartAxis a in AllAxes) a.Draw(g, plot);
		}
	}

	/// <summary>The legend: one entry (symbol, line sample, label) per series shown in it.</summary>
	internal class ChartLegend : baseChartRect
	{
		/// <summary>
		/// Sample is the width of the line sample in pixels, and Pad is the spacing between the
		/// parts of an entry.
		/// </summary>
		const int Sample = 24, Pad = 2;
		C1.Win.C1ChartBase.CompassEnum m_compass = C1.Win.C1ChartBase.CompassEnum.East;
		C1.Win.C1ChartBase.LegendOrientationEnum m_orientation = C1.Win.C1ChartBase.LegendOrientationEnum.Auto;
		readonly C1Chart m_chart;
		readonly ArrayList m_entries = new ArrayList();

		/// <summary>
		/// The legend starts hidden.
		/// </summary>
		public ChartLegend(baseChartStyle style, C1Chart chart) : base(style, chart) { m_chart = chart; m_visible = false; }

		public C1.Win.C1ChartBase.CompassEnum Compass { get { return m_compass; } set { m_compass = value; NotifyChanges(); } }
		public C1.Win.C1ChartBase.LegendOrientationEnum Orientation { get { return m_orientation; } set { m_orientation = value; NotifyChanges(); } }

		class Entry { internal int Group, Series; internal ChartDataSeries S; internal Rectangle Rect; }

		bool Horizontal
		{
			get
			{
				if (m_orientation != C1.Win.C1ChartBase.LegendOrientationEnum.Auto) return m_orientation == C1.Win.C1ChartBase.LegendOrientationEnum.Horizontal;
				// With Auto orientation, North and South give a horizontal legend and every other
				// compass point gives a vertical one.
				return m_compass == C1.Win.C1ChartBase.CompassEnum.North || m_compass == C1.Win.C1ChartBase.CompassEnum.South;
			}
		}

		void CollectEntries()
		{
			m_entries.Clear();
			if (m_chart == null) return;
			for (int gi = 0; gi < m_chart.ChartGroups.Count; gi++)
			{
				ChartDataSeriesCollection sl = m_chart.ChartGroups[gi].ChartData.SeriesList;
				for (int si = 0; si < sl.Count; si++)
				{
					ChartDataSeries s = sl[si];
					// Entries keep their original group and series indexes, so skipped series
					// leave gaps in the numbering rather than shifting it.
					if (!s.LegendEntry || s.Display == SeriesDisplayEnum.Exclude) continue;
					Entry e = new Entry(); e.Group = gi; e.Series = si; e.S = s;
					m_entries.Add(e);
				}
			}
		}

		internal bool Shown { get { return m_visible && m_chart != null; } }

		/// <summary>Measures the entries, sizes the legend and places it against its side of r.</summary>
		public override void AutoPosition(Graphics g, Rectangle r)
		{
			CollectEntries();
			// A hidden legend clears its entries, so hit tests on it find nothing.
			if (!Shown) { m_entries.Clear(); return; }
			Font f = m_ChartStyle.Font;
			int lineH = (int)Math.Ceiling(f.GetHeight(g)) + Pad;
			int titleH = m_text.Length > 0 ? (int)Math.Ceiling(g.MeasureString(m_text, f).Height) + Pad : 0;
			int titleW = m_text.Length > 0 ? (int)Math.Ceiling(g.MeasureString(m_text, f).Width) : 0;
			int[] widths = new int[m_entries.Count];
			int maxW = 0, sumW = 0;
			for (int i = 0; i < widths.Length; i++)
			{
				// An entry's width is the sample, three paddings and the label. For example, a
				// 50-pixel label gives 24 + 6 + 50 = 80.
				widths[i] = Sample + Pad * 3 + (int)Math.Ceiling(g.MeasureString(((Entry)m_entries[i]).S.Label, f).Width);
				maxW = Math.Max(maxW, widths[i]); sumW += widths[i];
			}
			// The left inset of a test rectangle serves as the border on all four sides.
			int border = m_ChartStyle.GetInnermostRect(new Rectangle(0, 0, 100, 100)).X;
			// A horizontal legend is one line, as wide as all entries together. A vertical one is
			// as wide as its widest entry, with one line per entry. For example, widths 80, 60 and
			// 70 give a width of 80 (or the title's width, if larger) and a height of titleH + 3 *
			// lineH.
			Size content = Horizontal ? new Size(Math.Max(sumW, titleW), titleH + lineH) : new Size(Math.Max(maxW, titleW), titleH + lineH * widths.Length);
			m_size = (m_sizeDefault.Width >= 0 && m_sizeDefault.Height >= 0) ? m_sizeDefault : new Size(content.Width + 2 * border, content.Height + 2 * border);
			if (m_locationDefault.X >= 0 && m_locationDefault.Y >= 0) m_location = m_locationDefault;
			else PlaceAt(m_compass, r);
			int x = m_location.X + border, y = m_location.Y + border + titleH;
			for (int i = 0; i < widths.Length; i++)
			{
				Entry e = (Entry)m_entries[i];
				// In a vertical legend every entry spans the full content width, so hit tests
				// cover the whole row.
				e.Rect = new Rectangle(x, y, Horizontal ? widths[i] : content.Width, lineH);
				if (Horizontal) x += widths[i]; else y += lineH;
			}
		}

		/// <summary>What is left of r once the legend took its side.</summary>
		internal Rectangle Remaining(Rectangle r) { return Remaining(m_compass, r, Shown); }

		public override void Draw(Graphics g, Rectangle r)
		{
			if (!Shown) return;
			m_ChartStyle.Draw(g, Bounds, null, null);
			Font f = m_ChartStyle.Font;
			using (Brush br = new SolidBrush(m_ChartStyle.ForeColor))
			{
				if (m_text.Length > 0)
				{
					Rectangle inner = m_ChartStyle.GetInnermostRect(Bounds);
					using (StringFormat sf = new StringFormat()) { sf.Alignment = StringAlignment.Center; g.DrawString(m_text, f, br, new RectangleF(inner.X, inner.Y, inner.Width, f.GetHeight(g) + Pad), sf); }
				}
				foreach (Entry e in m_entries)
				{
					int cy = e.Rect.Y + e.Rect.Height / 2;
					// _createPen may return null. The using statement accepts that, and then no
					// line sample is drawn.
					using (Pen p = e.S.LineStyle._createPen())
						if (p != null) g.DrawLine(p, e.Rect.X + Pad, cy, e.Rect.X + Pad + Sample, cy);
					// The symbol is centred on the line sample.
					e.S.SymbolStyle.Draw(g, new Point(e.Rect.X + Pad + Sample / 2, cy));
					using (StringFormat sf = new StringFormat()) { sf.LineAlignment = StringAlignment.Center; g.DrawString(e.S.Label, f, br, new RectangleF(e.Rect.X + Sample + Pad * 3, e.Rect.Y, e.Rect.Width - Sample - Pad * 3, e.Rect.Height), sf); }
				}
			}
		}

		public bool SeriesFromCoord(int x, int y, ref int group, ref int series)
		{
			foreach (Entry e in m_entries)
				if (e.Rect.Contains(x, y)) { group = e.Group; series = e.Series; return true; }
			return false;
		}

		public Rectangle RectFromSeries(int group, int series)
		{
			foreach (Entry e in m_entries)
				if (e.Group == group && e.Series == series) return e.Rect;
			// A series that is not in the legend, or a legend that has not been laid out, gives
			// Rectangle.Empty.
			return Rectangle.Empty;
		}
	}
}
