/*
 * Presents one indexed slot (X, Y, Y1, Y2, Y3 or point data) of the parent series' ChartPointData
 * as an array of typed values, while keeping no values of its own. Reads fetch the stored doubles
 * and convert them to the slot's external type through C1ChartDataConverter. Writes convert
 * incoming objects to doubles, store them, and then call the parent's NotifyChanges. The
 * point-data slot works on PointF values and pairs the X and Y arrays. Unless a type has been set
 * explicitly, the external type follows the type of the data last written.
 */
namespace C1.Win.C1Chart
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Diagnostics;
	using System.Windows.Forms;
	using System.Drawing.Design;
	using System.Drawing.Drawing2D;
	using System.Drawing.Imaging;
	using ArrayIndexEnum = C1.Win.C1Chart.ChartPointData._arrayIndexEnum;

	/// <summary>
	/// The ChartDataArray provides a variety of convenient methods to get and set
	/// one-dimensional (indexed) data.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	[System.ComponentModel.Editor(typeof(C1.Win.C1Chart.Designer.Chart2dDataTypeEditor), typeof(UITypeEditor))]
	public class ChartDataArray
	{
		/// <summary>
		/// Every data, length and type lookup goes through this series' m_cpdata. With the
		/// parameterless constructor this stays null, so any member that dereferences it throws
		/// NullReferenceException.
		/// </summary>
		internal ChartDataSeries	m_parent			= null;

		/// <summary>
		/// Once this is true, writes stop replacing the stored external type with the type of the
		/// written value.
		/// </summary>
		internal bool				m_explicitDataType	= false;
		/// <summary>
		/// Selects which slot of the parent's point data this instance reads and writes; all
		/// instances of a series share the same m_cpdata.
		/// </summary>
		internal ArrayIndexEnum		m_arrayIndex		= ArrayIndexEnum.X;

		internal ChartDataArray()
		{
			m_parent			= null;
		}

		internal ChartDataArray(ChartDataSeries parent, ArrayIndexEnum arrayIndex)
		{
			m_parent			= parent;
			m_arrayIndex		= arrayIndex;

			// Point data always reports PointF, so it is marked explicit up front and the indexer
			// and CopyDataIn never infer a type for it.
			if (this._isPointData)
			{
				m_explicitDataType	= true;
			}
		}

		private float dtof(double d)
		{
			return C1ChartDataConverter._toFloat(d, true, false);
		}

		private double ftod(float f)
		{
			return C1ChartDataConverter._fromFloat(f, true, false);
		}

		private string _captionString()
		{
			return m_arrayIndex.ToString() + " data elements";
		}

		private bool _isPointData
		{
			get
			{
				return (m_arrayIndex == ArrayIndexEnum.PointData);
			}
		}

		/// <summary>
		/// The external type is stored per slot inside the parent's m_cpdata, not in this object.
		/// </summary>
		private System.Type _type
		{
			get
			{
				return m_parent.m_cpdata._getIndexedDataType(m_arrayIndex);
			}

			set
			{
				m_parent.m_cpdata._setIndexedDataType(m_arrayIndex, value);
			}
		}

		/// <summary>
		///	Gets or sets the external datatype
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[System.ComponentModel.Editor(typeof(DataTypeEditor), typeof(UITypeEditor))]
		[Description("Gets or sets the external datatype")]
		public System.Type DataType
		{
			// For point data the stored type is ignored, and PointF is reported.
			get
			{
				// special case for point data
				if (this._isPointData)
				{
					return typeof(System.Drawing.PointF);
				}
				else
				{
					System.Type type = this._type;
				}

				return this._type;
			}

			set
			{
				// Assigning DataType on the point-data array is silently ignored and does not set
				// the explicit flag.
				if (!this._isPointData)
				{
					this._type			= value;
					m_explicitDataType	= true;
				}
			}
		}
        /// <summary>
        ///	Gets or sets the number of elements of the ChartDataArray
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Gets or sets the number of elements of the ChartDataArray")]
        public int Length
        {
            // Point data has no length of its own, so it reports the X array's length.
            get
            {
                ArrayIndexEnum ind = m_arrayIndex;

                // special case for point data; X takes precedence
                if (this._isPointData)
                {
                    ind = ArrayIndexEnum.X;
                }

                return m_parent.m_cpdata._getIndexedArrayLength(ind);
            }

            set
            {
                // special case for point data; X and Y get original array
                if (this._isPointData)
                {
                    // Resizing point data resizes both X and Y so the pairs stay aligned; for
                    // example, setting Length to 5 sets both to 5, and the getter then reads X and
                    // returns 5.
                    m_parent.m_cpdata._setIndexedArrayLength(ArrayIndexEnum.X, value);
                    m_parent.m_cpdata._setIndexedArrayLength(ArrayIndexEnum.Y, value);
                }
                else
                {
                    m_parent.m_cpdata._setIndexedArrayLength(m_arrayIndex, value);
                }

                // Raises the series change event, which also forwards to the parent ChartData when
                // there is one.
                m_parent.NotifyChanges();
            }
        }

        /// <summary>
        /// Gets the current 'hole value' of the ChartData
        /// </summary>
        public object Hole
        {
            // Returns the parent ChartData's hole value in this slot's element type: a float for
            // point data, the double unchanged for double, and otherwise a converter conversion.
            get
            {
                // special case for point data
                if (this._isPointData)
                {
                    return dtof(m_parent._parent.Hole);
                }
				if (_type.Equals(typeof(double)))
					return m_parent._parent.Hole;

                C1ChartDataConverter cvt = new C1ChartDataConverter(m_parent._parent.Hole);

                return cvt.toObject(this._type);
            }
        }

        /// <summary>
        /// Converts the value to a double and defers to the series, which counts NaN, infinities
        /// and the parent's hole value as holes.
        /// </summary>
        public bool IsHole(object value)
        {
            C1ChartDataConverter cvt = new C1ChartDataConverter(value);

            return m_parent.IsHole(cvt.DoubleVal);
        }

        /// <summary>
        /// The bounds are checked against the series point count, not this slot's own length.
        /// </summary>
        internal double GetElementAsDouble(int index)
        {
            if ((index < 0) || (index >= m_parent.Length))
                throw new System.ArgumentOutOfRangeException();

            // pointdata is special case
            if (this._isPointData)
                throw new System.ArgumentException("Point data does not return double");

            double o = 0.0;
            m_parent.m_cpdata.getArrayElementValue(m_arrayIndex, index, ref o);

            return o;
		}

        /// <summary>
        ///	Get or sets the specified element of the ChartDataArray
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Description("Get or sets the specified element of the ChartDataArray")]
        public object this[int index]
        {
            get
            {
                // Values are stored as doubles and converted to the external type on each read, so
                // the returned object is a fresh conversion.
                if ((index < 0) || (index >= m_parent.Length))
                    throw new System.ArgumentOutOfRangeException();

                // pointdata is special case
                if (this._isPointData)
                {
                    return m_parent.m_cpdata.getPoint(index).ToPointF();
                }

                double d = 0;
                m_parent.m_cpdata.getArrayElementValue(m_arrayIndex, index, ref d);

                C1ChartDataConverter cvt = new C1ChartDataConverter(d);
                return cvt.toObject(this._type);
            }

            set
            {
                if ((index < 0) || (index >= m_parent.Length))
                    throw new System.ArgumentOutOfRangeException();
                // Whole arrays are rejected here; CopyDataIn is the array path.
                if (value is Array)
                    throw new ArgumentException("Array types are not valid in this case");

                if (this._isPointData)
                {
                    if (!(value is PointF))
                        throw new ArgumentException("PointF required");

                    // The PointF is widened to PointD before it is stored.
                    PointD pd = new PointD((PointF)value);
                    m_parent.m_cpdata.setPoint(pd, index);
                }
                else
                {
                    C1ChartDataConverter cvt = new C1ChartDataConverter(0.0);
                    cvt.fromObject(value);
                    double d = cvt.DoubleVal;

                    // if no explicit type has been set, use the type of the data provided
                    if (!m_explicitDataType)
                        this._type = value.GetType();

                    // While the type is not explicit, it follows each write: writing 3 and then
                    // 2.5 leaves the slot typed as double.
                    m_parent.m_cpdata.setArrayElementValue(m_arrayIndex, index, d);
                }

                m_parent.NotifyChanges();
            }
        }

        /// <summary>
        ///	Copies data from an appropriate array to the ChartDataArray
        /// </summary>
        [Description("Copies data from an appropriate array to the ChartDataArray")]
        public bool CopyDataIn(object o)
        {
            // Null is accepted and clears the slot; any other non-array value throws.
            if ((!(o is System.Array)) && (o != null))
            {
                throw new System.ArgumentException("An array is required");
            }

            // pointdata is a special case
            if (this._isPointData)
            {
                PointF[] pa = null;
                if (o != null)
                {
                    if (!(o is PointF[]))
                    {
                        throw new System.ArgumentException("PointF array required");
                    }

                    pa = (PointF[])o;
                }

                // A null array is passed through as well, so point data is cleared the same way.
                m_parent.m_cpdata.setPointFData(pa);
            }
            else
            {
                if (o != null)
                {
                    // if no explicit type has been set, use the type of the data provided
                    C1ChartDataConverter cvt = new C1ChartDataConverter(o);
                    // The whole source array is converted to double[]. When the type is not
                    // explicit, its element type becomes the external type, so an int[] gives int.
                    m_parent.m_cpdata._setIndexedArray(m_arrayIndex, cvt.DoubleValArray);

                    if (!m_explicitDataType)
                        this._type = o.GetType().GetElementType();

                }
                else
                {
                    m_parent.m_cpdata._setIndexedArray(m_arrayIndex, null);
				}
			}

			m_parent.NotifyChanges();

			// Returns true whenever it completes; bad input throws instead of returning false.
			return true;
		}

		/// <summary>
		///	Gets a copy of the ChartDataArray
		/// </summary>
		[Description("Gets a copy of the ChartDataArray using the default data type")]
		public object CopyDataOut()
		{
			// if pointdata return the array
			if (this._isPointData)
			{
                return m_parent.m_cpdata.getPointFData();
            }

            // Returns null when the slot holds no array; otherwise it converts to the slot's
            // stored external type.
            double[] da = m_parent.m_cpdata._getIndexedArray(m_arrayIndex);
            object o = null;

            if (da != null)
            {
                C1ChartDataConverter cvt = new C1ChartDataConverter(da);
                o = cvt.toObject(this._type);
            }

			// return external datatype
			return o;
		}

		/// <summary>
		///	Gets a copy of the ChartDataArray of the specified type
		/// </summary>
		[Description("Gets a copy of the ChartDataArray using the specified data type")]
		public object CopyDataOut(System.Type t)
		{
            // if pointdata return the array
            if (this._isPointData)
            {
                // PointF and PointF[] are both accepted, and both return the same PointF array.
                if (!((t.Equals(typeof(PointF))) || (t.Equals(typeof(PointF[])))))
                {
                    throw new System.ArgumentException("PointF or PointF array type required");
                }

                return m_parent.m_cpdata.getPointFData();
            }

            double[] da = m_parent.m_cpdata._getIndexedArray(m_arrayIndex);
            object o = null;

            if (da != null)
            {
                C1ChartDataConverter cvt = new C1ChartDataConverter(da);
                // Converts to the requested type t instead of the stored external type.
                o = cvt.toObject(t);
            }

            // return external datatype
            return o;
		}

		/// <summary>
		/// Stores PointD data directly, with no type conversion and without calling NotifyChanges.
		/// </summary>
		internal bool CopyDataInPD(PointD[] pd)
		{
			m_parent.m_cpdata.setPointDData(pd);

			return true;
		}

		internal PointD[] CopyDataOutPD()
		{
			// get raw data
			PointD[] pd = m_parent.m_cpdata.getPointDData();

			// return copied data
			return pd;
		}

		//-----------------------------------------------------------------
		// Trace dump
		//-----------------------------------------------------------------
		public override string ToString()
		{
			// Strips the namespace, so System.Double becomes Double and the result reads, for
			// example, Length=10;Type=Double.
			string s = this.DataType.ToString();
			int lastDot = s.LastIndexOf('.');
			if (lastDot >= 0)
				s = s.Substring(lastDot+1);

			return "Length=" + this.Length.ToString() +
				";Type=" + s;
		}
	}
}
