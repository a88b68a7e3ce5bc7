using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using C1.Win.C1Chart;
using System.ComponentModel.Design;
using System.ComponentModel;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// C1 chart area
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class Area
	{
        /// <summary>
        /// The single ChartArea this wrapper forwards to. Every property reads and writes through
        /// it, so a null here makes each property throw.
        /// </summary>
        internal ChartArea m_area = null;

        /// <summary>
        /// Wraps an existing ChartArea without copying it, so changes made through this wrapper
        /// land on that same area.
        /// </summary>
        internal Area(ChartArea area)
        {
            m_area = area;
        }

        /// <summary>
        /// Internal accessor for the wrapped ChartArea, for code in this assembly that needs the
        /// underlying object.
        /// </summary>
        internal ChartArea _area
        {
            get { return m_area; }
        }

        /// <summary>
        /// Factory that maps a null ChartArea to a null Area rather than to a wrapper around null.
        /// Callers can then test the result for null instead of getting an exception on the first
        /// property access.
        /// </summary>
        internal static Area newAreaFromChartArea(ChartArea area)
        {
            if (area == null)
            {
                return null;
            }
            else
            {
                return new Area(area);
            }
        }


		/// <summary>
		/// Plot area
		/// </summary>
		[Description("Gets the PlotArea object")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public PlotArea PlotArea
		{
			// Builds a new wrapper on every read. Compare the result by what it wraps rather than
			// by reference, since two reads need not give the same instance.
			get
			{
				// The conversion method receives whatever m_area.PlotArea returns, so a null plot
				// area is handled, or not, by that method.
				return PlotArea.newPlotAreaFromChartPlot(m_area.PlotArea);
			}
		}
		/// <summary>
		/// X axis
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets the X axis")]
		public Axis AxisX
		{
			// Each read goes through the Axis factory, so the editor always sees the axis the area
			// holds at that moment.
			get { return Axis.newAxisFromChartAxis(m_area.AxisX); }
		}
		/// <summary>
		/// Y axis
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets the Y axis")]
		public Axis AxisY
		{
			// The same pattern as AxisX, applied to the primary Y axis.
			get { return Axis.newAxisFromChartAxis(m_area.AxisY); }
		}
		/// <summary>
		/// Y2 axis. This axis is either created (if needed) or returned
		/// </summary>
		[Description("Gets the Y2 axis")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Axis AxisY2
		{
			// The Y2 wrapper comes from whatever m_area.AxisY2 returns on each read.
			get { return Axis.newAxisFromChartAxis(m_area.AxisY2); }
		}


		/// <summary>
		/// Axes collection
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets the axes collection. This collection contains the X, Y and Y2 axes")]
		public AxesCollection Axes
		{
			// Returns the area's own collection rather than a wrapper, so edits made through it
			// act on the area directly.
			get { return m_area.Axes; }
		}
		/// <summary>
		/// Location of the area
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets the location of the ChartArea in chart control client coordinates.  Modifying this value will change LocationDefault")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point Location
		{
			// Runtime location in control client coordinates. This property is hidden from
			// designer serialization; LocationDefault is the persisted value.
			get { return m_area.Location; }
			// The property description states that setting this also changes LocationDefault. That
			// follow-on effect happens inside ChartArea.
			set { m_area.Location = value; }
		}
		/// <summary>
		/// Size of the area
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the size of the ChartArea in chart control client coordinates.  Modifying this value will change SizeDefault.")]
		public Size Size
		{
			// Runtime size, hidden from serialization in the same way as Location; SizeDefault is
			// the persisted value.
			get { return m_area.Size; }
			// The property description states that setting this also changes SizeDefault. That
			// follow-on effect happens inside ChartArea.
			set { m_area.Size = value; }
		}

		/// <summary>
		/// Margin of the area. Can be specified for all four sides.
		/// </summary>
		[Description("Gets or sets the margins of the ChartArea")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Margin Margins
		{
			// Returns a wrapper built on each read around the area's current margins.
			get 
            {
                // The wrapper is built from m_area.Margins as it stands at the time of the read.
                return Margin.newMarginFromBaseChartMargin(m_area.Margins);
			}
			// Copies the incoming margin values into the existing margins object rather than
			// replacing it, so anything holding that object keeps a live reference. A null value
			// throws here.
			set { m_area.Margins.fromOther(value.m_margin); }
		}
        /// <summary>
        /// Designer hook found by name: Margins is written to the designer file only when it
        /// differs from its default.
        /// </summary>
        public bool ShouldSerializeMargins()
        {
            // The isDefault check decides whether Margins is serialized.
            return !m_area.Margins.isDefault;
        }
		/// <summary>
		/// PositionDflt of the area. Can be specify for X and Y
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets the default location of the ChartArea.  Negative values will allow autopositioning.")]
		public Point LocationDefault
		{
			// A persisted default position; per the description, negative values let the area
			// position itself automatically.
			get { return m_area.LocationDefault; }
			// The value is stored as given; negative coordinates are not rejected.
			set { m_area.LocationDefault = value; }
		}
        /// <summary>
        /// (-1, -1) is the "unset" sentinel. Serialize the position when either coordinate differs
        /// from it, so (-1, 5) is still written out.
        /// </summary>
        public bool ShouldSerializeLocationDefault()
        {
            // This sentinel must match the value set in ResetLocationDefault, or Reset and
            // ShouldSerialize will disagree.
            return (m_area.LocationDefault.X != -1 || m_area.LocationDefault.Y != -1);

        }

        /// <summary>
        /// Designer hook for Reset: restores the (-1, -1) autopositioning sentinel.
        /// </summary>
        public void ResetLocationDefault()
        {
            // Must use the same sentinel that ShouldSerializeLocationDefault checks.
            m_area.LocationDefault = new Point(-1, -1);
        }

		/// <summary>
		/// Size  of the area. Can be specified by Height and Width	
		/// </summary>
		[Description("Gets or sets the default size of the ChartArea.  Negative values will allow autopositioning.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Size SizeDefault
		{
			// A persisted default size; negative values allow autopositioning.
			get { return m_area.SizeDefault; }
			// The value is stored as given, with no validation of negative or zero sizes.
			set { m_area.SizeDefault = value; }
		}
        /// <summary>
        /// Serialize the size when either dimension differs from the (-1, -1) sentinel.
        /// </summary>
        public bool ShouldSerializeSizeDefault()
        {
            // This sentinel must stay in step with ResetSizeDefault.
            return (m_area.SizeDefault.Width != -1 || m_area.SizeDefault.Height != -1);
        }
        /// <summary>
        /// Designer hook for Reset: restores the (-1, -1) size sentinel.
        /// </summary>
        public void ResetSizeDefault()
        {
            // Must use the same sentinel that ShouldSerializeSizeDefault checks.
            m_area.SizeDefault = new Size(-1, -1);
        }

		/// <summary>
		/// AreaStyle of the area. inherited from the area style
		/// </summary>
		[Description("Gets the ChartArea style. Inherits from the C1Chart style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
            // This property has no setter and is hidden from serialization, so the style is edited
            // through the returned wrapper. The ShouldSerializeStyle and ResetStyle hooks below
            // follow it.
            get
            {
                // Returns a wrapper around the area's own style object.
                return Style.newStyleFromBaseStyle(m_area.Style);
            }
		}
        /// <summary>
        /// Style counts as non-default only when the area overrides something it would otherwise
        /// inherit from the chart style.
        /// </summary>
        public bool ShouldSerializeStyle()
        {
            // isSpecialized reports whether the area's style holds its own overrides.
            return m_area.Style.isSpecialized();
        }
        /// <summary>
        /// Clears only the area's own overrides, so the style falls back to inherited values.
        /// </summary>
        public void ResetStyle()
        {
            // Leaves the style object in place and drops its specializations.
            m_area.Style.clearSpecialization();
        }
		/// <summary>
		/// Visibility of the area
		/// </summary>
		[Description("Gets or sets the ChartArea visibility")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(true)]	
		[System.Xml.Serialization.XmlAttribute()]
		public bool Visible
		{
			// Forwards straight to the area with no extra logic; true is the default, so that
			// value is not serialized.
			get { return m_area.Visible; }
			// The value is applied to the area directly.
			set { m_area.Visible = value; }
		}
		/// <summary>
		/// Set to true if X and Y axes are inverted
		/// </summary>
        [System.Xml.Serialization.XmlAttribute()]
        [DefaultValue(false)]
		[Description("Gets or sets whether the X and Y axes are inverted (swapped)")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Inverted
		{
			// When true, the X and Y axes are swapped.
			get { return m_area.Inverted; }
			// The value is applied to the area directly.
			set { m_area.Inverted = value; }
		}
	}
}
