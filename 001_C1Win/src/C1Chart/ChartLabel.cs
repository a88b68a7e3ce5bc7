using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Windows.Forms;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The ChartLabel class represents a text string and becomes part of an C1Chart's plotting area. ChartLabels may be plaed inside the plotting area to highlight a specific area.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
  internal class ChartLabel : baseChartRect, IDisposable
	{
		private void initLabel()
		{
			// This region code is reported by hit testing for labels.
			m_regionCode = (int)ChartRegionEnum.ChartLabel;
		}
		//
		private AttachMethodEnum m_attachMethod = AttachMethodEnum.Coordinate;
		private AttachMethodData m_attachData = new AttachMethodData();
		private bool m_connected = false;
		private int m_offset = 0;
		private Point[] m_pointConnect = new Point[] {PointD.nopoint,PointD.nopoint};
    private bool m_valid = true;
    private LabelCompassEnum m_lcompass = LabelCompassEnum.East;
    private string m_name = null;
    public ChartLabel() : base(null)
		{
			initLabel();
		}	
    internal ChartLabel(baseChartStyle c1Style, C1Chart chart) : base(c1Style, chart)
		{
			initLabel();
			m_attachData.setOwner(m_owner);
		}
    string m_styleName = string.Empty;
    /// <summary>
    /// The copy gets a fresh style from the parent style, found by this label's style name, so the
    /// copied label does not share the source's style object.
    /// </summary>
    internal ChartLabel createNewChartLabel(C1Chart chart, baseChartStyle parentStyle)
    {
      baseChartStyle newStyle = parentStyle.createNewStyleFromName(m_styleName);
			return new ChartLabel(newStyle, chart);
		}
		/// <summary>
		/// Copies the label's settings. The style itself is not copied; it comes from
		/// createNewChartLabel.
		/// </summary>
		internal void fromOther(ChartLabel other)
		{
			base.fromOther(other);
			m_attachMethod = other.m_attachMethod;
			m_attachData.fromOther(other.m_attachData);
			m_connected = other.m_connected;
			m_offset = other.m_offset;
			m_pointConnect = other.m_pointConnect;
			m_valid = other.m_valid;
			m_lcompass = other.m_lcompass;
			m_name = other.m_name;
			m_styleName = other.m_styleName;
		}
    internal string StyleName
    {
      get
      {
        string ret = string.Empty;
        // An explicit style name wins. Otherwise the name of the current style is reported, and an
        // unowned label reports an empty string.
        if(m_styleName != null && m_styleName != string.Empty)
        {
          ret = m_styleName;
        }
        else if(m_owner != null)
        {
          if(m_ChartStyle != null)
          {
            ret = m_ChartStyle.getStyleName();
          }
        }
        return ret;
      }
      set
      {
        m_styleName = value;
      }
    }
    internal C1Chart _chart
    {
      get
      {
        return (C1Chart)m_owner;
      }
      set
      {
        // The attach data keeps its own owner reference, so it has to follow every change of
        // chart.
        m_owner = value;
        m_attachData.setOwner(m_owner);
      }
    }
    internal iPlotCache mCache
    {
      get
      {
        // The group index selects the plot cache. An index outside the ChartGroups range yields
        // null, which AutoPosition treats as an anchor that can't be resolved.
        int gi = m_attachData.GroupIndex;
        if(gi >= 0 && gi < _chart.ChartGroups.Count)
        {
          return _chart.ChartGroups[gi]._plotCache;
        }
        return null;
      }
    }
		internal Point nopoint
		{
			get { return PointD.nopoint; }
		}
		internal PointF nopointf
		{
			get { return PointD.nopointf; }
		}
    internal bool isPoint(Point p)
		{
			return PointD.isPoint(p);
		}
    internal bool isPoint(PointF pf)
    {
      return PointD.isPoint(pf);
    }
		#region IDisposable Members

    [
    DescriptionAttribute("Releases all resources used by object.")
    ]
    public void Dispose()
    {
      // The style is detached from its context and cleared, so a second Dispose does nothing.
      if(m_ChartStyle != null)
      {
        m_ChartStyle.RemoveFromContext();
        m_ChartStyle = null;
      }
    }

		#endregion
    /// <summary>
    /// Name property displayed at design time
    /// </summary>
    [
		DescriptionAttribute("Gets or sets the label name"),
		RefreshProperties(RefreshProperties.Repaint)
    ]
    public string Name
    {
      get
      {
        // With no name set, the text serves as the name, and an empty text falls back to ToString.
        // Name lookups in LabelsCollection compare against this value.
        if(m_name == null)
        {
          if(m_text == null || m_text.Equals(string.Empty))
            return this.ToString();
          else
            return m_text;
        }
        return m_name;
      }
      set
      {
        m_name = value;
      }
    }
    /// <summary>
    /// Gets or sets the attachment data for the label
    /// </summary>
    [
		DescriptionAttribute("Gets or sets the attachment data for the label"),
		RefreshProperties(RefreshProperties.Repaint)
    ]
    public AttachMethodData AttachMethodData
    {
      get { return m_attachData; }
      set
      {
        // Assigning equal data is ignored, so it takes no owner and triggers no repaint. A new
        // object is bound to this label's owner before notifying.
        if(!m_attachData.isEqual(value))
        {
          m_attachData = value;
          m_attachData.setOwner(m_owner);
          NotifyChanges();
        }
      }
    }

    /// <summary>
    /// Gets or sets the label attachment method
    /// </summary>
	[
		DescriptionAttribute("Gets or sets the label attachment method"),
		RefreshProperties(RefreshProperties.Repaint)
		]
		public AttachMethodEnum AttachMethod
		{
			get
			{
				return m_attachMethod;
			}
			set
			{
				if(value != m_attachMethod)
				{
					m_attachMethod = value;
					NotifyChanges();
				}
			}
		}
    /// <summary>
    /// Gets or sets Value indicating whether a connecting line is drawn to its associated data point.
    /// </summary>
    [
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets or sets whether a connecting line is drawn to an associated data point")
    ]
		public bool Connected
		{
			get { return m_connected;}
			set
			{
				m_connected = value;
				NotifyChanges();
			}
		}
    /// <summary>
    /// Gets or sets distance from the data point at which to start the line
    /// </summary>
    [
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets or sets the offset distance from an associated data point")
    ]
		public int Offset
		{
			get
			{
				return m_offset;
			}
			set
			{
				m_offset = value;
				NotifyChanges();
			}
		}
    /// <summary>
    /// Gets or sets the orientation of the label relative to it's anchor point
    /// </summary>
    [
		RefreshProperties(RefreshProperties.Repaint),
    DescriptionAttribute("Gets or sets the position of the label relative it's specified location")
    ]
		public LabelCompassEnum Compass
		{
			get { return 	m_lcompass; }
			set
			{
				m_lcompass = value;
				NotifyChanges();
			}
		}
    /// <summary>
    /// Gets the Style object of the label.  Inherits from the ChartLabels.DefaultLabelStyle property
    /// </summary>
		public baseChartStyle Style
		{
			get { return m_ChartStyle; }
		}
    /// <summary>
    /// Calculates the AutoLocation and AutoSize values for display.  Also calculates 'm_pointConnect' if needed.
    /// </summary>
    /// <param name="g"></param>
    /// <param name="r"></param>
    public override void AutoPosition(Graphics g, Rectangle r)
    {
      // Both connector ends are reset on every pass. They are only set again when the offset is
      // non-zero, so a zero offset leaves no line to draw.
      m_pointConnect[0] = m_pointConnect[1] = nopoint;
      // Every method except Coordinate needs the plot cache of the attached group. Without it the
      // label is marked invalid and Draw skips it.
      if(mCache == null && m_attachMethod != AttachMethodEnum.Coordinate)
      {
        m_valid = false;
        return;
      }
      // Each case below may clear this again when its anchor can't be resolved.
      m_valid = true;
      switch(m_attachMethod)
      {
        case AttachMethodEnum.Coordinate:
          // The attach data holds client coordinates here and is used as is.
          m_location = (new PointD(m_attachData.X,m_attachData.Y)).ToPoint();
          if(m_offset != 0)
          {
            m_pointConnect[0] = m_location;
            m_pointConnect[1] = m_location;            
          }
          break;
        case AttachMethodEnum.DataCoordinate:
          // Data values are mapped to client coordinates. A result of nopoint means the value
          // can't be mapped, and the label is then hidden.
          Point pval = mCache.getCoordFromDataCoord(m_attachData.X,m_attachData.Y);
          if(!isPoint(pval))
          {
            m_location = Point.Empty;
            m_valid = false;
            return;
          }
          m_location = pval;
          if(m_offset != 0)
          {
            m_pointConnect[0] = m_location;
            m_pointConnect[1] = m_location;
          }
          break;
        case AttachMethodEnum.DataIndex:
          Point ppos = nopoint;
          // An index that doesn't resolve is treated as having no position. The exception is
          // dropped and ppos keeps nopoint, which marks the label invalid below.
          try
          {
            ppos = mCache.getChartDataPointPosition(m_attachData.SeriesIndex , m_attachData.PointIndex);
          }
          catch(Exception)
          {
          }
          if(!isPoint(ppos))
          {
            m_location = Point.Empty;
            m_valid = false;
            return;
          }
          m_location = ppos;
          if(m_offset != 0)
          {
            m_pointConnect[0] = m_location;
            m_pointConnect[1] = m_location;
          }
          break;
        // X comes from the indexed data point and Y from the data value m_attachData.Y. The X
        // passed to the mapping is 0 because only its Y is used.
        case AttachMethodEnum.DataIndexY:
          Point ppos2 = nopoint;
          try
          {
            ppos2 = mCache.getChartDataPointPosition(m_attachData.SeriesIndex , m_attachData.PointIndex);
          }
          catch(Exception)
          {
          }
          if(!isPoint(ppos2))
          {
            m_location = Point.Empty;
            m_valid = false;
            return;
          }
          PointF pfval = nopointf;
          pfval = asPointF( mCache.getCoordFromDataCoord(0, m_attachData.Y));
          if(!isPoint(pfval))
          {
            m_location = Point.Empty;
            m_valid = false;
            return;
          }
          // The point's X replaces the mapped X before rounding to whole pixels.
          pfval.X = ppos2.X;
          m_location.X = CFTools.Round(pfval.X);
          m_location.Y = CFTools.Round(pfval.Y);
          if(m_offset != 0)
          {
            m_pointConnect[0] = m_location;
            m_pointConnect[1] = m_location;
          }
          break;
        default:
          // Any other method falls back to the stored default location.
          m_location = m_locationDefault;
          break;
      }
      m_size = m_sizeDefault;
      // A size of -1 in either dimension means auto, so the size is measured from the content.
      if(m_size.Height == -1 || m_size.Width == -1)
			{
				m_size = base.GetContentSize(g, m_size);
			}
      PointF compassvector = PointF.Empty;
      switch(m_lcompass)
      {
        case LabelCompassEnum.Orthogonal:
          // With a cache the direction follows the data point. Without one it runs from the
          // plot-area centre toward X,Y.
          if(mCache != null)
          {
            compassvector = mCache.getUnitOrthogonalOffsets(m_attachData.SeriesIndex,m_attachData.PointIndex).ToPointF();
          }
          else
          {
            ChartPlot pa = _chart.ChartArea.PlotArea._plotarea;
            compassvector = noCache.getUnitOffsets(m_attachData.X,m_attachData.Y,(pa._left + pa._right)/2,(pa._top + pa._bottom)/2).ToPointF();
          }
          break;
        case LabelCompassEnum.Radial:
          if(mCache != null)
          {
            compassvector = mCache.getUnitRadialOffsets(m_attachData.SeriesIndex,m_attachData.PointIndex).ToPointF();
          }
          else
          {
            ChartPlot pa = _chart.ChartArea.PlotArea._plotarea;
            compassvector = noCache.getUnitOffsets(m_attachData.X,m_attachData.Y,(pa._left + pa._right)/2,(pa._top + pa._bottom)/2).ToPointF();
          }
          break;
        case LabelCompassEnum.North:
          compassvector.X = 0;
          compassvector.Y = -1;
          break;
        case LabelCompassEnum.NorthEast:
          // Diagonals use unit length 0.707 on each axis. A negative Y points up on screen.
          compassvector.X = (float)Math.Sin(Math.PI/4);
          compassvector.Y = (float)Math.Cos(Math.PI/4) * -1;
          break;
        case LabelCompassEnum.East:
          compassvector.X = 1;
          compassvector.Y = 0;
          break;
        case LabelCompassEnum.SouthEast:
          compassvector.X = (float)Math.Sin(Math.PI/4);
          compassvector.Y = (float)Math.Cos(Math.PI/4);
          break;
        case LabelCompassEnum.South:
          compassvector.X = 0;
          compassvector.Y = 1;
          break;
        case LabelCompassEnum.SouthWest:
          compassvector.X = (float)Math.Cos(Math.PI/2+Math.PI/4);
          compassvector.Y = (float)Math.Sin(Math.PI/2+Math.PI/4);
          break;
        case LabelCompassEnum.West:
          compassvector.X = (float)Math.Cos(Math.PI/2+Math.PI/4);
          compassvector.Y = 0;
          break;
        case LabelCompassEnum.NorthWest:
          compassvector.X = (float)Math.Cos(-1*(Math.PI/2+Math.PI/4));
          compassvector.Y = (float)Math.Sin(-1*(Math.PI/2+Math.PI/4));
          break;
      }
      // Each component is rounded to -1, 0 or 1 to pick the alignment. Diagonals give 0.707, which
      // rounds to 1, so NorthEast aligns like North plus East, and the West X of -0.707 rounds to
      // -1.
      int cvx = (int)Math.Round(compassvector.X);
      int cvy = (int)Math.Round(compassvector.Y);
      // -1 puts the label's right edge on the anchor, 0 centres it (a width of 40 shifts it by
      // 20), and 1 leaves its left edge on the anchor.
      switch(cvx)
      {
        case -1:
          m_location.X -= m_size.Width;
          break;
        case 0:
          m_location.X -= m_size.Width/2;
          break;
        case 1:
          break;
      }
      // Screen Y grows downward, so -1 (north) lifts the whole label above the anchor and 1
      // (south) hangs it below.
      switch(cvy)
      {
        case -1:
          m_location.Y -= m_size.Height;
          break;
        case 0:
          m_location.Y -= m_size.Height/2;
          break;
        case 1:
          break;
      }
      // The offset uses the unrounded vector, so diagonals move less on each axis. An offset of 10
      // toward NorthEast moves X by +7 and Y by -7. Only the far end of the connector moves, so
      // m_pointConnect[0] stays on the anchor.
      int offset =  asInt(compassvector.X * m_offset);
      m_location.X += offset;
      m_pointConnect[1].X += offset;
      //
      offset = asInt(compassvector.Y * m_offset);
      m_location.Y += offset;
      m_pointConnect[1].Y += offset;
    }
    public override void Draw(Graphics g, Rectangle r)
    {
      // The label is re-laid out before every paint, because layout depends on the graphics, the
      // bounds and the current data.
      AutoPosition(g,r);
      if(m_valid)
      {
        base.Draw(g,r);
		    // A line is drawn only when Connected is set and the offset is non-zero, because
		    // otherwise both connector ends coincide.
		    if( m_connected && m_offset != 0 && !((object)m_pointConnect).Equals(Point.Empty) )
        {
          // Draw the pointer line
          using(Pen linePen = new Pen(Style.ForeColor))
          {
            CFGraphics.DrawLine(g,linePen,m_pointConnect[0],m_pointConnect[1]);
          }
        }
      }
    }
	}

	/// <summary>
	/// The Label class represents a text string and becomes part of an C1Chart's plotting area. Labels may be plaed inside the plotting area to highlight a specific area.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Label
	{
		private ChartLabel m_label = null;
		public Label()
		{
			m_label = new ChartLabel();
		}
		internal Label(ChartLabel label)
		{
			m_label = label;
		}
		internal ChartLabel _label
		{
			get
			{ return m_label; }
		}
		/// <summary>
		/// Disposes the label
		/// </summary>
		public void Dispose()
		{
			if(m_label != null)
			{
				m_label.Dispose();
			}
		}
		internal void NotifyChanges()
		{
			if(m_label != null)
			{
				m_label.NotifyChanges();
			}
		}
        /// <summary>
        /// Gets or sets the attachment data for the label
        /// </summary>
        [
        DescriptionAttribute("Gets or sets the attachment data for the label"),
		    RefreshProperties(RefreshProperties.Repaint)
        ]
        public AttachMethodData AttachMethodData
        {
            get {return m_label.AttachMethodData;}
            set {m_label.AttachMethodData = value;}
        }

        /// <summary>
        /// Gets or sets the label attachment method
        /// </summary>
		[
	        DescriptionAttribute("Gets or sets the label attachment method"),
			RefreshProperties(RefreshProperties.Repaint),
	        XmlAttribute
		]
		public AttachMethodEnum AttachMethod
		{
			get { return m_label.AttachMethod; }
			set { m_label.AttachMethod = value; }
		}

        /// <summary>
        /// Gets or sets Value indicating whether a connecting line is drawn to its associated data point.
        /// </summary>
        [
	        RefreshProperties(RefreshProperties.Repaint),
	        DescriptionAttribute("Gets or sets whether a connecting line is drawn to an associated data point"),
	        XmlAttribute
        ]
		public bool Connected
		{
			get { return m_label.Connected; }
			set { m_label.Connected = value; }
		}

        /// <summary>
        /// Gets or sets distance from the data point at which to start the line
        /// </summary>
        [
	        RefreshProperties(RefreshProperties.Repaint),
	        DescriptionAttribute("Gets or sets the offset distance from an associated data point"),
	        XmlAttribute
        ]
		public int Offset
		{
			get { return m_label.Offset; }
			set { m_label.Offset = value; }
		}

        /// <summary>
        /// Gets or sets the orientation of the label relative to it's anchor point
        /// </summary>
        [
		    RefreshProperties(RefreshProperties.Repaint),
        DescriptionAttribute("Gets or sets the position of the label relative it's specified location"),
        XmlAttribute
        ]
		public LabelCompassEnum Compass
		{
			get { return 	m_label.Compass; }
			set { m_label.Compass = value; }
		}

		internal baseChartStyle _style
		{
			get { return m_label.Style; }
		}
		/// <summary>
		/// Gets the Style object of the label.  Inherits from the ChartLabels.DefaultLabelStyle property
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the Style object of the label.  Inherits from the ChartLabels.DefaultLabelStyle property"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public Style Style
		{
			// Each get wraps the label's internal style in a new Style proxy.
			get { return Style.newStyleFromBaseStyle(_style); }
		}
    /// <summary>
    /// functions called by desing-time IDE.  specialized flag is accesed through the style proxy.
    /// </summary>
    /// <returns></returns>
    public bool ShouldSerializeStyle()
    {
      return Style._style.isSpecialized();
    }
    /// <summary>
    /// functions called by desing-time IDE.  specialized flag is accesed through the style proxy.
    /// </summary>
    public void ResetStyle()
    {
      Style._style.clearSpecialization();
    }
    /// <summary>
    /// to capture the intention of style when inherited from a collection
    /// </summary>
    [
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
    ]
    internal string StyleName
    {
      get
      {
        return m_label.StyleName;
			}
			set
			{
				m_label.StyleName = value;
			}
		}
    /// <summary>
    /// Gets the location of the label in chart control client coordinates.
    /// </summary>
		[
        RefreshProperties(RefreshProperties.Repaint),
        DescriptionAttribute("Gets the location of the label in chart control client coordinates."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		XmlAttribute
		]
		public Point Location
		{
			get { return m_label.Location; }
		}
    /// <summary>
    /// Gets or sets the size of the label in chart control client coordinates.  Modifying this value will change SizeDefault.
    /// </summary>
		[
	    RefreshProperties(RefreshProperties.Repaint),
	    DescriptionAttribute("Gets or sets the size of the label in chart control client coordinates.  Modifying this value will change SizeDefault."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		XmlAttribute
		]
		public Size Size
		{
			get { return m_label.Size; }
		}
    /// <summary>
    /// Get or set the text of the label
    /// </summary>
		[
	    RefreshProperties(RefreshProperties.Repaint),
	    DescriptionAttribute("Get or sets the text of the label.")
		]
		public string Text
		{
			get { return m_label.Text; }
			set { m_label.Text = value; }
		}
    /// <summary>
    /// Gets or sets the label name.  Null indicates use the text contained in the label, or the base class name 
    /// if no data exists.
    /// </summary>
		[
	    RefreshProperties(RefreshProperties.Repaint),
	    DescriptionAttribute("Gets or sets the label name")
		]
		public string Name
		{
			get
			{
				// A Label built without an inner label reports no name, so the name lookup simply
				// skips it.
				if(m_label == null)
				{
					return null;
				}
				return m_label.Name;
			}
			set
			{
				m_label.Name = value;
			}
		}

        /// <summary>
        /// Gets or sets visibility of the label
        /// </summary>
		[
	    RefreshProperties(RefreshProperties.Repaint),
	    DescriptionAttribute("Gets or sets the label visibility"),
		XmlAttribute
		]
		public bool Visible
		{
			get { return m_label.Visible; }
			set { m_label.Visible = value; }
		}
	}

	/// <summary>
	/// Represents a collection of Labels.
	/// </summary>
	[
		Editor(typeof(LabelsCollection.C1CollectionEditor),typeof(UITypeEditor))
	]
	public class LabelsCollection : CollectionBase
	{
		internal void fromOther(LabelsCollection labs)
		{
			foreach(Label li in labs)
			{
				// Each copy is created against this collection's chart and default label style,
				// not the source's, and only then takes the source's settings.
				ChartLabel cl = li._label.createNewChartLabel(m_labels._chart , m_labels._defaultLabelStyle);
				cl.fromOther(li._label);
				Label l = new Label(cl);
				this.Add(l);
			}
		}
		private ChartLabels		m_labels = null;
		/// <summary>
		/// Constructor
		/// </summary>
		public LabelsCollection()
		{
		}
		public LabelsCollection(ChartLabels labels)
		{
			m_labels = labels;
		}
		/// <summary>
		/// Sets the parent ChartLabel of the collection
		/// </summary>
		/// <param name="labels"></param>
		internal void setLabels(ChartLabels labels)
		{
			m_labels = labels;
		}
		internal void NotifyChanges()
		{
			if(m_labels != null)
			{
				m_labels.NotifyChanges();
			}
		}
		/// <summary>
		/// Retreves the specified Label from the collection by nume5ric index
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the specified label from the collection by numeric index")
		]
		public Label this[int index]
		{
			get
			{
				return (Label)this.InnerList[index];
			}
		}
		/// <summary>
		/// Retreves the specified label from the collection by name
		/// </summary>
		[
		DescriptionAttribute("Gets the specified label from the collection by name")
		]
		public Label this[string name]
		{
			get
			{
				int c = Count;
                // The first label whose Name matches wins, and null means no match. Names are not
                // required to be unique.
                for(int i=0;i<c;i++)
                {
                	Label aLabel = this[i];
                	if(aLabel.Name == name)
                	{
                		return aLabel;
                	}
                }
                return null;
			}
		}
	
		internal C1Chart _chart
		{
			get
			{
				if(m_labels == null)
				{
					return null;
				}
				return m_labels._chart;
			}
		}

		/// <summary>
		/// Attaches the collection's chart to the label and, if the label has no style, gives it one derived from the default label style
		/// </summary>
		/// <param name="label"></param>
		internal void _initLabel(ChartLabel label)
		{
			if(_chart != null)
			{
				if(label._chart == null)
				{
					label._chart = _chart;
				}
				if(label.Style == null)
				{
					// Each label gets its own style derived from the default. Storing its name
					// lets a copy recreate the same style.
					baseChartStyle newStyle = m_labels._defaultLabelStyle.createNewStyleFromName(null);
					label.StyleName = newStyle.getStyleName();
					label.setStyle(newStyle);
				}
			}
		}

		internal int Add(Label label)
		{
			// Adding through InnerList skips CollectionBase.OnInsert, so the label is set up here,
			// and no change notification is raised.
			_initLabel(label._label);
			return this.InnerList.Add(label);
		}

		internal void Insert(int index, Label label)
		{
			_initLabel(label._label);
			this.InnerList.Insert(index,label);
		}
		/// <summary>
		/// Creates a new Label and appends to the collection
		/// </summary>
		/// <returns>Newly created label</returns>
		[
		DescriptionAttribute("Creates a new label and appends it to the collection.  The new label is returned.")
		]
		public Label AddNewLabel()
		{
			Label newLab = new Label(new ChartLabel());
			Add(newLab);
			return newLab;
		}

		/// <summary>
		/// Creates a new Label and inserts it into the index position of the collection
		/// </summary>
		/// <param name="index">collection index position in which to insert the label</param>
		/// <returns>newly created label</returns>
		[
		DescriptionAttribute("Creates a new label and inserts it into the collection at the specified index.  The new label is returned.")
		]
		public Label InsertNewLabel(int index)
		{
			Label newLab = new Label(new ChartLabel());

			Insert(index,newLab);
			return newLab;
		}

		/// <summary>
		/// Removes the supplied 'label' from the collection
		/// </summary>
		/// <param name="label"></param>
		[
		DescriptionAttribute("Removes the specified label from the collection")
		]
		public void Remove(Label label)
		{
			this.InnerList.Remove(label);
		}
		/// <summary>
		/// The public IList path goes through OnInsert, which sets up the label and repaints.
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			_initLabel( ((Label)value)._label );
			base.OnInsert (index, value);
			NotifyChanges();
		}
		protected override void OnRemove(int index, object value)
		{
			// A label removed through the list interface is disposed, so it must not be reused
			// afterwards.
			Label aLab = (Label)value;
			aLab.Dispose();
			NotifyChanges();
		}

		protected override void OnClear()
		{
			base.OnClear ();
		}

		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
		}
		public class C1CollectionEditor : C1.Win.C1Chart.Designer.C1CollectionEditor
		{
			public C1CollectionEditor(Type type) : base(type){}
			protected override void DestroyInstance(object inst)
			{
				// The chart repaints before the label's style is released.
				base.DestroyInstance (inst);
				Label lb = (Label)inst;
				lb.NotifyChanges();
				lb.Dispose();
			}
		}
	}

	/// <summary>
	/// Provides properties to access and manipulate individual ChartLabel objects in the collection
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartLabels
	{
		private C1Chart				m_chart			= null;
		private baseChartStyle		m_defStyle		= null;
		private LabelsCollection	m_labelsCollection	= null;
		int m_unique;
		/// <summary>
		/// Default Constructor
		/// </summary>
		public ChartLabels()
		{
      m_labelsCollection = new LabelsCollection(this);
		}
		/// <summary>
		/// Assigns a parent C1Chart object
		/// </summary>
		/// <param name="chart"></param>
		public ChartLabels(C1Chart chart)
		{
			m_chart = chart;
			// The default label style is registered on the chart and derives from the chart's own
			// style, with a transparent background.
			m_defStyle = new baseChartStyle(m_chart.AddStyle("LabelStyleDefault" , m_chart.Style._style));
			m_defStyle.BackColor = Color.Transparent;
			m_defStyle.setAsDefaultStyle();
			// we want to listen because we set all labels to the same style
			m_defStyle.StyleChanged += new baseChartStyleEventHandler(onDefStyleChanged);
			m_labelsCollection = new LabelsCollection(this);
		}
		internal int _unique()
		{
			// Returns the current counter and then increments it, so the first value is 0.
			int tmp = m_unique;
			m_unique++;
			return tmp;
		}
		internal void setChart(C1Chart chart)
		{
			m_chart = chart;
		}
		internal void setDefaultStyle(C1.Util.Styles.Style bcStyle)
		{
			// The handler is detached while the style is replaced, so no repaint fires midway, and
			// then attached again.
			m_defStyle.StyleChanged -= new baseChartStyleEventHandler(onDefStyleChanged);
			m_defStyle.setStyle(bcStyle);
			m_defStyle.StyleChanged += new baseChartStyleEventHandler(onDefStyleChanged);
		}
		internal void replaceContext(baseChartStyle styleInNewContext)
		{
			m_defStyle.replaceStyle(styleInNewContext.utilStyle());
		}
		internal C1Chart _chart
		{
			get
			{
				return m_chart;
			}
		}
		internal int Count
		{
			get
			{
				return m_labelsCollection.Count;
            }
		}
		/// <summary>
		/// Retreves the LablesIndex at the supplied coordinate.  Returns true is a label is present
		/// </summary>
		/// <param name="XCoord">Client-coordinate X-axis value</param>
		/// <param name="YCoord">Client-coordinate Y-axis value</param>
		/// <param name="LabelIndex">Index of the Label at the supplied coordinate, if any</param>
		/// <returns></returns>
		[
		DescriptionAttribute("Used to obtain the LabelIndex at the specified coordinate.  Returns true is a label is present.")
		]
		public bool LabelFromCoord(int XCoord , int YCoord , ref int LabelIndex)
		{
			int regionCode;
			LabelIndex = getLabelAtCoord(XCoord,YCoord,out regionCode);
			return (LabelIndex >= 0);
		}
		internal int getLabelAtCoord(int XCoord , int YCoord , out int regionCode)
		{
			int lc = Count;
			if(lc > 0)
			{
				// The search runs from last to first because later labels are drawn on top. The
				// topmost label under the point wins.
				for(int i=lc-1;i>=0;i--)
				{
					ChartLabel curLabel = this[i]._label;
					if(curLabel != null && curLabel.Visible)
					{
						int testval = curLabel.getRegionCode(XCoord,YCoord);
						// A region code of 0 means the point misses this label.
						if(testval != 0)
						{
							regionCode = testval;
							return i;
						}
					}
				}
			}
			// When no label is hit, the result is -1 with region code 0.
			regionCode = 0;
			return -1;
		}
		internal int getRegionCode(int XCoord , int YCoord)
		{
			int regionCode;
			getLabelAtCoord(XCoord,YCoord,out regionCode);
			return regionCode;
		}
		internal void setLabelsCollection(LabelsCollection labColl)
		{
			m_labelsCollection = labColl;
		}
		internal void DrawLabels(Graphics g , Rectangle r)
		{
			int lc = m_labelsCollection.Count;
			if(lc > 0)
			{
				// Labels are drawn in collection order, so later ones overlap earlier ones. Hidden
				// labels are neither drawn nor hit.
				for(int i=0;i<lc;i++)
				{
					Label curLabel = this[i];
					ChartLabel clab = curLabel._label;
					if(clab.Visible)
					{
						clab.Draw(g , r);
					}
				}
			}
		}
		internal void NotifyChanges()
		{
			// This needs a chart. It holds for the chart constructor but not for the default
			// constructor until setChart is called.
			m_chart.Invalidate();
		}

		/// <summary>
		/// Changes from the defstyle must be propogated to all labels
		/// </summary>
		private void onDefStyleChanged(object sender , baseChartStyleEventArgs e)
		{
			NotifyChanges();
		}
		internal baseChartStyle _defaultLabelStyle
		{
			get
			{
				return m_defStyle;
			}
			set{m_defStyle = value;NotifyChanges();}
		}
		/// <summary>
		/// Gets the DefaultLabelStyle.  All labels inherit from this Style.
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the DefaultLabelStyle.  All labels inherit from this Style.")
		]
		public Style DefaultLabelStyle
		{
			get
			{
				// Each get wraps the shared default style in a new proxy, and edits go to the
				// shared style.
				return new Style(m_defStyle);
			}
		}
		/// <summary>
		/// Gets a reference the the LabelsCollection
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the LabelsCollection")
		]
		public LabelsCollection LabelsCollection
		{
			get
			{
				return m_labelsCollection;
			}
		}
		/// <summary>
		/// Retreves the specified label from the collection by nume5ric index
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the specified label from the collection by numerical index")
		]
		public Label this[int index]
		{
			get
			{
				return m_labelsCollection[index];
			}
		}
		/// <summary>
		/// Retreves the specified label from the collection by name
		/// </summary>
		[
		RefreshProperties(RefreshProperties.Repaint),
		DescriptionAttribute("Gets the specified label from the collection by name")
		]
		public Label this[string name]
		{
			get
			{
				return m_labelsCollection[name];
                
			}
		}
	}
}
