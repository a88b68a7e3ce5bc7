/*
 * xUnit tests for each plot type of the chart: bar, area, pie, polar, radar, bubble, high-low,
 * candle, and mixed groups, 3D, log axes and drawing order. Each test builds a 400x300 chart in
 * group 0 with NewChart and renders it with Draw. It then maps data to pixels through Pos, for a
 * series and point index, or Coord, for data coordinates, using the group's own axes. Colours are
 * compared loosely with Near. Some tests render only to lay the chart out, disposing the bitmap at
 * once.
 */
using System;
using System.Drawing;
using C1.Win.C1Chart;
using Xunit;

/// <summary>
/// Pixel checks lean on the white, opaque plot from NewChart: "White" means nothing was drawn
/// there.
/// </summary>
public class ChartTypeTests
{
	/// <summary>
	/// float.MaxValue widened to double marks a hole. The tests expect no bar, no fill and no valid
	/// position for such a point.
	/// </summary>
	const double Hole = float.MaxValue;

	/// <summary>A 400x300 chart of the given type, white plot, one series per y array (X = 1, 2, ...).</summary>
	static C1Chart NewChart(Chart2DTypeEnum type, params double[][] ys)
	{
		C1Chart chart = new C1Chart();
		chart.Size = new Size(400, 300);
		chart.ChartArea.PlotArea.BackColor = Color.White;
		chart.ChartArea.PlotArea.Opaque = true;
		chart.ChartGroups[0].ChartType = type;
		foreach (double[] y in ys) AddSeries(chart.ChartGroups[0], y);
		return chart;
	}

	/// <summary>
	/// X is 1, 2, 3 and so on, matching NewChart. This is also used to put a series into the second
	/// group.
	/// </summary>
	static ChartDataSeries AddSeries(ChartGroup g, double[] y)
	{
		ChartDataSeries s = g.ChartData.SeriesList.AddNewSeries();
		double[] x = new double[y.Length];
		for (int i = 0; i < x.Length; i++) x[i] = i + 1;
		s.X.CopyDataIn(x);
		s.Y.CopyDataIn(y);
		return s;
	}

	/// <summary>
	/// The caller owns and disposes the bitmap.
	/// </summary>
	static Bitmap Draw(C1Chart chart) { return (Bitmap)chart.GetImage(); }

	/// <summary>
	/// Asserts that the mapping call succeeds. For a hole it still succeeds, but PointD.isPoint
	/// rejects the result.
	/// </summary>
	static Point Pos(C1Chart chart, int series, int point, int group = 0)
	{
		int x = 0, y = 0;
		Assert.True(chart.ChartGroups[group].DataIndexToCoord(series, point, ref x, ref y));
		return new Point(x, y);
	}

	/// <summary>
	/// Maps a data coordinate through the given group's axes, so group 1 uses Y2 when it is drawn
	/// there.
	/// </summary>
	static Point Coord(C1Chart chart, double x, double y, int group = 0)
	{
		int px = 0, py = 0;
		Assert.True(chart.ChartGroups[group].DataCoordToCoord(x, y, ref px, ref py));
		return new Point(px, py);
	}

	/// <summary>
	/// Sums the absolute RGB differences, ignoring alpha, and requires under 40. For example, white
	/// against (240,240,245) sums to 15+15+10 = 40, which is not near.
	/// </summary>
	static bool Near(Color a, Color b) { return Math.Abs(a.R - b.R) + Math.Abs(a.G - b.G) + Math.Abs(a.B - b.B) < 40; }

	/// <summary>
	/// Tests use the line colour as the fill colour of bars, areas, pies and radar polygons.
	/// </summary>
	static Color SeriesColor(C1Chart chart, int s, int group = 0) { return chart.ChartGroups[group].ChartData.SeriesList[s].LineStyle.Color; }

	/// <summary>How far from (x, y) to the right the pixels keep the colour c.</summary>
	static int RunRight(Bitmap b, int x, int y, Color c)
	{
		// Only pixels right of x are counted. Centred on a disc of radius r, this gives about r,
		// so callers double it for a diameter.
		int n = 0;
		while (x + n + 1 < b.Width && Near(b.GetPixel(x + n + 1, y), c)) n++;
		return n;
	}

	[Fact]
	public void BarClustersStandSideBySideByWidthAndOverlap()
	{
		// ClusterWidth 80 gives the cluster 80% of one X unit. With 50% overlap, two bars of width
		// bw span bw + bw/2 = 1.5 bw, so bw = 0.8 unit / 1.5. For a 100-pixel unit, bw is about 53
		// pixels, and the bar centres are about 27 pixels apart.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 4, 6, 8 }, new double[] { 5, Hole, 7 });
		chart.ChartGroups[0].Bar.ClusterWidth = 80;
		chart.ChartGroups[0].Bar.ClusterOverlap = 50;
		using (Bitmap b = Draw(chart))
		{
			double unit = Coord(chart, 3, 0).X - Coord(chart, 2, 0).X;
			double bw = unit * 0.8 / 1.5;
			Point p0 = Pos(chart, 0, 0), p1 = Pos(chart, 1, 0);
			Assert.InRange(p1.X - p0.X, bw / 2 - 1.5, bw / 2 + 1.5);
			Assert.InRange(p0.X, Coord(chart, 1, 0).X - unit * 0.4 + bw / 2 - 1.5, Coord(chart, 1, 0).X - unit * 0.4 + bw / 2 + 1.5);
			// Pos gives the middle of a bar's top edge: (1,4) for series 0.
			Assert.Equal(Coord(chart, 1, 4).Y, p0.Y);
			// the second series is drawn over the first where they overlap
			Assert.True(Near(b.GetPixel(p1.X, Coord(chart, 1, 2).Y), SeriesColor(chart, 1)));
			Assert.True(Near(b.GetPixel(p0.X - 2, Coord(chart, 1, 2).Y), SeriesColor(chart, 0)));
			// the hole leaves no bar and no position
			Assert.False(PointD.isPoint(Pos(chart, 1, 1)));
			// This pixel lies 0.75 bw right of series 0's bar centre at X = 2: inside where series
			// 1's bar would be, past series 0's edge at +bw/2. With the hole there, the pixel must
			// be white.
			Assert.True(Near(b.GetPixel(Pos(chart, 0, 1).X + (p1.X - p0.X) * 3 / 2, Coord(chart, 2, 1).Y), Color.White));
		}
	}

	[Fact]
	public void InvertedAreaLaysBarsAlongTheVerticalXAxis()
	{
		// With the area inverted, X runs vertically. (2,4) shares a row with the bar's end (2,8)
		// and lies left of it, so bars grow rightward. The row at X = 1.5, between the bars, must
		// be white.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 4, 8 });
		chart.ChartArea.Inverted = true;
		using (Bitmap b = Draw(chart))
		{
			Point top = Pos(chart, 0, 1), mid = Coord(chart, 2, 4);
			Assert.Equal(Coord(chart, 2, 8), top);
			Assert.Equal(top.Y, mid.Y);
			Assert.True(mid.X < top.X);
			Assert.True(Near(b.GetPixel(mid.X, mid.Y), SeriesColor(chart, 0)));
			Assert.True(Near(b.GetPixel(mid.X, Coord(chart, 1.5, 4).Y), Color.White));
		}
	}

	[Fact]
	public void StackedBarsAndAreasSumTheSeriesAndAHoleAddsNothing()
	{
		// Stacking {5, hole, 7} on {4, 6, 8} gives tops of 9, 6 and 15, so Y max is exactly 15.
		// Pos on series 1 gives the stack top, and 6.5 (between 4 and 9) must show series 1's
		// colour.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 4, 6, 8 }, new double[] { 5, Hole, 7 });
		chart.ChartGroups[0].Stacked = true;
		using (Bitmap b = Draw(chart))
		{
			Assert.Equal(15, chart.ChartArea.AxisY.Max);
			Assert.Equal(Coord(chart, 1, 9), Pos(chart, 1, 0));
			Assert.Equal(Coord(chart, 3, 15), Pos(chart, 1, 2));
			Point mid = Coord(chart, 1, 6.5);
			Assert.True(Near(b.GetPixel(mid.X, mid.Y), SeriesColor(chart, 1)));
			Assert.True(Near(b.GetPixel(mid.X, Coord(chart, 1, 2).Y), SeriesColor(chart, 0)));
		}
		// As stacked areas, the hole adds nothing at X = 2: 5 lies in series 0 and 7.5 above the
		// stack top of 6. Three pixels left of X = 3, series 1's band still covers 11.5, the
		// middle of 8..15.
		chart.ChartGroups[0].ChartType = Chart2DTypeEnum.Area;
		using (Bitmap b = Draw(chart))
		{
			Point under = Coord(chart, 2, 5), over = Coord(chart, 2, 7.5);
			Assert.True(Near(b.GetPixel(under.X, under.Y), SeriesColor(chart, 0)));
			Assert.True(Near(b.GetPixel(over.X, over.Y), Color.White));
			Point mid3 = Coord(chart, 3, 11.5);
			Assert.True(Near(b.GetPixel(mid3.X - 3, mid3.Y), SeriesColor(chart, 1)));
		}
	}

	[Fact]
	public void AreaFillsDownToZeroAndBreaksAtAHole()
	{
		// The fill must reach down to a Y minimum of 0 and leave the plot white under the hole at
		// X = 3.
		C1Chart chart = NewChart(Chart2DTypeEnum.Area, new double[] { 4, 6, Hole, 6, 4 });
		using (Bitmap b = Draw(chart))
		{
			Assert.Equal(0, chart.ChartArea.AxisY.Min);
			Point low = Coord(chart, 1.5, 0.5), gap = Coord(chart, 3, 0.5);
			Assert.True(Near(b.GetPixel(low.X, low.Y), SeriesColor(chart, 0)));
			Assert.True(Near(b.GetPixel(gap.X, gap.Y), Color.White));
			Assert.Equal(Coord(chart, 2, 6), Pos(chart, 0, 1));
		}
	}

	[Fact]
	public void PieSlicesStartAtTheStartAngleAndAnOffsetExplodesOne()
	{
		// The two series, with one value each, make two slices of one pie. Slice 0 is 1 of 4,
		// which is 90 degrees.
		C1Chart chart = NewChart(Chart2DTypeEnum.Pie, new double[] { 1 }, new double[] { 3 });
		chart.ChartGroups[0].Pie.Start = 90;
		using (Bitmap b = Draw(chart))
		{
			// slice 0 is a quarter from 90 to 180 degrees (clockwise from 3 o'clock): below left of the centre
			Point p0 = Pos(chart, 0, 0), p1 = Pos(chart, 1, 0);
			// Pos gives a point inside a slice, so its pixel carries the slice's colour.
			Assert.True(p0.X < p1.X && p0.Y > p1.Y, p0 + " " + p1);
			Assert.True(Near(b.GetPixel(p0.X, p0.Y), SeriesColor(chart, 0)));
			Assert.True(Near(b.GetPixel(p1.X, p1.Y), SeriesColor(chart, 1)));
		}
		Point before = Pos(chart, 0, 0);
		// Offset 30 explodes slice 0. Its middle angle of 135 degrees has cosine and sine of equal
		// size, so X and Y move by the same amount, within 3 pixels.
		chart.ChartGroups[0].ChartData.SeriesList[0].Offset = 30;
		using (Bitmap b = Draw(chart))
		{
			Point after = Pos(chart, 0, 0);
			// pushed out along its middle angle (135 degrees): left and down by the same amount
			Assert.True(after.X < before.X && after.Y > before.Y);
			Assert.InRange(Math.Abs((before.X - after.X) - (after.Y - before.Y)), 0, 3);
			Assert.True(Near(b.GetPixel(after.X, after.Y), SeriesColor(chart, 0)));
		}
	}

	[Fact]
	public void PieOtherOffsetShrinksThePiesAfterTheFirst()
	{
		// Each point index makes its own pie, so there are two pies, each split 1 to 3.
		C1Chart chart = NewChart(Chart2DTypeEnum.Pie, new double[] { 1, 1 }, new double[] { 3, 3 });
		Point a0, a1, b0, b1;
		// Positions are captured before OtherOffset changes. The two slices' middle angles are 180
		// degrees apart, so the midpoint of their points is the pie's centre.
		using (Draw(chart)) { a0 = Pos(chart, 0, 0); a1 = Pos(chart, 1, 0); b0 = Pos(chart, 0, 1); b1 = Pos(chart, 1, 1); }
		chart.ChartGroups[0].Pie.OtherOffset = 50;
		using (Bitmap b = Draw(chart))
		{
			Assert.Equal(a0, Pos(chart, 0, 0));
			Assert.Equal(a1, Pos(chart, 1, 0));
			// the second pie keeps its centre and is half as wide: its slices' points come in halfway
			Point c = new Point((b0.X + b1.X) / 2, (b0.Y + b1.Y) / 2), n0 = Pos(chart, 0, 1);
			Assert.InRange(n0.X - c.X, (b0.X - c.X) / 2 - 1, (b0.X - c.X) / 2 + 1);
			Assert.InRange(n0.Y - c.Y, (b0.Y - c.Y) / 2 - 1, (b0.Y - c.Y) / 2 + 1);
			// Pie 1's old slice-1 position now lies outside the shrunk pie, while pie 0 is
			// unchanged.
			Assert.True(Near(b.GetPixel(b1.X, b1.Y), Color.White));
			Assert.True(Near(b.GetPixel(a1.X, a1.Y), SeriesColor(chart, 1)));
		}
	}

	[Fact]
	public void PolarPutsXAsAnAngleFromTheStartInDegreesOrRadians()
	{
		// X is replaced by angles of 0, 90 and 180 degrees, with radii 10, 10 and 5. The centre is
		// (up.X, right.Y), so right.X - up.X is the full radius r, up is r above the centre, and
		// left is r/2 to its left.
		C1Chart chart = NewChart(Chart2DTypeEnum.Polar, new double[] { 10, 10, 5 });
		ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList[0];
		s.X.CopyDataIn(new double[] { 0, 90, 180 });
		using (Draw(chart))
		{
			Point right = Pos(chart, 0, 0), up = Pos(chart, 0, 1), left = Pos(chart, 0, 2);
			int r = right.X - up.X;
			Assert.True(r > 50);
			Assert.InRange(right.Y - up.Y, r - 2, r + 2);
			Assert.InRange(up.X - left.X, r / 2 - 2, r / 2 + 2);
		}
		Point centre = new Point(Pos(chart, 0, 1).X, Pos(chart, 0, 0).Y);
		Polar p = chart.ChartGroups[0].Polar;
		// In radians, a start of 90 degrees must read back as pi/2. The X data is rewritten in
		// radians to match, which turns the figure a quarter turn against the first one.
		p.Degrees = false;
		p.SetStartDegrees(90);
		Assert.Equal(90, p.GetStartDegrees(), 6);
		Assert.Equal(Math.PI / 2, p.GetStartRadians(), 6);
		s.X.CopyDataIn(new double[] { 0, Math.PI / 2, Math.PI });
		using (Draw(chart))
		{
			// turned a quarter: X = 0 points up, X = pi/2 left
			Assert.InRange(Pos(chart, 0, 0).X, centre.X - 1, centre.X + 1);
			Assert.True(Pos(chart, 0, 0).Y < centre.Y - 50);
			Assert.True(Pos(chart, 0, 1).X < centre.X - 50);
			Assert.InRange(Pos(chart, 0, 1).Y, centre.Y - 1, centre.Y + 1);
		}
	}

	[Fact]
	public void RadarPutsPointsOnEvenSpokesAndFillsWhenAsked()
	{
		// Four points are expected on spokes 90 degrees apart, all 10 from the centre (n.X, e.Y).
		// Series 1's 5s lie half as far out, and its hole has no position.
		C1Chart chart = NewChart(Chart2DTypeEnum.Radar, new double[] { 10, 10, 10, 10 }, new double[] { 5, 5, Hole, 5 });
		chart.ChartGroups[0].Radar.Filled = true;
		using (Bitmap b = Draw(chart))
		{
			Point e = Pos(chart, 0, 0), n = Pos(chart, 0, 1), w = Pos(chart, 0, 2), s = Pos(chart, 0, 3);
			Assert.Equal(e.Y, w.Y);
			Assert.Equal(n.X, s.X);
			Point c = new Point(n.X, e.Y);
			Assert.InRange(e.X - c.X, c.Y - n.Y - 1, c.Y - n.Y + 1);
			Point half = Pos(chart, 1, 0);
			Assert.InRange(half.X - c.X, (e.X - c.X) / 2 - 1, (e.X - c.X) / 2 + 1);
			Assert.False(PointD.isPoint(Pos(chart, 1, 2)));
			// inside the closed, filled polygon of series 0: its colour at half strength over white
			Color f = b.GetPixel(c.X + (e.X - c.X) * 3 / 4, c.Y - (c.Y - n.Y) / 8);
			Color lc = SeriesColor(chart, 0);
			Assert.True(Near(f, Color.FromArgb((lc.R + 255) / 2, (lc.G + 255) / 2, (lc.B + 255) / 2)), f.ToString());
		}
	}

	[Fact]
	public void BubblesAtTheEndsOfTheYRangeStayInThePlot()
	{
		// Every bubble has size 3. MaximumSize is a percentage of the smaller plot side taken as a
		// diameter, hence the division by 200 for a radius. The top and bottom bubbles must fit
		// inside the plot.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bubble, new double[] { 1, 5, 10 });
		chart.ChartGroups[0].ChartData.SeriesList[0].Y1.CopyDataIn(new double[] { 3, 3, 3 });
		using (Draw(chart))
		{
			Rectangle plot = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
			float r = Math.Min(plot.Width, plot.Height) * chart.ChartGroups[0].Bubble.MaximumSize / 200;
			Assert.True(Pos(chart, 0, 2).Y - r >= plot.Top, Pos(chart, 0, 2) + " " + plot);
			Assert.True(Pos(chart, 0, 0).Y + r <= plot.Bottom, Pos(chart, 0, 0) + " " + plot);
		}
	}

	[Fact]
	public void BubbleSizeGrowsWithY1ByDiameterOrArea()
	{
		C1Chart chart = NewChart(Chart2DTypeEnum.Bubble, new double[] { 5, 5, 5 });
		ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList[0];
		s.Y1.CopyDataIn(new double[] { 1, 2, 3 });
		s.SymbolStyle.Color = Color.Blue;
		// Without an outline, the blue run goes uninterrupted to the bubble's edge.
		chart.ChartGroups[0].ShowOutline = false;
		Bubble bb = chart.ChartGroups[0].Bubble;
		bb.MinimumSize = 10; bb.MaximumSize = 30;
		int side;
		using (Bitmap b = Draw(chart))
		{
			side = Math.Min(chart.ChartArea.PlotArea.Size.Width, chart.ChartArea.PlotArea.Size.Height);
			Point p0 = Pos(chart, 0, 0), p1 = Pos(chart, 0, 1), p2 = Pos(chart, 0, 2);
			// Sizes 1..3 map linearly onto diameters of 10% to 30% of the side: 10%, 20% and 30%.
			Assert.InRange(RunRight(b, p0.X, p0.Y, Color.Blue) * 2, side * 0.10 - 3, side * 0.10 + 3);
			Assert.InRange(RunRight(b, p1.X, p1.Y, Color.Blue) * 2, side * 0.20 - 3, side * 0.20 + 3);
			Assert.InRange(RunRight(b, p2.X, p2.Y, Color.Blue) * 2, side * 0.30 - 3, side * 0.30 + 3);
		}
		// Area encoding interpolates areas instead: for size 2, the diameter squared is 10² + (30²
		// - 10²)/2 = 500, so the diameter is sqrt(500), about 22.4% of the side.
		bb.EncodingMethod = BubbleMethodEnum.Area;
		using (Bitmap b = Draw(chart))
		{
			Point p1 = Pos(chart, 0, 1);
			Assert.InRange(RunRight(b, p1.X, p1.Y, Color.Blue) * 2, side * Math.Sqrt(500) / 100 - 3, side * Math.Sqrt(500) / 100 + 3);
		}
	}

	static C1Chart NewHiLo(Chart2DTypeEnum type)
	{
		// high, low, open, close: one rising day, one falling day
		C1Chart chart = NewChart(type, new double[] { 10, 10 });
		// Y holds the high, Y1 the low, Y2 the open and Y3 the close. Day 1 opens at 4 and closes
		// at 8; day 2 opens at 8 and closes at 4. The black line draws the wicks and ticks, and
		// the red symbol fills bodies.
		ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList[0];
		s.Y1.CopyDataIn(new double[] { 2, 2 });
		s.Y2.CopyDataIn(new double[] { 4, 8 });
		s.Y3.CopyDataIn(new double[] { 8, 4 });
		s.LineStyle.Color = Color.Black;
		s.SymbolStyle.Color = Color.Red;
		s.SymbolStyle.Size = 10;
		return chart;
	}

	[Fact]
	public void HiLoDrawsALineFromHighToLow()
	{
		C1Chart chart = NewHiLo(Chart2DTypeEnum.HiLo);
		using (Bitmap b = Draw(chart))
		{
			// The vertical line through 9 and 3 at X = 1 must be black and under 3 pixels wide.
			// Pos gives the high, and the axes must pad past X = 1 and down to the low of 2.
			Point hi = Coord(chart, 1, 9), lo = Coord(chart, 1, 3);
			Assert.True(Near(b.GetPixel(hi.X, hi.Y), Color.Black) && Near(b.GetPixel(lo.X, lo.Y), Color.Black));
			Assert.True(Near(b.GetPixel(hi.X + 3, hi.Y), Color.White));
			Assert.Equal(Coord(chart, 1, 10), Pos(chart, 0, 0));
			Assert.True(chart.ChartArea.AxisX.Min < 1 && chart.ChartArea.AxisY.Min <= 2);
		}
	}

	[Fact]
	public void HiLoOpenCloseTicksOpenLeftAndCloseRight()
	{
		C1Chart chart = NewHiLo(Chart2DTypeEnum.HiLoOpenClose);
		using (Bitmap b = Draw(chart))
		{
			Point open = Coord(chart, 1, 4), close = Coord(chart, 1, 8);
			// Open ticks must point left and close ticks right, reaching at least 4 pixels.
			// FullWidth then extends open ticks to both sides, and ShowClose false removes the
			// close tick.
			Assert.True(Near(b.GetPixel(open.X - 4, open.Y), Color.Black) && !Near(b.GetPixel(open.X + 4, open.Y), Color.Black));
			Assert.True(Near(b.GetPixel(close.X + 4, close.Y), Color.Black) && !Near(b.GetPixel(close.X - 4, close.Y), Color.Black));
		}
		chart.ChartGroups[0].HiLoData.FullWidth = true;
		chart.ChartGroups[0].HiLoData.ShowClose = false;
		using (Bitmap b = Draw(chart))
		{
			Point open = Coord(chart, 1, 4), close = Coord(chart, 1, 8);
			Assert.True(Near(b.GetPixel(open.X + 4, open.Y), Color.Black) && Near(b.GetPixel(open.X - 4, open.Y), Color.Black));
			Assert.False(Near(b.GetPixel(close.X + 4, close.Y), Color.Black));
		}
	}

	[Fact]
	public void CandleFillsTheRisingBodyAndLeavesTheFallingOneHollow()
	{
		C1Chart chart = NewHiLo(Chart2DTypeEnum.Candle);
		using (Bitmap b = Draw(chart))
		{
			// Day 1, rising, gets a red body and day 2, falling, a hollow one with a black edge 4
			// to 5 pixels from its centre. FillFalling false swaps which one is filled.
			Point rising = Coord(chart, 1, 6), falling = Coord(chart, 2, 6);
			Assert.True(Near(b.GetPixel(rising.X + 3, rising.Y), Color.Red));
			Assert.True(Near(b.GetPixel(falling.X + 3, falling.Y), Color.White));
			Assert.True(Near(b.GetPixel(falling.X + 4, falling.Y), Color.Black) || Near(b.GetPixel(falling.X + 5, falling.Y), Color.Black));
		}
		chart.ChartGroups[0].HiLoData.FillFalling = false;
		using (Bitmap b = Draw(chart))
		{
			Assert.True(Near(b.GetPixel(Coord(chart, 1, 6).X + 3, Coord(chart, 1, 6).Y), Color.White));
			Assert.True(Near(b.GetPixel(Coord(chart, 2, 6).X + 3, Coord(chart, 2, 6).Y), Color.Red));
		}
	}

	[Fact]
	public void SecondGroupIsDrawnOnAxisY2()
	{
		// Group 1's bars {100, 200} run on Y2 (max 200), and group 0 on Y (max 2). At index g,
		// each group's point 1 must reach the plot top and point 0 the middle. The second pass
		// repeats the checks after DrawingOrder 0 has moved the bar group to index 0.
		C1Chart chart = NewChart(Chart2DTypeEnum.XYPlot, new double[] { 1, 2 });
		chart.ChartGroups[1].ChartType = Chart2DTypeEnum.Bar;
		AddSeries(chart.ChartGroups[1], new double[] { 100, 200 });
		chart.ChartArea.AxisY2.Visible = true;
		for (int g = 1; g >= 0; g--)
			using (Bitmap b = Draw(chart))
			{
				Assert.Equal(200, chart.ChartArea.AxisY2.Max);
				Assert.Equal(2, chart.ChartArea.AxisY.Max);
				Rectangle plot = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
				Assert.InRange(Pos(chart, 0, 1, g).Y, plot.Top - 1, plot.Top + 1);
				Assert.InRange(Pos(chart, 0, 0, g).Y, plot.Top + plot.Height / 2 - 1, plot.Top + plot.Height / 2 + 1);
				// drawn first, the second group keeps its axis
				chart.ChartGroups[1].DrawingOrder = 0;
			}
		// saved drawn first and loaded, each group comes back on its own axis
		chart.ChartGroups[1].DrawingOrder = 0;
		// The Y2 maximum after loading shows the bar group still on Y2 once its saved order is
		// restored.
		C1Chart loaded = NewChart(Chart2DTypeEnum.XYPlot);
		loaded.ChartArea.AxisY2.Visible = true;
		loaded.LoadChartFromString(chart.SaveChartToString());
		using (Draw(loaded))
		{
			Assert.Equal(200, loaded.ChartArea.AxisY2.Max);
			Assert.Equal(2, loaded.ChartArea.AxisY.Max);
		}
	}

	[Fact]
	public void DepthDrawsBarsIn3DOnAFrontPlotBeforeTheBackWall()
	{
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 4, 8 });
		Point flat;
		using (Draw(chart)) flat = Pos(chart, 0, 0);
		View3D v = chart.ChartArea.PlotArea.View3D;
		// With depth 20, the bar's top moves left and down against the flat chart. The bar's side
		// face, 2 pixels right and 10 up from the top, must be the series colour at 3/4 strength.
		// Use3D false must remove that face.
		v.Depth = 20; v.Rotation = 90; v.Elevation = 90;
		using (Bitmap b = Draw(chart))
		{
			Point top = Pos(chart, 0, 0);
			// the front plot gives up the depth on the right and at the top
			Assert.True(top.X < flat.X && top.Y > flat.Y);
			Color side = b.GetPixel(top.X + 2, top.Y - 10), c = SeriesColor(chart, 0);
			Assert.True(Near(side, Color.FromArgb(c.R * 3 / 4, c.G * 3 / 4, c.B * 3 / 4)), side.ToString());
			chart.ChartGroups[0].Use3D = false;
		}
		using (Bitmap b = Draw(chart))
			Assert.False(Near(b.GetPixel(Pos(chart, 0, 0).X + 2, Pos(chart, 0, 0).Y - 10), SeriesColor(chart, 0)));
	}

	[Fact]
	public void LogarithmicAxisSpacesDecadesEvenly()
	{
		// On a log axis, 1, 10 and 100 must be evenly spaced, more than 20 pixels apart, with the
		// minimum at 1.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 1, 10, 100 });
		chart.ChartArea.AxisY.IsLogarithmic = true;
		using (Draw(chart))
		{
			Assert.Equal(1, chart.ChartArea.AxisY.Min);
			int y1 = Pos(chart, 0, 0).Y, y10 = Pos(chart, 0, 1).Y, y100 = Pos(chart, 0, 2).Y;
			Assert.InRange(y1 - y10, y10 - y100 - 1, y10 - y100 + 1);
			Assert.True(y1 - y10 > 20);
		}
	}

	[Fact]
	public void LogarithmicAxisOfACandleChartReachesDownToTheLows()
	{
		C1Chart chart = NewHiLo(Chart2DTypeEnum.Candle);
		// Lows of 0.5 must pull the log axis down to 0.1, the decade below.
		chart.ChartGroups[0].ChartData.SeriesList[0].Y1.CopyDataIn(new double[] { 0.5, 0.5 });
		chart.ChartArea.AxisY.IsLogarithmic = true;
		using (Draw(chart)) Assert.Equal(0.1, chart.ChartArea.AxisY.Min, 9);
	}

	[Fact]
	public void ShowOutlineEdgesBarsInThePlotForeColor()
	{
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 4, 8 });
		// With the outline on, the bar's top edge, within 1 pixel of Pos, is drawn in the plot's
		// fore colour. With it off, there is no black there and the fill reaches up to the edge.
		chart.ChartArea.PlotArea.ForeColor = Color.Black;
		using (Bitmap b = Draw(chart))
		{
			Point p = Pos(chart, 0, 0);
			Assert.True(Near(b.GetPixel(p.X, p.Y - 1), Color.Black) || Near(b.GetPixel(p.X, p.Y), Color.Black) || Near(b.GetPixel(p.X, p.Y + 1), Color.Black));
		}
		chart.ChartGroups[0].ShowOutline = false;
		using (Bitmap b = Draw(chart))
		{
			Point p = Pos(chart, 0, 0);
			Assert.True(Near(b.GetPixel(p.X, p.Y + 2), SeriesColor(chart, 0)));
			for (int dy = -1; dy <= 1; dy++) Assert.False(Near(b.GetPixel(p.X, p.Y + dy), Color.Black));
		}
	}

	[Fact]
	public void DrawingOrderPutsTheLaterGroupOnTop()
	{
		// Both groups have bars at the same places. Group 1, blue, is drawn later and covers red
		// at (1,4). DrawingOrder 0 moves it to index 0, so red is drawn over it.
		C1Chart chart = NewChart(Chart2DTypeEnum.Bar, new double[] { 8, 8 });
		ChartGroup other = chart.ChartGroups[1];
		other.ChartType = Chart2DTypeEnum.Bar;
		AddSeries(other, new double[] { 8, 8 });
		Color first = Color.Red, second = Color.Blue;
		chart.ChartGroups[0].ChartData.SeriesList[0].LineStyle.Color = first;
		other.ChartData.SeriesList[0].LineStyle.Color = second;
		using (Bitmap b = Draw(chart))
		{
			Point p = Coord(chart, 1, 4);
			Assert.True(Near(b.GetPixel(p.X, p.Y), second));
		}
		other.DrawingOrder = 0;
		Assert.Same(other, chart.ChartGroups[0]);
		using (Bitmap b = Draw(chart))
		{
			Point p = Coord(chart, 1, 4);
			Assert.True(Near(b.GetPixel(p.X, p.Y), first));
		}
	}
}
