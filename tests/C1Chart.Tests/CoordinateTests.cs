using System;
using System.Drawing;
using C1.Win.C1Chart;
using Xunit;

public class CoordinateTests
{
	static C1Chart Chart(params double[][] ys)
	{
		C1Chart c = new C1Chart();
		c.Size = new Size(400, 300);
		foreach (double[] y in ys)
		{
			ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			double[] x = new double[y.Length];
			for (int i = 0; i < x.Length; i++) x[i] = i + 1;
			s.X.CopyDataIn(x);
			s.Y.CopyDataIn(y);
		}
		c.ChartArea.AxisX.Min = 0; c.ChartArea.AxisX.Max = 4;
		c.ChartArea.AxisY.Min = 0; c.ChartArea.AxisY.Max = 40;
		return c;
	}

	/// <summary>The value under the mouse: a pixel to data and to the nearest point, and back.</summary>
	[Fact]
	public void PointUnderTheMouseAndBack()
	{
		C1Chart c = Chart(new double[] { 10, 30, 20 }, new double[] { 5, 6, 7 });
		ChartGroup g = c.ChartGroups[0];
		int px = 0, py = 0;
		Assert.False(g.DataCoordToCoord(2, 30, ref px, ref py)); // nothing drawn yet
		c.GetImage().Dispose();

		Assert.True(g.DataCoordToCoord(2, 30, ref px, ref py));
		double dx = 0, dy = 0;
		Assert.True(g.CoordToDataCoord(px, py, ref dx, ref dy));
		Assert.Equal(2, dx, 1);
		Assert.Equal(30, dy, 0);

		int s = -1, p = -1, d = -1;
		Assert.True(g.CoordToDataIndex(px + 3, py + 4, CoordinateFocusEnum.XandYCoord, ref s, ref p, ref d));
		Assert.Equal(0, s); Assert.Equal(1, p); Assert.Equal(5, d);
		int ix = 0, iy = 0;
		Assert.True(g.DataIndexToCoord(s, p, ref ix, ref iy));
		Assert.Equal(new Point(px, py), new Point(ix, iy));
		Assert.True(g.DataIndexToRect(s, p).Contains(ix, iy));

		// focused on Y alone, the nearest is the point of the nearest value at any x
		int yAt6 = 0, unused = 0;
		g.DataCoordToCoord(0, 6, ref unused, ref yAt6);
		Assert.True(g.CoordToDataIndex(0, yAt6, CoordinateFocusEnum.YCoord, ref s, ref p, ref d));
		Assert.Equal(1, s); Assert.Equal(1, p);
		Assert.Equal(Rectangle.Empty, g.DataIndexToRect(0, 9));
	}

	/// <summary>An inverted area with a reversed axis still maps a pixel to the value drawn there.</summary>
	[Fact]
	public void InvertedAndReversedAxesMapBothWays()
	{
		C1Chart c = Chart(new double[] { 10, 30, 20 });
		c.ChartArea.Inverted = true;
		c.ChartArea.AxisY.Reversed = true;
		c.GetImage().Dispose();
		ChartGroup g = c.ChartGroups[0];
		int x = 0, y = 0, x2 = 0, y2 = 0;
		g.DataIndexToCoord(0, 1, ref x, ref y);   // (2, 30)
		g.DataIndexToCoord(0, 2, ref x2, ref y2); // (3, 20)
		Assert.True(y2 < y);  // X runs up the left
		Assert.True(x2 > x);  // reversed Y: less is to the right
		double dx = 0, dy = 0;
		g.CoordToDataCoord(x, y, ref dx, ref dy);
		Assert.Equal(2, dx, 1);
		Assert.Equal(30, dy, 0);
	}

	/// <summary>Polar and radar charts map data through the circle they draw, both ways; a pie has no data coordinates.</summary>
	[Fact]
	public void PolarAndRadarMapThroughTheCircleAndAPieHasNone()
	{
		C1Chart c = Chart(new double[] { 10, 20, 30 });
		ChartGroup g = c.ChartGroups[0];
		g.ChartType = Chart2DTypeEnum.Polar;
		double[][] xs = { new double[] { 0, 90, 180 }, new double[] { 0, Math.PI / 2, Math.PI } };
		int x = 0, y = 0, px = 0, py = 0;
		double dx = 0, dy = 0;
		for (int u = 0; u < 2; u++)
		{
			g.ChartData.SeriesList[0].X.CopyDataIn(xs[u]);
			c.GetImage().Dispose();
			Assert.True(g.DataCoordToCoord(xs[u][1], 20, ref x, ref y));
			g.DataIndexToCoord(0, 1, ref px, ref py);
			Assert.Equal(new Point(px, py), new Point(x, y));
			g.DataIndexToCoord(0, 2, ref px, ref py);
			Assert.True(g.CoordToDataCoord(px, py, ref dx, ref dy));
			Assert.Equal(xs[u][2], dx, u == 0 ? 0 : 2);
			Assert.Equal(30, dy, 0);
			// then in radians, turned by a start of 1
			g.Polar.Degrees = false;
			g.Polar.Start = 1;
		}
		g.ChartType = Chart2DTypeEnum.Radar;
		c.GetImage().Dispose();
		Assert.True(g.DataCoordToCoord(120, 20, ref x, ref y));
		g.DataIndexToCoord(0, 1, ref px, ref py);
		Assert.Equal(new Point(px, py), new Point(x, y));
		g.ChartType = Chart2DTypeEnum.Pie;
		c.GetImage().Dispose();
		Assert.True(g.DataCoordToCoord(1, 20, ref x, ref y));
		Assert.False(PointD.isPoint(new Point(x, y)));
		Assert.True(g.CoordToDataCoord(px, py, ref dx, ref dy));
		Assert.True(double.IsNaN(dx) && double.IsNaN(dy));
	}

	/// <summary>The series under a legend point; a series left out of the legend keeps the index of its entry right.</summary>
	[Fact]
	public void SeriesUnderALegendPoint()
	{
		C1Chart c = Chart(new double[] { 1, 2 }, new double[] { 2, 1 }, new double[] { 3, 3 });
		c.ChartGroups[0].ChartData.SeriesList[1].LegendEntry = false;
		c.Legend.Visible = true;
		c.GetImage().Dispose();
		int g = -1, s = -1;
		Rectangle r = c.Legend.RectFromSeries(0, 2);
		Assert.True(c.Legend.SeriesFromCoord(r.X + r.Width / 2, r.Y + r.Height / 2, ref g, ref s));
		Assert.Equal(0, g); Assert.Equal(2, s);
		Assert.Equal(Rectangle.Empty, c.Legend.RectFromSeries(0, 1));
		Assert.False(c.Legend.SeriesFromCoord(1, 1, ref g, ref s));
	}

	/// <summary>The label under a point: the one drawn last wins, hidden ones are not hit.</summary>
	[Fact]
	public void LabelUnderAPoint()
	{
		C1Chart c = Chart(new double[] { 1, 2 });
		Label a = c.ChartLabels.LabelsCollection.AddNewLabel(), b = c.ChartLabels.LabelsCollection.AddNewLabel();
		a.Text = "first label"; b.Text = "second";
		a.AttachMethodData.X = b.AttachMethodData.X = 100;
		a.AttachMethodData.Y = b.AttachMethodData.Y = 100;
		c.GetImage().Dispose();
		int i = -1;
		Point inside = new Point(b.Location.X + 2, b.Location.Y + 2);
		Assert.True(c.ChartLabels.LabelFromCoord(inside.X, inside.Y, ref i));
		Assert.Equal(1, i);
		b.Visible = false;
		Assert.True(c.ChartLabels.LabelFromCoord(inside.X, inside.Y, ref i));
		Assert.Equal(0, i);
		Assert.False(c.ChartLabels.LabelFromCoord(5, 5, ref i));
		Assert.Equal(-1, i);
	}
}
