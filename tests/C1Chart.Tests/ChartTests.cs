using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;
using Xunit;

public class ChartTests
{
	[Fact]
	public void Debug()
	{
		C1Chart chart = new C1Chart();
		chart.Size = new Size(400, 300);
		ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
		s.X.CopyDataIn(new double[] { 1, 2, 3 });
		s.Y.CopyDataIn(new double[] { 5, 6, 7 });
		Image img = chart.GetImage();
		int x = 0, y = 0;
		chart.ChartGroups[0].DataIndexToCoord(0, 1, ref x, ref y);
		Assert.Equal("", string.Join(",", (double[])s.X.CopyDataOut(typeof(double[]))) + " " + x + "," + y + " " + chart.ChartArea.AxisX.Min + " " + chart.ChartArea.AxisX.Max);
	}
}
