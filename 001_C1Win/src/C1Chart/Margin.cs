using System;
using System.ComponentModel;
using C1.Win.C1ChartBase;
using XmlC1ChartUpdater;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Margin class used for customizing chart margins (padding).
	/// </summary>
	[TypeConverter(typeof(Margin.TypeConverter))]
	public class Margin
	{
		/// <summary>
		/// The parameterless constructor gives the margin values of its own (of no chart); the
		/// wrapping constructor those of a chart part.
		/// </summary>
		internal C1.Win.C1ChartBase.baseChartMargin m_margin = null;

		internal Margin(){
			m_margin = new C1.Win.C1ChartBase.baseChartMargin(null);
		}

		/// <summary>
		/// Gets or sets the top margin of the object.  If &lt; 0, then the margin is 
		/// calculated automatically.
		/// </summary>
		/// <value>The Top margin of the object.</value>
		[Description("Gets or sets the top margin of the object.  If < 0, then the margin is calculated automatically"), RefreshProperties(RefreshProperties.Repaint)]
		public int Top
		{
			get { return m_margin.Top; }
			// The value goes through unchanged, including negative values, which the description
			// says request automatic sizing.
			set { m_margin.Top = value; }
		}

		/// <summary>
		/// Gets or sets the left margin of the object.  If &lt; 0, then the margin is 
		/// calculated automatically.
		/// </summary>
		/// <value>The Left margin of the object.</value>
		[Description("Gets or sets the left margin of the object.  If < 0, then the margin is calculated automatically"), RefreshProperties(RefreshProperties.Repaint)]
		public int Left
		{
			get { return m_margin.Left; }
			set { m_margin.Left = value; }
		}

		/// <summary>
		/// Gets or sets the bottom margin of the object.  If &lt; 0, then the margin is 
		/// calculated automatically.
		/// </summary>
		/// <value>The Bottom margin of the object.</value>
		[Description("Gets or sets the bottom margin of the object.  If < 0, then the margin is calculated automatically"), RefreshProperties(RefreshProperties.Repaint)]
		public int Bottom
		{
			get { return m_margin.Bottom; }
			set { m_margin.Bottom = value; }
		}

		/// <summary>
		/// Gets or sets the right margin of the object.  If &lt; 0, then the margin is 
		/// calculated automatically.
		/// </summary>
		/// <value>The Right margin of the object.</value>
		[Description("Gets or sets the right margin of the object.  If < 0, then the margin is calculated automatically"), RefreshProperties(RefreshProperties.Repaint)]
		public int Right
		{
			get { return m_margin.Right; }
			set { m_margin.Right = value; }
		}

		internal bool isDefault()
		{
			// This asks the wrapped engine margin. Nothing is tracked in this wrapper.
			return m_margin.isDefault;
		}

		//update from a user-specified Margin object
		internal void fromOther(Margin other)
		{
			// Copies values from the other wrapper's engine margin. Both wrappers must hold one.
			m_margin.fromOther(other.m_margin);
		}

		// convert a C1Chart Margin to a .NET Margin
		internal static Margin newMarginFromBaseChartMargin(C1.Win.C1ChartBase.baseChartMargin bcm)
		{
			// A null engine margin yields a null wrapper, so no instance wraps null through this
			// path.
			if(bcm == null) return null;
			else return new Margin(bcm);
		}

		internal Margin(C1.Win.C1ChartBase.baseChartMargin bcm) 
		{
			m_margin = bcm;
		}

		/// <summary>
		/// Type converter used to customize the way the Margin property is
		/// displayed in the Chart Designer.
		/// </summary>
		public class TypeConverter : c1ChartToStringTypeConverter
		{
			// obj is a ChartMargin instance already converted from the string
			// str is the original string.
			// override this method to perform additional parsing of the string that is necessary
			// before a property value can be assigned 
			protected override object ObjFromString(object obj, string str)
			{
				// A fresh Margin is handed to the base parser in place of obj. The incoming obj is
				// not used for the result.
				Margin margin = new Margin();
				return base.ObjFromString(margin, str);
			}

		}

	}

}
