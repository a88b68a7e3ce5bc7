/*
 * Wraps the ChartGroupsCollection and exposes its groups by their position in the current drawing
 * order. Operations that touch every group, such as the type lookup and cache clearing, loop over
 * the collection, while _setDefaultData, Group0, Group1 and Is3DPlot read fixed positions 0 and 1.
 * Those positions change whenever the drawing order is moved. Repaints go through m_chart, which
 * stays null after the parameterless constructor until _chart is set.
 */
using System.ComponentModel;
using C1.Win.C1Chart.Designer;

namespace C1.Win.C1Chart
{
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class ChartGroups
	{
		#region Internal ChartGroup Variables

		private C1Chart m_chart = null;
		internal ChartGroupsCollection m_groups = null;

		#endregion

		#region Insert/Remove Chart Group

		public ChartGroups()
		{
			m_groups = new ChartGroupsCollection(this);
		}

		public ChartGroups(C1Chart chart)
		{
			m_chart = chart;
			m_groups = new ChartGroupsCollection(this);
		}

		internal C1Chart _chart
		{
			get { return m_chart; }
			set { m_chart = value; }
		}

		internal void NotifyChanges()
		{
			if (m_chart!=null)
				m_chart.Invalidate();
		}

		/// <summary>
		/// Fills default data only into the group currently at position 0.
		/// </summary>
		internal void _setDefaultData()
		{
			this[0]._setDefaultData();
		}

		#endregion

		#region Public Properties

        [Description("Gets the ChartGroupsCollection object")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public ChartGroupsCollection ChartGroupsCollection
		{
			get { return m_groups; }
		}

        [Description("Gets the specified ChartGroup by numeric index")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public ChartGroup this[int index] 
		{
			get { return m_groups[index]; }
		}

        [Description("Gets the number of ChartGroups")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Count
		{
			get { return m_groups.Count; }
		}

        [Description("Gets the foreground ChartGroup")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public ChartGroup Group0
		{
			get { return m_groups[0]; }
		}

        [Description("Gets the background ChartGroup")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public ChartGroup Group1
		{
			get { return m_groups[1]; }
		}
		#endregion

		#region Internal Properties

		internal bool _hasType(Chart2DTypeEnum ct)
		{
			// see if any of the groups are a certain type
			bool found=false;
			foreach (ChartGroup cg in m_groups)
			{
				if(cg.ChartType==ct)
				{
					found=true;
					break;
				}
			}
			return found;
		}

		internal void clearCache()
		{
			// Nulls every group's plot cache. After this, the coordinate conversion methods on
			// each group report failure until the cache is rebuilt.
			foreach (ChartGroup cg in m_groups)
				cg._plotCache=null;
		}

		internal bool Is3DPlot
		{
			get
			{
				// True if either of the first two groups would draw in 3D.
				return (m_groups[0].Is3DPlot || m_groups[1].Is3DPlot);
			}
		}
		#endregion
	}
}
