/*
 * Saves charts and chart data through the chart's serializers and checks what loads back.
 * MadeChart sets non-default values across groups, series data (with a hole and a float Y array),
 * line and symbol styles, header, footer, legend, axes, value labels, plot area, border and a
 * label attached to a data point. The tests save that chart to a temp file or string and load it
 * into a new chart, into the same chart after changes, or load only group 0's data into another
 * chart's ChartData. They also feed each loader a file of the other kind and expect an
 * InvalidOperationException that leaves the target as it was. Every temp file gets a GUID in its
 * name and is deleted in a finally block.
 */
using System;
using System.Drawing;
using System.IO;
using C1.Win.C1Chart;
using Xunit;

public class SaveLoadTests
{
	/// <summary>
	/// Returns the new series so the caller can go on to set its styles or data type.
	/// </summary>
	static ChartDataSeries AddSeries(ChartGroup g, string label, double[] x, double[] y)
	{
		ChartDataSeries s = g.ChartData.SeriesList.AddNewSeries();
		s.Label = label;
		s.X.CopyDataIn(x);
		s.Y.CopyDataIn(y);
		return s;
	}

	/// <summary>A chart set up in every part that is saved.</summary>
	static C1Chart MadeChart()
	{
		C1Chart c = new C1Chart();
		ChartGroup g0 = c.ChartGroups[0], g1 = c.ChartGroups[1];
		g0.ChartType = Chart2DTypeEnum.Bar;
		g0.Stacked = true;
		g0.Bar.ClusterWidth = 70;
		// Hole is the group's marker for a missing point; placing it at Y index 1 lets the load
		// tests check that holes come back as holes.
		double hole = g0.ChartData.Hole;
		ChartDataSeries s = AddSeries(g0, "north", new double[] { 1, 2, 3 }, new double[] { 4.5, hole, 6.25 });
		s.LineStyle.Color = Color.Red;
		s.LineStyle.Pattern = LinePatternEnum.Dash;
		s.SymbolStyle.Shape = SymbolShapeEnum.Star;
		// The data type is set after the values are in; 4.5 and 6.25 are exact in a binary float,
		// so reading Y back as double after the load still gives 4.5 and 6.25.
		s.Y.DataType = typeof(float);
		AddSeries(g1, "south", new double[] { 1, 2 }, new double[] { -1, 0.1 });
		g1.ChartType = Chart2DTypeEnum.XYPlot;
		g1.Polar.Degrees = false;
		g1.Polar.Start = 1;
		c.Header.Text = "Sales";
		c.Header.Style.ForeColor = Color.Navy;
		c.Header.Style.Font = new Font(FontFamily.GenericSansSerif, 14f);
		c.Footer.Text = "2026";
		c.Footer.Compass = CompassEnum.West;
		c.Legend.Visible = true;
		c.Legend.Compass = CompassEnum.South;
		c.Legend.Text = "Regions";
		c.ChartArea.Inverted = true;
		c.ChartArea.AxisX.Text = "Month";
		// Only Max is set; after the load AutoMax must be false and AutoMin still true, so setting
		// one bound leaves the other automatic.
		c.ChartArea.AxisY.Max = 20;
		c.ChartArea.AxisY.Reversed = true;
		c.ChartArea.AxisY.GridMajor.Visible = true;
		c.ChartArea.AxisX.ValueLabels.Add(2.0, "Feb");
		c.ChartArea.PlotArea.BackColor = Color.Beige;
		c.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.Solid;
		c.ChartArea.Style.Border.Color = Color.Green;
		// Attached by data index to series 0, point 2, which is the 6.25 point of the north
		// series.
		Label l = c.ChartLabels.LabelsCollection.AddNewLabel();
		l.Text = "peak";
		l.Compass = LabelCompassEnum.North;
		l.AttachMethod = AttachMethodEnum.DataIndex;
		l.AttachMethodData.SeriesIndex = 0;
		l.AttachMethodData.PointIndex = 2;
		l.Style.BackColor = Color.Yellow;
		return c;
	}

	[Fact]
	public void SavedChartLoadsIntoANewChart()
	{
		C1Chart a = MadeChart();
		// The GUID keeps concurrent runs from sharing a file name.
		string file = Path.Combine(Path.GetTempPath(), "saveload-" + Guid.NewGuid() + ".chart2dxml");
		try
		{
			a.SaveChartToFile(file);
			C1Chart b = new C1Chart();
			b.LoadChartFromFile(file);

			ChartGroup g0 = b.ChartGroups[0];
			Assert.Equal(Chart2DTypeEnum.Bar, g0.ChartType);
			Assert.True(g0.Stacked);
			Assert.Equal(70, g0.Bar.ClusterWidth);
			ChartDataSeries s = g0.ChartData.SeriesList[0];
			Assert.Equal("north", s.Label);
			// The expected hole comes from the loaded group's ChartData.Hole, not from the saved
			// chart's.
			Assert.Equal(new double[] { 4.5, g0.ChartData.Hole, 6.25 }, (double[])s.Y.CopyDataOut(typeof(double)));
			Assert.Equal(typeof(float), s.Y.DataType);
			// Colors are compared by ToArgb because Color equality also compares whether a color
			// is named, and a loaded color need not keep its name.
			Assert.Equal(Color.Red.ToArgb(), s.LineStyle.Color.ToArgb());
			Assert.Equal(LinePatternEnum.Dash, s.LineStyle.Pattern);
			Assert.Equal(SymbolShapeEnum.Star, s.SymbolStyle.Shape);
			Assert.Equal("south", b.ChartGroups[1].ChartData.SeriesList[0].Label);
			Assert.Equal(1, b.ChartGroups[1].Polar.Start);
			Assert.Equal("Sales", b.Header.Text);
			Assert.Equal(Color.Navy.ToArgb(), b.Header.Style.ForeColor.ToArgb());
			Assert.Equal(14f, b.Header.Style.Font.Size);
			Assert.Equal(CompassEnum.West, b.Footer.Compass);
			Assert.True(b.Legend.Visible);
			Assert.Equal(CompassEnum.South, b.Legend.Compass);
			Assert.True(b.ChartArea.Inverted);
			Assert.Equal("Month", b.ChartArea.AxisX.Text);
			Assert.Equal(20, b.ChartArea.AxisY.Max);
			Assert.False(b.ChartArea.AxisY.AutoMax);
			Assert.True(b.ChartArea.AxisY.AutoMin);
			Assert.True(b.ChartArea.AxisY.Reversed);
			Assert.True(b.ChartArea.AxisY.GridMajor.Visible);
			Assert.Equal("Feb", b.ChartArea.AxisX.ValueLabels[0].Text);
			Assert.Equal(Color.Beige.ToArgb(), b.ChartArea.PlotArea.BackColor.ToArgb());
			Assert.Equal(BorderStyleEnum.Solid, b.ChartArea.Style.Border.BorderStyle);
			Label l = b.ChartLabels[0];
			Assert.Equal("peak", l.Text);
			Assert.Equal(LabelCompassEnum.North, l.Compass);
			Assert.Equal(AttachMethodEnum.DataIndex, l.AttachMethod);
			Assert.Equal(2, l.AttachMethodData.PointIndex);
			Assert.Equal(Color.Yellow.ToArgb(), l.Style.BackColor.ToArgb());
			// everything else comes back too: the loaded chart saves to the same text
			Assert.Equal(a.SaveChartToString(), b.SaveChartToString());
		}
		finally { File.Delete(file); }
	}

	/// <summary>The wizard's Cancel: a snapshot taken before changes brings the chart back as it was.</summary>
	[Fact]
	public void SnapshotRestoresAChangedChart()
	{
		C1Chart c = MadeChart();
		// The changes below touch group 0's type and series, group 1's series, header text and
		// color, axis bounds, value labels, border, labels and legend, so the reload has to
		// restore each part.
		string snapshot = c.SaveChartToString();
		c.ChartGroups[0].ChartType = Chart2DTypeEnum.Pie;
		c.ChartGroups[0].ChartData.SeriesList.RemoveAll();
		c.ChartGroups[1].ChartData.SeriesList.AddNewSeries();
		c.Header.Text = "";
		c.Header.Style.ForeColor = Color.Red;
		c.ChartArea.AxisY.AutoMax = true;
		c.ChartArea.AxisX.ValueLabels.Clear();
		c.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.None;
		c.ChartLabels.LabelsCollection.AddNewLabel().Text = "new";
		c.Legend.Visible = false;

		// Loading has to replace rather than merge: the extra label and the series added to group
		// 1 must disappear.
		c.LoadChartFromString(snapshot);

		// Matching the whole saved text also covers every property the asserts do not name.
		Assert.Equal(snapshot, c.SaveChartToString());
		Assert.Single(c.ChartLabels.LabelsCollection);
		Assert.Equal(Color.Yellow.ToArgb(), c.ChartLabels[0].Style.BackColor.ToArgb());
	}

	[Fact]
	public void SeriesDataSaveAndLoad()
	{
		C1Chart a = MadeChart();
		ChartData from = a.ChartGroups[0].ChartData;
		ChartDataSeries s = from.SeriesList[0];
		// Y1, Display and LegendEntry are given non-default values so the data file carries more
		// than the X and Y arrays.
		s.Y1.CopyDataIn(new double[] { 7, 8, 9 });
		s.Display = SeriesDisplayEnum.ExcludeHoles;
		s.LegendEntry = false;
		string file = Path.Combine(Path.GetTempPath(), "data-" + Guid.NewGuid() + ".xml");
		try
		{
			from.SaveDataToFile(file);
			C1Chart b = new C1Chart();
			// The target is group 1 of a fresh chart with two series already in it; Assert.Single
			// below shows the load replaces that list instead of appending to it.
			ChartData to = b.ChartGroups[1].ChartData;
			to.SeriesList.AddNewSeries();
			to.SeriesList.AddNewSeries();
			to.LoadDataFromFile(file);

			Assert.Single(to.SeriesList);
			ChartDataSeries t = to.SeriesList[0];
			Assert.Equal("north", t.Label);
			Assert.Equal(new double[] { 1, 2, 3 }, (double[])t.X.CopyDataOut(typeof(double)));
			Assert.True(t.IsHole(((double[])t.Y.CopyDataOut(typeof(double)))[1]));
			Assert.Equal(new double[] { 7, 8, 9 }, (double[])t.Y1.CopyDataOut(typeof(double)));
			Assert.Equal(typeof(float), t.Y.DataType);
			Assert.Equal(SeriesDisplayEnum.ExcludeHoles, t.Display);
			Assert.False(t.LegendEntry);
			Assert.Equal(SymbolShapeEnum.Star, t.SymbolStyle.Shape);
			// the loaded styles belong to the new series: changing one repaints and keeps it
			t.LineStyle.Thickness = 3;
			// Reading through the list again shows the change stuck to the style object the loaded
			// series holds.
			Assert.Equal(3, to.SeriesList[0].LineStyle.Thickness);
		}
		finally { File.Delete(file); }
	}

	/// <summary>A file that is no data file fails before anything is cleared.</summary>
	[Fact]
	public void LoadingDataFromAChartFileFailsAndKeepsTheSeries()
	{
		C1Chart a = MadeChart();
		string file = Path.Combine(Path.GetTempPath(), "chart-" + Guid.NewGuid() + ".chart2dxml");
		try
		{
			a.SaveChartToFile(file);
			ChartData cd = a.ChartGroups[1].ChartData;
			// A chart file is not a data file, so the load must throw; the asserts after it show
			// group 1 still holds its single south series.
			Assert.Throws<InvalidOperationException>(() => cd.LoadDataFromFile(file));
			Assert.Single(cd.SeriesList);
			Assert.Equal("south", cd.SeriesList[0].Label);
			File.Delete(file); // the failed load let go of the file
			Assert.False(File.Exists(file));
		}
		finally { File.Delete(file); }
	}

	/// <summary>A data file whose series give no line or symbol style loads with the default styles.</summary>
	[Fact]
	public void SeriesWithoutStylesLoad()
	{
		string file = Path.Combine(Path.GetTempPath(), "bare-" + Guid.NewGuid() + ".xml");
		try
		{
			// A minimal hand-written data file: a label and X and Y given as semicolon-separated
			// values, with no line or symbol style elements.
			File.WriteAllText(file, "<ChartDataSerializer><DataSeriesCollection><DataSeriesSerializer>"
				+ "<SeriesLabel>bare</SeriesLabel><X>1;2</X><Y>3;4</Y></DataSeriesSerializer></DataSeriesCollection></ChartDataSerializer>");
			C1Chart c = new C1Chart();
			ChartData cd = c.ChartGroups[0].ChartData;
			cd.LoadDataFromFile(file);
			ChartDataSeries s = cd.SeriesList[0];
			Assert.Equal("bare", s.Label);
			Assert.Equal(new double[] { 3, 4 }, (double[])s.Y.CopyDataOut(typeof(double)));
			Assert.NotNull(s.LineStyle);
			// Setting and reading back a size shows the defaulted symbol style is a live, usable
			// object.
			s.SymbolStyle.Size = 9;
			Assert.Equal(9, s.SymbolStyle.Size);
		}
		finally { File.Delete(file); }
	}

	[Fact]
	public void LoadingAFileOfAnotherKindIntoAChartFails()
	{
		C1Chart c = MadeChart();
		string before = c.SaveChartToString();
		// ChartDataSerializer is the root of a data file, as in the file written above, so the
		// chart loader refuses it; comparing saved text before and after shows the chart was left
		// untouched.
		Assert.Throws<InvalidOperationException>(() => c.LoadChartFromString("<ChartDataSerializer />"));
		Assert.Equal(before, c.SaveChartToString());
	}
}
