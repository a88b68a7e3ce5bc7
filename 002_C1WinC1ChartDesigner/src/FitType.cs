using System;
using System.ComponentModel;

namespace C1.Win.C1Chart.Designer
{
	/// <summary>
	/// Enum that represents possible line render ways.
	/// </summary>
	public enum FitType
	{
		/// <summary>
		/// Lines contain sharp bends to connect data points.
		/// </summary>
		Line = 0,
		/// <summary>
		/// The lines rendered as smooth curves that preserve original data points.
		/// </summary>
		Spline,
		/// <summary>
		/// Smooth curves can't preserve original data points.
		/// </summary>
		Beziers
	}
}
