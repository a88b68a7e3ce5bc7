using System.Drawing;
using System.ComponentModel;
using System.Security.Permissions;
using C1.Win.C1ChartBase;
using XmlC1ChartUpdater;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Defines an axis for a chart.
	/// </summary>
	/// 
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Axis
	{
		#region public methods ******************************************************
		/// <summary>
		/// Constructs a default instance of the <see cref="Axis">Axis</see>.
		/// </summary>
		///
		public Axis()
		{
            // A standalone axis not yet attached to a chart sets m_nocalc, so the Compass setter
            // stores values directly without checking the axis orientation.
            m_axis = new ChartAxis();
            m_nocalc = true;
        }

		#endregion public methods
		
		#region implementation ******************************************************

		// wrap an existing C1Chart Axis object
		internal Axis(ChartAxis axis)
		{
            // Wrapped axes keep m_nocalc false, so Compass changes on them are checked against the
            // axis orientation.
            m_axis = axis;
        }

		/// <summary>
		/// Every member dereferences m_axis without a null check. Both constructors assign it, and
		/// the factory below never wraps null.
		/// </summary>
		internal ChartAxis m_axis = null;
		/// <summary>
		/// True only for instances built by the public constructor; decides which branch the
		/// Compass setter takes.
		/// </summary>
		internal bool m_nocalc = false;

		//the C1Chart axis associated with this Axis
		internal ChartAxis _axis
		{
			get { return m_axis; }
		}

		// create a new Axis from a given ChartAxis
		internal static Axis newAxisFromChartAxis(ChartAxis axis)
		{
			// A missing engine axis maps to a null wrapper rather than a wrapper around null.
			if(axis == null)
				return null;
			return new Axis(axis);
		}

		/// <summary>
		/// Gets the axis rectangle.
		/// </summary>
		/// <value>Axis rectangle.</value>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public System.Drawing.Rectangle GetAxisRect()
		{
			// A circular X axis is laid out in its own rectangle. Every other axis, including a
			// circular Y, reports the ordinary axis rectangle.
			if(m_axis._isAxisX && m_axis._isCircular) return m_axis._circularRect;
			return m_axis._rect;
		}

		#endregion implementation

		#region Appearance category

		/// <summary>
		/// Gets or sets the forecolor.
		/// </summary>
		/// <value>The ForeColor value.</value>
		[Description("Gets or sets the forecolor.  Inherits from the ChartArea.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.Xml.Serialization.XmlAttribute]
		public System.Drawing.Color ForeColor
		{
			get {return m_axis.Style.ForeColor;}
			set {m_axis.Style.ForeColor = value;}
		}

		/// <summary>
		/// Tests to see if the forecolor is the default.
		/// </summary>
		/// <returns>True if forecolor is not default, False if it's default.</returns>
		public bool ShouldSerializeForeColor()
		{
			// This is true only when the style holds its own forecolor. A color inherited from the
			// ChartArea is not persisted, even though the getter returns it.
			return m_axis.Style._ForeColorSpecialized();
		}

		/// <summary>
		/// Reset the forecolor to the default.
		/// </summary>
		public void ResetForeColor()
		{
			// Clears the local value so the forecolor is inherited again. It does not store the
			// current inherited color.
			m_axis.Style._ForeColorReset();
		}

		/// <summary>
		/// Gets or sets the font object.
		/// </summary>
		/// <value>The Font value.</value>
		[Description("Gets or sets the font object.  Inherits from the ChartArea.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Drawing.Font Font
		{
			get {return m_axis.Style.Font;}
			set {m_axis.Style.Font = value;}
		}

		/// <summary>
		/// Tests to see if the font is the default.
		/// </summary>
		/// <returns>True if font is not default, False if it's default.</returns>
		public bool ShouldSerializeFont()
		{
			// This is true only when the style holds its own font. An inherited font is not
			// persisted.
			return m_axis.Style._FontSpecialized();
		}

		/// <summary>
		/// Reset the font to the default.
		/// </summary>
		public void ResetFont()
		{
			m_axis.Style._FontReset();
		}

		/// <summary>
		/// The Alignment property determines the alignment of the text within the
        /// axis display.
		/// 
		/// It is important to choose correct values for the Alignment property
		/// regarding the position of an axis: 
		/// a chart axis can be placed North, South, East, or West, that is, at the
/// top, bottom, left, or right of the display region.  Choose Center for North and
/// South axes, and Near for East and West axes.  Use Far when necessary for correct
/// orientation of the textual caption in the Y or Y2 axis.
		/// </summary>
		/// <value>The Alignment value.</value>
		[Description("Gets or sets the text alignment within the axis display.  Inherits from the ChartArea."), RefreshProperties(RefreshProperties.Repaint), DefaultValue(StringAlignment.Center), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),System.Xml.Serialization.XmlAttribute]
		public System.Drawing.StringAlignment Alignment
		{
			get {return m_axis._alignment;}
			set {m_axis._alignment = value;}
		}

		/// <summary>
		/// The Rotation property determines the rotational orientation of the
        /// textual caption of the axis
		/// </summary>
		/// <value>The Rotation value.</value>
		[Description("Gets or sets the rotational orientation of the textual caption of the axis"),RefreshProperties(RefreshProperties.Repaint),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false), EditorBrowsable(EditorBrowsableState.Never),System.Xml.Serialization.XmlAttribute]
		internal RotationEnum Rotation
		{
			// The wrapper and the style library use separate RotationEnum types. The casts depend
			// on both using the same underlying values.
			get {return (RotationEnum)m_axis.Style.Rotation;}
			set {m_axis.Style.Rotation = (C1.Util.Styles.RotationEnum)value;}
		}

		/// <summary>
		/// The Text property contains the textual caption of the axis
		/// </summary>
		/// <value>The Text value.</value>
		[Description("Gets or sets the textual caption of the axis"), RefreshProperties(RefreshProperties.Repaint), DefaultValue("")]
		public string Text
		{
			get {return m_axis.Text;}
			set {m_axis.Text = value;}
		}

		/// <summary>
		/// The Max property contains the maximum value of the axis.
		/// This value is determined automatically when the chart is
		/// displayed unless the "Calculated" property is bitwise cleared.
		/// The ChartAxis.Min and Max properties NEVER contain an invalid
		/// or negative range (maximum values of zero result in autoscaling.
		/// See also the Min property, Calculated property, ScaleMin and
		/// ScaleMax properties.
		/// </summary>
		/// <value>The Max value.</value>
		[Description("Gets or sets the maximum value of the axis"),RefreshProperties(RefreshProperties.Repaint), System.Xml.Serialization.XmlAttribute]
		public double Max
		{
			get {return m_axis.Max;}
			// The value goes to the engine unchanged, and no range check is made here.
			set {m_axis.Max = value;}
		}

		/// <summary>
		/// Tests to see if the Max property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeMax()
		{
			// Max is persisted only when AutoMax is off. An explicit Max is not serialized while
			// AutoMax stays on.
			return !m_axis.AutoMax;
		}

		/// <summary>
		/// The Min property contains the minimum value of the axis.
		/// This value is determined automatically when the chart is
		/// displayed unless the "Calculated" property is bitwise cleared.
		/// The ChartAxis.Min and Max properties NEVER contain an invalid
		/// or negative range (maximum values of zero result in autoscaling.
		/// See also the Max property, CalculateScales property, 
		/// ScaleMin and ScaleMax properties.
		/// </summary>
		/// <value>The Min value.</value>
		[Description("Gets or sets the minimum value of the axis"),RefreshProperties(RefreshProperties.Repaint), System.Xml.Serialization.XmlAttribute]
		public double Min
		{
			get {return m_axis.Min;}
			set {m_axis.Min = value;}
		}

		/// <summary>
		/// Tests to see if the Min property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		public bool ShouldSerializeMin()
		{
			// Min is persisted only when AutoMin is off, in the same way as Max.
			return !m_axis.AutoMin;
		}

		/// <summary>
		/// The Name property determines the axis name (X, Y or Y2)
		/// </summary>
		/// <value>The Name value.</value>
		[Description("Gets the axis name (X, Y or Y2)"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Name
		{
			get {return m_axis.Name;}
		}

		/// <summary>
		/// The ToString method returns the axis name.
		/// </summary>
		/// <returns>The Name of the Axis</returns>
		[Description("Gets the axis name")]
		public override string ToString()
		{return m_axis.Name;}

		/// <summary>
		/// Gets or sets the clockwise angel of rotation for the axis annotations.
		/// </summary>
		/// <value>Angle of rotation for the axis annotations.</value>
		[Description("Gets or sets the clockwise angle of rotation for the axis annotations"), RefreshProperties(RefreshProperties.Repaint), Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		[DefaultValue(0)]
		[System.Xml.Serialization.XmlAttribute]
		internal int AnnotationRotation
		{
			get { return m_axis.AnnotationRotation; }
			set { m_axis.AnnotationRotation = value; }
		}

		/// <summary>
		/// The AnnoFormat property determines the annotation format to use.
		/// The default is Numeric General (0.###), which results in a
		/// maximum of three decimal places with no leading or following
		/// zeros.  See DateFormatEnum and NumberFormatEnum for more information.
		/// </summary>
		/// <value>The AnnoFormat value.</value>
		[Description("Gets or sets the annotation format"), System.Xml.Serialization.XmlAttribute, RefreshProperties(RefreshProperties.Repaint), DefaultValue(FormatEnum.NumericGeneral)]
		public virtual FormatEnum AnnoFormat
		{
			get { return m_axis.AnnoFormat; }
			set { m_axis.AnnoFormat = value; }
		}

		/// <summary>
		/// AnnoFormatString contains the annotation format string to use
		/// when AnnoFormat is set to NumericManual or DateManual.  See the
		/// help system for specific string formatting rules.
		/// </summary>
		/// <value>The AnnoFormatString value.</value>
		[Description("Gets or sets the annotation format string used with manual formats"), DefaultValue(""), RefreshProperties(RefreshProperties.Repaint)]
		public virtual string AnnoFormatString
		{
			get { return m_axis.AnnoFormatString; }
			set { m_axis.AnnoFormatString = value; }
		}

		/// <summary>
		/// The width of the axis line in pixels.
		/// </summary>
		/// <value>The width of the axis, in pixels.</value>
		[Description("Get or sets the thickness of the axis in pixels"), System.Xml.Serialization.XmlAttribute, RefreshProperties(RefreshProperties.Repaint), DefaultValue(2)]
		public int Thickness
		{
			get { return m_axis.Thickness; }
			set { m_axis.Thickness = value; }
		}

		/// <summary>
		/// Axis in reverse order, X increases leftwards, Y increases downwards.
		/// </summary>
		/// <value>True if reversed, else false.</value>
		[Description("Get or sets whether the axis is normal or reversed (ascending or descending)"), DefaultValue(false), RefreshProperties(RefreshProperties.Repaint), System.Xml.Serialization.XmlAttribute]
		public bool Reversed
		{
			get { return m_axis.Reversed; }
			set { m_axis.Reversed = value; }
		}

		/// <summary>
		/// Gets or sets the number of tickmarks between each major tickmark.  Setting this value turns off AutoMajor.
		/// </summary>
		/// <value>The number of tickmarks between each major tickmark.</value>
		[Description("Gets or sets the units between major tick marks. Setting this value turns off AutoMajor."), System.Xml.Serialization.XmlAttribute, RefreshProperties(RefreshProperties.Repaint)]
		public double UnitMajor
		{
			get { return m_axis.UnitMajor; }
			set { m_axis.UnitMajor = value; }
		}

		/// <summary>
		/// Tests to see if the UnitMajor property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeUnitMajor()
		{
			// UnitMajor is persisted only when AutoMajor is off. Otherwise the engine computes the
			// spacing and the stored value is not written.
			return !m_axis.AutoMajor;
		}

		/// <summary>
		/// The number of pixels between each minor tickmark.  Setting this value turns off AutoMinor.
		/// </summary>
		/// <value>The number of pixels between each minor tickmark.</value>
		[Description("Gets or sets the units between minor tick marks. Setting this value turns off AutoMinor."), System.Xml.Serialization.XmlAttribute, RefreshProperties(RefreshProperties.Repaint)]
		public double UnitMinor
		{
			get { return m_axis.UnitMinor; }
			set { m_axis.UnitMinor = value; }
		}

		/// <summary>
		/// Tests to see if the UnitMinor property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeUnitMinor()
		{
			// UnitMinor is persisted only when AutoMinor is off.
			return !m_axis.AutoMinor;
		}

		/// <summary>
		/// Automatically determine the major ticks
		/// </summary>
		/// <value>True if major tick values are calculated automatically.</value>
		[Description("Get or sets whether major tickmark values are calculated automatically"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), System.Xml.Serialization.XmlAttribute]
		public bool AutoMajor
		{
			get { return m_axis.AutoMajor; }
			set { m_axis.AutoMajor = value; }
		}

		/// <summary>
		/// Automatically determine the minor ticks
		/// </summary>
		/// <value>True if minor tick values are calculated automatically.</value>
		[Description("Get or sets whether minor tickmark values are calculated automatically"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), System.Xml.Serialization.XmlAttribute]
		public bool AutoMinor
		{
			get { return m_axis.AutoMinor; }
			set { m_axis.AutoMinor = value; }
		}

		/// <summary>
		/// Have ChartGraph automatically calculate the maximum scale value
		/// </summary>
		/// <value>True if axis maximum values are calculated automatically.</value>
		[Description("Gets or sets whether the axis maximum value is calculated automatically"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), System.Xml.Serialization.XmlAttribute]
		public bool AutoMax
		{
			get { return m_axis.AutoMax; }
			set { 
				m_axis.AutoMax = value;
			}
		}

		/// <summary>
		/// Have ChartGraph automatically calculate the minimum scale value
		/// </summary>
		/// <value>True if axis minimum values are calculated automatically.</value>
		[Description("Gets or sets whether the axis minimum value is calculated automatically"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), System.Xml.Serialization.XmlAttribute]
		public bool AutoMin
		{
			get { return m_axis.AutoMin; }
			set { m_axis.AutoMin = value;}
		}

		/// <summary>
		/// How major tickmarks are drawn.
		/// </summary>
		/// <value>Tickmark style.</value>
		[Description("Gets or sets the type of major tickmark"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(TickMarksEnum.Outside), System.Xml.Serialization.XmlAttribute]
		public TickMarksEnum TickMajor
		{
			get { return m_axis.TickMajor; }
			set { m_axis.TickMajor = value; }
		}

		/// <summary>
		/// How minor tickmarks are drawn.
		/// </summary>
		/// <value>Tickmark style.</value>
		[Description("Gets or sets the type of minor tickmark"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(TickMarksEnum.Outside), System.Xml.Serialization.XmlAttribute]
		public TickMarksEnum TickMinor
		{
			get { return m_axis.TickMinor; }
			set { m_axis.TickMinor = value; }
		}

		/// <summary>
		/// Where to draw labels in relation to ticks
		/// Currently not implemented.
		/// </summary>
		/// <value>Tick label style.</value>
		[Description("Gets or sets the placement of the annotation labels relative the the axis (currently not implemented)"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(TickLabelsEnum.NextToAxis), System.Xml.Serialization.XmlAttribute]
		public TickLabelsEnum TickLabels
		{
			get { return m_axis.TickLabels; }
			set { m_axis.TickLabels = value; }
		}

		/// <summary>
		/// Gets or sets the properties of major grid lines.
		/// </summary>
		/// <value>An grid lines object specifies the major grid lines.</value>
		[Description("Gets or sets the major grid lines object"), RefreshProperties(RefreshProperties.Repaint)]
		public ChartGridStyle GridMajor
		{
			get { return m_axis.GridMajor; }
			set { m_axis.GridMajor = value; }
		}

		/// <summary>
		/// Tests to see if the GridMajor property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGridMajor()
		{
			// The grid style object is persisted only when it differs from its default state.
			return !m_axis.GridMajor.IsDefault();
		}

		/// <summary>
		/// Gets or sets the properties of minor grid lines.
		/// </summary>
		/// <value>An grid lines object specifies the minor grid lines.</value>
		[Description("Gets or sets the minor grid lines object"), RefreshProperties(RefreshProperties.Repaint)]
		public ChartGridStyle GridMinor
		{
			get { return m_axis.GridMinor; }
			set { m_axis.GridMinor = value; }
		}

		/// <summary>
		/// Tests to see if the GridMinor property has been changed from the default.
		/// </summary>
		/// <returns>True if value does not equal default, False if value equals default.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGridMinor()
		{
			// Same rule as GridMajor, applied to the minor grid style.
			return !m_axis.GridMinor.IsDefault();
		}

		/// <summary>
		/// Gets or sets the method of annotation.
		/// </summary>
		[Description("Gets or sets the method of annotation"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(AnnotationMethodEnum.Values), System.Xml.Serialization.XmlAttribute]
		public AnnotationMethodEnum AnnoMethod
		{
			get { return m_axis.AnnoMethod; }
			set { m_axis.AnnoMethod = value; }
		}

		/// <summary>
		/// Gets the ValueLabels collection for this axis.
		/// </summary>
		/// <value>The ValuesLabels collection.</value>
		[Description("Gets the ValueLabels collection for this axis"), RefreshProperties(RefreshProperties.Repaint), CollectionElementType(typeof(ValueLabel)), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ValueLabelsCollection ValueLabels
		{
			get { return m_axis.ValueLabels; }
		}

		/// <summary>
		/// Tells if axis and gridlines appear on top of the chart image
		/// </summary>
		/// <value>True if axis on top</value>
		[Description("Gets or sets whether axis and gridlines appear on top of the chart image"), RefreshProperties(RefreshProperties.Repaint), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool OnTop
		{
			// OnTop is hidden from designer serialization. The persisted form goes through the
			// integer _onTop below.
			get { return m_axis.OnTop; }
			set { m_axis.OnTop = value; }
		}

        // obsolete onTop
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), System.Xml.Serialization.XmlAttribute, DefaultValue(0)]
        internal int _onTop
        {
			// This is an integer form of the same setting, with a default of 0. It is read and
			// written directly on the engine axis.
			get { return m_axis._onTop; }
			set { m_axis._onTop = value; }
        }


		/// <summary>
		/// Specify the general positioning of the axis.  X may be set to North/South, Y and Y2 may be set to East/West.
		/// </summary>
		/// <value>The compass positioning.</value>
		[Description("Gets or sets the general positioning of the axis.  X may be set to North/South, Y and Y2 may be set to East/West"), RefreshProperties(RefreshProperties.Repaint), Editor(typeof(AxisCompassEditor), typeof(System.Drawing.Design.UITypeEditor)), System.Xml.Serialization.XmlAttribute]
		public CompassEnum Compass
		{
			get { return m_axis.Compass; }
			set { 
				// Standalone axes take any compass value without the orientation checks below.
				if(m_nocalc) {
					m_axis.Compass = value;
				} else {
					// Orientation is read once before the switch. Example: a Y axis has isVert
					// true and isCirc false, so North and South are ignored and East and West are
					// accepted.
					bool isVert = m_axis.isVertical;
					bool isCirc = m_axis._isCircular;
					// This starts as the current compass. Any value outside the four cases leaves
					// it unchanged, so the final assignment is skipped.
					CompassEnum saveCompass = m_axis.Compass;
					switch(value) {
						case CompassEnum.North:
							// A vertical, non-circular axis cannot sit at the top, so the request
							// is dropped with no alignment change. Circular axes accept all four
							// directions.
							if(isVert && !isCirc) return;
							// North also pins the caption to the top edge. The alignment is
							// written even when Compass already equals North.
							m_axis.Style.VerticalAlignment = C1.Util.Styles.AlignVertEnum.Top;
							saveCompass = value;
							break;
						case CompassEnum.South:
							// A vertical, non-circular axis cannot sit at the bottom either.
							if(isVert && !isCirc) return;
							m_axis.Style.VerticalAlignment = C1.Util.Styles.AlignVertEnum.Bottom;
							saveCompass = value;
							break;
						case CompassEnum.East:
							// A horizontal, non-circular axis cannot be placed East, so the
							// request is dropped.
							if(!isVert && !isCirc) return;
							// East maps to Far horizontal alignment, and West below maps to Near.
							m_axis.Style.HorizontalAlignment = C1.Util.Styles.AlignHorzEnum.Far;
							saveCompass = value;
							break;
						case CompassEnum.West:
							// A horizontal, non-circular axis cannot be placed West.
							if(!isVert && !isCirc) return;
							m_axis.Style.HorizontalAlignment = C1.Util.Styles.AlignHorzEnum.Near;
							saveCompass = value;
							break;
					}
					// The engine compass is assigned only when it actually changes. The alignment
					// set above stays either way.
					if(m_axis.Compass != saveCompass) m_axis.Compass = saveCompass;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the m_axis is visible.
		/// </summary>
		[Description("Gets or sets the axis visibility"), RefreshProperties(RefreshProperties.Repaint), System.Xml.Serialization.XmlAttribute, DefaultValue(true)]
		public bool Visible
		{
			get { return m_axis.Visible; }
			set { m_axis.Visible = value; }
		}

		/// <summary>
		/// Gets or sets whether axis is logarithmic.
		/// </summary>
		/// <value>True if m_axis is logarithmic, else false.</value>
		[Description("Gets or sets whether the axis is logarithmic"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(false), System.Xml.Serialization.XmlAttribute]
		public bool IsLogarithmic
		{
			get { return m_axis.IsLogarithmic; }
			// The flag is passed straight to the engine. No Min or Max adjustment is made here.
			set { m_axis.IsLogarithmic = value; }
		}
		#endregion //Appearance category

	}//Axis

}//namespace C1.Win.C1Chart
