using System.Drawing;
using System.ComponentModel;
using C1.Win.C1ChartBase;
using XmlC1ChartUpdater;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The chart drawable area that contains PlotObjects and defines the m_axis systemc.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class PlotArea
	{
		#region implementation ******************************************************

		// wrap an existing C1Chart PlotArea object
		internal static PlotArea newPlotAreaFromChartPlot(ChartPlot plotarea)
		{
			// A missing engine plot maps to a null wrapper, so members never see a null
			// m_plotarea.
			if(plotarea == null)
				return null;
			return new PlotArea(plotarea);
		}

		#endregion implementation

		#region public methods ******************************************************

		internal PlotArea(){
			// Creates a standalone engine plot that is attached to nothing, for use without an
			// existing chart.
			m_plotarea = new ChartPlot(null, null, null);
		}

		#endregion public methods

		internal PlotArea(ChartPlot plotarea){
			m_plotarea = plotarea;
		}

		/// <summary>
		/// Assigned by both constructors. All members dereference it without a null check.
		/// </summary>
		internal ChartPlot m_plotarea = null;

		internal ChartPlot _plotarea
		{
			get { return m_plotarea; }
		}


		/// <summary>
		/// Gets the PlotArea's position.
		/// </summary>
		/// <value>The X/Y coordinates of the PlotArea.</value>
		[Description("Gets the location of the PlotArea in chart control client coordinates."), RefreshProperties(RefreshProperties.Repaint)]
		public Point Location
		{
			get { return m_plotarea.Location; }
		}

		/// <summary>
		/// Gets the PlotArea's size.
		/// </summary>
		/// <value>The Width/Height of the PlotArea.</value>
		[Description("Gets the size of the PlotArea in chart control client coordinates."), RefreshProperties(RefreshProperties.Repaint)]
		public Size Size
		{
			get { return m_plotarea.Size; }
		}

		/// <summary>
		/// Gets or sets the PlotArea backcolor.
		/// </summary>
		/// <value>The BackColor value.</value>
		[Description("Gets or sets the backcolor of the PlotArea.  Inherits from the ChartArea."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor
		{
			// Reading returns the effective color, which may be inherited from the ChartArea.
			get { return m_plotarea.Style.BackColor; }
			set { m_plotarea.Style.BackColor = value; }
		}

		/// <summary>
		/// Tests to see if the BackColor is the default.
		/// </summary>
		/// <returns>True if BackColor is not default, False if it's default.</returns>
		public bool ShouldSerializeBackColor()
		{
			// Only a color set on this style is persisted. An inherited BackColor is not written.
			return m_plotarea.Style._BackColorSpecialized();
		}

		/// <summary>
		/// Reset the BackColor to the default.
		/// </summary>
		public void ResetBackColor()
		{
			m_plotarea.Style._BackColorReset();
		}

		/// <summary>
		/// Gets or sets the PlotArea forecolor.  The border color inherits this value.
		/// </summary>
		/// <value>The ForeColor value.</value>
		[Description("Gets or sets the forecolor of the PlotArea.  Inherits from the ChartArea."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.Repaint)]
		public Color ForeColor
		{
			get { return m_plotarea.Style.ForeColor; }
			// The border color is kept equal to the forecolor on every set. Setting the border
			// color alone would be overwritten on the next ForeColor change.
			set { m_plotarea.Style.ForeColor = value; m_plotarea.Style.Border.Color = value; }
		}

		/// <summary>
		/// Tests to see if the ForeColor is the default.
		/// </summary>
		/// <returns>True if ForeColor is not default, False if it's default.</returns>
		public bool ShouldSerializeForeColor()
		{
			return m_plotarea.Style._ForeColorSpecialized();
		}

		/// <summary>
		/// Reset the ForeColor to the default.
		/// </summary>
		public void ResetForeColor()
		{
			// Reset comes first so that the following line reads the inherited forecolor, not the
			// old local one.
			m_plotarea.Style._ForeColorReset();
			// Keeps the border in step with the now-inherited forecolor, as the setter does.
			m_plotarea.Style.Border.Color = m_plotarea.Style.ForeColor;
		}

		/// <summary>
		/// Gets or sets the PlotArea backcolor is opaque (alpha = 255).
		/// </summary>
		/// <value>The Opaque value.</value>
		[Description("Gets or sets the whether the PlotArea background is opaque.  Inherits from the ChartArea."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.Repaint)]
		public bool Opaque
		{
			get { return m_plotarea.Style.Opaque; }
			set { m_plotarea.Style.Opaque = value; }
		}

		/// <summary>
		/// Tests to see if the Opaque is the default.
		/// </summary>
		/// <returns>True if Opaque is not default, False if it's default.</returns>
		public bool ShouldSerializeOpaque()
		{
			return m_plotarea.Style._OpaqueSpecialized();
		}

		/// <summary>
		/// Reset the Opaque to the default.
		/// </summary>
		public void ResetOpaque()
		{
			m_plotarea.Style._OpaqueReset();
		}

		/// <summary>
		/// Gets or sets whether a border should be drawn around PlotArea
		/// </summary>
		/// <value>True if border, else false</value>
		[Description("Gets or sets the whether the PlotArea is enclosed in a box (solid border)"), RefreshProperties(RefreshProperties.Repaint), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Boxed
		{
			// There is no separate boxed flag. Any border style other than None counts as boxed.
			get { return m_plotarea.Style.Border.BorderStyle != C1.Win.C1ChartBase.BorderStyleEnum.None; }
			set {
				baseChartBorder scb = m_plotarea.Style.Border;
				bool val = scb.BorderStyle != C1.Win.C1ChartBase.BorderStyleEnum.None;
				// Nothing changes when the state already matches. Turning Boxed on for an already
				// boxed area keeps its current thickness and color.
				if(value != val) {
					if(value) {
						// Turning the box on always resets it to a 1-pixel solid border in the
						// current forecolor.
						scb.Thickness = 1;
						scb.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.Solid;
						scb.Color = m_plotarea.Style.ForeColor;
					}
					else {
						// Turning the box off changes only the style. Thickness and color stay on
						// the border object.
						m_plotarea.Style.Border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.None;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the PlotArea should be drawn.
		/// </summary>
		/// <value>A value indicating whether the PlotArea is visible.</value>
		[Description("Gets or sets the PlotArea visibility"), RefreshProperties(RefreshProperties.Repaint), System.Xml.Serialization.XmlAttribute, DefaultValue(true)]
		public bool Visible
		{
			get { return m_plotarea.Visible; }
			set { m_plotarea.Visible = value; }
		}

		/// <summary>
		/// Gets the AlarmZonesCollection.
		/// </summary>
		/// <value>The alarm zones collection.</value>
		[Description("Gets the AlarmZonesCollection"), RefreshProperties(RefreshProperties.Repaint)]
		public AlarmZonesCollection AlarmZones
		{
			get { return m_plotarea.AlarmZones; }
		}

		/// <summary>
		/// Gets/sets the PlotArea second backcolor.
		/// </summary>
		/// <value>The BackColor2 value.</value>
		[Description("Gets or sets the second backcolor."), EditorBrowsable(EditorBrowsableState.Never), RefreshProperties(RefreshProperties.Repaint), Browsable(false)]
		internal Color BackColor2
		{
			get { return m_plotarea.Style.BackColor2; }
			set { m_plotarea.Style.BackColor2 = value; }
		}

		/// <summary>
		/// Tests to see if the BackColor2 is set
		/// </summary>
		/// <returns>True if BackColor2 is set, False if it's not set.</returns>
		public bool ShouldSerializeBackColor2()
		{
			// BackColor2 is persisted only when it is not Color.Empty.
			return !BackColor2.IsEmpty;
		}

		/// <summary>
		/// Gets or sets the type of gradient filling.
		/// </summary>
		/// <value>A GradientStyleEnum value specifying the type of gradient used to fill the plot area.</value>
		[Description("Gets or sets the type of gradient background filling."), EditorBrowsable(EditorBrowsableState.Never), RefreshProperties(RefreshProperties.Repaint), Browsable(false), DefaultValue(GradientStyleEnum.None)]
		internal GradientStyleEnum GradientStyle
		{
			// The casts between the two GradientStyleEnum types depend on their matching
			// underlying values.
			get { return (GradientStyleEnum)m_plotarea.Style.GradientStyle; }
			set { m_plotarea.Style.GradientStyle = (C1.Util.Styles.GradientStyleEnum)value; }
		}

		/// <summary>
		/// Gets the View3D object.
		/// </summary>
		/// <value>The View3D object.</value>
		[Description("Gets the View3D object")]
        [RefreshProperties(RefreshProperties.Repaint)]
		public View3D View3D
		{
			// Returns the engine plot's own View3D object, so changes to it act on the chart
			// directly.
			get { return _plotarea.m_view3d; }
		}

		/// <summary>
		/// Gets or sets the type of hatch filling.
		/// </summary>
		/// <value>A HatchStyle value specifying the type of hatch used to fill the plot area.</value>
		[Description("Gets or sets the type of hatch background filling."), EditorBrowsable(EditorBrowsableState.Never), RefreshProperties(RefreshProperties.Repaint), Browsable(false), DefaultValue(HatchStyleEnum.None)]
		internal HatchStyleEnum HatchStyle
		{
			get { return (HatchStyleEnum)m_plotarea.Style.HatchStyle; }
			// The casts between the two HatchStyleEnum types depend on their matching underlying
			// values.
			set { m_plotarea.Style.HatchStyle = (C1.Util.Styles.HatchStyleEnum)value; }
		}

	}

}
