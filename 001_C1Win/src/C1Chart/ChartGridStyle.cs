using System;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Style used to determine the appearance of major/minor gridlines
	/// </summary>
	[TypeConverter( typeof(c1ChartTypeConverter))]
	public class ChartGridStyle : ChartLineStyle
	{
		/// <summary>
		/// Puts the gridline look back to a light gray dashed line one unit thick. Both
		/// constructors call this after the base constructor has run, so these values win over any
		/// the base line style sets.
		/// </summary>
		void setDefaults()
		{
			m_pattern		= LinePatternEnum.Dash;
			m_color			= Color.LightGray;
			m_thickness		= 1;
		}
		/// <summary>
		/// Gridlines start hidden with automatic spacing, and a spacing of zero means none is set.
		/// IsDefault tests for exactly these starting values.
		/// </summary>
		internal bool		m_visible	= false;
		internal bool		m_autoSpace = true;
		internal double		m_spacing   = 0.0;
		/// <summary>
		/// Creates default instance of ChartGridStyle
		/// </summary>
		public ChartGridStyle()
		{
			setDefaults();
		}

		/// <summary>
		/// Creates default instance of ChartGridStyle associated with specified
		/// notification interface.
		/// </summary>
		/// <param name="notify">iNotifyChanges interface of parent</param>
		internal ChartGridStyle(iNotifyChanges notify):base(notify)
		{
			setDefaults();
		}			

		/// <summary>
		/// Gets or sets gridline visibility.
		/// </summary>
		[DefaultValue(false), XmlAttributeAttribute()] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets the gridline visibility.")]
		public bool Visible
		{
			get
			{
				return m_visible;
			}
			set
			{
				m_visible = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets gridline spacing in data coordinate units. 
		/// </summary>
		/// <remarks>
		/// Setting a new spacing on a style that has a parent turns AutoSpace off.
		/// </remarks>
		[DefaultValue(0.0), XmlAttributeAttribute()] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets gridline spacing in data coordinate units.")]
		public double Spacing
		{
			get
			{
				return m_spacing;
			}
			set
			{
				// Setting the same value again does nothing, so it neither turns AutoSpace off nor
				// raises a notification.
				if (value != m_spacing)
				{
					m_spacing = value;
					// A style with no parent keeps AutoSpace as it is. This lets a style built
					// from a string, as in ObjFromString, take a spacing without losing its
					// AutoSpace flag.
					if (m_notify != null)
					{
						m_autoSpace = false;				
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets automatic gridline spacing calculation.
		/// </summary>
		/// <remarks>
		/// If this property is set to <b>true</b> and <b>Visible</b> property is also set to true major and minor gridlines will 
		/// automatically be calculated based on the extents of the chart and the plot dimensions, and calculations of the smallest
		/// increment that can be displayed.
		/// </remarks>
		[DefaultValue(true), XmlAttributeAttribute()] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets automatic gridline spacing calculation.")]
		public bool AutoSpace
		{
			get
			{
				return m_autoSpace;
			}
			set
			{
				m_autoSpace = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the color of gridlines.
		/// </summary>
		[XmlAttributeAttribute()] 
		public override Color Color
		{
			get
			{
				return base.Color;
			}
			set
			{
				base.Color = value;
			}
		}

		/// <summary>
		/// Gets or sets gridline pattern.
		/// </summary>
		[DefaultValue( LinePatternEnum.Dash ), XmlAttributeAttribute()]
		public override LinePatternEnum Pattern
		{
			get
			{
				return base.Pattern;
			}
			set
			{
				base.Pattern = value;
			}
		}

		/// <summary>
		/// A hidden gridline yields no pen at all, so callers must accept a null pen and draw
		/// nothing for it.
		/// </summary>
		internal override Pen _createPen()
		{
			if (m_visible)
			{
				return base._createPen();
			}
			return null;
		}
		/// <summary>
		/// Returns human-readable string representing this style object.  Used by typeconverter.
		/// </summary>
		public override string ToString() 
		{
			// The result looks like "AutoSpace,<base style>,Spacing=0, Not Visible". The
			// converter's string parsing depends on this layout, so keep the order of the fields.
			string rval = string.Empty;
			if (m_autoSpace)
			{
				rval = "AutoSpace";
			}
			else
			{
				rval = "ManualSpacing";
			}

			rval += "," + base.ToString() + ",Spacing=" + m_spacing.ToString() + ",";
			if (!m_visible)
			{
				rval += " Not ";
			}
			rval += "Visible";
			return rval;
		}

		/// <summary>
		/// This is true only when every field holds the value set by setDefaults and the field
		/// initialisers. A change to any default must be made here as well.
		/// </summary>
		internal bool IsDefault()
		{
			return m_color.Equals(Color.LightGray) && m_pattern == LinePatternEnum.Dash && 
				m_autoSpace == true	&& m_spacing == 0 && m_visible == false && m_thickness == 1;
		}

		/// <summary>
		/// Value converter for ChartGridStyle.
		/// </summary>
		public class TypeConverter : c1ChartToStringTypeConverter
		{
			/// <summary>
			/// Creates a new Object from a string.
			/// </summary>
			/// <param name="obj">Object to be filled in and returned.</param>
			/// <param name="str">String to fill object in with.</param>
			/// <returns>Filled-in object.</returns>
			protected override Object ObjFromString(Object obj, String str)
			{
				// It fills a new style that has no parent, so setting Spacing while parsing leaves
				// the parsed AutoSpace flag alone.
				ChartGridStyle csl = new ChartGridStyle();
				return base.ObjFromString(csl, str);
			}
		}

	}
}
