namespace C1.Win.C1Chart
{
    using System;
    using System.Drawing;
    using System.Drawing.Design;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using C1.Win.C1ChartForms;

    /// <summary>
    /// Type converter used to hide irrelevant design time properties.
    /// </summary>
    class ChartDataSeriesTypeConverter : C1ChartBase.c1ChartTypeConverter
    {
        /// <summary>
        /// Names of properties removed from the property grid for each chart type; unlisted types
        /// hide Offset and the Y1 to Y3 arrays.
        /// </summary>
        string[] GetHiddenProperties(Chart2DTypeEnum ct)
        {
            switch (ct)
            {
                case Chart2DTypeEnum.Area: return new string[] { "SymbolStyle", "Offset", "Y1", "Y2", "Y3" };
				case Chart2DTypeEnum.Bar:  return new string[] { "FitType", "SymbolStyle", "Offset", "Y1", "Y2", "Y3" };
                // Bubble charts keep Y1, taken as the bubble size array, so only Y2 and Y3 are
                // hidden.
                case Chart2DTypeEnum.Bubble: return new string[] { "Offset", "Y2", "Y3" };
                case Chart2DTypeEnum.HiLo: return new string[] { "FitType", "Offset", "SymbolStyle", "Y2", "Y3" };
                // Candle and HiLoOpenClose keep all of Y1 to Y3 because they plot several values
                // per point.
                case Chart2DTypeEnum.Candle: return new string[] { "FitType", "Offset" };
                case Chart2DTypeEnum.HiLoOpenClose: return new string[] { "FitType", "Offset", "SymbolStyle" };
                case Chart2DTypeEnum.Pie: return new string[] { "FitType", "SymbolStyle", "Y1", "Y2", "Y3" };
                case Chart2DTypeEnum.Polar:
                case Chart2DTypeEnum.Radar:
                    return new string[] { "FitType", "Offset", "Y1", "Y2", "Y3" };
                default: return new string[] { "Offset", "Y1", "Y2", "Y3" };
            }
        }

        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attrs)
        {
            // Filtering runs only when attributes ask for browsable properties; otherwise the base
            // converter's full list is returned.
            if (context != null && attrs != null)
            {
                bool showAdvanced = false;
                foreach (Attribute a in attrs)
                {
                    if (a is BrowsableAttribute)
                    {
                        BrowsableAttribute ba = (BrowsableAttribute)a;
                        if (ba.Browsable)
                        {
                            showAdvanced = true;
                            break;
                        }
                    }
                }

                if (showAdvanced)
                {
                    ChartDataSeries cds = null;
                    if (value is ChartDataSeries)
                    {
                        cds = (ChartDataSeries)value;

                        // A series of no group yet (new in the collection editor) shows all.
                        if (cds != null && cds._group != null)
                        {
                            string[] properties = GetHiddenProperties(cds._group.ChartType);
                            PropertyDescriptorCollection col = new PropertyDescriptorCollection(null);

                            PropertyDescriptorCollection coll = TypeDescriptor.GetProperties(value, attrs);
                            foreach (PropertyDescriptor pd in coll)
                            {
                                bool remove = false;
                                if (properties != null)
                                {
                                    foreach (string s in properties)
                                    {
                                        if (s.Equals(pd.Name))
                                        {
                                            remove = true;
                                            break;
                                        }
                                    }
                                }

                                if (!remove)
                                    col.Add(pd);
                            }

                            return col;
                        }
                    }
                }
            }

            return base.GetProperties(context, value, attrs);
        }

        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }
    }

    /// <summary>
    /// Data series class the holds scalar point data.
    /// </summary>
    [TypeConverter(typeof(ChartDataSeriesTypeConverter))]
    public class ChartDataSeries : iNotifyChanges
    {
        internal ChartLineStyle m_lstyle = null;
        internal ChartSymbolStyle m_sstyle = null;
        internal ChartPointData m_cpdata = null;
        internal ChartDataArray m_cdaPD = null;
        internal ChartDataArray m_cdaX = null;
        internal ChartDataArray m_cdaY = null;
        internal ChartDataArray m_cdaY1 = null;
        internal ChartDataArray m_cdaY2 = null;
        internal ChartDataArray m_cdaY3 = null;
        internal FitTypeEnum m_fitType = FitTypeEnum.Line;
        internal SeriesDisplayEnum m_seriesDisplay = SeriesDisplayEnum.Show;
        internal string m_label = "";
        internal int m_offset = 0;
        internal ChartData m_dataParent = null;
        internal bool m_legendEntry = true;

        /// <summary>
        /// With no data parent the hole is NaN, which IsHole already treats as a hole.
        /// </summary>
        private double _hole
        {
            get
            {
                if (m_dataParent == null)
                    return Double.NaN;

                return m_dataParent.Hole;
            }
        }

        private void _init(ChartData parent)
        {
            m_dataParent = parent;
            m_cpdata = new ChartPointData(this);
            m_lstyle = new ChartLineStyle(this);
            m_sstyle = new ChartSymbolStyle(this);

            // Create arrays
            m_cdaPD = new ChartDataArray(this, ChartPointData._arrayIndexEnum.PointData);
            m_cdaX = new ChartDataArray(this, ChartPointData._arrayIndexEnum.X);
            m_cdaY = new ChartDataArray(this, ChartPointData._arrayIndexEnum.Y);
            m_cdaY1 = new ChartDataArray(this, ChartPointData._arrayIndexEnum.Y1);
            m_cdaY2 = new ChartDataArray(this, ChartPointData._arrayIndexEnum.Y2);
            m_cdaY3 = new ChartDataArray(this, ChartPointData._arrayIndexEnum.Y3);
        }

		/// <summary>
		/// Handlers are kept in a private event; the public DataSeriesChanged accessors add and
		/// remove them under a lock on this series.
		/// </summary>
		private event ChartDataSeriesEventHandler DataSeriesEvent;

		/// <summary>
		/// Creates and initializes a new ChartDataSeries
		/// </summary>
		public ChartDataSeries()
		{
			_init(null);
		}

		/// <summary>
		/// Creates and initializes a new ChartDataSeries associating it with the given ChartData parent
		/// </summary>
		/// <param name="parent"></param>
		public ChartDataSeries(ChartData parent)
		{
			_init(parent);
		}

		/// <summary>
		/// Adds or removes DataSeriesChanged event handlers
		/// </summary>
		public event ChartDataSeriesEventHandler DataSeriesChanged
		{
			add 
			{ 
				lock(this) 
				{ 
					DataSeriesEvent += value; 
				} 
			}

			remove 
			{ 
				lock(this) 
				{ 
					DataSeriesEvent -= value; 
				} 
			}
		}

        /// <summary>
        /// Fires the DataSeriesChanged event
        /// </summary>
        /// <param name="e"></param>
        public virtual void OnDataSeriesChanged(ChartDataSeriesEventArgs e)
        {
            // invoke method client attached to an object's events
            if (this.DataSeriesEvent != null)
                this.DataSeriesEvent(this, e);

            // data parent notification
            if (m_dataParent != null)
                m_dataParent.NotifyChanges();
        }

		/// <summary>
		/// Causes the DataSeriesEvent to be fired
		/// </summary>
		public virtual void NotifyChanges()
		{
			// No event args are made when nothing would receive them.
			if (DataSeriesEvent != null || m_dataParent != null)
			{
				ChartDataSeriesEventArgs cdsea = new ChartDataSeriesEventArgs();
				this.OnDataSeriesChanged(cdsea);
            }
		}

		/// <summary>
		/// Gets or sets the parent ChartData of the ChartDataSeries
		/// </summary>
		internal ChartData _parent
		{
			get
			{
				return m_dataParent;
			}

			set
			{
				m_dataParent = value;
			}
		}

		/// <summary>
		/// Gets the ChartGroup the ChartDataSeries belongs to
		/// </summary>
		internal ChartGroup _group
		{
			get
			{
				if (m_dataParent == null)
					return null;
				else
					return m_dataParent._group;
			}
		}

        /// <summary>
        /// Gets or sets the label of the ChartDataSeries 
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets or sets the series label.")]
        public string Label
        {
            get
            {
                return m_label;
            }

            set
            {
                m_label = value;
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets or sets the series offset.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets or sets the series offset for appropriate charts")]
        public int Offset
        {
            get
            {
                return m_offset;
            }

            set
            {
				// Offsets are clamped to 0 through 120, so a value of 150 is stored as 120 and -5
				// as 0.
				if (value < 0)
				{
					value = 0;
				}
				else if (value > 120)
				{
					value = 120;
				}

				// A notification is raised only when the clamped value really changes.
				if (value != m_offset)
				{
					m_offset = value;
					NotifyChanges();
				}
            }
        }

		internal PointD[] getXSortedPoints()
		{
			return m_cpdata.getXSortedPoints();
		}

		/// <summary>
        /// Get the extended data in a double[*,*] arrays.
		/// </summary>
		/// <returns></returns>
		internal double[,] getExtendedData()
		{
			return m_cpdata.getDoubleData();
        }

        /// <summary>
        /// Get a particular item from the extended data
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        internal double[] getExtendedPointData(int index)
        {
            return new C1ChartDataConverter(m_cpdata[index]).DoubleValArray;
        }

        /// <summary>
        /// Gets the number of points in the dataseries
        /// </summary>
        [Description("Gets the number of points in the series")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Length
        {
            get
            {
                return m_cpdata.Count;
            }
        }

        /// <summary>
        /// Gets the current series.
        /// </summary>
        [Description("Gets the current series")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [TypeConverter(typeof(System.ComponentModel.TypeConverter))]
        [System.ComponentModel.Editor(typeof(C1.Win.C1Chart.Designer.Chart2dDataTypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        public ChartDataSeries SeriesData
        {
            get 
            { 
                return this; 
            }
        }

        /// <summary>
        /// Gets the ChartDataArray object for the PointF data
        /// </summary>
        [Description("Gets the ChartDataArray object for the PointF data")]
        public ChartDataArray PointData
        {
            get
            {
                return m_cdaPD;
            }
        }

		/// <summary>
		/// Gets the ChartDataArray object for the X data
		/// </summary>
		[Description("Gets the ChartDataArray object for the X data")]
		public ChartDataArray X
		{
			get
			{
				return m_cdaX;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y data
		/// </summary>
		[Description("Gets the ChartDataArray object for the Y data")]
		public ChartDataArray Y
		{
			get
			{
				return m_cdaY;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y1 data
		/// </summary>
		[Description("Gets the ChartDataArray object for the Y1 data")]
		public ChartDataArray Y1
		{
			get
			{
				return m_cdaY1;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y2 data
		/// </summary>
		[Description("Gets the ChartDataArray object for the Y2 data")]
		public ChartDataArray Y2
		{
			get
			{
				return m_cdaY2;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y3 data
		/// </summary>
		[Description("Gets the ChartDataArray object for the Y3 data")]
		public ChartDataArray Y3
		{
			get
			{
				return m_cdaY3;
			}
		}

		/// <summary>
		/// Checks the given value if it is the hole value for the series
		/// </summary>
		/// <param name="x">Values to be checked.</param>
		/// <returns>true if hole value, false otherwise</returns>
		[Description("Returns true if the passed value is a data hole")]
		public bool IsHole(double x)
		{
			// NaN and infinities always count as holes besides the parent's hole value.
			return (Double.IsNaN(x) || Double.IsInfinity(x) || x == _hole);
		}

		internal double _maxVal(double[] xa)
		{
			// Without point data or a data parent there is no range, so NaN is returned.
			if (m_cpdata == null || m_dataParent == null)
				return Double.NaN;

			return m_cpdata._maxVal(xa);
		}

		internal double _minVal(double[] xa)
		{
			if (m_cpdata == null || m_dataParent == null)
				return Double.NaN;

			return m_cpdata._minVal(xa);
		}

		/// <summary>
		/// Returns the maximum X value of the series point data array
		/// </summary>
        [Description("Returns the maximum X value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MaxX
        {
            get
            {
                return this._maxVal(m_cpdata.X);
            }
        }

		/// <summary>
		/// Returns the minimum X value of the series point data array
		/// </summary>
        [Description("Returns the minimum X value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public double MinX
        {
            get
            {
                return this._minVal(m_cpdata.X);
            }
        }

		/// <summary>
		/// Returns the maximum Y value of the series point data array
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Returns the maximum Y value of the series point data array")]
		public double MaxY
		{
			get
			{
				double m = 0;
				m = this._maxVal(m_cpdata.Y);

				if (m_dataParent != null)
				{
                    // _seriesCountMinMax decides how many of Y1 to Y3 join the range: 2 adds Y1, 3
                    // adds Y2, 4 adds Y3.
                    int seriesCount = m_cpdata._seriesCountMinMax;
                    if (seriesCount > 1)
                    {
                        double n = this._maxVal(m_cpdata.Y1);
                        // A NaN from _maxVal fails the comparison, so it never replaces a real
                        // maximum, but a NaN from Y is kept.
                        m = (n > m) ? n : m;

                        if (seriesCount > 2)
                        {
                            n = this._maxVal(m_cpdata.Y2);
                            m = (n > m) ? n : m;

                            if (seriesCount > 3)
                            {
                                n = this._maxVal(m_cpdata.Y3);
                                m = (n > m) ? n : m;
                            }
                        }
                    }
				}

				return m;
			}
		}

		/// <summary>
		/// Returns the minimum Y value of the series point data array
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Returns the minimum Y value of the series point data array")]
		public double MinY
		{
			get
			{
				double m = 0;
				m = this._minVal(m_cpdata.Y);

				if (m_dataParent != null)
				{
					int seriesCount = m_cpdata._seriesCountMinMax;
					if (seriesCount > 1)
					{
						double n = this._minVal(m_cpdata.Y1);
						m = (n < m) ? n : m;

						if (seriesCount > 2)
						{
							n = this._minVal(m_cpdata.Y2);
							m = (n < m) ? n : m;

							if (seriesCount > 3)
							{
								n = this._minVal(m_cpdata.Y3);
								m = (n < m) ? n : m;
							}
						}
					}
				}

				return m;
			}
		}

        /// <summary>
        /// Gets / Sets the line style of a series.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets or sets the line style")]
        public ChartLineStyle LineStyle
        {
            get
            {
                return m_lstyle;
            }

            set
            {
                m_lstyle = value;
                // A new style is bound back to this series so its own changes send notifications
                // here.
                m_lstyle.m_notify = this;
                NotifyChanges();
            }
        }

        /// <summary>
        ///	Gets / Sets the current symbol style of the series.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets or sets the symbol style")]
        public ChartSymbolStyle SymbolStyle
        {
            get
            {
                return m_sstyle;
            }

            set
            {
                m_sstyle = value;
                m_sstyle.m_notify = this;
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets / Sets the value of FitType property
        /// </summary>
        [Description("Gets or sets the curve fit type")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(FitTypeEnum.Line)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal FitTypeEnum FitType
        {
            get
            {
                return m_fitType;
            }

            set
            {
                m_fitType = value;
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets/Sets the seriesDisplay mode which determines whether series is showing, showing in tooltips only or hidden
        /// </summary>
        [Description("Get or sets the display of the series")]
        [RefreshProperties(RefreshProperties.Repaint)]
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
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets/sets whether the series appears on the legend
        /// </summary>
        [Description("Gets or sets whether the series appears in the legend")]
        [DefaultValue(true)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public bool LegendEntry
        {
            get
            {
                return m_legendEntry;
            }

            set
            {
                if (m_legendEntry != value)
                {
                    m_legendEntry = value;
                    NotifyChanges();
                }
            }
        }

        public override string ToString()
        {
            return m_label;
        }
	}
}
