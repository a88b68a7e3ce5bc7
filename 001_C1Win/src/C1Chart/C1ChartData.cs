using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

using System.ComponentModel;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// class ChartData
    /// 
    /// class provides internal data management functions for C1Chart
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class ChartData
    {
        /// <summary>
        /// DataChanged event
        /// </summary>
        public event ChartDataEventHandler DataChanged;

        private ChartGroup m_group = null;
        internal Chart2DLayoutEnum m_layout = Chart2DLayoutEnum.ArrayLayout;
		/// <summary>
		/// Default hole marker is float.MaxValue widened to double, so a float sample equal to
		/// float.MaxValue compares equal after widening and is treated as a hole. Changing this
		/// default also requires changing the DefaultValue attributes on Hole here and in
		/// ChartDataSerializer, or designer and XML output will write or skip the value wrongly.
		/// </summary>
		internal double m_hole = float.MaxValue;
        internal bool m_defaultSet = false;

        /// <summary>
        /// ChartData
        /// 
        /// default constructor is made private so that C1Chart will always
        /// be able to supply a ChartGroup
        /// </summary>
        private ChartData()
        {
            m_series = new ChartDataSeriesCollection(this);
        }

        /// <summary>
        /// ChartData
        /// 
        /// preferred constructor -- needs to supply reference to owner ChartGroup
        /// </summary>
        /// <param name="group"></param>
        public ChartData(ChartGroup group)
            : this()
        {
            m_group = group;
        }

        internal C1Chart _chart
        {
            get
            {
                // Throws NullReferenceException when the owner group is null; only the private
                // constructor leaves m_group unset.
                return m_group._chart;
            }
        }

        internal ChartGroup _group
        {
            get { return m_group; }
        }

        internal bool _defaultSet
        {
            get { return m_defaultSet; }
            set { m_defaultSet = value; }
        }

        internal void _setDefaultData()
        {
            // Sample data is supplied only once, and only into an empty collection; once the flag
            // is set, later clearing of the series will not bring the samples back unless the flag
            // is reset.
            if (m_series.Count == 0 && !m_defaultSet)
            {
                // The flag is raised before any AddNewSeries call because adding a series can lead
                // back into _setDefaultData; with the flag set, the re-entered call does nothing
                // even though Count is still zero.
                m_defaultSet = true;	// set this so that _setDefaultData does not
                // attempt to recursively call AddNewSeries()
                float[] x = new float[5] { 1f, 2f, 3f, 4f, 5f };
                float[] ya = new float[5] { 20f, 22f, 19f, 24f, 25f };
                float[] yb = new float[5] { 8f, 12f, 10f, 12f, 15f };
                float[] yc = new float[5] { 10f, 16f, 17f, 15f, 23f };
                float[] yd = new float[5] { 16f, 19f, 15f, 22f, 18f };

                ChartDataSeries s;
                s = m_series.AddNewSeries();
                s.X.CopyDataIn(x);
                s.Y.CopyDataIn(ya);
                s = m_series.AddNewSeries();
                s.X.CopyDataIn(x);
                s.Y.CopyDataIn(yb);
                s = m_series.AddNewSeries();
                s.X.CopyDataIn(x);
                s.Y.CopyDataIn(yc);
                s = m_series.AddNewSeries();
                s.X.CopyDataIn(x);
                s.Y.CopyDataIn(yd);

                // One notification is raised after all four series are filled, not one per series.
                NotifyChanges();
            }
        }

        /// <summary>
        /// Returns this so that a caller can rebind the owner and use the object in one expression.
        /// </summary>
        internal ChartData setOwner(ChartGroup group)
        {
            m_group = group;
            return this;
        }

        /// <summary>
        /// OnDataChanged
        /// 
        /// Event firing routine.  Should only be called by low level classes
        /// (ChartLineStyle, ChartSymbolStyle etc...) or by routines assigning values
        /// directly to private members of this class (ChartLink.prop)
        /// </summary>
        /// <param name="e"></param>
        [Description("Called whenever an element of the data has changed")]
        protected virtual void OnDataChanged(ChartDataEventArgs e)
        {
            if (DataChanged != null)
                DataChanged(this, e);

            // Invalidate is reached only when the group has a chart; handlers of DataChanged run
            // before the repaint is requested.
            if (_chart != null)
                _chart.Invalidate();
        }

        /// <summary>
        /// NotifyChanges
        /// 
        /// Routine should be called by property setters in this class.  Constructs the
        /// event arguments that will be passed along to C1Chart via eventhandler OnDataChanged
        /// </summary>
        internal virtual void NotifyChanges()
        {
            ChartDataEventArgs e = new ChartDataEventArgs();
            OnDataChanged(e);
        }

        #region data conversions
        private float dtof(double d)
        {
            return C1ChartDataConverter._toFloat(d, true, false);
        }

        private double ftod(float f)
        {
            return C1ChartDataConverter._fromFloat(f, true, false);
        }

        #endregion

        #region Properties

        #region Layout Property- implementation of  not complete  (future implementation)

        /// <summary>
        /// Layout property- interpretation of array of data series- option implementation not complete
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.All)]
        [Description("Gets or sets the type of data layout.  (Currently not implemented)")]
        public Chart2DLayoutEnum Layout
        {
            get
            {
                return m_layout;
            }
            set
            {
                m_layout = value;
                NotifyChanges();
            }
        }

        #endregion

        #region unique method
        internal int unique()
        {
            if (_chart != null)
                return _chart.unique();
            // With no chart attached, every caller receives the same value 0.
            return 0;
        }
        #endregion

        #region _getMaxPointCount method

        /// <summary>
        /// Returns the length of the longest series, or 0 when there are no series; excluded series
        /// are counted as well.
        /// </summary>
        internal int _getMaxPointCount()
        {
            int max = 0;
            foreach (ChartDataSeries s in m_series)
                if (max < s.m_cpdata.Count)
                    max = s.m_cpdata.Count;
            return max;
        }
        #endregion

        #region IsDataHole method
        /// <summary>
        /// IsHole
        /// 
        /// Returns boolean true if value specified is to be considered a hole in the
        /// data.  A float.NaN, double.NaN, and HoleValue constitute as holes.
        /// </summary>
        /// <param name="x"></param>
        /// <returns></returns>
        [Description("Returns true whenever value passed will be interpretted as a data hole")]
        public bool IsHole(float x)
        {
            // Infinities are holes as well as NaN and the hole value. Because m_hole is a double,
            // the float is widened before the comparison, so a hole value that is not exactly
            // representable as a float never matches here.
            if (Single.IsNaN(x) || Single.IsInfinity(x) || x == m_hole)
                return true;
            else
                return false;
        }

        /// <summary>
        /// IsHole
        /// 
        /// Returns boolean true if value specified is to be considered a hole in the
        /// data.  A float.NaN, double.NaN, and HoleValue constitute as holes.
        /// </summary>
        /// <param name="x"></param>
        /// <returns></returns>
        [Description("Returns true whenever value passed will be interpretted as a data hole")]
        public bool IsHole(double x)
        {
            // With the default hole, float.MaxValue widened is 3.4028234663852886E+38; a double
            // such as 3.4028235E+38 typed in decimal is a different value and is not a hole.
            if (Double.IsNaN(x) || Double.IsInfinity(x) || x == m_hole)
                return true;
            else
                return false;
        }

        /// <summary>
        /// IsHole
        /// 
        /// Returns boolean true if value specified is to be considered a hole in the
        /// data.  A float.NaN, double.NaN, and HoleValue constitute as holes.
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        [Description("Returns true whenever value passed will be interpretted as a data hole")]
        public bool IsHole(object o)
        {
            // Any value the converter reduces to NaN or infinity counts as a hole, as does one
            // equal to the hole value.
            C1ChartDataConverter cdc = new C1ChartDataConverter(o);
            return IsHole(cdc.DoubleVal);
        }

        public void SetHole(object o)
        {
            C1ChartDataConverter cdc = new C1ChartDataConverter(o);
            // Assigning through the property rather than the field raises DataChanged.
            Hole = cdc.DoubleVal;
        }

        #endregion

        #region Hole Property
        /// <summary>
        /// Hole property
        /// 
        /// The Hole value is a user-selected value type which marks the data series as
        /// having a "hole" in one or more of the data points.  The hole may be NaN values
        /// wherever there is a data hole.
        /// </summary> 
        [DefaultValue(3.4028235E+38f)]
        [Description("Gets or sets the data hole value")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]

        public double Hole
        {
            get { return m_hole; }
            set
            {
                // Existing data is not rewritten; values that matched the old hole value stop
                // being holes and values matching the new one become holes at once.
                m_hole = value;
                NotifyChanges();
            }
        }
        #endregion

        #region SeriesList Propeprty

        /// <summary>
        /// SeriesList property
        /// 
        /// Gets a reference to the owner ChartGroup object's ChartDataSeriesCollection object, which is
        /// a collection of ChartDataSeriesObjects.  Series collection grows on an as-needed basis.
        /// </summary>  
        [Description("Gets the ChartDataSeriesCollection object for the current ChartGroup")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [CollectionElementType(typeof(ChartDataSeries))]
        public ChartDataSeriesCollection SeriesList
        {
            get
            {
                return m_series;
            }
        }
        private ChartDataSeriesCollection m_series = null;
        #endregion

        #region getExtremes method
        /// <summary>
        /// Combined extremes over all series. In the stacked branch the outputs start at MinValue
        /// and MaxValue and stay there when no series contributes. In the other branch X starts as
        /// NaN, which IsHole treats as unset, so the first accepted series replaces it.
        /// </summary>
        internal void getDataExtremes(ref double xx, ref double xn, ref double yx, ref double yn)
        {
            double x1mx = double.MinValue;
            double x1mn = double.MaxValue;
            double y1mx = double.MinValue;
            double y1mn = double.MaxValue;

            if (m_group._isStacked)
            {
                // The stacked result is only replaced by a series that getStackedExtremes accepts;
                // excluded, empty and Bezier series leave it untouched.
                yx = xx = double.MinValue;
                yn = xn = double.MaxValue;
                // A single stacker is shared across the loop so that each series is stacked on the
                // running sums of the series before it; series order therefore changes the result.
                DataStacker sdata = new DataStacker();
                foreach (ChartDataSeries s in m_series)
                {
                    if (getStackedExtremes(ref sdata, s, ref x1mx, ref x1mn, ref y1mx, ref y1mn))
                    {
                        if (x1mx > xx)
                            xx = x1mx;
                        if (x1mn < xn)
                            xn = x1mn;
                        if (y1mx > yx)
                            yx = y1mx;
                        if (y1mn < yn)
                            yn = y1mn;
                    }
                }
            }
            else
            {
                // X starts as NaN, but Y starts at MinValue and MaxValue. Those are not holes, so
                // Y is compared normally.
                xx = xn = Double.NaN;
                yx = double.MinValue;
                yn = double.MaxValue;
                foreach (ChartDataSeries s in m_series)
                {
                    if (getExtremes(s, ref x1mx, ref x1mn, ref y1mx, ref y1mn))
                    {
                        // A series can report NaN extremes; since comparisons with NaN are false,
                        // such a series never replaces an accepted value unless the current value
                        // is itself a hole.
                        if (IsHole(xx) || x1mx > xx)
                            xx = x1mx;
                        if (IsHole(xn) || x1mn < xn)
                            xn = x1mn;
                        if (IsHole(yx) || y1mx > yx)
                            yx = y1mx;
                        if (IsHole(yn) || y1mn < yn)
                            yn = y1mn;
                    }
                }
            }
        }

        /// <summary>
        /// getDataExtremesPos
        /// 
        /// Function finds the maximal and minimal values for the combined data set.
        /// </summary>
        /// <param name="xmax">maximum X value</param>
        /// <param name="xmin">minimum X value</param>
        /// <param name="ymax">maximum Y value</param>
        /// <param name="ymin">minimum Y value</param>
        internal void getDataExtremesPos(ref double xmax, ref double xmin,
            ref double ymax, ref double ymin, bool xpos, bool ypos)
        {
            xmin = double.MaxValue;
            xmax = double.MinValue;
            ymin = double.MaxValue;
            ymax = double.MinValue;
            
            if (m_group._isStacked)
            {
                DataStacker sdata = new DataStacker();
                foreach (ChartDataSeries s in m_series)
                {
                    FitTypeEnum ft = s.FitType;
                    if (s.Display != SeriesDisplayEnum.Exclude && s.Length > 0 &&
                        ft != FitTypeEnum.Beziers)
                    {
                        // Holes are replaced by zero (ZeroHolesEx) before stacking so that a gap
                        // adds nothing to the sums. Only the first point list is used.
                        PointLists ptls = new PointLists(m_hole,
                            s.PointData.CopyDataOutPD());
                        ptls.ZeroHolesEx = true;
                        ptls.makeLists();
                        PointD[] pds = ptls[0];

                        if (pds.Length > 0)
                        {
                            // Spline series are stacked in spline mode; Bezier series were
                            // excluded above and add nothing to the running sums.
                            sdata.StacksPoints(pds, ft==FitTypeEnum.Spline);
                            pds = sdata.PointDs;

                            for (int i = 0; i < pds.Length; i++)
                            {
                                PointD pd = pds[i];
                                // In this stacked branch holes are not rechecked, because they
                                // were already turned into zeros.
                                if(!xpos ||(xpos && pds[i].X > 0))
                                {
                                    if (pds[i].X < xmin)
                                        xmin = pds[i].X;
                                    if (pds[i].X > xmax)
                                        xmax = pds[i].X;
                                }
                                if(!ypos ||(ypos && pds[i].Y > 0))
                                {
                                    if (pds[i].Y < ymin)
                                        ymin = pds[i].Y;
                                    if (pds[i].Y > ymax)
                                        ymax = pds[i].Y;
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                foreach (ChartDataSeries s in m_series)
                {
                    if (s.Display != SeriesDisplayEnum.Exclude && s.Length > 0)
                    {
                        PointD[] pds = s.PointData.CopyDataOutPD();
                        double[] yh = null;
                        double[] yl = null;
                        double[] yc = null;
                        // Y1 (the low) is read for the HiLo, Candle and HiLoOpenClose charts, and
                        // Y2 and Y3 only for Candle and HiLoOpenClose charts, so the extra columns
                        // widen the Y range only for those chart types.
                        if (_group.ChartType == Chart2DTypeEnum.HiLo || _group.ChartType == Chart2DTypeEnum.Candle ||
                            _group.ChartType == Chart2DTypeEnum.HiLoOpenClose)
                            yh = (double[])s.Y1.CopyDataOut(typeof(double[]));

                        if (_group.ChartType == Chart2DTypeEnum.Candle ||
                            _group.ChartType == Chart2DTypeEnum.HiLoOpenClose)
                        {
                            yl = (double[])s.Y2.CopyDataOut(typeof(double[]));
                            yc = (double[])s.Y3.CopyDataOut(typeof(double[]));
                        }


                        // yh, yl and yc are indexed by the point index, so each must be at least
                        // as long as the point data, or an IndexOutOfRangeException is thrown.
                        for (int i = 0; i < pds.Length; i++)
                        {
                            if (!IsHole(pds[i].X))
                            {
                                if (!xpos || (xpos && pds[i].X > 0))
                                {
                                    if (pds[i].X < xmin)
                                        xmin = pds[i].X;
                                    if (pds[i].X > xmax)
                                        xmax = pds[i].X;
                                }
                            }

                            if (!IsHole(pds[i].Y))
                            {
                                if (!ypos || (ypos && pds[i].Y > 0))
                                {
                                    if (pds[i].Y < ymin)
                                        ymin = pds[i].Y;
                                    if (pds[i].Y > ymax)
                                        ymax = pds[i].Y;
                                }
                            }

                            if (yh != null && !IsHole(yh[i]))
                            {
                                if (!ypos || (ypos && yh[i] > 0))
                                {
                                    if (yh[i] < ymin)
                                        ymin = yh[i];
                                    if (yh[i] > ymax)
                                        ymax = yh[i];
                                }
                            }
                            
                            if (yl != null && !IsHole(yl[i]))
                            {
                                if (!ypos || (ypos && yl[i] > 0))
                                {
                                    if (yl[i] < ymin)
                                        ymin = yl[i];
                                    if (yl[i] > ymax)
                                        ymax = yl[i];
                                }
                            }

                            if (yc != null && !IsHole(yc[i]))
                            {
                                if (!ypos || (ypos && yc[i] > 0))
                                {
                                    if (yc[i] < ymin)
                                        ymin = yc[i];
                                    if (yc[i] > ymax)
                                        ymax = yc[i];
                                }
                            }
                        }
                    }
                }
            }

            // The sentinel checks rely on the search values never being MaxValue or MinValue
            // themselves; a real value equal to a sentinel would also be reset to 0.
            if (xmin == double.MaxValue)
                xmin = 0;
            if (xmax == double.MinValue)
                xmax = 0;
            if (ymin == double.MaxValue)
                ymin = 0;
            if (ymax == double.MinValue)
                ymax = 0;
        }



        /// <summary>
        /// Excluded series return false with every output set to NaN. Other series pass on the
        /// series' own MinX, MaxX, MinY and MaxY, which may themselves be holes.
        /// </summary>
        internal bool getExtremes(ChartDataSeries s, ref double xx, ref double xn, ref double yx, ref double yn)
        {
            xx = xn = yx = yn = double.NaN;

            if (s.Display == SeriesDisplayEnum.Exclude)
                return false;

            xx = s.MaxX;
            xn = s.MinX;
            yx = s.MaxY;
            yn = s.MinY;
            return true;
        }

        /// <summary>
        /// Stacks this series onto dataStack and reports the extremes of the stacked points. A
        /// series that returns false is not added to the stack, so it does not affect series after
        /// it. Example: if the first series has Y values 2 and 3 and the second has 1 and 4, the
        /// second reports a Y maximum of 7.
        /// </summary>
        internal bool getStackedExtremes(ref DataStacker dataStack,
            ChartDataSeries s, ref double xx, ref double xn, ref double yx, ref double yn)
        {
            xx = yx = double.MinValue;
            xn = yn = double.MaxValue;

            if (s.Display == SeriesDisplayEnum.Exclude || s.Length == 0)
                return false;

            FitTypeEnum ft = s.FitType;
            if (ft == FitTypeEnum.Beziers)
                return false;

            PointLists ptls = new PointLists(m_hole, s.PointData.CopyDataOutPD());
            ptls.ZeroHolesEx = true;

            ptls.makeLists();
            PointD[] pds = ptls[0];
            if (pds.Length == 0)
                return false;

            dataStack.StacksPoints(pds, ft == FitTypeEnum.Spline);
            pds = dataStack.PointDs;
            int len = pds.Length;
            // The stacker can still return no points after stacking, so the length is checked
            // again.
            if (len == 0)
                return false;

            int i;
            for (i = 0; i < len; i++)
            {
                PointD pd = pds[i];
                if (pd.X > xx)
                    xx = pd.X;
                if (pd.X < xn)
                    xn = pd.X;
                if (pd.Y > yx)
                    yx = pd.Y;
                if (pd.Y < yn)
                    yn = pd.Y;
            }

            return true;
        }
        #endregion

        #region MaxX property
        /// <summary>
        /// MaxX property
        /// 
        /// Gets the maximum X value of all series by searching through the
        /// ChartDataSeries object within the ChartGroup, getting the X values
        /// from those objects then scanning for highest value.
        /// </summary>
        [Description("Gets the maximum X value of all series")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MaxX
        {
            get
            {
                // NaN means no series contributed; hole maxima from individual series are skipped.
                double retVal = Double.NaN;
                foreach (ChartDataSeries s in m_series)
                {
                    if (s.Display != SeriesDisplayEnum.Exclude)
                    {
                        double v = s.MaxX;
                        if (!IsHole(v))
                        {
                            if (IsHole(retVal))
                                retVal = v;
                            else if (v > retVal)
                                retVal = v;
                        }
                    }
                }
                return retVal;
            }
        }
        #endregion

        #region MinX property
        /// <summary>
        /// MinX property
        /// 
        /// Gets the minimum X value of all series by searching through the
        /// ChartDataSeries object within the ChartGroup, getting the X values
        /// from those objects then scanning for lowest value.
        /// </summary>
        [Description("Gets the minimum X value of all series")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MinX
        {
            get
            {
                double retVal = Double.NaN;
                foreach (ChartDataSeries s in m_series)
                {
                    if (s.Display != SeriesDisplayEnum.Exclude)
                    {
                        double v = s.MinX;
                        if (!IsHole(v))
                        {
                            if (IsHole(retVal))
                                retVal = v;
                            else if (v < retVal)
                                retVal = v;
                        }
                    }
                }
                return retVal;
            }
        }
        #endregion

        #region MaxY property
        /// <summary>
        /// MaxY property
        /// 
        /// Gets the maximum Y value of all series by searching through the
        /// ChartDataSeries object within the ChartGroup, getting the Y values
        /// from those objects then scanning for highest value.
        /// </summary>
        [Description("Gets the maximum Y value of all series")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MaxY
        {
            get
            {
                double retVal = Double.NaN;
                // The stacked branch starts from MinValue instead of NaN, so with no contributing
                // series it returns double.MinValue and not NaN.
                if (m_group._isStacked)
                {
                    retVal = double.MinValue;
                    DataStacker dstacker = new DataStacker();
                    foreach (ChartDataSeries s in m_series)
                    {
                        double sxx = 0;
                        double sxn = 0;
                        double syx = 0;
                        double syn = 0;
                        if (getStackedExtremes(ref dstacker, s, ref sxx, ref sxn, ref syx, ref syn))
                            if (syx > retVal)
                                retVal = syx;
                    }
                }
                else
                {
                    foreach (ChartDataSeries s in m_series)
                    {
                        if (s.Display != SeriesDisplayEnum.Exclude)
                        {
                            double v = s.MaxY;
                            if (!IsHole(v))
                            {
                                if (IsHole(retVal))
                                    retVal = v;
                                else if (v > retVal)
                                    retVal = v;
                            }
                        }
                    }
                }
                return retVal;
            }
        }
        #endregion

        #region MinY property
        /// <summary>
        /// MinY property
        /// 
        /// Gets the minimum Y value of all series by searching through the
        /// ChartDataSeries object within the ChartGroup, getting the Y values
        /// from those objects then scanning for lowest value.
        /// </summary>
        [Description("Gets the minimum Y value of all series")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MinY
        {
            get
            {
                double retVal = Double.NaN;

                // Same as MaxY: in the stacked branch an empty result gives double.MaxValue, not
                // NaN.
                if (m_group._isStacked)
                {
                    retVal = double.MaxValue;
                    DataStacker dstacker = new DataStacker();
                    foreach (ChartDataSeries s in m_series)
                    {
                        double sxx = 0;
                        double sxn = 0;
                        double syx = 0;
                        double syn = 0;
                        if (getStackedExtremes(ref dstacker, s, ref sxx, ref sxn, ref syx, ref syn))
                            if (syn < retVal)
                                retVal = syn;
                    }
                }
                else
                {
                    foreach (ChartDataSeries s in m_series)
                    {
                        if (s.Display != SeriesDisplayEnum.Exclude)
                        {
                            double v = s.MinY;
                            if (!IsHole(v))
                            {
                                if (IsHole(retVal))
                                    retVal = v;
                                else if (v < retVal)
                                    retVal = v;
                            }
                        }
                    }
                }
                return retVal;
            }
        }
        #endregion

        #region indexer property
        /// <summary>
        /// ChartDataSeries this[index] indexer property
        /// 
        /// Allows C1Chart (and developer) access to this level of ChartGroup information.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        [Description("Gets the specified ChartDataSeries by numeric index")]
        public ChartDataSeries this[int index]
        {
            get
            {
                return m_series[index];
            }
        }
        #endregion

        #region save, load methods
        /// <summary>
        /// SaveDataToFile
        /// 
        /// Saves out data series objects only into specified file.
        /// </summary>
        /// <param name="Filename">File to save to</param>
        public void SaveDataToFile(string Filename)
        {
            ChartDataSerializer cds = new ChartDataSerializer(this);
            // The file is created or truncated before serialization begins, so a failure part way
            // through leaves a partial file. Only the XmlTextWriter handed back by Serialize is
            // closed.
            FileStream fs = File.Create(Filename);
            C1.Win.C1ChartBase.Serializer s = new C1.Win.C1ChartBase.Serializer();
            s.Formatting = Formatting.Indented;
            s.Indentation = 2;
            XmlTextWriter w;
            s.Serialize(fs, cds, null, out w);
            w.Close();
            return;
        }

        /// <summary>
        /// LoadDataFromFile
        /// 
        /// Loads data series out of specified file into the ChartData object.
        /// </summary>
        /// <param name="Filename">File to load from</param>
        public void LoadDataFromFile(string Filename)
        {
            ChartDataSerializer cds;
            using (FileStream fs = File.Open(Filename, FileMode.Open))
                cds = (ChartDataSerializer)new C1.Win.C1ChartBase.Serializer().Deserialize(fs, typeof(ChartDataSerializer));

            // The existing series are cleared only after deserialization succeeds, so a file that
            // cannot be read leaves the current data untouched.
            SeriesList.Clear();
            // The hole, layout and default flag are written straight to the fields, so no
            // DataChanged event is raised for them here.
            cds.SetChartData(this);
            return;
        }
        #endregion
        #endregion
    }

    /// <summary>
    /// class ChartDataSerializer
    /// 
    /// This class contains just enough to serialize a ChartData object.  All of
    /// the properties supported herein are also supported in ChartData.
    /// </summary>
    internal class ChartDataSerializer
    {
        private Chart2DLayoutEnum m_layout = Chart2DLayoutEnum.ArrayLayout;
        /// <summary>
        /// These defaults must match ChartData's so that a value left out of the XML because it
        /// equals its DefaultValue reads back the same.
        /// </summary>
        private double m_hole = float.MaxValue;
        private bool m_defaultSet = false;

        private DataSeriesCollectionSerializer m_dscs = null;

        /// <summary>
        /// Default empty constructor.
        /// </summary>
        public ChartDataSerializer()
        {
            m_dscs = new DataSeriesCollectionSerializer();
        }

        /// <summary>
        /// A null ChartData leaves the empty collection created by the default constructor unset;
        /// m_dscs stays null in that case.
        /// </summary>
        private void _initChartDataSerializer(ChartData cd)
        {
            if (cd == null)
                return;

            m_hole = cd.m_hole;
            m_layout = cd.m_layout;
            m_defaultSet = cd.m_defaultSet;
            m_dscs = new DataSeriesCollectionSerializer(cd.SeriesList);
        }

        /// <summary>
        /// Constructor using the ChartData class to serialize
        /// </summary>
        /// <param name="cd"></param>
        public ChartDataSerializer(ChartData cd)
        {
            _initChartDataSerializer(cd);
        }

        internal void SetChartData(ChartData cd)
        {
            if (cd == null)
                return;

            cd.m_hole = m_hole;
            cd.m_layout = m_layout;
            cd.m_defaultSet = m_defaultSet;
            m_dscs.SetChartDataSeriesCollection(cd.SeriesList);
        }

        #region serizalizeable members

        /// <summary>
        /// Layout Property
        /// </summary>
        [DefaultValue(Chart2DLayoutEnum.ArrayLayout)]
        [XmlAttribute()]
        public Chart2DLayoutEnum Layout
        {
            get
            {
                return m_layout;
            }
            set
            {
                m_layout = value;
            }
        }

        /// <summary>
        /// Hole Property
        /// </summary>
        [XmlAttribute()]
        [DefaultValue(3.4028235E+38f)]
        public double Hole
        {
            get
            {
                return m_hole;
            }
            set
            {
                m_hole = value;
            }
        }

        /// <summary>
        /// DefaultSet Property
        /// </summary>
        [DefaultValue(false)]
        [XmlAttribute()]
        public bool DefaultSet
        {
            get
            {
                return m_defaultSet;
            }
            set
            {
                m_defaultSet = value;
            }
        }

        /// <summary>
        /// DataSeriesCollection Property
        /// 
        /// The class definition is such that it exposes only those items which
        /// must be serialized.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [CollectionElementType(typeof(DataSeriesSerializer))]
        public DataSeriesCollectionSerializer DataSeriesCollection
        {
            get
            {
                return m_dscs;
            }
        }
        #endregion
    }

    /// <summary>
    /// class DataSeriesCollectionSerializer
    /// 
    /// Serializable class for DataSeriesCollectionSerializer class
    /// </summary>
    internal class DataSeriesCollectionSerializer : System.Collections.CollectionBase
    {
        /// <summary>
        /// Default empty constructor.
        /// </summary>
        public DataSeriesCollectionSerializer() : base() { }

        /// <summary>
        /// Constructor using a ChartDataSeriesCollection object as the reference
        /// </summary>
        /// <param name="cdsc"></param>
        public DataSeriesCollectionSerializer(ChartDataSeriesCollection cdsc)
        {
            foreach (ChartDataSeries cds in cdsc)
            {
                DataSeriesSerializer dss = new DataSeriesSerializer(cds);
                InnerList.Add(dss);
            }
        }

        /// <summary>
        /// public routine to retrieve serialized data into a ChartDataSeriesCollection
        /// </summary>
        /// <param name="cdsc"></param>
        public void SetChartDataSeriesCollection(ChartDataSeriesCollection cdsc)
        {
            // Clears again and adds series in file order, so the loaded order replaces the current
            // one.
            cdsc.Clear();
            foreach (DataSeriesSerializer dss in this)
            {
                ChartDataSeries cds = cdsc.AddNewSeries();
                dss.SetChartDataSeries(cds);
            }
        }

        /// <summary>
        /// Indexer for Collection object returns DataSeriesSerializer object
        /// at specified index
        /// </summary>
        public DataSeriesSerializer this[int index]
        {
            get
            {
                return (DataSeriesSerializer)this.InnerList[index];
            }
            set
            {
                this.InnerList[index] = value;
            }
        }
    }

    /// <summary>
    /// class DataSeriesSerializer
    /// 
    /// This class contains just enought to serialize a ChartDataSeries object.  Alll the
    /// properties listed herein are also contained in ChartDataSeries.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    internal class DataSeriesSerializer
    {
        /// <summary>
        /// Types inside System are written without this prefix. For example, System.Double becomes
        /// Double, and stringToType adds the prefix back to any name without a dot.
        /// </summary>
        private const string sysPrefix = "System.";

        private FitTypeEnum m_fitType = FitTypeEnum.Line;
        private ChartLineStyle m_lineStyle = null;
        private ChartSymbolStyle m_symStyle = null;
        private string m_seriesName = null;
        private int m_offset = 0;
        private SeriesDisplayEnum m_seriesDisplay = SeriesDisplayEnum.Show;
        private bool m_legendEntry = true;

        private string m_x = string.Empty;
        private string m_y = string.Empty;
        private string m_y1 = string.Empty;
        private string m_y2 = string.Empty;
        private string m_y3 = string.Empty;
        private string m_types = string.Empty;

        /// <summary>
        /// Default empty constructor.
        /// </summary>
        public DataSeriesSerializer()
        {
        }

        /// <summary>
        /// Constructor accepting ChartDataSeries object as its source
        /// </summary>
        /// <param name="cds"></param>
        public DataSeriesSerializer(ChartDataSeries cds)
        {
            if (cds == null)
                return;

            m_seriesName = cds.m_label;
            m_fitType = cds.m_fitType;
            m_lineStyle = cds.m_lstyle;
            m_symStyle = cds.m_sstyle;
            m_offset = cds.m_offset;
            m_legendEntry = cds.m_legendEntry;
            m_seriesDisplay = cds.m_seriesDisplay;

            ChartPointData cpd = cds.m_cpdata;
            if (cpd != null)
            {
                // Each data array is turned into a string separated by semicolons through the _x
                // to _y3 setters, so the XML holds text and not arrays.
                _x = cpd.m_xData;
                _y = cpd.m_yData;
                _y1 = cpd.m_y1Data;
                _y2 = cpd.m_y2Data;
                _y3 = cpd.m_y3Data;
                getTypes(cpd);
            }
        }

        /// <summary>
        /// public routine to retreive ChartDataSeries out into a live ChartDataSeries object
        /// </summary>
        /// <param name="cds"></param>
        public void SetChartDataSeries(ChartDataSeries cds)
        {
            if (cds == null)
                return;

            cds.m_label = m_seriesName;
            cds.m_fitType = m_fitType;
            // The loaded styles are given the series as their notify target; a file without
            // them leaves the series' own styles.
            if (m_lineStyle != null) cds.m_lstyle = m_lineStyle;
            cds.m_lstyle.m_notify = cds;
            if (m_symStyle != null) cds.m_sstyle = m_symStyle;
            cds.m_sstyle.m_notify = cds;
            cds.m_offset = m_offset;
            cds.m_seriesDisplay = m_seriesDisplay;
            cds.m_legendEntry = m_legendEntry;
            ChartPointData cpd = cds.m_cpdata;
            if (cpd != null)
            {
                cpd.m_xData = _x;
                cpd.m_yData = _y;
                cpd.m_y1Data = _y1;
                cpd.m_y2Data = _y2;
                cpd.m_y3Data = _y3;
                setTypes(cpd);
            }
        }

        private string typeToString(Type t)
        {
            string s = t.ToString();
            if (s.StartsWith(sysPrefix))
                s = s.Substring(sysPrefix.Length);
            return s;
        }

        private Type stringToType(string ts)
        {
            string s = ts;
            if (s.IndexOf('.') < 0)
                s = sysPrefix + ts;
            // Type.GetType returns null for a name it cannot resolve, and that null is stored in
            // the data type slot.
            return Type.GetType(s);
        }

        private void setTypes(ChartPointData cpd)
        {
            if (m_types != null && !m_types.Equals(string.Empty))
            {
                string[] sa = m_types.Split(';');
                // Extra entries beyond the slots in m_dataTypes are ignored, and missing entries
                // leave those slots unchanged.
                for (int i = 0; i < sa.Length; i++)
                    if (i < cpd.m_dataTypes.Length)
                        cpd.m_dataTypes[i] = stringToType(sa[i]);
            }
        }

        private void getTypes(ChartPointData cpd)
        {
            // Exactly five types are written, one each for X, Y, Y1, Y2 and Y3; this needs
            // m_dataTypes to hold at least five entries.
            Type[] ta = cpd.m_dataTypes;
            m_types = typeToString(ta[0]) + ";" + typeToString(ta[1])
                + ";" + typeToString(ta[2]) + ";" + typeToString(ta[3])
                + ";" + typeToString(ta[4]);
        }

        #region serializeable members

        /// <summary>
        /// FitType Property
        /// </summary>
        [DefaultValue(FitTypeEnum.Line)]
        [XmlAttribute()]
        public FitTypeEnum FitType
        {
            get
            {
                return m_fitType;
            }
            set
            {
                m_fitType = value;
            }
        }

        /// <summary>
        /// LineStyle Property
        /// </summary>
        public ChartLineStyle LineStyle
        {
            get
            {
                return m_lineStyle;
            }
            set
            {
                m_lineStyle = value;
            }
        }

        /// <summary>
        /// SymbolStyle Property
        /// </summary>
        public ChartSymbolStyle SymbolStyle
        {
            get
            {
                return m_symStyle;
            }
            set
            {
                m_symStyle = value;
            }
        }

        /// <summary>
        /// SeriesLabel Property
        /// </summary>
        public string SeriesLabel
        {
            get
            {
                return m_seriesName;
            }
            set
            {
                m_seriesName = value;
            }
        }

        /// <summary>
        /// Offset Property
        /// </summary>
        [XmlAttribute()]
        [DefaultValue(0)]
        public int Offset
        {
            get
            {
                return m_offset;
            }
            set
            {
                m_offset = value;
            }
        }

        /// <summary>
        /// Display Property
        /// </summary>
        [DefaultValue(SeriesDisplayEnum.Show)]
        public SeriesDisplayEnum Display
        {
            get
            {
                return m_seriesDisplay;
            }
            set
            {
                m_seriesDisplay = value;
            }
        }

        /// <summary>
        /// LegendEntry Property
        /// </summary>
        [DefaultValue(true)]
        public bool LegendEntry
        {
            get
            {
                return m_legendEntry;
            }
            set
            {
                m_legendEntry = value;
            }
        }

        /// <summary>
        /// X Property
        /// </summary>
        public string X
        {
            get
            {
                return m_x;
            }
            set
            {
                m_x = value;
            }
        }

        /// <summary>
        /// Y Property
        /// </summary>
        public string Y
        {
            get
            {
                return m_y;
            }
            set
            {
                m_y = value;
            }
        }

        /// <summary>
        /// Y1 Property
        /// </summary>
        public string Y1
        {
            get
            {
                return m_y1;
            }
            set
            {
                m_y1 = value;
            }
        }

        /// <summary>
        /// Y2 Property
        /// </summary>
        public string Y2
        {
            get
            {
                return m_y2;
            }
            set
            {
                m_y2 = value;
            }
        }

        /// <summary>
        /// Y3 Property
        /// </summary>
        public string Y3
        {
            get
            {
                return m_y3;
            }
            set
            {
                m_y3 = value;
            }
        }

        /// <summary>
        /// DataTypes Property
        /// </summary>
        public string DataTypes
        {
            get
            {
                return m_types;
            }
            set
            {
                m_types = value;
            }
        }

        #endregion

        #region type conversions
        private string daToString(double[] da)
        {
            return baseChartUtils.DoubleArrayToString(da, ';');
        }

        private double[] stringToDA(string ds)
        {
            return baseChartUtils.StringToDoubleArray(ds, ';');
        }

        /// <summary>
        /// Each read parses the string again and returns a new array; each write replaces the whole
        /// string.
        /// </summary>
        internal double[] _x
        {
            get
            {
                return stringToDA(m_x);
            }
            set
            {
                m_x = daToString(value);
            }
        }

        internal double[] _y
        {
            get
            {
                return stringToDA(m_y);
            }
            set
            {
                m_y = daToString(value);
            }
        }

        internal double[] _y1
        {
            get
            {
                return stringToDA(m_y1);
            }
            set
            {
                m_y1 = daToString(value);
            }
        }


        internal double[] _y2
        {
            get
            {
                return stringToDA(m_y2);
            }
            set
            {
                m_y2 = daToString(value);
            }
        }

        internal double[] _y3
        {
            get
            {
                return stringToDA(m_y3);
            }
            set
            {
                m_y3 = daToString(value);
            }
        }
        #endregion
    }

    /// <summary>
    /// class C1ChartDataConverterException
    /// </summary>
    public class C1ChartDataConverterException : Exception
    {
        /// <summary>
        /// exception value
        /// </summary>
        public object ExceptionValue;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="msg"></param>
        /// <param name="val"></param>
        public C1ChartDataConverterException(string msg, object val)
            : base(msg)
        {
            ExceptionValue = val;
        }
    };

}
