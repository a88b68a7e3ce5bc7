using System;
using System.ComponentModel;
using C1.Win.C1ChartBase;
using System.Windows.Forms;
 
namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides conversion from double to a set of scalar value types supported by chart.
	/// </summary>
	public class C1ChartDataConverter
	{
		#region Conversion functions.

        /// <summary>
        /// Widening float to double is exact, so check only maps infinities and NaN to their double
        /// forms. except is never used, and this call never throws.
        /// </summary>
        internal static double _fromFloat(float f, bool check, bool except)
        {
            double d;
            if (check)
            {
                if (Single.IsInfinity(f))
                {
                    if (Single.IsNegativeInfinity(f))
                    {
                        d = Double.NegativeInfinity;
                    }
                    else
                    {
                        d = Double.PositiveInfinity;
                    }
                }
                else if (Single.IsNaN(f))
                {
                    d = Double.NaN;
                }
                else
                {
                    d = (double) f;
                }
            }
            else
            {
                d = (double) f;
            }
            return d;
        }

        /// <summary>
        /// Doubles beyond the float range become the matching float infinity, or throw when except
        /// is set. For example 1e39 gives +Infinity. Nonzero magnitudes below Single.Epsilon are
        /// flushed to 0, so 1e-50 gives 0f.
        /// </summary>
        internal static float _toFloat(double d, bool check, bool except)
        {
            float f;
            
            if (check)
            {
                if (d > Single.MaxValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Double value > Single.PositiveInfinity",d);
                    }
                    else
                    {
                        f = Single.PositiveInfinity;
                    }
                }
                else if (d < Single.MinValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Double value < Single.NegativeInfinity",d);
                    }
                    else
                    {
                        f = Single.NegativeInfinity;
                    }
                }
                else if (d > 0.0 && d < Single.Epsilon)
                {
                    f = 0.0f;
                }
                else if (d < 0.0 && d > -Single.Epsilon)
                {
                    f = 0.0f;
                }
                else
                {
                    f = (float) d;
                }
            }
            else
            {
                f = (float) d;
            }

            return f;
		}


        /// <summary>
        /// In checked mode the value is rounded with Math.Round, which rounds halves to even (2.5
        /// gives 2, 3.5 gives 4) and then saturates at the Int32 limits. In unchecked mode the cast
        /// truncates toward zero, so 2.7 gives 2 and -2.7 gives -2.
        /// </summary>
        internal static int _toInt32(double d, bool check, bool except)
        {
            int rc = 0;
            if (check)
            {
                if (Double.IsInfinity(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Infinite value encountered", d);
                    }
                    else
                    {
                        if (Double.IsNegativeInfinity(d))
                        {
                            rc = Int32.MinValue;
                        }
                        else
                        {
                            rc = Int32.MaxValue;
                        }
                    }
                }
                else if (Double.IsNaN(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Undefined value encountered", d);
                    }
                    else
                    {
                        rc = 0;
                    }
                }

                // Rounding happens before the range test. A value such as 2147483647.4 therefore
                // still fits, while 2147483647.6 saturates or throws.
                double xd = Double.IsNaN(d) ? 0 : Math.Round(d);
                if (xd > Int32.MaxValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Largest Int32 value exceeded",xd);
                    }
                    else
                    {
                        rc = Int32.MaxValue;
                    }
                }
                else if (xd < Int32.MinValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Smallest Int32 value exceeded",xd);
                    }
                    else
                    {
                        rc = Int32.MinValue;
                    }
                }
                else
                {
                    rc = (int) xd;
                }
            }
            else
            {
                // Unchecked mode does no range test. Results for out-of-range, infinite or NaN
                // input are whatever the runtime cast yields.
                rc = (int) d;
            }
            return rc;
        }

        /// <summary>
        /// Every Int32 is exactly representable as a double, so no check is needed.
        /// </summary>
        internal static double _fromInt32(int i, bool check, bool except)
        {
            return i;
        }

        /// <summary>
        /// Same rules as _toInt32, with Int64 limits. Checked mode rounds half to even; unchecked
        /// mode truncates.
        /// </summary>
        internal static long _toInt64(double d, bool check, bool except)
        {
            long rc = 0;
            if (check)
            {
                if (Double.IsInfinity(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Infinite value encountered",d);
                    }
                    else
                    {
                        if (Double.IsNegativeInfinity(d))
                        {
                            rc = Int64.MinValue;
                        }
                        else
                        {
                            rc = Int64.MaxValue;
                        }
                    }
                }
                else if (Double.IsNaN(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Undefined value encountered",d);
                    }
                    else
                    {
                        rc = 0;
                    }
                }

                double xd = Double.IsNaN(d) ? 0 : Math.Round(d);
                if (xd > (double) Int64.MaxValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Largest Int64 value exceeded",xd);
                    }
                    else
                    {
                        rc = Int64.MaxValue;
                    }
                }
                else if (xd < Int64.MinValue)
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Smallest Int64 value exceeded",xd);
                    }
                    else
                    {
                        rc = Int64.MinValue;
                    }
                }
                else
                {
                    rc = (long) xd;
                }
            }
            else
            {
                rc = (long) d;
            }
            return rc;
        }

        /// <summary>
        /// Int64 values above 2^53 in magnitude round to the nearest representable double.
        /// </summary>
        internal static double _fromInt64(long i, bool check, bool except)
        {
            return i;
        }
        
        /// <summary>
        /// Chart values for dates are OLE Automation dates, counted in days, converted through
        /// CFDateTime. Infinities, NaN and values outside the OA span of
        /// DateTime.MinValue..MaxValue saturate to those limits, or throw when except is set.
        /// </summary>
        internal static DateTime _toDateTime(double d, bool check, bool except)
        {
            DateTime rc = DateTime.MinValue;
            if (check)
            {
                if (Double.IsInfinity(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Infinite value encountered",d);
                    }
                    else
                    {
                        if (Double.IsNegativeInfinity(d))
                        {
                            rc = DateTime.MinValue;
                        }
                        else
                        {
                            rc = DateTime.MaxValue;
                        }
                    }
                }
                else if (Double.IsNaN(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Undefined value encountered",d);
                    }
                    else
                    {
                        // NaN has no date, so it reads as DateTime.MinValue.
                        rc = DateTime.MinValue;
                    }
                }
                else if (d > CFDateTime.ToOADate(DateTime.MaxValue))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Largest DateTime value exceeded",d);
                    }
                    else
                    {
                        rc = DateTime.MaxValue;
                    }
                }
                else if (d < CFDateTime.ToOADate(DateTime.MinValue))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Smallest DateTime value exceeded",d);
                    }
                    else
                    {
                        rc = DateTime.MinValue;
                    }
                }
                else
                {
                    rc = CFDateTime.FromOADate(d);
                }
            }
            else
            {
                // Unchecked mode passes the value straight to CFDateTime.FromOADate, with no range
                // test here.
                rc = CFDateTime.FromOADate(d);
            }
            return rc;
        }
        
        /// <summary>
        /// check and except are ignored; every DateTime has an OA-date double.
        /// </summary>
        internal static double _fromDateTime(DateTime dt, bool check, bool except)
        {
            return CFDateTime.ToOADate(dt);
		}
        
        internal static decimal _toDecimal(double d, bool check, bool except)
        {
            // new decimal(-1,-1,-1,sign,0) sets all 96 mantissa bits at scale 0. That gives
            // ±79228162514264337593543950335, which is decimal.MaxValue or decimal.MinValue. This
            // initial value is the lowest decimal.
            decimal rc = new decimal(-1,-1,-1,true,0) ; 
            if (check)
            {
                if (Double.IsInfinity(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Infinite value encountered",d);
                    }
                    else
                    {
                        if (Double.IsNegativeInfinity(d))
                        {
                            rc = new decimal(-1,-1,-1,true,0) ;
                        }
                        else
                        {
                            rc = new decimal(-1,-1,-1,false,0) ;
                        }
                    }
                }
                else if (Double.IsNaN(d))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Undefined value encountered",d);
                    }
                    else
                    {
                        // NaN has no decimal form, so it is reported as the lowest decimal.
                        rc = new decimal(-1,-1,-1,true,0) ;
                    }
                }
                else if (d > (double) new decimal(-1,-1,-1,false,0))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Largest decimal value exceeded",d);
                    }
                    else
                    {
                        rc = new decimal(-1,-1,-1,false,0) ;
                    }
                }
                else if (d < (double) new decimal(-1,-1,-1,true,0))
                {
                    if (except)
                    {
                        throw new C1ChartDataConverterException("Smallest decimal value exceeded",d);
                    }
                    else
                    {
                        rc = new decimal(-1,-1,-1,true,0);
                    }
                }
                else
                {
                    rc = new decimal(d);
                }
            }
            else
            {
                rc = new decimal(d);
            }
            return rc;
        }

        /// <summary>
        /// Decimal to double never overflows, but digits beyond double precision are lost.
        /// </summary>
        internal static double _fromDecimal(decimal dc, bool check, bool except)
        {
            return (double) dc;
        }

        #endregion //Conversion functions


        #region Members
        
        // set of value bucket.
        private double						m_value			= 0.0;
		/// <summary>
		/// A non-null m_valueArray puts the converter in array mode. toObject then returns arrays
		/// and ignores m_value.
		/// </summary>
		private double[]					m_valueArray	= null;

		// conversion attributes.
		private bool						m_checked		= true; 
		/// <summary>
		/// When false, out-of-range values saturate silently. When true, the conversion helpers
		/// throw C1ChartDataConverterException.
		/// </summary>
		private bool						m_throw			= false;


        // array size control.
        private int                         m_minCount      = -1;
        /// <summary>
        /// Padding value, converted through the same target-type conversion as the real data. With
        /// checked mode, Single.MaxValue stays finite as a float.
        /// </summary>
        private double                      m_default       = Single.MaxValue;
		#endregion //Members

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="C1ChartDataConverter"/> class, using
        /// the specified double.
		/// </summary>
		/// <param name="d">Double value</param>
		public C1ChartDataConverter(double d)
		{
			m_value = d;
		}
 
		/// <summary>
		/// defval only matters for array padding; a single value never uses it.
		/// </summary>
		public C1ChartDataConverter(double d, double defval)
		{
			m_value = d;
            m_default = defval;
        }


        public C1ChartDataConverter(double[] d)
		{
			// Goes through the setter so the caller's array is copied rather than shared.
			DoubleValArray = d;
		}

		public C1ChartDataConverter(double[] d, double defval)
		{
			DoubleValArray = d;
            m_default = defval;
        }

        /// <summary>
        /// minCount pads every array getter; the stored array keeps its original length.
        /// </summary>
        public C1ChartDataConverter(double[] d, int minCount)
        {
            DoubleValArray = d;
            m_minCount = minCount;
        }

        public C1ChartDataConverter(double[] f, int minCount, double defval)
        {
            DoubleValArray = f;
            m_minCount = minCount;
            m_default = defval;
        }


		/// <summary>
		/// The object must be exactly one of the supported scalar or array types. Otherwise
		/// ArgumentException is thrown.
		/// </summary>
		public C1ChartDataConverter(object o)
		{
			fromObject(o);
        }

		#endregion //Constructors

		#region Type dependent support methods

		internal bool Checked
		{
			get { return m_checked; }
			set { m_checked = value; }
		}
		
		internal bool ErrorException
		{
			get { return m_throw; }
			set { m_throw = value; }
		}
		
		/// <summary>
		/// An array type is reduced to its element type. Whether an array or a scalar comes back
		/// depends only on whether m_valueArray is set, not on t.
		/// </summary>
		internal object toObject(Type t)
		{
			object rc = null;
			if (t.IsArray)
			{
				t = t.GetElementType();
			}

			if (m_valueArray != null)
			{
				// we should be able to extract data from the m_valueArray data
				if (t.Equals(typeof(Single)))
				{
					rc = FloatValArray;
				}
				else if (t.Equals(typeof(Double)))
				{
					rc = DoubleValArray;
				}
				else if (t.Equals(typeof(DateTime)))
				{
					rc = DateValArray;
				}
				else if (t.Equals(typeof(Int32)))
				{
					rc = Int32ValArray;
				}
				else if (t.Equals(typeof(Int32)))
				{
					rc = IntValArray;
				}
				else if (t.Equals(typeof(Int64)))
				{
					rc = Int64ValArray;
				}
				else if (t.Equals(typeof(Decimal)))
				{
					rc = DecimalValArray;
				}
				else
				{
					throw new ArgumentException("Invalid data array type");
				}
			}
			else
			{
				// we are extracting data from the m_value bucket.
				if (t.Equals(typeof(Single)))
				{
					rc = FloatVal;
				}
				else if (t.Equals(typeof(Double)))
				{
					rc = DoubleVal;
				}
				else if (t.Equals(typeof(DateTime)))
				{
					rc = DateVal;
				}
				else if (t.Equals(typeof(Int32)))
				{
					rc = Int32Val;
				}
				else if (t.Equals(typeof(Int32)))
				{
					rc = IntVal;
				}
				else if (t.Equals(typeof(Int64)))
				{
					rc = Int64Val;
				}
				else if (t.Equals(typeof(Decimal)))
				{
					rc = DecimalVal;
				}
				else
				{
					throw new ArgumentException("Invalid data type");
				}
			}
			return rc;
		}
		
		/// <summary>
		/// Types are matched exactly, so derived or boxed-other types throw ArgumentException. A
		/// null argument fails at o.GetType() with NullReferenceException.
		/// </summary>
		internal void fromObject(object o)
		{
			if (o is System.Array)
			{
				Type t = o.GetType();
				if (t.Equals(typeof(Single[])))
				{
					FloatValArray = (Single[]) o ;
				}
				else if (t.Equals(typeof(Double[])))
				{
					DoubleValArray = (Double[]) o ;
				}
				else if (t.Equals(typeof(DateTime[])))
				{
					DateValArray = (DateTime[]) o ;
				}
				else if (t.Equals(typeof(Int32[])))
				{
					Int32ValArray = (Int32[]) o ;
				}
				else if (t.Equals(typeof(Int32[])))
				{
					IntValArray = (Int32[]) o ;
				}
				else if (t.Equals(typeof(Int64[])))
				{
					Int64ValArray = (Int64[]) o ;
				}
				else if (t.Equals(typeof(Decimal[])))
				{
					DecimalValArray = (Decimal[]) o ;
				}
				else
				{
					throw new ArgumentException("Invalid data array type");
				}
			}
			else
			{
				Type t = o.GetType();
				if (t.Equals(typeof(Single)))
				{
					FloatVal = (Single) o ;
				}
				else if (t.Equals(typeof(Double)))
				{
					DoubleVal = (Double) o ;
				}
				else if (t.Equals(typeof(DateTime)))
				{
					DateVal = (DateTime) o ;
				}
				else if (t.Equals(typeof(Int32)))
				{
					Int32Val = (Int32) o ;
				}
				else if (t.Equals(typeof(Int32)))
				{
					Int32Val = (Int32) o ;
				}
				else if (t.Equals(typeof(Int64)))
				{
					Int64Val = (Int64) o ;
				}
				else if (t.Equals(typeof(Decimal)))
				{
					DecimalVal = (Decimal) o ;
				}
				else
				{
					throw new ArgumentException("Invalid data type");
				}
			}
		}

		#endregion Type dependent support methods
		
		#region Public Properties

		// These are the public APIs that allow the consumers of this class to change
		// the state of a C1ChartDataConverter and also extract data out of the converter.
		// Obviously this is an asymmetric API where we take in double data and extract 
		// (possibly modified) scalar data.
		// The allows the objects of this class to be used as viewports into the underlying 
		// data for single or multi-dimensionsal array access at the minimal (dirt-cheap) runtime cost.


        public double DefaultValue 
        {
            get { return m_default; }
            set { m_default = value; }
        }
        

		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Double"/> value.
		/// </summary>
		public double DoubleVal
		{
			get { return m_value; }
			set { m_value = value; }
		}
		
		
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Double"/> values.
		/// </summary>
        public double[] DoubleValArray
		{
			// When no padding is needed, the stored array itself is returned. Writes through it by
			// the caller change this converter's data.
			get { 
                if (m_minCount > 0)
                {
                    if ( (m_valueArray == null) || (m_valueArray.Length < m_minCount) ) 
                    {
                        // Example: a stored length of 3 with m_minCount 5 returns 5 entries. The
                        // first 3 are copied and the last 2 are m_default.
                        double[] a = (double[]) Array.CreateInstance(typeof(Double),m_minCount);
                        if ( (m_valueArray != null) && (m_valueArray.Length > 0) )
                        {
                            m_valueArray.CopyTo(a,0);
                        }
                        int i;
                        for (i=(m_valueArray != null ? m_valueArray.Length : 0);i<m_minCount;i++)
                        {
                            a[i] = m_default;
                        }
                        return a;
                    }
                }
                return m_valueArray; 
            }
			
            set { 
                if (value == null)
                {
                    m_valueArray = null;
                    return;
                }
                // The value is copied so later changes to the caller's array do not reach this
                // converter.
                int len = value.Length;
				double[] a = (double[]) Array.CreateInstance(typeof(Double),len);
				value.CopyTo(a,0);
                m_valueArray=a;
            }
		}
	
	
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Single"/> value.
		/// </summary>
		public Single FloatVal
		{
			get { return toFloat(m_value); }
			set { m_value = fromFloat(value); }
		}
			
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Single"/> values.
		/// </summary>
		public Single[] FloatValArray
		{
			// Always returns a new array. Its length is the larger of the stored length and
			// m_minCount, and padding entries are toFloat(m_default).
			get 
            { 
				if (m_valueArray == null)
				{
					return null;
				}
				int src_array_len = m_valueArray.Length;
                int len = src_array_len;
                if (m_minCount > len) 
                {
                    len = m_minCount;
                }

				Single[] a = (Single[]) Array.CreateInstance(typeof(Single),len);
				int i = 0;
				for (i=0;i<src_array_len;i++)
				{
					a[i] = toFloat(m_valueArray[i]);
				}
                if (len > src_array_len) 
                {
                    for (i=src_array_len;i<len;i++) 
                    {
                        a[i] = toFloat(m_default);
                    }
                }
				return a; 
            }
			
			set 
			{
				if (value == null)
				{
					m_valueArray = null;
					return;
				}
				int len = value.Length;
				double[] a = (double[]) Array.CreateInstance(typeof(Double),len);
				for (int i=0;i<len;i++)
				{
					// Each element goes through fromFloat, so infinities and NaN survive as their
					// double forms.
					a[i] = fromFloat(value[i]);
				}
                m_valueArray=a;
			}
		}
		
		
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.DateTime"/> value.
		/// </summary>
		public DateTime DateVal
		{
			get { return toDateTime(m_value); }
			set { m_value = fromDateTime(value); }
		}
		
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.DateTime"/> values.
		/// </summary>
		public DateTime[] DateValArray
		{
			get { 
				if (m_valueArray == null)
				{
					return null;
				}
				int src_array_len = m_valueArray.Length;
                int len = src_array_len;
                if (m_minCount > len) 
                {
                    len = m_minCount;
                }

				DateTime[] a = (DateTime[]) Array.CreateInstance(typeof(DateTime),len);
				int i = 0;
				for (i=0;i<src_array_len;i++)
				{
                    a[i] = toDateTime(m_valueArray[i]);
				}
                if (len > src_array_len) 
                {
                    for (i=src_array_len;i<len;i++) 
                    {
                        // Padding is converted like the data. With the default Single.MaxValue and
                        // checked mode, this lands on the DateTime.MaxValue saturation.
                        a[i] = toDateTime(m_default);
                    }
                }
				return a; 
            }
			
			set 
			{
				if (value == null)
				{
					m_valueArray = null;
					return;
				}
				int len = value.Length;
				double[] a = (double[]) Array.CreateInstance(typeof(Double),len);
				for (int i=0;i<len;i++)
				{
                    a[i] = fromDateTime(value[i]);
				}
                m_valueArray=a;
			}
		}
		
		
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Int32"/> value.
		/// </summary>
		public Int32 Int32Val
		{
			get { return toInt32(m_value); }
			set { m_value = fromInt32(value); }
		}
		
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Int32"/> values.
		/// </summary>
		public Int32[] Int32ValArray
		{
			get { 
				if (m_valueArray == null)
				{
					return null;
				}
				int src_array_len = m_valueArray.Length;
                int len = src_array_len;
                if (m_minCount > len) 
                {
                    len = m_minCount;
                }

				Int32[] a = (Int32[]) Array.CreateInstance(typeof(Int32),len);
				int i = 0;
				for (i=0;i<src_array_len;i++)
				{
					a[i] = toInt32(m_valueArray[i]);
				}
                if (len > src_array_len) 
                {
                    for (i=src_array_len;i<len;i++) 
                    {
                        // With checked mode, the default Single.MaxValue pad saturates to
                        // Int32.MaxValue. With except set, the same pad throws instead.
                        a[i] = toInt32(m_default);
                    }
                }
				return a; 
            }
			
			set 
			{
				if (value == null)
				{
					m_valueArray = null;
					return;
				}
				int len = value.Length;
				double[] a = new double[len];
				for (int i=0;i<len;i++)
				{
					// Int32 to double is exact, so the checked and throw flags are not consulted
					// here.
					a[i] = (double) value[i];
				}
                m_valueArray=a;
			}
		}
		
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Int32"/> value.
		/// </summary>
		public Int32 IntVal
		{
			// Alias of Int32Val; it shares the same storage and conversion rules.
			get { return Int32Val; }
			set { Int32Val = value; }
		}
		
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Int32"/> values.
		/// </summary>
		public Int32[] IntValArray
		{
			get { return Int32ValArray; }
			set { Int32ValArray = value; }
		}
		
		
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Int64"/> value.
		/// </summary>
		public Int64 Int64Val
		{
			get { return toInt64(m_value); }
			set { m_value = fromInt64(value); }
		}
		
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Int64"/> values.
		/// </summary>
		public Int64[] Int64ValArray
		{
			get { 
				if (m_valueArray == null)
				{
					return null;
				}
				int src_array_len = m_valueArray.Length;
                int len = src_array_len;
                if (m_minCount > len) 
                {
                    len = m_minCount;
                }

				Int64[] a = (Int64[]) Array.CreateInstance(typeof(Int64),len);
				int i = 0;
                for (i=0;i<src_array_len;i++)
                {
                    a[i] = toInt64(m_valueArray[i]);
                }
                if (len > src_array_len) 
                {
                    for (i=src_array_len;i<len;i++) 
                    {
                        a[i] = toInt64(m_default);
                    }
                }
                return a; 
			}
			
			set 
			{
				if (value == null)
				{
					m_valueArray = null;
					return;
				}
				int len = value.Length;
				double[] a = new double[len];
				for (int i=0;i<len;i++)
				{
					// Int64 values beyond 2^53 in magnitude lose low-order digits when stored.
					a[i] = (double) value[i];
				}
                m_valueArray=a;
			}
		}
		
		
		/// <summary>
		/// Gets or sets an one-dimensional <see cref="System.Decimal"/> value.
		/// </summary>
		public Decimal DecimalVal
		{
			get { return toDecimal(m_value); }
			set { m_value = fromDecimal(value); }
		}
			
		/// <summary>
		/// Gets or sets an one-dimensional array of <see cref="System.Decimal"/> values.
		/// </summary>
		public Decimal[] DecimalValArray
		{
			get { 
				if (m_valueArray == null)
				{
					return null;
				}
				int src_array_len = m_valueArray.Length;
                int len = src_array_len;
                if (m_minCount > len) 
                {
                    len = m_minCount;
                }

				Decimal[] a = (Decimal[]) Array.CreateInstance(typeof(Decimal),len);
				int i = 0;
				for (i=0;i<src_array_len;i++)
				{
                    a[i] = toDecimal(m_valueArray[i]);
				}
                if (len > src_array_len) 
                {
                    for (i=src_array_len;i<len;i++) 
                    {
                        // The default Single.MaxValue (about 3.4e38) exceeds the decimal range, so
                        // padding saturates to decimal.MaxValue, or throws when ErrorException is
                        // set.
                        a[i] = toDecimal(m_default);
                    }
                }
				return a; 
			}
			
			set 
			{
				if (value == null)
				{
					m_valueArray = null;
					return;
				}
				int len = value.Length;
				double[] a = (double[]) Array.CreateInstance(typeof(Double),len);
				for (int i=0;i<len;i++)
				{
					a[i] = fromDecimal(value[i]);
				}
                m_valueArray=a;
			}
		}
		#endregion //Public Properties

		#region Type conversion methods
        
		/// <summary>
		/// Converts a <see cref="System.Double"/> value into a <see cref="System.Single"/> value.
		/// </summary>
		internal float toFloat(double d)
		{
            return _toFloat(d,m_checked,m_throw);
        }
        
        internal double fromFloat(float f)
        {
            return _fromFloat(f,m_checked,m_throw);
		}
		

		/// <summary>
		/// Converts a <see cref="System.Double"/> value into a <see cref="System.DateTime"/> value.
		/// </summary>
		/// <returns>Converted DateTime value</returns>
		internal DateTime toDateTime(double d)
		{
            return _toDateTime(d,m_checked,m_throw);
		}
		/// <summary>
		/// Same as _fromDateTime; no flags apply because every DateTime converts.
		/// </summary>
		internal double fromDateTime(DateTime dt)
		{
            return CFDateTime.ToOADate(dt);
		}
		
		/// <summary>
		/// Converts a <see cref="System.Double"/> value into a <see cref="System.Int32"/> value.
		/// </summary>
		/// <returns>Converted Int32 value</returns>
		internal int toInt32(double d)
		{
            return _toInt32(d,m_checked,m_throw);
		}
		internal double fromInt32(Int32 i)
		{
			return (double) i;
		}
		
		/// <summary>
		/// Converts a <see cref="System.Double"/> value into a <see cref="System.Int64"/> value.
		/// </summary>
		/// <returns>Converted Int64 value</returns>
		internal Int64 toInt64(double d)
		{
            return _toInt64(d,m_checked,m_throw);
		}
		internal double fromInt64(Int64 i)
		{
			return (double) i;
		}

		/// <summary>
		/// Converts a <see cref="System.Double"/> value into a <see cref="System.Decimal"/> value.
		/// </summary>
		/// <returns>Converted Decimal value</returns>
		internal decimal toDecimal(double d)
		{
			return _toDecimal(d,m_checked,m_throw); 
		}
		internal double fromDecimal(decimal dc)
		{
			return Decimal.ToDouble(dc);
		}
	
		#endregion //Type conversion methods
	}


    //----------------------------------------------------------------


   	/// <summary>
	/// A base class from which a series of special chart data objects are derived.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))] 
	public abstract class C1SpecialData
	{
		// this will be called to check whether C1SpecialData is valid for a chart type or not
		// we need to override this
		internal abstract bool isChartType(Chart2DTypeEnum ct);
		

		// the chart group to which this piece of data applies.
		protected ChartGroup m_group = null;

		/// <summary>
		/// Used by the parameterless public constructors. m_group stays null until setOwner or
		/// _group assigns it, and until then NotifyChanges does nothing.
		/// </summary>
		internal C1SpecialData() {}

		protected C1SpecialData(ChartGroup group)
		{
			m_group = group; 
		}

        internal ChartGroup _group
        {
            get { return m_group; }
            set { m_group = value; }
        }
		
        /// <summary>
        /// Returns this so an owner can be attached inline while passing the object on.
        /// </summary>
        internal C1SpecialData setOwner(ChartGroup group)
        {
            m_group = group;
            return this;
        }

		// Called when the object state has changed.
		// This object does NOT affect the representation process unless the ChartGroup
		// view has an appropriate ChartType for this object.  
		// So we check whether the chartgroup is of the appropriate type, and if so, 
		// notify the group of the change.
		internal void NotifyChanges() 
		{
			// Changes are forwarded only when the owning group currently uses a chart type this
			// object applies to. Otherwise the group is not asked to refresh.
			if (m_group != null)
			{
                if (isChartType(m_group.ChartType))
				{
					m_group.NotifyChanges();
				}
			}
		}

        /// <summary>
        /// lower is tested before upper, so if upper &lt; lower the result is lower. Returns true
        /// only when the stored value actually changes, which keeps setters from notifying on no-op
        /// assignments.
        /// </summary>
        internal bool clampInteger(ref int oldValue, int newValue, int lower, int upper)
        {
            if ( newValue < lower)
            {
                newValue = lower;
            }
            else if (newValue > upper)
            {
                newValue = upper;
            }
            if (newValue != oldValue)
            {
                oldValue = newValue;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same rule as clampInteger. A NaN newValue fails both comparisons and also compares
        /// unequal to oldValue, so it is always stored and reported as a change.
        /// </summary>
        internal bool clampDouble(ref double oldValue, double newValue, double lower, double upper)
        {
            if ( newValue < lower)
            {
                newValue = lower;
            }
            else if (newValue > upper)
            {
                newValue = upper;
            }
            if (newValue != oldValue)
            {
                oldValue = newValue;
                return true;
            }
            return false;
        }

    }

    //---------------------------------------------------------

    /// <summary>
    ///  This class supports the specification of Pie Chart specific appearance attributes
    /// </summary>	
	[TypeConverter(typeof(Pie.TypeConverter))]
	public class Pie : C1SpecialData
	{
		// starting angle in degrees for the first piece of a pie group in a 2D pie chart
		internal int m_start = 0; 

		// offset value (in percentage) that is applied to all non-first pies groups so that 
		// the diameter of these pies are varied with respect to the first pie group.
		// This leads to expanding and shrinking of the pies along the radial direction; 
		// this is similar to the foci behaviour of various conic secitons.
		internal int m_otherOffset = 0; 

		/// <summary>
		/// Instantiates a new instance of the Pie class.
		/// </summary>
		public Pie() {}

		internal Pie(ChartGroup group) : base(group) {}
		
		internal override bool isChartType(Chart2DTypeEnum ct)
		{
			return ( ct == Chart2DTypeEnum.Pie );
		}

        /// <summary>
        /// Gets or sets the starting angle of the first Pie slice.  
        /// The angle is measured in degrees.  
        /// </summary>
		[
		Description("Gets or sets the starting angle of the first Pie slice.  The angle is measured in degrees."),
		RefreshProperties(RefreshProperties.Repaint),
		DefaultValue(0)
		]
		public int Start 
		{
            get { return m_start; }
            set 
            { 
                // The upper bound is value % 360 and the lower bound is checked first. So 400
                // stores 40, 360 stores 0, and any negative value stores 0.
                if (clampInteger(ref m_start,value,0,value % 360))
                {
    				NotifyChanges();
                }
            }
		}

        /// <summary>
        /// Gets or sets the offset value used to vary diameter of the pie
        /// within the charting area.
        /// </summary>
		[
		Description("Gets or sets the offset value used to vary diameter of the pie within the charting area."),
		RefreshProperties(RefreshProperties.Repaint),
		DefaultValue(0)
		]
		public int OtherOffset 
		{
            get { return m_otherOffset; }
            set 
            { 
                // The value is kept as a percentage in 0..100. Example: 150 stores 100 and -5
                // stores 0.
                if ( clampInteger(ref m_otherOffset,value,0,100) )
                {
    				NotifyChanges();
                }
            }
		}

        /// <summary>
        /// Provides a type converter to show item property in the property grid.
        /// </summary>
		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter
		{
			/// <summary>
			/// Parsing always starts from a new Pie with no owner group, so the result does not
			/// notify any chart until an owner is set.
			/// </summary>
			protected override object ObjFromString(object obj, string str)
			{
				Pie b = new Pie();
				return base.ObjFromString(b,str);  
			}
		}
	}

    //------------------------------------------------

    /// <summary>
    /// This class supports specification of Bar Chart specific appearance attributes
    /// </summary>
	[TypeConverter(typeof(Bar.TypeConverter))]
	public class Bar : C1SpecialData
	{
        /// <summary>
        /// Instantiates a new instance of the Bar class.
        /// </summary>
        public Bar()
		{
		}

		internal Bar(ChartGroup group) : base(group) // used internally
		{
		}
		
		internal override bool isChartType(Chart2DTypeEnum ct)
		{
			return ( ct == Chart2DTypeEnum.Bar );
		}

        #region Private Members
		// width of the bar cluster
		internal int m_width = 50; 

		// Overlap amount of the bar cluster
		internal int m_overlap = 0; 
        #endregion Private Members
		
		/// <summary>
		/// Gets or sets the percentage that bar elements in the same cluster overlap 
		/// </summary>
		[
		 DefaultValue(0),
		 Description("Gets or sets the percentage that bar elements in the same cluster overlap"),
		 RefreshProperties(RefreshProperties.Repaint),
		]
		public int ClusterOverlap 
		{
            get { return m_overlap; }
            set 
            { 
                // Percentage clamped to 0..100; notification only fires when the stored value
                // moves.
                if ( clampInteger(ref m_overlap,value,0,100) )
                {
                    NotifyChanges();
                }
            }
		}
		
		/// <summary>
		/// Gets or sets the percentage that each bar cluster occupies.
		/// The percentage applies to the closest clusters
		/// </summary>
		[
		 DefaultValue(50),
		 Description("Gets or sets the percentage that each bar cluster occupies.  The percentage applies to the closest clusters"),
		 RefreshProperties(RefreshProperties.Repaint)
		]
		public int ClusterWidth 
		{
            get { return m_width; }
            set 
            { 
                // The default is 50. The value is clamped to 0..100 like the overlap.
                if (clampInteger(ref m_width,value,0,100) )
                {
                    NotifyChanges();
                }
            }
		}

        /// <summary>
        /// Provides a type converter to show item property in the property grid.
        /// </summary>
		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter
		{
			protected override object ObjFromString(object obj, string str)
			{
				Bar b = new Bar();
				return base.ObjFromString(b,str);  
			}
		}
	}

    //----------------------------------------

    /// <summary>
    /// This class supports specification of HiLoOpenClose Chart specific appearance attributes
    /// </summary>
	[TypeConverter(typeof(HiLoData.TypeConverter))]
	public class HiLoData : C1SpecialData
	{
		// this is used to specify whether to show the opening range.
		private bool m_showOpen = true;

		// this is used to specify whether to show the closing range.
		private bool m_showClose = true;

		// this represents width of the tick mark; 
		// if true, the border of the tick mark surrounding the the position is stretched
		// to make it full hi-lo bar size ( as with a candle )
		// else, the tick is shown at half the width of the bar, about the results position
		private bool m_fullWidth = false; 

		// this represents the boolean variable used to indicate transparency
		// if true, the openning and closing candle marks are drawn SURROUNDED
		// but not FILLED in with the appropriate candle color .
		// While the filled mode makes candle stick representation more pretty,
		// the bet is that the optimization permitted by the unfilled mode is
		// worth retaining
		private bool m_fillTransparent = true;

		// represents the boolean variable whether the above transparency is for a
		// falling candle ( or a rising candle )
		private bool m_fillFalling = true;

		/// <summary>
		/// Instantiates a new instance of the HiLoData class.
		/// </summary>
		public HiLoData() {}

		internal HiLoData(ChartGroup group) : base(group) {}
		
		internal override bool isChartType(Chart2DTypeEnum ct)
		{
			// Both HiLoOpenClose and Candle groups react to these settings.
			return ( (ct == Chart2DTypeEnum.HiLoOpenClose) || (ct == Chart2DTypeEnum.Candle) );
		}

        /// <summary>
        /// Gets or sets whether the opening value is shown in a Hi-Lo-Open-Close chart
        /// </summary>
		[
		 DefaultValue(true),
		 RefreshProperties(RefreshProperties.Repaint),
		 Description("Gets or sets whether the opening value is shown in a Hi-Lo-Open-Close chart")
		]
		public bool ShowOpen
		{
			get { return m_showOpen; }
			// Notifies even when the value is unchanged; there is no clamp to compare against.
			set { m_showOpen = value; NotifyChanges(); }
		}
		
		/// <summary>
		/// Gets or sets whether the closing value is shown in a Hi-Lo-Open-Close chart
		/// </summary>
		[
		 RefreshProperties(RefreshProperties.Repaint),
		 Description("Gets or sets whether the closing value is shown in a Hi-Lo-Open-Close chart"),
		 DefaultValue(true)
		]
		public bool ShowClose
		{
			get { return m_showClose; }
			set { m_showClose = value; NotifyChanges(); }
		}
		
		/// <summary>
		/// Gets or sets whether the opening and closing values of a Hi-Lo-Open-Close chart are represented by
		/// a horizontal line on both sides of the Hi-Lo bar
		/// </summary>
		[
		 DefaultValue(false),
		 RefreshProperties(RefreshProperties.Repaint),
		 Description("Gets or sets whether the opening and closing values of a Hi-Lo-Open-Close chart are represented by " +
		 "a horizontal line on both sides of the Hi-Lo bar")
		]
		public bool FullWidth
		{
			get { return m_fullWidth; }
			set { m_fullWidth = value; NotifyChanges(); }
		}

        /// <summary>
        /// Gets or sets whether open candles are transparent (true) or filled with the 
        /// series symbol color (false).
        /// </summary>
		[
		 Description("Gets or sets whether open candles are transparent (true) or filled with the series symbol color (false)."),
		 DefaultValue(true),
		 RefreshProperties(RefreshProperties.Repaint)
		]
		public bool FillTransparent 
		{
			get { return m_fillTransparent; }
			set { m_fillTransparent = value; NotifyChanges(); }
		}

        /// <summary>
        /// Gets or sets whether filled candles represent falling values (true) or rising values (false)
        /// </summary>
		[
		 Description("Gets or sets whether filled candles represent falling values (true) or rising values (false)"),
		 RefreshProperties(RefreshProperties.Repaint),
		 DefaultValue(true)
		]
		public bool FillFalling
		{
			get { return m_fillFalling; }
			set { m_fillFalling = value; NotifyChanges(); }
		}
      
        /// <summary>
        /// Provides a type converter to show item property in the property grid.
        /// </summary>
		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter 
		{
			protected override object ObjFromString(object obj, string str) 
			{
				HiLoData b = new HiLoData();
				return base.ObjFromString(b,str);  
			}
		}
	}
	//---------------------------------------------

	
    /// <summary>
    /// This class supports specification of Bubble Chart specific appearance attributes
    /// </summary>
	[TypeConverter(typeof(Bubble.TypeConverter)) ] 
	public class Bubble : C1SpecialData
	{
		// this represents the mode that is used to encode size/volume in a bubble chart
		private BubbleMethodEnum m_encode = BubbleMethodEnum.Diameter;

		// this represents the smallest possible bubble size in a bubble chart. 
		private float m_minSize = 5;

		// this represents the largest possible bubble size in a bubble chart. 
		private float m_maxSize = 20; 

		/// <summary>
		/// Instantiates a new instance of the Bubble class.
		/// </summary>
		public Bubble() {}

		internal Bubble(ChartGroup group) : base(group) {}

		internal override bool isChartType(Chart2DTypeEnum ct)
		{
			return (ct == Chart2DTypeEnum.Bubble) ;
		}

		
		/// <summary>
		/// With the defaults this is 20 - 5 = 15. Nothing enforces min &lt;= max, so a negative
		/// result is possible.
		/// </summary>
		internal float _bubSizeDiff
		{
			get { return (m_maxSize - m_minSize); }
		}

		/// <summary>
		/// Gets or sets the method used for calculating bubble size in a bubble chart.
		/// </summary>
		[
		DefaultValue(BubbleMethodEnum.Diameter),
		RefreshProperties(RefreshProperties.Repaint),
		Description("Gets or sets the method used for calculating bubble size in a bubble chart.")
		]
		public BubbleMethodEnum EncodingMethod 
		{
			get { return m_encode; }
			set { m_encode = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the minimum bubble size in a bubble chart
		/// </summary>
		[
		 RefreshProperties(RefreshProperties.Repaint),
		 DefaultValue(5.0f),
		 Description("Gets or sets the minimum bubble size in a bubble chart")
		]
		public float MinimumSize
		{
			get { return m_minSize; }
			// Not range-checked and not compared against MaximumSize.
			set  { m_minSize = value; NotifyChanges(); }
		}
		
		
		/// <summary>
		/// Gets or sets the maximum bubble size in a bubble chart
		/// </summary>
		[
		 DefaultValue(20.0f),
		 Description("Gets or sets the maximum bubble size in a bubble chart"),
		 RefreshProperties(RefreshProperties.Repaint)
		]
		public float MaximumSize
		{
			get { return m_maxSize; }
			set { m_maxSize = value; NotifyChanges(); }
		}

        /// <summary>
        /// Provides a type converter to show item property in the property grid.
        /// </summary>
		public class TypeConverter : C1.Win.C1ChartBase.c1ChartToStringTypeConverter
		{
			protected override object ObjFromString(object obj, string str) 
			{
				Bubble b = new Bubble();
				return base.ObjFromString(b,str);  			
			}
		}
	}
	//----------------------------------------------------

    /// <summary>
    /// This class supports both Polar and Radar Chart specific attributes
    /// </summary>
    public class Circular : C1SpecialData
    {

        // this represents a boolean variable which determines
        // what the data "units" are in Polar and Radar charts.
        // If true, the data X values are in degrees, if false, they are in radians
        private bool m_degrees = true;

        // this specifies the starting angle of the first set of plot values
        // for polar and radar charts.
        // This is JUST the first start angle -- for other items in group, the
        // start angle is "managed" by the owner ChartView
        // The angle is always normalized to be between 0 and 360 (if measured in degrees)
        // Has to be managed for each group/series in the view.
        private double m_start = 0.0;

        public Circular() { }

        internal Circular(ChartGroup group) : base(group) { }

        internal override bool isChartType(Chart2DTypeEnum ct)
        {
            return ( (ct == Chart2DTypeEnum.Polar) || (ct == Chart2DTypeEnum.Radar) );
        }

        /// <summary>
        /// Full turn in the current unit: 360 in degree mode, 2π in radian mode.
        /// </summary>
        internal virtual double _circularMax
        {
            get
            {
                if (m_degrees)
                {
                    return 360.0;
                }
                else
                {
                    return 2*Math.PI;
                }
            }
        }

        internal virtual double _circularMin
        {
            get
            {
                return 0.0;
            }
        }

        /// <summary>
        /// 57.29577951308232 is 180/π. Input already in degrees is returned unchanged.
        /// </summary>
        internal double _toDegrees(double val)
        {
            if (!(m_degrees))
            {
                val *= (57.29577951308232);
            }
            return val;
        }
        /// <summary>
        /// baseChartUtils.toRadian is π/180. Input already in radians is returned unchanged.
        /// </summary>
        internal double _toRadians(double val)
        {
            if (m_degrees)
            {
                val *= baseChartUtils.toRadian;
            }
            return val;
        }
        /// <summary>
        /// Converts a degree input into whichever unit m_degrees selects for storage. Example: in
        /// radian mode 90 becomes about 1.5708.
        /// </summary>
        internal double _fromDegrees(double val)
        {
            if (m_degrees)
            {
                return val;
            }
            return _radiansFromDegrees(val);
        }

        /// <summary>
        /// Converts a radian input into the stored unit. Example: in degree mode π becomes 180.
        /// </summary>
        internal double _fromRadians(double val)
        {
            if (m_degrees)
            {
                return _degreesFromRadians(val);
            }
            return val;
        }

        internal double _radiansFromDegrees(double degrees)
        {
            return degrees*baseChartUtils.toRadian;
        }
        internal double _degreesFromRadians(double radians)
        {
            return radians*(57.29577951308232);
        }

        /// <summary>
        /// Gets the Start value in degree units
        /// </summary>
        [
        Description("Gets the Start value in degree units")
        ]
        public double GetStartDegrees()
        {
            return _toDegrees(m_start);
        }

        /// <summary>
        /// Sets the Start value in degree units
        /// </summary>
        [
        Description("Sets the Start value in degree units")
        ]
        public void SetStartDegrees(double value)
        {
            // Bypasses the Start setter, so there is no clamp and no change notification.
            m_start = _fromDegrees(value);
        }

        /// <summary>
        /// Gets the Start value in radian units
        /// </summary>
        [
        Description("Gets the Start value in radian units")
        ]
        public double GetStartRadians()
        {
            return _toRadians(m_start);
        }

        /// <summary>
        /// Sets the Start value in radian units
        /// </summary>
        [
        Description("Sets the Start value in radian units")
        ]
        public void SetStartRadians(double value)
        {
            // Bypasses the Start setter, so there is no clamp and no change notification.
            m_start = _fromRadians(value);
        }

        /// <summary>
        /// Gets or sets whether the X data values and Start value reflect angles in degrees (true)
        /// or radians (false) for Polar charts and Radar 
        /// </summary>
        [
        DefaultValue(true),
        Description("Gets or sets whether the X data values and Start value reflect angles in degrees (true) or radians (false) for Polar charts and Radar"),
        RefreshProperties(RefreshProperties.Repaint)
        ]
        public bool Degrees
        {
            get { return m_degrees; }
            set
            {
                // m_start is rescaled before the flag flips so the stored angle keeps its meaning.
                // For example 180 degrees becomes π radians, and back again.
                if (value != m_degrees)
                {
                    if (m_degrees)
                    {
                        // The old unit is degrees, so the angle is multiplied by π/180.
                        m_start = m_start * baseChartUtils.toRadian;
                    }
                    else
                    {
                        // The old unit is radians, so the angle is multiplied by 180/π.
                        m_start = m_start * (57.29577951308232);
                    }
                    m_degrees = value;
                    NotifyChanges();
                }
            }
        }

        // Start comes after Degrees: a loaded chart sets its properties in declaration order, and
        // the Degrees setter rescales the start, so Start must be set in the loaded unit last.
        /// <summary>
        /// Gets or sets the starting angle of Polar and Radar charts.  The angle is measured
        /// in degrees if the Degrees property is true, radians otherwise 
        /// </summary>
        [
        Description("Gets or sets the starting angle of Polar and Radar charts.  The angle is measured in degrees if the Degrees property is true, radians otherwise"),
        DefaultValue(0.0),
        RefreshProperties(RefreshProperties.Repaint)
        ]
        public double Start
        {
            get { return m_start; }
            set 
            {
                // The upper bound is value % _circularMax and negatives clamp to 0. In degree mode
                // 370 stores 10. In radian mode 7.0 stores about 0.717 (7 - 2π).
                if (clampDouble(ref m_start, value, 0, value % _circularMax))
                {
                    NotifyChanges();
                }
            }
        }
	}
}
