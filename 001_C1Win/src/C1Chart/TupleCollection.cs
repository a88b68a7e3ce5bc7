using System;
using System.ComponentModel;
using C1.Win.C1Chart.Designer;
using System.Collections;

namespace C1.Win.C1Chart
{
    #region ChartGroupsCollection

	internal class ChartGroupsCollectionForSerialization : System.Collections.CollectionBase
	{
		internal ChartGroupsCollectionForSerialization() : base()
		{
		}
		/// <summary>
		/// Copies references only, in the order the groups were made (each on its own Y axis); the
		/// groups are shared with the live collection, not cloned.
		/// </summary>
		internal ChartGroupsCollectionForSerialization(ChartGroupsCollection groups) : base()
		{
			foreach(ChartGroup group in groups.m_byAxis)
				InnerList.Add(group);
		}
		

		#region Public Properties

		public ChartGroup this[int index]
		{
			get { return (ChartGroup)InnerList[index]; }
		}

		#endregion
	}

	[Editor(typeof(ChartGroupsCollection.ReadOnlyCollectionEditor), typeof (System.Drawing.Design.UITypeEditor))]
	public class ChartGroupsCollection : System.Collections.CollectionBase
	{
        public class ReadOnlyCollectionEditor : C1ReadOnlyCollectionEditor 
        {
            public ReadOnlyCollectionEditor(System.Type type) : base(type)    
            {
            }

            /// <summary>
            /// Moves the selected group one step earlier in drawing order; index 0 is already
            /// first, so nothing changes there.
            /// </summary>
            protected override void DoUp()
            {
                ChartGroup item = (ChartGroup)GetCurrentObject();
                if (item != null)
                {
                    int index = item.DrawingOrder;
                    if (index > 0)
                        item.DrawingOrder = index - 1;
                }
            }

           protected override string getFormCaption()
            {
                return "ChartGroup ReadOnly Collection Editor";
            }

            /// <summary>
            /// With only two groups, index 0 is the only one that can move down, to index 1.
            /// </summary>
            protected override void DoDown()
            {
				ChartGroup item = (ChartGroup)GetCurrentObject();
                if (item != null)
                {
                    int index = item.DrawingOrder;
                    if (index < 1)
                        item.DrawingOrder = index+1;
                }
            }

        }

		internal C1.Win.C1Chart.ChartGroups m_parent = null;
		// The groups as made: the first is drawn on AxisY, the second on AxisY2, whatever their drawing order.
		internal ArrayList m_byAxis;

		#region Insert/Remove Group
		public ChartGroupsCollection(C1.Win.C1Chart.ChartGroups parent)
		{
			initGroups(parent);
		}

		private void initGroups(C1.Win.C1Chart.ChartGroups parent)
		{
			m_parent = parent;
			// Always exactly two groups; Group0, Group1 and the Is3DPlot check on ChartGroups
			// depend on this count.
			InnerList.AddRange(new ChartGroup[] 
							{
								new ChartGroup(m_parent,"Group1"),
								new ChartGroup(m_parent,"Group2"),
							});
			InnerList.TrimToSize();
			m_byAxis = new ArrayList(InnerList);
		}

		#endregion



		#region Internal Properties
		internal ChartGroupsCollectionForSerialization serialGroups()
		{
			return new ChartGroupsCollectionForSerialization(this);
		}

		#endregion

		#region Public Properties
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets the specified ChartGroup by numeric index")]
        public ChartGroup this[int index]
		{
			get { return (ChartGroup)InnerList[index]; }
		}

		#endregion

		#region MoveUp/MoveDown

		internal int _getDrawingOrder(object obj)
		{
			return InnerList.IndexOf(obj);
		}

		/// <summary>
		/// Clamps the target into 0..Count-1, e.g. 5 with two groups becomes 1, and -3 becomes 0.
		/// </summary>
		internal void _setDrawingOrder(object obj, int index)
		{
			if (index < 0) index = 0;
			else if (index >= Count) index = Count - 1;

			object tmp = obj;
			// Removing first then inserting at the clamped index keeps Count unchanged; an object
			// not in the list would be added, growing the collection.
			InnerList.Remove(obj);
			InnerList.Insert(index, tmp);
			tmp = null;
			// Order decides which group is drawn over the other (each keeps its Y axis, m_byAxis),
			// so the chart is repainted after every move.
			m_parent.NotifyChanges();
		}
		#endregion
	}
	#endregion
}
