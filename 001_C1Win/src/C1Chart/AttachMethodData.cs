/*
 * Exposes the point a chart label is attached to, as group, series and point indices plus an X/Y
 * coordinate pair, all starting at -1. Each property setter stores its value and then calls
 * NotifyChanges, which repaints through the owner only when one has been set. An instance built
 * with the public constructor or by the type converter has no owner until setOwner is called.
 * fromOther and isEqual work on the five values alone and ignore the owner.
 */
using C1.Win.C1Chart.Designer;
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	[TypeConverter(typeof(AttachMethodData.TypeConverter))]
	public class AttachMethodData
	{
		#region Internal Variables

		/// <summary>
		/// Instances made by the public constructor or by TypeConverter have a null owner until
		/// setOwner runs, so their setters store values without repainting anything.
		/// </summary>
		internal void NotifyChanges()
		{
			if (m_owner != null) m_owner.Invalidate();
		}

		/// <summary>
		/// -1 is the starting value for every index and coordinate.
		/// </summary>
		int m_group=-1, m_series=-1, m_index=-1;
		double m_X=-1, m_Y=-1;
		C1.Win.C1ChartBase.iChartRect m_owner = null;

		#endregion

		#region Insert Attachment Data

		public AttachMethodData()
		{
		}

		internal AttachMethodData(C1.Win.C1ChartBase.iChartRect owner)
		{
			m_owner = owner;
		}

		/// <summary>
		/// Only replaces the owner and does not call NotifyChanges, so attaching an owner does not
		/// repaint anything by itself.
		/// </summary>
		internal void setOwner(C1.Win.C1ChartBase.iChartRect owner)
		{
			m_owner = owner;
		}

		#endregion

		#region XML Controls
		
		#region SmartAssembly Assembly PostBuild Deserializer

        /// <summary>
        /// Copies only the five attachment values and keeps this instance's own m_owner. It does
        /// not call NotifyChanges, so the caller must trigger any repaint. other must not be null.
        /// </summary>
        internal void fromOther(AttachMethodData other)
        {
            m_group = other.m_group;
            m_series = other.m_series;
            m_index = other.m_index;
            m_X = other.m_X;
            m_Y = other.m_Y;
        }
        #endregion
		#endregion

		#region Public Properties

        [Description("Gets or sets the group index of the data point to attach a label when the label specifies DataIndex attachment")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int GroupIndex
		{
			get { return m_group; }
			set 
			{
				m_group = value; 
				NotifyChanges();
			}
		}

		[Description("Gets or sets the series index of the data point to attach a label when the label specifies DataIndex attachment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int SeriesIndex
		{
			get { return m_series; }
			set 
			{
				m_series = value; 
				NotifyChanges();
			}
		}


		[Description("Gets or sets the point index of the data point to attach a label when the label specifies DataIndex attachment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int PointIndex
		{
			get { return m_index; }
			set 
			{
				m_index = value; 
				NotifyChanges();
			}
		}

		[Description("Gets or sets the X coordinate (data or client) when the label species Coordinate or DataCoordinate attachment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double X
		{
			get { return m_X; }
			set 
			{
				m_X = value; 
				NotifyChanges();
			}
		}

		[Description("Gets or sets the Y coordinate (data or client) when the label species Coordinate or DataCoordinate attachment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double Y
		{
			get { return m_Y; }
			set 
			{
				m_Y = value; 
				NotifyChanges();
			}
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Compares all five values with exact equality and does not compare the owner. dc must not
		/// be null.
		/// </summary>
		internal bool isEqual(AttachMethodData dc)
		{
			return (dc.m_X == m_X && dc.m_Y == m_Y
				&& dc.m_index == m_index && dc.m_series == m_series && dc.m_group == m_group);
		}

		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter 
		{
			/// <summary>
			/// Builds a fresh ownerless instance and lets the base converter fill it from str.
			/// </summary>
			protected override object ObjFromString(object obj, string str) 
			{
				AttachMethodData temp = new AttachMethodData();
				return base.ObjFromString(temp, str);
			}
		}
		#endregion
	}
}
