using System;
using C1.Win.C1Chart;
using Xunit;

public class ConverterTests
{
	static ChartDataSeries Series(out ChartData cd)
	{
		C1Chart c = new C1Chart();
		cd = c.ChartGroups[0].ChartData;
		return cd.SeriesList.AddNewSeries();
	}

	/// <summary>Each supported element type goes in and comes out with its values, the hole staying a hole.</summary>
	[Theory]
	[InlineData(typeof(double))]
	[InlineData(typeof(float))]
	[InlineData(typeof(int))]
	[InlineData(typeof(long))]
	[InlineData(typeof(decimal))]
	[InlineData(typeof(DateTime))]
	public void EachTypeKeepsItsValuesAndHoles(Type t)
	{
		ChartData cd;
		ChartDataSeries s = Series(out cd);
		cd.Hole = 99999;
		// the values 1, hole, 3 as the element type
		C1ChartDataConverter cv = new C1ChartDataConverter(new double[] { 1, 99999, 3 });
		Array a = t == typeof(double) ? (Array)cv.DoubleValArray : t == typeof(float) ? (Array)cv.FloatValArray : t == typeof(int) ? (Array)cv.Int32ValArray
			: t == typeof(long) ? (Array)cv.Int64ValArray : t == typeof(decimal) ? (Array)cv.DecimalValArray : cv.DateValArray;
		s.Y.CopyDataIn(a);

		Assert.Equal(t, s.Y.DataType);
		Array back = (Array)s.Y.CopyDataOut();
		Assert.Equal(a, back);
		Assert.True(s.Y.IsHole(back.GetValue(1)));
		Assert.Equal(back.GetValue(1), s.Y.Hole);
		Assert.False(s.Y.IsHole(back.GetValue(0)));
		Assert.Equal(new double[] { 1, 99999, 3 }, (double[])s.Y.CopyDataOut(typeof(double)));
		Assert.Equal(back.GetValue(2), s.Y[2]);
	}

	/// <summary>The default hole (the largest float) survives float data, and a series without a data parent has none; whole-number types saturate at their limits.</summary>
	[Fact]
	public void DefaultHoleAndOutOfRangeValues()
	{
		ChartData cd;
		ChartDataSeries s = Series(out cd);
		s.Y.CopyDataIn(new float[] { 2f, float.MaxValue });
		Assert.True(s.IsHole(((double[])s.Y.CopyDataOut(typeof(double)))[1]));
		Assert.Equal(float.MaxValue, ((float[])s.Y.CopyDataOut())[1]);
		Assert.False(new ChartDataSeries().IsHole(float.MaxValue));

		C1ChartDataConverter big = new C1ChartDataConverter(new double[] { 1e20, -1e20, double.NaN });
		Assert.Equal(new int[] { int.MaxValue, int.MinValue, 0 }, big.Int32ValArray);
		Assert.Equal(new[] { float.PositiveInfinity, float.NegativeInfinity }, new[] { new C1ChartDataConverter(1e39).FloatVal, new C1ChartDataConverter(-1e39).FloatVal });
		Assert.Equal(decimal.MaxValue, new C1ChartDataConverter(1e30).DecimalVal);
		Assert.Equal(DateTime.MaxValue, new C1ChartDataConverter(1e10).DateVal);

		// padding to a minimum count uses the default value, converted like the data
		C1ChartDataConverter pad = new C1ChartDataConverter(new double[] { 5 }, 3, -1);
		Assert.Equal(new long[] { 5, -1, -1 }, pad.Int64ValArray);
	}

	[Fact]
	public void UnsupportedTypesAreRefused()
	{
		Assert.Throws<ArgumentException>(() => new C1ChartDataConverter(new short[] { 1 }));
		Assert.Throws<ArgumentException>(() => new C1ChartDataConverter("1"));
		ChartData cd;
		ChartDataSeries s = Series(out cd);
		Assert.Throws<ArgumentException>(() => s.Y.CopyDataIn(5.0));
	}

	/// <summary>An element just past the end is out of range, as any other.</summary>
	[Fact]
	public void ElementPastTheEndIsOutOfRange()
	{
		ChartData cd;
		ChartDataSeries s = Series(out cd);
		s.X.CopyDataIn(new double[] { 1, 2 });
		s.Y.CopyDataIn(new double[] { 3, 4 });
		Assert.Equal(4.0, s.Y[1]);
		Assert.Throws<ArgumentOutOfRangeException>(() => s.Y[2]);
		Assert.Throws<ArgumentOutOfRangeException>(() => s.Y[2] = 5.0);
		Assert.Equal(2, s.Y.Length);
	}

	/// <summary>The start angle of polar charts set in the other unit.</summary>
	[Fact]
	public void PolarStartInEitherUnit()
	{
		Polar p = new C1Chart().ChartGroups[0].Polar;
		p.Degrees = false;
		p.SetStartDegrees(90);
		Assert.Equal(Math.PI / 2, p.Start, 6);
		p.Degrees = true;
		p.SetStartRadians(Math.PI);
		Assert.Equal(180, p.Start, 6);
		Assert.Equal(Math.PI, p.GetStartRadians(), 6);
	}
}
