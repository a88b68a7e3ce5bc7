/*
 * Holds the data side of a chart series and the small styles and helpers used to draw it. Each
 * series keeps its values in ChartPointData arrays, one each for X, Y, Y1, Y2 and Y3. A read past
 * an array's end, or from an absent array, yields the parent's hole value, and a write past the
 * end grows the array and fills the gap with holes. Points read out of these arrays feed
 * PointLists, which cuts them into unbroken runs between holes, and DataStacker, which adds each
 * call's Y values to running totals per X across calls. The line and symbol styles pass every
 * property change on to an optional iNotifyChanges owner.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>Where a label stands relative to its attachment point.</summary>
	public enum LabelCompassEnum { North, NorthEast, East, SouthEast, South, SouthWest, West, NorthWest, Radial, Orthogonal }

	/// <summary>Hatch pattern of a background (same values as C1.Util.Styles.HatchStyleEnum).</summary>
	public enum HatchStyleEnum { None = -1, Horizontal = 0, Vertical = 1, ForwardDiagonal = 2, BackwardDiagonal = 3, Cross = 4, DiagonalCross = 5 }

	/// <summary>A series changed.</summary>
	public class ChartDataSeriesEventArgs : EventArgs { }

	#region PointD
	/// <summary>A point in data coordinates.</summary>
	public struct PointD
	{
		public double X;
		public double Y;
		public PointD(double x, double y) { X = x; Y = y; }
		public PointD(PointF p) { X = p.X; Y = p.Y; }

		/// <summary>The "no point" marker of pixel positions.</summary>
		public static readonly Point nopoint = new Point(int.MinValue, int.MinValue);
		/// <summary>
		/// A float point counts as missing when either coordinate is NaN, and isPoint(PointF) tests
		/// exactly that.
		/// </summary>
		public static readonly PointF nopointf = new PointF(float.NaN, float.NaN);
		/// <summary>
		/// Only the exact pair (int.MinValue, int.MinValue) is treated as missing, so a point with
		/// just one coordinate at int.MinValue still counts as a point.
		/// </summary>
		public static bool isPoint(Point p) { return p != nopoint; }
		public static bool isPoint(PointF p) { return !float.IsNaN(p.X) && !float.IsNaN(p.Y); }

		public PointF ToPointF() { return new PointF((float)X, (float)Y); }
		public Point ToPoint() { return new Point(baseChartUtils.AsInt(X), baseChartUtils.AsInt(Y)); }
	}
	#endregion

	#region line and symbol styles
	/// <summary>Colour, pattern and thickness of a series line.</summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartLineStyle
	{
		internal LinePatternEnum m_pattern = LinePatternEnum.Solid;
		internal Color m_color = Color.Black;
		internal int m_thickness = 1;
		/// <summary>
		/// This is null when the public constructor is used, and then property changes notify
		/// nobody.
		/// </summary>
		internal iNotifyChanges m_notify;
		internal bool m_colorModified;

		public ChartLineStyle() { }
		internal ChartLineStyle(iNotifyChanges notify) { m_notify = notify; }

		internal void NotifyChanges() { if (m_notify != null) m_notify.NotifyChanges(); }

		public virtual Color Color { get { return m_color; } set { m_color = value; NotifyChanges(); } }
		public virtual LinePatternEnum Pattern { get { return m_pattern; } set { m_pattern = value; NotifyChanges(); } }
		/// <summary>
		/// Negative values are clamped to 0, so a value of -3 is stored as 0, and a thickness of 0
		/// makes _createPen return null.
		/// </summary>
		public int Thickness { get { return m_thickness; } set { m_thickness = Math.Max(value, 0); NotifyChanges(); } }

		/// <summary>The pen of this style, or null when nothing is to be drawn.</summary>
		internal virtual Pen _createPen()
		{
			// The method returns null for the None pattern, a thickness of 0 or less, or a fully
			// transparent colour, so callers must check for null. A pen that is returned belongs
			// to the caller, who must dispose it.
			if (m_pattern == LinePatternEnum.None || m_thickness <= 0 || m_color.A == 0) return null;
			Pen p = new Pen(m_color, m_thickness);
			// Solid and any other pattern not listed keep the pen's default solid dash style.
			switch (m_pattern)
			{
				case LinePatternEnum.Dash: p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash; break;
				case LinePatternEnum.Dot: p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot; break;
				case LinePatternEnum.DashDot: p.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot; break;
				case LinePatternEnum.DashDotDot: p.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot; break;
			}
			return p;
		}

		public override string ToString() { return m_pattern + "," + m_color.Name + "," + m_thickness; }
	}

	/// <summary>Shape, colour and size of the symbols of a series.</summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartSymbolStyle
	{
		internal SymbolShapeEnum m_shape = SymbolShapeEnum.Box;
		internal Color m_color = Color.Black;
		internal int m_size = 5;
		internal iNotifyChanges m_notify;
		internal bool m_colorModified;
		internal bool m_shapeModified;

		public ChartSymbolStyle() { }
		internal ChartSymbolStyle(iNotifyChanges notify) { m_notify = notify; }

		void NotifyChanges() { if (m_notify != null) m_notify.NotifyChanges(); }

		public SymbolShapeEnum Shape { get { return m_shape; } set { m_shape = value; NotifyChanges(); } }
		public Color Color { get { return m_color; } set { m_color = value; NotifyChanges(); } }
		/// <summary>
		/// Negative sizes are clamped to 0.
		/// </summary>
		public int Size { get { return m_size; } set { m_size = Math.Max(value, 0); NotifyChanges(); } }

		/// <summary>Draws this symbol at each of pts that is a point.</summary>
		internal void Draw(Graphics g, params Point[] pts)
		{
			// The cast converts by numeric value, so this enum and the base library's
			// SymbolShapeEnum must keep matching values.
			baseSymbolDraw sd = new baseSymbolDraw((C1.Win.C1ChartBase.SymbolShapeEnum)m_shape, m_color, m_size);
			// Points equal to PointD.nopoint are skipped, so a caller can pass placeholders
			// without filtering them first.
			foreach (Point p in pts) if (PointD.isPoint(p)) sd.Draw(g, p);
			sd.Dispose();
		}

		public override string ToString() { return m_shape + "," + m_color.Name + "," + m_size; }
	}
	#endregion

	#region ChartPointData
	/// <summary>The value arrays of one series (X, Y, Y1, Y2, Y3) and their element types.</summary>
	internal class ChartPointData
	{
		/// <summary>
		/// PointData is another name for the Y array when arrays are read or written, but it maps
		/// to X's slot for data types (see _getIndexedDataType).
		/// </summary>
		internal enum _arrayIndexEnum { X = 0, Y = 1, Y1 = 2, Y2 = 3, Y3 = 4, PointData = 5 }

		readonly ChartDataSeries m_series;
		internal double[] m_xData, m_yData, m_y1Data, m_y2Data, m_y3Data;
		/// <summary>
		/// This holds one element type per array, indexed by X through Y3. It has no entry for
		/// PointData.
		/// </summary>
		internal Type[] m_dataTypes = { typeof(double), typeof(double), typeof(double), typeof(double), typeof(double) };

		internal ChartPointData(ChartDataSeries series) { m_series = series; }

		/// <summary>
		/// When the series has no parent, the hole value is NaN, and IsHole then treats only NaN
		/// and the infinities as holes.
		/// </summary>
		double Hole { get { return m_series._parent == null ? double.NaN : m_series._parent.Hole; } }
		/// <summary>
		/// NaN and the infinities are always holes, whatever the configured hole value is.
		/// </summary>
		bool IsHole(double d) { return double.IsNaN(d) || double.IsInfinity(d) || d == Hole; }

		internal double[] X { get { return m_xData; } }
		internal double[] Y { get { return m_yData; } }
		internal double[] Y1 { get { return m_y1Data; } }
		internal double[] Y2 { get { return m_y2Data; } }
		internal double[] Y3 { get { return m_y3Data; } }

		static int Len(double[] a) { return a == null ? 0 : a.Length; }

		/// <summary>The number of points: the longer of X and Y.</summary>
		internal int Count { get { return Math.Max(Len(m_xData), Len(m_yData)); } }

		/// <summary>X, Y, Y1, Y2, Y3 of one point (a missing value is the hole).</summary>
		internal double[] this[int index]
		{
			get
			{
				double[] r = new double[5];
				// The loop index 0..4 maps to X, Y, Y1, Y2 and Y3. Any array that is null or
				// shorter than index gives the hole value for that slot.
				for (int i = 0; i < 5; i++) r[i] = Value(_getIndexedArray((_arrayIndexEnum)i), index);
				return r;
			}
		}

		/// <summary>
		/// This is the bounds-checked read that every getter here relies on. It never throws and
		/// returns the hole value when the array is null or the index is out of range.
		/// </summary>
		double Value(double[] a, int i) { return (a != null && i >= 0 && i < a.Length) ? a[i] : Hole; }

		internal double[] _getIndexedArray(_arrayIndexEnum i)
		{
			switch (i)
			{
				case _arrayIndexEnum.X: return m_xData;
				case _arrayIndexEnum.Y: case _arrayIndexEnum.PointData: return m_yData;
				case _arrayIndexEnum.Y1: return m_y1Data;
				case _arrayIndexEnum.Y2: return m_y2Data;
				// Y3 and any value outside the named ones fall through to here.
				default: return m_y3Data;
			}
		}

		internal void _setIndexedArray(_arrayIndexEnum i, double[] a)
		{
			switch (i)
			{
				case _arrayIndexEnum.X: m_xData = a; break;
				case _arrayIndexEnum.Y: case _arrayIndexEnum.PointData: m_yData = a; break;
				case _arrayIndexEnum.Y1: m_y1Data = a; break;
				case _arrayIndexEnum.Y2: m_y2Data = a; break;
				default: m_y3Data = a; break;
			}
		}

		internal int _getIndexedArrayLength(_arrayIndexEnum i) { return Len(_getIndexedArray(i)); }

		/// <summary>Resizes one array; new elements are holes.</summary>
		internal void _setIndexedArrayLength(_arrayIndexEnum i, int len)
		{
			if (len < 0) throw new ArgumentOutOfRangeException("len");
			double[] old = _getIndexedArray(i);
			double[] a = new double[len];
			// Existing values are copied up to len and the rest is padded with holes, so shrinking
			// truncates. For example, [a, b] resized to 4 becomes [a, b, Hole, Hole].
			for (int k = 0; k < len; k++) a[k] = Value(old, k);
			_setIndexedArray(i, a);
		}

		/// <summary>
		/// PointData reads X's element type (index 0), and setting the type of PointData is
		/// ignored.
		/// </summary>
		internal Type _getIndexedDataType(_arrayIndexEnum i) { return m_dataTypes[i == _arrayIndexEnum.PointData ? 0 : (int)i]; }
		internal void _setIndexedDataType(_arrayIndexEnum i, Type t) { if (i != _arrayIndexEnum.PointData) m_dataTypes[(int)i] = t; }

		internal void getArrayElementValue(_arrayIndexEnum i, int index, ref double d) { d = Value(_getIndexedArray(i), index); }

		internal void setArrayElementValue(_arrayIndexEnum i, int index, double d)
		{
			// A write past the end grows the array to index + 1. For example, writing index 5 into
			// a length-2 array gives length 6, with indexes 2 to 4 set to holes.
			if (index >= _getIndexedArrayLength(i)) _setIndexedArrayLength(i, index + 1);
			_getIndexedArray(i)[index] = d;
		}

		internal PointD getPoint(int index) { return new PointD(Value(m_xData, index), Value(m_yData, index)); }

		internal void setPoint(PointD p, int index)
		{
			// X and Y grow independently, so setting point 3 in an empty series leaves both arrays
			// with length 4.
			setArrayElementValue(_arrayIndexEnum.X, index, p.X);
			setArrayElementValue(_arrayIndexEnum.Y, index, p.Y);
		}

		internal PointD[] getPointDData()
		{
			PointD[] r = new PointD[Count];
			for (int i = 0; i < r.Length; i++) r[i] = getPoint(i);
			return r;
		}

		internal void setPointDData(PointD[] pd)
		{
			// Only X and Y are replaced or cleared here. Y1 to Y3 keep their contents, so
			// afterwards their lengths may differ from Count.
			if (pd == null) { m_xData = m_yData = null; return; }
			m_xData = new double[pd.Length]; m_yData = new double[pd.Length];
			for (int i = 0; i < pd.Length; i++) { m_xData[i] = pd[i].X; m_yData[i] = pd[i].Y; }
		}

		internal PointF[] getPointFData()
		{
			PointD[] pd = getPointDData();
			PointF[] r = new PointF[pd.Length];
			for (int i = 0; i < r.Length; i++)
				r[i] = new PointF(C1ChartDataConverter._toFloat(pd[i].X, true, false), C1ChartDataConverter._toFloat(pd[i].Y, true, false));
			return r;
		}

		internal void setPointFData(PointF[] pf)
		{
			if (pf == null) { setPointDData(null); return; }
			PointD[] pd = new PointD[pf.Length];
			for (int i = 0; i < pf.Length; i++)
				pd[i] = new PointD(C1ChartDataConverter._fromFloat(pf[i].X, true, false), C1ChartDataConverter._fromFloat(pf[i].Y, true, false));
			setPointDData(pd);
		}

		/// <summary>All values as [array, point] (5 rows).</summary>
		internal double[,] getDoubleData()
		{
			// Each row is padded with holes up to Count, and any Y1 to Y3 values beyond Count are
			// left out.
			int n = Count;
			double[,] r = new double[5, n];
			for (int a = 0; a < 5; a++)
			{
				double[] arr = _getIndexedArray((_arrayIndexEnum)a);
				for (int i = 0; i < n; i++) r[a, i] = Value(arr, i);
			}
			return r;
		}

		/// <summary>The points whose X is no hole, ordered by X.</summary>
		internal PointD[] getXSortedPoints()
		{
			ArrayList l = new ArrayList();
			// Only points with a hole as X are dropped, and points with a hole as Y are kept.
			foreach (PointD p in getPointDData()) if (!IsHole(p.X)) l.Add(p);
			PointD[] r = (PointD[])l.ToArray(typeof(PointD));
			double[] keys = new double[r.Length];
			for (int i = 0; i < r.Length; i++) keys[i] = r[i].X;
			// Array.Sort(keys, items) reorders r by the X keys. The sort is not stable, so points
			// with equal X may come out in any order.
			Array.Sort(keys, r);
			return r;
		}

		internal double _maxVal(double[] a)
		{
			double m = double.NaN;
			// NaN doubles as the "nothing found yet" marker, so the result is NaN for a null
			// array, an empty array or an array of holes only.
			if (a != null) foreach (double d in a) if (!IsHole(d) && (double.IsNaN(m) || d > m)) m = d;
			return m;
		}

		internal double _minVal(double[] a)
		{
			double m = double.NaN;
			if (a != null) foreach (double d in a) if (!IsHole(d) && (double.IsNaN(m) || d < m)) m = d;
			return m;
		}

		/// <summary>How many of Y, Y1, Y2, Y3 are values on the Y axis for the group's chart type.</summary>
		internal int _seriesCountMinMax
		{
			get
			{
				// A series outside any group counts a single Y array.
				ChartGroup g = m_series._group;
				if (g == null) return 1;
				switch (g.ChartType)
				{
					// HiLo uses Y and Y1, while HiLoOpenClose and Candle use Y through Y3. Every
					// other chart type uses Y alone.
					case Chart2DTypeEnum.HiLo: return 2;
					case Chart2DTypeEnum.HiLoOpenClose: case Chart2DTypeEnum.Candle: return 4;
					default: return 1;
				}
			}
		}
	}
	#endregion

	#region PointLists, DataStacker
	/// <summary>Splits a series' points into runs between holes.</summary>
	internal class PointLists
	{
		readonly double m_hole;
		readonly PointD[] m_points;
		readonly ArrayList m_lists = new ArrayList();
		/// <summary>When set, a point with a hole as Y counts as Y = 0 instead of breaking the run.</summary>
		internal bool ZeroHolesEx;

		/// <summary>
		/// A null array is treated as an empty one.
		/// </summary>
		internal PointLists(double hole, PointD[] points) { m_hole = hole; m_points = points ?? new PointD[0]; }

		bool IsHole(double d) { return double.IsNaN(d) || double.IsInfinity(d) || d == m_hole; }

		internal void makeLists()
		{
			m_lists.Clear();
			ArrayList run = new ArrayList();
			foreach (PointD p in m_points)
			{
				PointD q = p;
				// ZeroHolesEx only rescues points whose X is valid, and a hole in X still breaks
				// the run.
				if (ZeroHolesEx && !IsHole(q.X) && IsHole(q.Y)) q.Y = 0;
				if (IsHole(q.X) || IsHole(q.Y))
				{
					// A hole closes the current run, and consecutive holes never produce empty
					// runs.
					if (run.Count > 0) { m_lists.Add(run.ToArray(typeof(PointD))); run = new ArrayList(); }
				}
				else run.Add(q);
			}
			// There is always at least one list, so with no valid points Count is 1 and list 0 is
			// empty. For example, (1,2),(2,NaN),(3,4) gives the runs [(1,2)] and [(3,4)], and with
			// ZeroHolesEx it gives a single run (1,2),(2,0),(3,4).
			if (run.Count > 0 || m_lists.Count == 0) m_lists.Add(run.ToArray(typeof(PointD)));
		}

		internal int Count { get { return m_lists.Count; } }
		internal PointD[] this[int i] { get { return (PointD[])m_lists[i]; } }
	}

	/// <summary>Adds each series' Y to the running total of the series before it at the same X.</summary>
	internal class DataStacker
	{
		/// <summary>
		/// The totals are keyed by boxed X value and persist across calls, so each call stacks on
		/// everything passed before it.
		/// </summary>
		readonly Hashtable m_totals = new Hashtable();
		PointD[] m_points = new PointD[0];

		internal PointD[] PointDs { get { return m_points; } }

		internal void StacksPoints(PointD[] pts, bool spline)
		{
			m_points = new PointD[pts.Length];
			for (int i = 0; i < pts.Length; i++)
			{
				object t = m_totals[pts[i].X];
				// An X not seen before starts from 0. For example, a first call with (1,2) yields
				// (1,2), and a later call with (1,3) yields (1,5). Repeated X values within one
				// call also add up.
				double y = pts[i].Y + (t == null ? 0.0 : (double)t);
				m_totals[pts[i].X] = y;
				m_points[i] = new PointD(pts[i].X, y);
			}
		}
	}
	#endregion

	#region shapes, labels without a plot
	/// <summary>A drawable, hit-testable shape of a data point.</summary>
	internal abstract class SortablePoly
	{
		internal int _series = -1;
		internal int _point = -1;
		internal Pen pen;
		internal Brush brush;
		public abstract void Draw(Graphics g);
		public abstract double Distance(float x, float y);
		public abstract PointF[] GetPointsOfPoly();
	}

	/// <summary>Label offsets when no plot cache exists: the unit vector from a centre to the point.</summary>
	internal sealed class noCache
	{
		noCache() { }
		internal static PointD getUnitOffsets(double x, double y, double cx, double cy)
		{
			double dx = x - cx, dy = y - cy, len = Math.Sqrt(dx * dx + dy * dy);
			// For example, the point (3,4) around the centre (0,0) gives (0.6,0.8). A point on the
			// centre falls back to (1,0) to avoid dividing by zero.
			return len == 0 ? new PointD(1, 0) : new PointD(dx / len, dy / len);
		}
	}
	#endregion

	#region plot area parts
	/// <summary>3D view settings of the plot area.</summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class View3D
	{
		int m_depth, m_elevation, m_rotation;
		readonly iChartRect m_owner;
		internal View3D(iChartRect owner) { m_owner = owner; }
		/// <summary>
		/// Every setter invalidates the owner, if there is one, even when the value did not change.
		/// </summary>
		void Changed() { if (m_owner != null) m_owner.Invalidate(); }
		public int Depth { get { return m_depth; } set { m_depth = value; Changed(); } }
		public int Elevation { get { return m_elevation; } set { m_elevation = value; Changed(); } }
		public int Rotation { get { return m_rotation; } set { m_rotation = value; Changed(); } }
	}

	/// <summary>The alarm zones of a plot area.</summary>
	public class AlarmZonesCollection : CollectionBase { }

	/// <summary>The X, Y and Y2 axes of an area.</summary>
	public class AxesCollection : ReadOnlyCollectionBase
	{
		/// <summary>
		/// The axes are fixed at construction, and the collection is read-only.
		/// </summary>
		internal AxesCollection(params Axis[] axes) { InnerList.AddRange(axes); }
		public Axis this[int index] { get { return (Axis)InnerList[index]; } }
	}
	#endregion

	/// <summary>Picks the element type of a data array from a list.</summary>
	public class DataTypeEditor : UITypeEditor
	{
		static readonly Type[] Types = { typeof(double), typeof(float), typeof(int), typeof(long), typeof(DateTime), typeof(decimal) };

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.DropDown; }

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// Without the editor service the value is returned unchanged, and no list is shown.
			IWindowsFormsEditorService svc = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			if (svc == null) return value;
			ListBox lb = new ListBox();
			foreach (Type t in Types) lb.Items.Add(t);
			// This preselects the current type. A value that is not in Types leaves nothing
			// selected.
			lb.SelectedItem = value;
			// A click closes the drop-down, which ends the call to DropDownControl, which waits
			// until then.
			lb.Click += delegate { svc.CloseDropDown(); };
			svc.DropDownControl(lb);
			// If nothing was selected, the original value is kept.
			return lb.SelectedItem ?? value;
		}
	}
}
