using System;
using System.ComponentModel;

namespace C1.Win.C1Chart.Designer
{
	/// <summary>
	/// Enum that represents all available chart styles.
	/// </summary>
	public enum ChartType
	{
		/// <summary>
		/// Plots points.
		/// </summary>
		XYPlot = 0,
		/// <summary>
		/// Pie chart.
		/// </summary>
		Pie,
		/// <summary>
		/// Bar chart.
		/// </summary>
		Bar,
		/// <summary>
		/// Area chart.
		/// </summary>
		Area,
		/// <summary>
		/// Polar chart.
		/// </summary>
		Polar,
		/// <summary>
		/// Radar chart.
		/// </summary>
		Radar,
		/// <summary>
		/// Bubble chart.
		/// </summary>
		Bubble,
		/// <summary>
		/// Hi-low chart.
		/// </summary>
		HiLo,
		/// <summary>
		/// Hi-low-open-close chart.
		/// </summary>
		HiLoOpenClose,
		/// <summary>
		/// Candlestick chart.
		/// </summary>
		Candle
	}
}
