namespace C1.Win.C1Chart
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using C1.Win.C1ChartForms;

    /// <summary>
    /// A collection used to hold ChartDataSeries objects
    /// </summary>
    [System.ComponentModel.Editor(typeof(ChartDataSeriesCollection.Editor), typeof(System.Drawing.Design.UITypeEditor))]
    public class ChartDataSeriesCollection : System.Collections.CollectionBase
    {
        internal ChartData m_parent = null;

        // initialization
        public ChartDataSeriesCollection()
        {
            m_parent = null;
        }

        public ChartDataSeriesCollection(ChartData parent)
        {
            m_parent = parent;
        }

        internal ChartData _parent
        {
            get
            {
                return m_parent;
            }

            set
            {
                m_parent = value;
            }
        }

		internal void NotifyChanges()
		{
			if (m_parent != null)
				m_parent.NotifyChanges();
		}

        /// <summary>
        /// Gets the specified ChartDataSeries from the collection
        /// </summary>
        [Description("Gets the specified ChartDataSeries from the collection by numeric index")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public ChartDataSeries this[int index]
        {
            get
            {
                return (ChartDataSeries)InnerList[index];
            }
        }

		//--------------------------------------------
		// helper stuff
		//--------------------------------------------
		internal static int getEnumModulo(System.Type type, int seed, int len)
		{
			// Slot 0 of the enum is left out of the cycle: with len 16 the seed gives values 1
			// through 15, so seed 15 gives 1.
			// we exclude None = 0 from the cycle
			return (seed % (len - 1)) + 1;
		}

		internal static Color getColorByIndex(int index)
		{
			Color c = Color.Black;
			// The index picks a public Color property by reflection order, offset by 16 and
			// wrapped over 140 entries, so index 0 gives property 17.
			index = ((index + 16) % 140) + 1;
			c = (Color)c.GetType().GetProperties()[index].GetValue(null, null);

			return c;
		}
		//--------------------------------------------

        /// <summary>
        /// Removes the specified ChartDataSeries from the collection
        /// </summary>
        [Description("Removes the specified ChartDataSeries from the collection")]
        public void Remove(ChartDataSeries s)
        {
            InnerList.Remove(s);
            NotifyChanges();
        }

        /// <summary>
        /// Clears all the ChartDataSeries from the collection
        /// </summary>
        [Description("Removes all of the existing ChartDataSeries from the collection")]
        public void RemoveAll()
        {
            InnerList.RemoveRange(0, Count);
            NotifyChanges();
        }

       private void _initSeries(ChartDataSeries s)
        {
			// A new unique number is drawn on every call, even when label, shape and colours are
			// all set already.
			int unq = m_parent.unique();
			if (s._parent == null)
				s._parent = m_parent;

			if (s.Label.Length == 0)
				s.Label = "series " + unq.ToString();

			if (!s.SymbolStyle.m_shapeModified)
			{
				s.SymbolStyle.Shape = (SymbolShapeEnum)getEnumModulo(s.SymbolStyle.Shape.GetType(), unq, 16);
				s.SymbolStyle.m_shapeModified = true;
			}

			// Colours that clash with the plot area or legend background are skipped by drawing
			// new unique numbers until neither unmodified colour matches.
			if (!((s.LineStyle.m_colorModified) && (s.SymbolStyle.m_colorModified)))
			{
				Color cbg = this._parent._chart._chartarea._plotarea.Style.BackColor;
				Color clb = this._parent._chart.m_legend.Style.BackColor;
				while (!((s.LineStyle.m_colorModified) && (s.SymbolStyle.m_colorModified)))
				{
					if (!s.LineStyle.m_colorModified)
						s.LineStyle.Color = getColorByIndex(unq+7);
					if (!s.SymbolStyle.m_colorModified)
						s.SymbolStyle.Color = getColorByIndex(unq);

					if (((!s.LineStyle.m_colorModified) && ((s.LineStyle.Color.Equals(cbg)) || (s.LineStyle.Color.Equals(clb)))) ||
						((!s.SymbolStyle.m_colorModified) && ((s.SymbolStyle.Color.Equals(cbg)) || (s.SymbolStyle.Color.Equals(clb)))))
					{
						unq = m_parent.unique();
					}
					else
					{
						// Both flags are set together, marking auto-picked colours as final, so
						// later calls keep them.
						s.LineStyle.m_colorModified = true;
						s.SymbolStyle.m_colorModified = true;
					}
				}
			}
		}

        /// <summary>
        /// Adds the specified ChartDataSeries to the collection
        /// </summary>
        [Description("Adds the specified ChartDataSeries to the collection")]
        public int Add(ChartDataSeries Series)
        {
            // Add and Insert initialise the series here, and OnInsert does it again when the item
            // is stored, so each insertion draws more unique numbers.
            this._initSeries(Series);
            return InnerList.Add(Series);
        }

        /// <summary>
        /// Inserts the specified ChartDataSeries in the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which to insert the ChartDataSeries</param>
        /// <param name="Series">The ChartDataSeries to insert</param>
        [Description("Inserts the specified ChartDataSeries in the collection at the specified index.")]
        public void Insert(int index, ChartDataSeries Series)
        {
            this._initSeries(Series);
            InnerList.Insert(index, Series);
        }

        /// <summary>
        /// Creates a new ChartDataSeries and appends it to the collection.  The new ChartDataSeries is returned.
        /// </summary>
        [Description("Creates a new ChartDataSeries and appends it to the collection.  The new ChartDataSeries is returned.")]
        public ChartDataSeries AddNewSeries()
        {
            ChartDataSeries s = new ChartDataSeries();
            this.Add(s);
            return s;
        }

        /// <summary>
        /// Creates a new ChartDataSeries and inserts it into the collection at the specified index.  The new ChartDataSeries is returned.
        /// </summary>
        /// <param name="index">The zero-based index at which to insert the new ChartDataSeries.</param>
        [Description("Creates a new ChartDataSeries and inserts it into the collection at the specified index.  The new ChartDataSeries is returned.")]
        public ChartDataSeries InsertNewSeries(int index)
        {
            ChartDataSeries s = new ChartDataSeries();
            Insert(index, s);
            return s;
        }

        protected override void OnInsert(int index, object value)
        {
            this._initSeries((ChartDataSeries)value);
            base.OnInsert(index, value);
        }

        internal string[] getLabels()
        {
            int t = this.Count;
            string[] l = (string[])(Array.CreateInstance(typeof(string), t));
            for (int i = 0; i < t; i++)
            {
                l[i] = this[i].Label;
            }

            return l;
        }

        public class Editor : C1.Win.C1Chart.Designer.C1CollectionEditor
        {
            public Editor(Type type)
                : base(type)
            {
            }

            protected override void OnEditObjectChanged(object value)
            {
                // Any edit made in the collection editor notifies the owning ChartData so the
                // chart refreshes.
                if ((value != null) && (value is ChartDataSeriesCollection))
                {
                    ChartDataSeriesCollection s = (ChartDataSeriesCollection)value;

                    s.NotifyChanges();
                }
            }
        }
    }

	//---------------------------------------------------------------

	/// <summary>
	/// Base class for all events args classes for the Data object model within C1Chart
	/// </summary>
	public class ChartDataEventArgs : System.EventArgs
	{
		/// <summary>
		/// Create a new instance of a ChartDataEventArgs
		/// </summary>
		public ChartDataEventArgs()
		{

		}
	}
}
