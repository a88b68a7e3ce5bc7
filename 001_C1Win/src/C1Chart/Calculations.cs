/*
 * Holds the settings that belong only to Polar and to Radar charts, each as a subclass of
 * Circular. The public constructors create an instance with no group, and the internal ones bind
 * it to a ChartGroup. Each setter stores its flag and then calls the inherited NotifyChanges to
 * request a repaint. Each nested TypeConverter parses strings into a new, groupless instance of
 * its own class.
 */
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	[TypeConverter(typeof(C1.Win.C1Chart.Polar.TypeConverter))]
	public class Polar : C1.Win.C1Chart.Circular
	{
		/// <summary>
		/// Starts true, which matches the DefaultValue(true) attribute, so a designer treats true
		/// as unchanged.
		/// </summary>
		private bool m_piRatio = true;

		public Polar() : base() {}

		internal Polar(ChartGroup group) : base(group) {}

		/// <summary>
		/// Matches only Chart2DTypeEnum.Polar, so these settings apply to Polar charts alone.
		/// </summary>
		internal override bool isChartType(Chart2DTypeEnum ct) { return ct == Chart2DTypeEnum.Polar; }

		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter 
		{
			protected override object ObjFromString(object obj, string str) 
			{
				Polar temp = new Polar();
				return base.ObjFromString(temp, str);
			}
		}

		#region Public Properties

		[DefaultValue(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets whether polar charts measured in radians should be annotated with Pi rations.")]
		public bool PiRatioAnnotations 
		{
			get { return m_piRatio;}
			set
			{
				m_piRatio = value;
				NotifyChanges();
			}
		}

		#endregion
	}

	[TypeConverter(typeof(C1.Win.C1Chart.Radar.TypeConverter))]
	public class Radar : C1.Win.C1Chart.Circular
	{
		/// <summary>
		/// Starts false, which matches the DefaultValue(false) attribute on Filled.
		/// </summary>
		private bool m_filled = false;

		public Radar() : base() {}

		internal Radar(ChartGroup group) : base(group) {}


		/// <summary>
		/// Matches only Chart2DTypeEnum.Radar.
		/// </summary>
		internal override bool isChartType(Chart2DTypeEnum ct) { return ct == Chart2DTypeEnum.Radar; }

		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter 
		{
			protected override object ObjFromString(object obj, string str) 
			{
				Radar temp = new Radar();
				return base.ObjFromString(temp, str);
			}
		}

		#region Public Properties

		[DefaultValue(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("Gets or sets whether Radar charts should be filled.")]
		public bool Filled 
		{
			get { return m_filled;}
			set
			{
				m_filled = value;
				NotifyChanges();
			}
		}
		#endregion

	}
}
