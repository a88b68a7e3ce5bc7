/*
 * Builds one form holding a C1Chart with two series over the same x values, then sets titles,
 * axes, a legend and a label tied to one point. The form is then either run or, given a file
 * argument, the chart's image is saved as PNG and the program exits without showing the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;

// A form with a two-series XY chart: header, footer, axis titles, legend and a label on a data point.
// "ChartExample out.png" saves the chart's image instead of showing the form.
static class Program
{
	[STAThread]
	static void Main(string[] args)
	{
		Form form = new Form();
		form.Text = "Chart example";
		form.ClientSize = new Size(640, 440);
		C1Chart chart = new C1Chart();
		chart.Dock = DockStyle.Fill;
		form.Controls.Add(chart);

		// Series go into the first chart group, and AddNewSeries appends, so Sales is series 0 and
		// Costs is series 1.
		ChartDataSeriesCollection series = chart.ChartGroups[0].ChartData.SeriesList;
		double[] x = { 1, 2, 3, 4, 5, 6, 7, 8 };
		ChartDataSeries s = series.AddNewSeries();
		s.Label = "Sales";
		s.X.CopyDataIn(x);
		s.Y.CopyDataIn(new double[] { 12, 15, 11, 18, 22, 19, 25, 28 });
		s = series.AddNewSeries();
		s.Label = "Costs";
		s.X.CopyDataIn(x);
		s.Y.CopyDataIn(new double[] { 8, 9, 10, float.MaxValue, 13, 12, 14, 15 }); // a hole at x = 4
		s.LineStyle.Pattern = LinePatternEnum.Dash;

		chart.Header.Text = "Sales and costs";
		chart.Footer.Text = "2026, by month";
		chart.ChartArea.AxisX.Text = "Month";
		chart.ChartArea.AxisY.Text = "Amount";
		chart.ChartArea.AxisY.Min = 0;
		chart.ChartArea.AxisY.GridMajor.Visible = true;
		chart.Legend.Visible = true;
		chart.Legend.Compass = CompassEnum.East;
		chart.ChartArea.PlotArea.BackColor = Color.White;
		chart.ChartArea.PlotArea.Opaque = true;

		C1.Win.C1Chart.Label label = chart.ChartLabels.LabelsCollection.AddNewLabel();
		label.Text = "Best month";
		label.AttachMethod = AttachMethodEnum.DataIndex;
		label.AttachMethodData.GroupIndex = 0;
		label.AttachMethodData.SeriesIndex = 0;
		// PointIndex 7 is the eighth point of series 0 (x = 8, y = 28), the largest Sales value.
		label.AttachMethodData.PointIndex = 7;
		label.Compass = LabelCompassEnum.West;
		label.Offset = 10;
		label.Connected = true;
		label.Visible = true;

		if (args.Length > 0)
		{
			// The form is never shown on this path, so the chart is given the client size by hand
			// before GetImage renders it.
			chart.Size = form.ClientSize;
			chart.GetImage().Save(args[0], System.Drawing.Imaging.ImageFormat.Png);
			return;
		}
		Application.Run(form);
	}
}
