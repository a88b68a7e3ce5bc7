using System;
using System.ComponentModel;
using C1.Win.C1Chart.Designer;
using System.Drawing;

namespace C1.Win.C1Chart
{
	internal class ChartGroupTypeConverter : C1.Win.C1ChartBase.c1ChartTypeConverter
	{
		private static string[] ChartTypeProperties = new string[] {"Bar", "Bubble", "HiLoData", "Pie", "Polar", "Radar"};

		private bool IsChartTypeProperty(string name)
		{
			foreach(string cmp in ChartTypeProperties)
				if(cmp.Equals(name)) return true;
			return false;
		}

		private string GetChartTypeProperty(Chart2DTypeEnum ct)
		{
			switch(ct)
			{
				case Chart2DTypeEnum.Bar: return "Bar"; 
				case Chart2DTypeEnum.Bubble: return "Bubble"; 
				case Chart2DTypeEnum.Candle: return "HiLoData";					
				case Chart2DTypeEnum.HiLo: return "HiLoData"; 
				case Chart2DTypeEnum.HiLoOpenClose: return "HiLoData"; 
				case Chart2DTypeEnum.Pie: return "Pie"; 
				case Chart2DTypeEnum.Polar: return "Polar"; 
				case Chart2DTypeEnum.Radar: return "Radar"; 
				default: return string.Empty;
			}
		}

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, 
			object value, Attribute[] attrs)
		{
			if (context !=null && attrs !=null)
			{
				bool visible= false;
				foreach(Attribute a in attrs)
				{
					if(a is BrowsableAttribute)
					{
						BrowsableAttribute b=(BrowsableAttribute)a;
						if(b.Browsable == true)
						{
							visible=true;
							break;
						}
					}
				}
				if (visible == true)
				{
					ChartGroup owner = null;
					if (value is ChartGroup)
					{
						owner = (ChartGroup)value;
						if(owner != null)
						{
							string ctprop=GetChartTypeProperty(owner.ChartType);

							PropertyDescriptorCollection reslist = new PropertyDescriptorCollection(null);
						
							PropertyDescriptorCollection props=TypeDescriptor.GetProperties(value, attrs);
							foreach (PropertyDescriptor p in props)
							{
								if (p.Name.Equals(ctprop) || !IsChartTypeProperty(p.Name)) 
								{
									// the only added one is the one need for the current value
									// else you dont need em cuz they are not the correct propertys
									reslist.Add(p);
								}
							}
							return reslist;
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

	[TypeConverter(typeof(C1.Win.C1Chart.ChartGroupTypeConverter))]
	public class ChartGroup
	{
		#region Internal ChartGroup Variables

		private ChartGroups m_groups = null;
		private ChartData m_data = null;
		private string m_name = "";
		bool m_use3d=true;
		Pie m_pie = null;
		Bar m_bar = null;
		HiLoData m_hiLoData = null;
		Bubble m_bubble = null;
		Polar m_polar=null;
		Radar m_radar=null;
		internal iPlotCache m_plotCache=null;
		internal ChartDataSerializer m_cds=null;
		internal bool m_outline=true;
		internal bool m_stacked = false;
		protected Chart2DTypeEnum m_chartType = Chart2DTypeEnum.XYPlot;

		#endregion

        #region XML Related

#if XMLREMOVE
#else

        internal void fromOther(ChartGroup other)
        {
            m_name = other.m_name;
            m_outline = other.m_outline;
            m_stacked = other.m_stacked;
            m_chartType = other.m_chartType;
            
            if(other.m_pie!=null)
                m_pie= (Pie)other.m_pie.setOwner(this);
            if(other.m_bar!=null)
                m_bar=(Bar)other.m_bar.setOwner(this);
            if(other.m_hiLoData!=null)
                m_hiLoData=(HiLoData)other.m_hiLoData.setOwner(this);
            if(other.m_bubble!=null)
                m_bubble=(Bubble)other.m_bubble.setOwner(this);
            if (other.m_polar != null)
                m_polar = (Polar)other.m_polar.setOwner(this);
            if (other.m_radar != null)
                m_radar = (Radar)other.m_radar.setOwner(this);

            if (m_data == null)
                m_data = new ChartData(this);

            if(other.m_cds!=null)
            {
                other.m_cds.SetChartData(m_data);
                other.m_cds=null;
            }
            
            m_use3d = other.Use3D;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        internal ChartDataSerializer DataSerializer
        {
            get
            {
                if (m_cds != null)
                    m_cds = null;
                if (m_data != null)
                    m_cds = new ChartDataSerializer(m_data);
                return m_cds;
            }
            set
            {
                m_cds = value;
            }
        }
#endif
        #endregion

		internal void NotifyChanges()
		{
			if (m_groups != null && this._chart != null)
				this._chart.Invalidate();
		}

		internal C1Chart _chart
		{
			get
			{
				if (m_groups == null) return null;
				return m_groups._chart;
			}
		}

		public ChartGroup()
		{
		}

		public ChartGroup(ChartGroups groups, string name)
		{
			m_groups = groups;
			m_data = new ChartData(this);
			m_name = name;
			m_pie = new Pie(this);
			m_bar = new Bar(this);
			m_hiLoData = new HiLoData(this);
			m_bubble = new Bubble(this);
			m_polar = new Polar(this);
			m_radar = new Radar(this);
		}

		internal void _setDefaultData()
		{
			m_data._setDefaultData();
		}

		internal bool isAxisType
		{
			get
			{
				bool axisType = false;
				// check to see if there is anything in the context
				//	that expects axis to be linear (e.g. bar, polar charts)
				if (this.ChartData.SeriesList.Count > 0)
				{
					switch(m_chartType)
					{
						case Chart2DTypeEnum.XYPlot: 
						case Chart2DTypeEnum.Bar: 
						case Chart2DTypeEnum.Area: 
						case Chart2DTypeEnum.Polar: 
						case Chart2DTypeEnum.Radar: 
						case Chart2DTypeEnum.Bubble: 
						case Chart2DTypeEnum.HiLo: 
						case Chart2DTypeEnum.HiLoOpenClose: 
						case Chart2DTypeEnum.Candle:						
							axisType = true;
							break;
					}
				}

				return axisType;
			}
		}

		internal void RefreshData()
		{
			if (_chart != null)
			{
				ChartArea area = _chart.ChartArea._area;
				area.AxisX.calculateParameters(null);
				area.AxisY.calculateParameters(null);
				area.AxisY2.calculateParameters(null);
			}
		}

		#region Public Properties

        [Description("Gets or sets the name of the ChartGroup.  Used for indexing and identification.")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public string Name 
		{
			get { return m_name; }
			set { m_name = value; }
		}

        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(false)]
        [Description("Gets or sets whether the chart should stack the data (for appropriate chart types)")]
        public bool Stacked 
		{
			get { return m_stacked; }
			set 
			{ 
				m_stacked = value; 
				NotifyChanges();
			}
		}
        
		internal bool _isStacked 
		{
			get 
			{
				bool stacked = m_stacked;
				if (stacked)
				{ 
					switch (m_chartType)
					{ 
						case Chart2DTypeEnum.XYPlot:
						case Chart2DTypeEnum.Bar:
						case Chart2DTypeEnum.Area:
						case Chart2DTypeEnum.Polar:
						case Chart2DTypeEnum.Radar:
							break;
						default:
							stacked = false;
							break;
					}
				}
				return stacked;
			}
			
		}

		[RefreshProperties(RefreshProperties.All)]
		[Description("Gets or sets the type of chart to display")]
		public Chart2DTypeEnum ChartType
		{
			get { return m_chartType; }
			set 
			{ 
				m_chartType = value; 
				NotifyChanges();
			}
		}

        [Description("Gets the ChartData object.  The ChartData object contains the numerical series to be charted and display information for each series")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public ChartData ChartData
		{
			get { return m_data; }
		}

		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Get or sets the Pie object.  The Pie object contains properties specific to Pie charts")]
		public Pie Pie
		{
			get { return m_pie; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_pie = value; 
				NotifyChanges();
			}
		}

        [Description("Get or sets the Bar object.  The Bar object contains properties specific to Bar charts")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Bar Bar
		{
			get { return m_bar; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_bar = value; 
				NotifyChanges();
			}
		}

		[Description("Get or sets the HiLoData object.  The HiLoData object contains properties specific to Hi-Lo chart types, including Hi-Lo, Hi-Lo-Open-Close and Candle charts")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public HiLoData HiLoData
		{
			get { return m_hiLoData; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_hiLoData = value; 
				NotifyChanges();
			}
		}

		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Get or sets the Bubble object.  The Bubble object contains properties specific to Bubble charts")]
		public Bubble Bubble
		{
			get { return m_bubble; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_bubble = value; 
				NotifyChanges();
			}
		}

        [Description("Get or sets the Polar object.  The Polar object contains properties specific to Polar charts")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Polar Polar
		{
			get { return m_polar; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_polar = value; 
				NotifyChanges();
			}
		}

		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Get or sets the Radar object.  The Radar object contains properties specific to Radar charts")]
		public Radar Radar
		{
			get { return m_radar; }
			set 
			{
				if(value._group==null)
					value._group=this;
				m_radar = value; 
				NotifyChanges();
			}
		}

		[Description("Use 3D effects for the group.")]
		[DefaultValue(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Use3D
		{
			get { return m_use3d; }
			set 
			{
				m_use3d = value; 
				NotifyChanges();
			}
		}

		[Description("Calculates the data coordinates of a point in the PlotArea given chart client coordinates.  Mouse coordintates are given in client coordinates.  The return value indicates successful calculation.")]
		public bool CoordToDataCoord(int XCoord, int YCoord, ref float XDataCoord, ref float YDataCoord)
		{
			double xc = XDataCoord;
			double yc = YDataCoord;

			if (CoordToDataCoord(XCoord, YCoord, ref xc, ref yc))
			{
				XDataCoord = (float)xc;
				YDataCoord = (float)yc;

				return true;
			}
			else
				return false;
		}

		[Description("Calculates the data coordinates of a point in the PlotArea given chart client coordinates.  Mouse coordintates are given in client coordinates.  The return value indicates successful calculation.")]
		public bool CoordToDataCoord(int XCoord, int YCoord, ref double XDataCoord, ref double YDataCoord)
		{
            if (m_plotCache == null)
            {
                XDataCoord = double.MinValue;
                YDataCoord = double.MinValue;
               
                return false;
            }
			PointD p = m_plotCache.getDataCoordFromCoord(XCoord, YCoord);

            XDataCoord = p.X;
            YDataCoord = p.Y;

			return true;
		}

        [Description("Calculates the client coordinates of a point in the PlotArea given data coordinates.  Mouse coordintates are given in client coordinates.  The return value indicates successful calculation.")]
        public bool DataCoordToCoord(double XDataCoord, double YDataCoord, ref int XCoord, ref int YCoord)
        {
            if (m_plotCache == null)
            {
                XCoord = -1;
                YCoord = -1;

                return false;
            }
            Point p = m_plotCache.getCoordFromDataCoord(XDataCoord, YDataCoord);

            XCoord = p.X;
            YCoord = p.Y;

            return true;
        }

        [Description("Returns series and point indices and distance to the closest data point in the group given client coordinates.  Mouse coordintates are given in client coordinates.  The return value indicates successful calculation.")]
        public bool CoordToDataIndex(int XCoord, int YCoord, CoordinateFocusEnum focus,
            ref int SeriesIndex, ref int PointIndex, ref int Distance)
        {
            if (m_plotCache == null)
            {
                SeriesIndex = -1;
                PointIndex = -1;
                Distance = -1;

                return false;
            }
            return m_plotCache.getNearestDataPoint(XCoord, YCoord, 
                focus, out SeriesIndex, out PointIndex, out Distance);
        }

        [Description("Returns the client coordinates of the specified point.    Mouse coordintates are given in client coordinates.  The return value indicates successful calculation.")]
        public bool DataIndexToCoord(int SeriesIndex, int PointIndex, ref int XCoord, ref int YCoord)
        {
            if (m_plotCache == null)
            {
                XCoord = -1;
                YCoord = -1;

                return false;
            }
            Point p=m_plotCache.getChartDataPointPosition(SeriesIndex, PointIndex);

            XCoord = p.X;
            YCoord = p.Y;

            return true;
        }

        public Rectangle DataIndexToRect(int SeriesIndex, int PointIndex)
        {
            if (m_plotCache == null)
                return Rectangle.Empty;
            return m_plotCache.getRectFromDataIndex(SeriesIndex, PointIndex);
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int DrawingOrder
        {
            get { return m_groups.ChartGroupsCollection._getDrawingOrder(this); }
            set { m_groups.ChartGroupsCollection._setDrawingOrder(this, value); }
        }

        [Description("Gets or sets whether figures drawn should be outlined in the PlotArea ForeColor.  Such figures include Bars, Pies, Areas, etc.")]
        [DefaultValue(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
        public bool ShowOutline
        {
            get { return m_outline; }
            set
            {
                m_outline = value;
                NotifyChanges();
            }
        }
		#endregion

		#region Internal Properties

		internal iPlotCache _plotCache
		{
			get { return m_plotCache; }
			set { m_plotCache = value; }
		}

		internal bool Is3DPlot
		{
			get
			{
				return ((m_chartType == Chart2DTypeEnum.XYPlot || m_chartType == Chart2DTypeEnum.Bar || m_chartType == Chart2DTypeEnum.Area) 
						&& (ChartData.SeriesList.Count > 0) && m_use3d);
			}
		}

		#endregion

	}
}
