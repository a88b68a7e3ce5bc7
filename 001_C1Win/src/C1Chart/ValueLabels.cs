using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Xml.Serialization;
using C1.Win.C1Chart.Designer;

namespace C1.Win.C1Chart
{
	#region ValueLabel
	/// <summary>
	/// Simple class which defines a value and associated text to be used to label a value axis.
	/// </summary>
	/// <remarks>
	/// This class allows definition of the text to be used to display specific values along an axis. If the value for an axis
	/// label matches the value of an item on the axis, the text associated with that value label will be displayed as the text
	/// of an axis label.
	/// </remarks>
	public class ValueLabel
	{
		string	m_text	= null;
		double	m_value	= 0.0;
		internal iNotifyChanges m_owner = null;

		/// <summary>
		/// Creates a default instance of ValueLabel.
		/// </summary>
		/// <remarks>
		/// The new ValueLabel will not have an owner and therefore any changes made to the label will not cause a 
		/// chart update.
		/// </remarks>
		public ValueLabel() : base()
		{
		}

		/// <summary>
		/// Creates an instance of ValueLabel and assigns an owner which implements iNotifyChanges.
		/// </summary>
		/// <param name="owner">The owner of the ValueLabel.</param>
		/// <remarks>
		/// The new ValueLabel will have an owner and therefore any changes made to the label will result in a 
		/// chart update.
		/// </remarks>
		internal ValueLabel( iNotifyChanges owner ) : base()
		{
			m_owner = owner;
		}

		/// <summary>
		/// Notify's the ValueLabel's owner of changes.
		/// </summary>
		public void NotifyChanges()
		{
			if (m_owner != null)
			{
				m_owner.NotifyChanges();
			}
		}

		internal	void	setOwner( iNotifyChanges owner )
		{
			m_owner = owner;
		}

		internal	double	doubleVal { get { return m_value; } }

		/// <summary>
		/// Infinity and NaN never match, and any other value must be exactly equal. No tolerance is
		/// applied.
		/// </summary>
		internal	bool	isEqual( double testval )
		{
			if (double.IsInfinity(testval) || double.IsNaN(testval))
			{
				return false;
			}
			return m_value.Equals(testval);
		}

		/// <summary>
		/// Gets or sets the text associated with the ValueLabel.
		/// </summary>
		[DefaultValue(""),XmlAttribute()]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Category("Label Text")]
		[Description("Get or sets the text of this ValueLabel")]
		public string Text
		{
			get
			{
				return m_text;
			}
			set
			{
				m_text = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the value associated with the ValueLabel.
		/// </summary>
		[DefaultValue(0.0),XmlAttribute()] 
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public double Value
		{
			get
			{
				return m_value;
			}
			set
			{
				m_value = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the value associated with the ValueLabel using a numeric value
		/// </summary>
		[XmlAttribute()] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[Category("Value Options")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Get or sets the VALUE of this ValueLabel by specifying a numeric value")]
		public double NumericValue
		{
			get
			{
				return m_value;
			}
			set
			{
				m_value = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the value associated with the ValueLabel using a DateTime.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Category("Value Options")]
		[Description("Get or sets the VALUE of this ValueLabel by specifying a DateTime")]
		public DateTime DateTimeValue
		{
			get
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(m_value);
				return cdc.DateVal;
			}
			// Unlike the other value setters, this one does not call NotifyChanges, so the owner
			// is not told of the change.
			set
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(value);
				m_value = cdc.DoubleVal;
			}
		}

		/// <summary>
		/// Returns a human-readable string describing the ValueLabel.  Used by typeconverter.
		/// </summary>
		/// <returns>A string containing the value and text of the ValueLabel.</returns>
		public override string ToString()
		{			
			// The value comes first, followed by a comma and the text only when the text is not
			// empty. A label with empty text gives just the number.
			string s = m_value.ToString();
			if (m_text != null && m_text.Length > 0)
			{
				s += "," + m_text;
			}
			return s;
		}
	}
	#endregion

	#region ValueLabelCollection

	/// <summary>
	/// Collection of ValueLabel objects.
	/// </summary>
	/// <remarks>
	/// This object provides a number of methods used to add ValueLabel objects to the collection. Each ValueLabel
	/// represents a value and associated text to be used to label a value axis.
	/// </remarks>
	[Editor(typeof(ValueLabelsCollection.Editor),typeof(UITypeEditor))]
	public class ValueLabelsCollection : CollectionBase
	{
		private	iNotifyChanges	m_owner = null;
		/// <summary>
		/// This holds the label texts in the order built by the last call to getSortedDataValues.
		/// While it is null, getStringValue reads the collection in its stored order.
		/// </summary>
		private string[]		m_labs	= null;
		/// <summary>
		/// Creates a default instance of ValueLabelCollection.
		/// </summary>
		public ValueLabelsCollection() : base()
		{
		}

		/// <summary>
		/// Creates an instance of ValueLabelCollection and assigns an owner which is used to notify changes.
		/// </summary>
		/// <param name="owner">The iNotifyChanges owner of the collection.</param>
		public ValueLabelsCollection( iNotifyChanges owner) : base()
		{
			m_owner = owner;
		}

		#region CollectionBase overrides
		/// <summary>
		/// Notifies the ValueLabelCollection's owner of any changes that have occurred.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (m_owner != null)
			{
				m_owner.NotifyChanges();
			}
		}

		#endregion

		/// <summary>
		/// This copies only the value and the text into new labels, which take this collection's
		/// owner. The labels from the other collection are not shared.
		/// </summary>
		internal void fromOther( ValueLabelsCollection other )
		{
			if (other != null)
			{
				foreach (ValueLabel vl in other)
				{
					Add(vl.doubleVal, vl.Text);
				}
			}
		}

		

		#region internal Methods
		/// <summary>
		/// Returns the label values sorted and in order, with duplicates removed and only those
		/// between fmin and fmax inclusive. The matching texts are kept in m_labs. It returns null,
		/// and clears m_labs, when no value falls in the range.
		/// </summary>
		internal	double[]	getSortedDataValues( double fmin, double fmax )
		{
			int i;
			int cnt = this.Count;
			double[] vals	= (double[])Array.CreateInstance(typeof(double),cnt);
			string[] texts	= (string[])Array.CreateInstance(typeof(string),cnt);
			// get labels.
			i = 0;
			for (;i<cnt;i++)
			{
				ValueLabel vl = this[i];
				vals[i]		= vl.doubleVal;
				texts[i]	= vl.Text; 
			}

			// sort the list.
			Array.Sort(vals,texts);

			// trim it to just min/max using fmin and fmax
			//1. First weed out duplicates.
			int	duplicates = 0;
			i = 1;
			// This counts the entries to drop, namely repeats and out-of-range values. For
			// example, with 1, 1, 5, 9 and a range of 2 to 8, entries 1, 1 and 9 count as
			// dropped, so the new arrays hold one slot for 5.
			if (cnt > 0 && (vals[0] < fmin || vals[0] > fmax))
				++duplicates;
			for (;i<cnt;i++)
			{
				if (vals[i] == vals[i-1] || vals[i] < fmin || vals[i] > fmax)
				{
					++duplicates;
				}
			}
			if (duplicates > 0 )
			{

				// From here on the variable holds the number of entries kept, not the number
				// dropped.
				duplicates = cnt - duplicates;
				double[] n_vals  = (double[])Array.CreateInstance(typeof(double),duplicates);
				string[] n_texts = (string[])Array.CreateInstance(typeof(string),duplicates);
				int j = 0;
				// Skips past the values below fmin. Since the list is sorted, the first value not
				// skipped is the smallest one in range.
				for(;j<cnt && vals[j] < fmin; j++);
				if (j >= cnt || vals[j] > fmax)
				{
					m_labs = null;
					return null;
				}
				n_vals[0] = vals[j];
				n_texts[0] = texts[j];
				i = j+1;
				j = 0;
				for (;i<cnt;i++)
				{
					if (vals[i]>fmax)
					{
						break;
					}
					// Compares against the last value kept, so equal values that now sit next to
					// each other after sorting are written only once.
					if (vals[i] != n_vals[j])
					{
						++j;
						n_vals[j] = vals[i];
						n_texts[j] = texts[i];
					}
				}
				vals = n_vals;
				texts = n_texts;			
			}
			m_labs = texts;

			// return the sorted values; the matching strings are kept for getSortedStrings.
			return vals;
		}

		internal string[] getSortedStrings( )
		{
			// return list of text for labels that we sorted as a result of the data and min/max
			return m_labs;
		}

		/// <summary>
		/// Once getSortedDataValues has run, the index refers to the sorted and trimmed list rather
		/// than to the collection. An index past the end gives an empty string.
		/// </summary>
		internal	string	getStringValue(int index)
		{
			if (m_labs == null)
			{
				// this hasn't been properly initialized for a bound chart so just return normal values.
				if (index < 0 || index >= Count)
				{
					return "";
				}
				return this[index].Text;
			}

			// just return string from list built in getSortedDataValues
			// since these values are valid between the min/max.
			if (index >= m_labs.Length)
			{
				return "";
			}
			return m_labs[index];
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets the number of ValueLabel objects in the collection.
		/// </summary>
		[Description("Gets the number of ValueLabels in the collection")]
		public int Count
		{
			get 
			{
				return List.Count;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Adds a new ValueLabel object to the collection, which must be filled in on return from this Method.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Adds a new value label and returns the value label object")]
		public ValueLabel AddNewLabel()
		{
			ValueLabel val = new ValueLabel(m_owner);
			List.Add(val);
			return val;
		}

		/// <summary>
		/// Gets a ValueLabel by index.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Gets the specified value label by index")]
		public ValueLabel this[int index]
		{
			get
			{
				return ((ValueLabel)List[index]);
			}
		}

		/// <summary>
		/// Locates the first ValueLabel with a matching numeric value.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Gets the specified value label with the matching numeric value")]
		public		ValueLabel	this[double dval]
		{
			get
			{
				if (double.IsInfinity(dval) || double.IsNaN(dval))
				{
					return null;
				}
				int cnt = List.Count;
				int i = 0;
				for (;i<cnt;i++)
				{
					ValueLabel l = (ValueLabel)List[i];
					double d2	 = l.doubleVal;
					// Labels whose value is infinite or NaN are never matched, and the first exact
					// match wins.
					if (!double.IsInfinity(d2) && !double.IsNaN(d2) && d2.Equals(dval))
					{
						return l;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// Locates the first ValueLabel with a matching DateTime value.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Gets the specified value label with the matching DateTime value")]
		public		ValueLabel	this[System.DateTime dval]
		{
			get
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(dval);
				return this[cdc.DoubleVal];
			}
		}
		
		/// <summary>
		/// Locates the first ValueLabel with matching text.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Gets the specified value label with the matching text")]
		public		ValueLabel	this[string text]
		{
			get
			{
				int cnt = List.Count;
				int i = 0;
				for (;i<cnt;i++)
				{
					ValueLabel l = (ValueLabel)List[i];
					if (l.Text != null && l.Text.Equals(text))
					{
						return l;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// Adds a new ValueLabel to the collection and sets the owner of the ValueLabel to the owner of the collection.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		[Description("Adds the specified value label and returns the index")]
		public int Add(ValueLabel label)
		{
			return List.Add(label);
		}
		
		/// <summary>
		/// Adds a new ValueLabel with the specified value and text to the collection, the index of the new ValueLabel is returned.
		/// <seealso cref="ValueLabel"/>
		/// </summary>
		/// <param name="val">Value to be used to create a new ValueLabel, the type will be dependant on the array of values being converted.</param>
		/// <param name="text">Text to be used to create a new ValueLabel</param>
		/// <returns>The index of the newly created value label.</returns>
		[Description("Adds a new value label with the specified value and text and returns the index")]
		public			int			Add(object val, string text)
		{
			ValueLabel	lab = new ValueLabel(m_owner);
			if (val is double)
			{
				lab.Value = (double)val;
			}
			else
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(val);
				lab.Value = cdc.DoubleVal;
			}
			lab.Text = text;
			return List.Add(lab);
		}

		/// <summary>
		/// Items that are not a ValueLabel are neither passed to the base nor cause a notification.
		/// A label that already has an owner keeps it.
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			if (value is ValueLabel)
			{
				ValueLabel	c = (ValueLabel)value;
				if (c.m_owner == null)
				{
					c.m_owner = m_owner;
				}

				base.OnInsert (index, value);
				NotifyChanges();
			}
		}

		/// <summary>
		/// The new label always takes this collection's owner, and the label being replaced is
		/// detached so it no longer notifies this chart.
		/// </summary>
		protected override void OnSet(int index, object oldValue, object newValue)
		{
			if (newValue is ValueLabel)
			{
				ValueLabel c= (ValueLabel)newValue;
				c.m_owner = m_owner;
			}
			if (oldValue is ValueLabel)
			{
				ValueLabel c= (ValueLabel)oldValue;
				c.m_owner = null;
			}
			base.OnSet (index, oldValue, newValue);
			NotifyChanges();
		}
		#endregion

		#region ValueLabel Collection Editor
		/// <summary>
		/// Collection editor for the ValueLabelsCollection.
		/// </summary>
		public class Editor : C1CollectionEditor
		{
			/// <summary>
			/// Creates a new instance of Editor given a type.
			/// </summary>
			/// <param name="type">Type of the object to edit with Editor.</param>
			public Editor(Type type) : base(type)
			{
			}

			/// <summary>
			/// Overrides DestroyInstance to Notify changes to ValueLabel instance.
			/// </summary>
			/// <param name="inst">ValueLabel to destroy.</param>
			protected override void DestroyInstance(Object inst)
			{
				// Tells the owner of the destroyed label, which is still attached at this point,
				// so the chart redraws without it.
				base.DestroyInstance(inst);
				ValueLabel vl = (ValueLabel)inst;
				vl.NotifyChanges();
			}
		}

		#endregion
	}
	#endregion
}
