/*
 * xUnit tests that build C1Chart controls, render them, and check layout, coordinate mapping and
 * pixels. Each test builds its own chart through NewChart and renders it with GetImage, or with
 * DrawToBitmap after showing it on a form. Layout values such as the plot, header, legend and
 * label rectangles are read only after a render. PointOf turns a series and point index into the
 * pixel the tests then sample. The assembly attribute makes xUnit run the test collections one at
 * a time.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win;
using C1.Win.C1Chart;
using Xunit;
using ChartLabel = C1.Win.C1Chart.Label;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Covers axes, holes, titles, legend, labels, style inheritance and the licence check of the chart
/// control; the separate chart-type tests cover the individual plot kinds.
/// </summary>
public class ChartTests
{
	/// <summary>
	/// Each y array becomes one series in group 0, with X set to 1, 2, 3 and so on; for example {1,
	/// 3, 5} gives the points (1,1), (2,3), (3,5). The plot is made white and opaque so that
	/// unpainted plot pixels read as exactly white.
	/// </summary>
	static C1Chart NewChart(params double[][] ys)
	{
		C1Chart chart = new C1Chart();
		chart.Size = new Size(400, 300);
		chart.ChartArea.PlotArea.BackColor = Color.White;
		chart.ChartArea.PlotArea.Opaque = true;
		foreach (double[] y in ys)
		{
			ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			double[] x = new double[y.Length];
			for (int i = 0; i < x.Length; i++) x[i] = i + 1;
			s.X.CopyDataIn(x);
			s.Y.CopyDataIn(y);
		}
		return chart;
	}

	/// <summary>
	/// Fails the test if DataIndexToCoord reports that it could not map the point.
	/// </summary>
	static Point PointOf(C1Chart chart, int series, int point)
	{
		int x = 0, y = 0;
		Assert.True(chart.ChartGroups[0].DataIndexToCoord(series, point, ref x, ref y));
		return new Point(x, y);
	}

	/// <summary>
	/// The rectangle is clipped to the bitmap and scanned column by column, stopping at the first
	/// pixel that passes the test; an empty or fully off-bitmap rectangle gives false.
	/// </summary>
	static bool HasColor(Bitmap b, Rectangle r, Func<Color, bool> test)
	{
		for (int x = Math.Max(r.Left, 0); x < Math.Min(r.Right, b.Width); x++)
			for (int y = Math.Max(r.Top, 0); y < Math.Min(r.Bottom, b.Height); y++)
				if (test(b.GetPixel(x, y))) return true;
		return false;
	}

	/// <summary>
	/// Black (sum 0) passes; mid grey (100,100,100) sums to 300 and does not.
	/// </summary>
	static bool Dark(Color c) { return c.R + c.G + c.B < 200; }

	[Fact]
	public void ChartOnAFormPaintsItsSeries()
	{
		// The chart is hosted on a shown form and the message queue is pumped before the copy. The
		// test then expects the centre of point 1, at (2,3), to carry the series' symbol colour
		// exactly.
		using (Form form = new Form())
		{
			C1Chart chart = NewChart(new double[] { 1, 3, 5 });
			chart.Dock = DockStyle.Fill;
			form.ClientSize = new Size(400, 300);
			form.Controls.Add(chart);
			form.Show();
			Application.DoEvents();
			using (Bitmap b = new Bitmap(chart.Width, chart.Height))
			{
				chart.DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height));
				Point p = PointOf(chart, 0, 1);
				Assert.Equal(chart.ChartGroups[0].ChartData.SeriesList[0].SymbolStyle.Color.ToArgb(), b.GetPixel(p.X, p.Y).ToArgb());
			}
		}
	}

	[Fact]
	public void SeriesPointLandsWhereTheAxisScalesPutIt()
	{
		C1Chart chart = NewChart(new double[] { 10, 30, 20 });
		chart.ChartArea.AxisY.Min = 0;
		chart.ChartArea.AxisY.Max = 40;
		chart.ChartArea.AxisX.Min = 0;
		chart.ChartArea.AxisX.Max = 4;
		using (Bitmap img = (Bitmap)chart.GetImage())
		{
			PlotArea pa = chart.ChartArea.PlotArea;
			// With X fixed to 0..4 and Y to 0..40, the point (2,30) lies half way across the plot
			// and three quarters of the way up. Pixel Y grows downward, which is why the height is
			// subtracted.
			Point p = PointOf(chart, 0, 1); // (2, 30)
			Assert.Equal(pa.Location.X + pa.Size.Width * 2 / 4.0, p.X, 0);
			Assert.Equal(pa.Location.Y + pa.Size.Height - pa.Size.Height * 30 / 40.0, p.Y, 0);
			Assert.Equal(chart.ChartGroups[0].ChartData.SeriesList[0].SymbolStyle.Color.ToArgb(), img.GetPixel(p.X, p.Y).ToArgb());
			double dx = 0, dy = 0;
			// This maps the pixel back to data. X must round-trip to one decimal and Y to a whole
			// number.
			chart.ChartGroups[0].CoordToDataCoord(p.X, p.Y, ref dx, ref dy);
			Assert.Equal(2, dx, 1);
			Assert.Equal(30, dy, 0);
		}
	}

	[Fact]
	public void AutoRangeWidensTheDataToWholeMajorUnits()
	{
		// Autoscaling the data 3..17 is expected to give 0..20 with a major unit of 5. Setting Min
		// then clears AutoMin and leaves the automatic Max at 20.
		C1Chart chart = NewChart(new double[] { 3, 17, 9 });
		Axis y = chart.ChartArea.AxisY;
		Assert.Equal(0, y.Min);
		Assert.Equal(20, y.Max);
		Assert.Equal(5, y.UnitMajor);
		y.Min = 2;
		Assert.False(y.AutoMin);
		Assert.Equal(2, y.Min);
		Assert.Equal(20, y.Max);
	}

	[Fact]
	public void AutoRangeOfOneValueStillSpansARange()
	{
		// Constant data must still give Max greater than Min, with 5 inside the range.
		C1Chart chart = NewChart(new double[] { 5, 5 });
		Assert.True(chart.ChartArea.AxisY.Max > chart.ChartArea.AxisY.Min);
		Assert.InRange(5.0, chart.ChartArea.AxisY.Min, chart.ChartArea.AxisY.Max);
	}

	[Fact]
	public void ValueLabelAnnotationsKeepOnlyTheAxisRange()
	{
		C1Chart chart = NewChart(new double[] { 1, 5 });
		Axis y = chart.ChartArea.AxisY;
		y.AnnoMethod = AnnotationMethodEnum.ValueLabels;
		// The label at -10 lies below the autoscaled range of the data 1..5. After a render, the
		// internal annotation list must therefore hold only 2 and 4, in order, with their texts.
		foreach (double v in new double[] { -10, 2, 4 })
		{
			ValueLabel vl = y.ValueLabels.AddNewLabel();
			vl.Value = v;
			vl.Text = "v" + v;
		}
		double[] vals; string[] texts;
		chart.GetImage().Dispose();
		y._axis.Annotations(out vals, out texts);
		Assert.Equal(new double[] { 2, 4 }, vals);
		Assert.Equal(new string[] { "v2", "v4" }, texts);
	}

	[Fact]
	public void InvertedAreaPutsXOnTheLeftAndY2OnTop()
	{
		C1Chart chart = NewChart(new double[] { 1, 2 });
		chart.ChartArea.AxisY2.Visible = true;
		// Inverting the area swaps the axes: X must sit left of the plot, Y below it, and the
		// visible Y2 above it.
		chart.ChartArea.Inverted = true;
		chart.GetImage().Dispose();
		Rectangle plot = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
		Assert.True(chart.ChartArea.AxisX.GetAxisRect().Right <= plot.Left);
		Assert.True(chart.ChartArea.AxisY.GetAxisRect().Top >= plot.Bottom);
		Assert.True(chart.ChartArea.AxisY2.GetAxisRect().Bottom <= plot.Top);
		Point p = PointOf(chart, 0, 1); // (2, 2): top of the X range, right of the Y range
		Assert.Equal(plot.Top, p.Y);
	}

	[Fact]
	public void HoleBreaksTheLineAndStaysOutOfTheRange()
	{
		float hole = float.MaxValue;
		C1Chart joined = NewChart(new double[] { 1, 1, 1 });
		C1Chart broken = NewChart(new double[] { 1, hole, 1 });
		Assert.InRange(broken.ChartArea.AxisY.Max, 1, 2);
		foreach (C1Chart c in new C1Chart[] { joined, broken })
		{
			ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList[0];
			// Symbols are turned off so that only the 3-pixel red line can colour the sampled
			// pixel.
			s.SymbolStyle.Shape = SymbolShapeEnum.None;
			s.LineStyle.Color = Color.Red;
			s.LineStyle.Thickness = 3;
		}
		using (Bitmap j = (Bitmap)joined.GetImage())
		using (Bitmap b = (Bitmap)broken.GetImage())
		{
			Point a = PointOf(broken, 0, 0), c = PointOf(broken, 0, 2);
			// This is the midpoint between points 0 and 2 at the height of the flat value 1. The
			// joined chart's line crosses it, while the broken chart leaves the white plot
			// showing.
			Point mid = new Point((a.X + c.X) / 2, a.Y);
			Assert.Equal(Color.Red.ToArgb(), j.GetPixel(mid.X, mid.Y).ToArgb());
			Assert.Equal(Color.White.ToArgb(), b.GetPixel(mid.X, mid.Y).ToArgb());
			int x = 0, y = 0;
			broken.ChartGroups[0].DataIndexToCoord(0, 1, ref x, ref y);
			// A hole maps to int.MinValue on the X pixel.
			Assert.Equal(int.MinValue, x);
		}
	}

	[Fact]
	public void AxisTitleAndHeaderAndFooterTakeTheirSpaceAndShow()
	{
		C1Chart chart = NewChart(new double[] { 1, 2 });
		// The first render gives the plot rectangle with no axis title, header or footer.
		chart.GetImage().Dispose();
		Rectangle before = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
		chart.ChartArea.AxisY.Text = "Amount";
		chart.Header.Text = "Head";
		chart.Footer.Text = "Foot";
		using (Bitmap b = (Bitmap)chart.GetImage())
		{
			Rectangle after = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
			// Adding the Y title, header and footer must shrink the plot from the left, top and
			// bottom. The header and footer rectangles must lie outside the new plot and hold dark
			// text pixels.
			Assert.True(after.Left > before.Left);
			Assert.True(after.Top > before.Top);
			Assert.True(after.Bottom < before.Bottom);
			Rectangle head = new Rectangle(chart.Header.Location, chart.Header.Size);
			Assert.True(head.Bottom <= after.Top);
			Assert.True(HasColor(b, head, Dark));
			Rectangle foot = new Rectangle(chart.Footer.Location, chart.Footer.Size);
			Assert.True(foot.Top >= after.Bottom);
			Assert.True(HasColor(b, foot, Dark));
			Assert.True(HasColor(b, Rectangle.FromLTRB(0, after.Top, before.Left, after.Bottom), Dark));
		}
	}

	[Fact]
	public void LegendShowsAnEntryPerSeriesAtItsCompass()
	{
		C1Chart chart = NewChart(new double[] { 1, 2 }, new double[] { 2, 1 });
		chart.GetImage().Dispose();
		// While the legend is hidden, an entry's rectangle is Rectangle.Empty.
		Assert.Equal(Rectangle.Empty, chart.Legend.RectFromSeries(0, 0));
		chart.Legend.Visible = true;
		using (Bitmap b = (Bitmap)chart.GetImage())
		{
			Rectangle leg = new Rectangle(chart.Legend.Location, chart.Legend.Size);
			// With the default compass, the legend ends within 2 pixels of the chart's right edge
			// and right of the plot. The entries are stacked, so entry 1 starts below entry 0.
			Assert.InRange(leg.Right, chart.Width - 2, chart.Width);
			Assert.True(leg.Left >= chart.ChartArea.PlotArea.Location.X + chart.ChartArea.PlotArea.Size.Width);
			Rectangle e0 = chart.Legend.RectFromSeries(0, 0), e1 = chart.Legend.RectFromSeries(0, 1);
			Assert.True(e1.Top >= e0.Bottom);
			int g = -1, s = -1;
			// Hit-testing one pixel inside entry 1 must report series 1.
			Assert.True(chart.Legend.SeriesFromCoord(e1.X + 1, e1.Y + 1, ref g, ref s));
			Assert.Equal(1, s);
			Color sym = chart.ChartGroups[0].ChartData.SeriesList[0].SymbolStyle.Color;
			Assert.True(HasColor(b, e0, c => c.ToArgb() == sym.ToArgb()));
		}
		// At South the legend moves below the plot and lays its entries in one row, so both
		// entries share the same top.
		chart.Legend.Compass = CompassEnum.South;
		chart.GetImage().Dispose();
		Assert.True(chart.Legend.Location.Y >= chart.ChartArea.PlotArea.Location.Y + chart.ChartArea.PlotArea.Size.Height);
		Rectangle h0 = chart.Legend.RectFromSeries(0, 0), h1 = chart.Legend.RectFromSeries(0, 1);
		Assert.Equal(h0.Top, h1.Top);
	}

	[Fact]
	public void LabelAttachedToADataPointStandsBesideIt()
	{
		C1Chart chart = NewChart(new double[] { 1, 3, 2 });
		// Attached to point 1, at (2,3), with East compass, the label's left edge must sit on the
		// point and its middle must sit level with the point. Dark text must appear past its first
		// 6 pixels.
		ChartLabel l = chart.ChartLabels.LabelsCollection.AddNewLabel();
		l.Text = "peak";
		l.AttachMethod = AttachMethodEnum.DataIndex;
		l.AttachMethodData.GroupIndex = 0;
		l.AttachMethodData.SeriesIndex = 0;
		l.AttachMethodData.PointIndex = 1;
		l.Compass = LabelCompassEnum.East;
		using (Bitmap b = (Bitmap)chart.GetImage())
		{
			Point p = PointOf(chart, 0, 1);
			Assert.Equal(new Point(p.X, p.Y - l.Size.Height / 2), l.Location);
			Assert.True(HasColor(b, new Rectangle(l.Location.X + 6, l.Location.Y, l.Size.Width - 6, l.Size.Height), Dark));
		}
		// The data coordinate (3,2) is point 2 of the series, so PointOf can check it. With North
		// compass, the label is centred above the point, its bottom edge on it.
		l.AttachMethod = AttachMethodEnum.DataCoordinate;
		l.AttachMethodData.X = 3;
		l.AttachMethodData.Y = 2;
		l.Compass = LabelCompassEnum.North;
		chart.GetImage().Dispose();
		Point q = PointOf(chart, 0, 2);
		Assert.Equal(new Point(q.X - l.Size.Width / 2, q.Y - l.Size.Height), l.Location);
		// With Coordinate, the attach values are pixels: East puts the label's left middle at
		// (50,60).
		l.AttachMethod = AttachMethodEnum.Coordinate;
		l.AttachMethodData.X = 50;
		l.AttachMethodData.Y = 60;
		l.Compass = LabelCompassEnum.East;
		chart.GetImage().Dispose();
		Assert.Equal(new Point(50, 60 - l.Size.Height / 2), l.Location);
	}

	[Fact]
	public void StylesInheritUntilSetAndTellTheirChildrenOnce()
	{
		// A child style reads its parent's value until it sets its own; setting the child leaves
		// the parent unchanged and makes ShouldSerializeStyle true, and ResetForeColor restores
		// inheritance.
		C1Chart chart = new C1Chart();
		chart.Style.ForeColor = Color.Red;
		Assert.Equal(Color.Red, chart.Header.Style.ForeColor);
		chart.Header.Style.ForeColor = Color.Blue;
		Assert.Equal(Color.Red, chart.Style.ForeColor);
		Assert.True(chart.Header.ShouldSerializeStyle());
		chart.Header.Style.ResetForeColor();
		Assert.Equal(Color.Red, chart.Header.Style.ForeColor);

		ChartLabel l = chart.ChartLabels.LabelsCollection.AddNewLabel();
		int changes = 0;
		// The first default change raises one event on the label's style. Next, the label sets its
		// own colour and the default changes again; together these raise exactly one more event,
		// and the label keeps Black.
		l._style.StyleChanged += delegate { changes++; };
		chart.ChartLabels.DefaultLabelStyle.ForeColor = Color.Green;
		Assert.Equal(Color.Green, l.Style.ForeColor);
		Assert.Equal(1, changes);
		l.Style.ForeColor = Color.Black;
		chart.ChartLabels.DefaultLabelStyle.ForeColor = Color.Yellow;
		Assert.Equal(2, changes);
		Assert.Equal(Color.Black, l.Style.ForeColor);
	}

	/// <summary>
	/// Records the text the licence check passes to UpdateSupportInfo.
	/// </summary>
	class Licensed : IC1CompactSupportInfo
	{
		internal string Info;
		public void UpdateSupportInfo(string info) { Info = info; }
	}

	[Fact]
	public void LicenceCheckFindsNoLicence()
	{
		Licensed c = new Licensed();
		ProviderInfo.Validate(typeof(C1Chart), c);
		Assert.Equal("Unlicensed", c.Info);
		Assert.StartsWith("Unlicensed", ProviderInfo.ChangeString(c.Info, c));
		Assert.False(ProviderInfo.FindLicense(typeof(C1Chart)).Full);
	}
}
