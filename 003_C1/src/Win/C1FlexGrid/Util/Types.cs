using System;
using System.ComponentModel;
using System.Globalization;
using System.Resources;

namespace C1.Win.C1FlexGrid.Util
{
    /// <summary>
    /// Various type conversion utility functions.
    /// </summary>
    internal class Types
    {
        #region Strings

        /// <summary>
        /// Determines whether or not a string represents a number (decimal, currency or percentage).
        /// </summary>
        public static bool IsNumeric(string s)
        {
            if (s == null || s.Length == 0)
                return false;
            // Only a trailing percent sign is stripped; "%50" still goes to TryParse with the sign
            // in place.
            if (s.EndsWith("%"))
                s = s.Substring(0, s.Length - 1);
            double n;
            // NumberStyles.Any with a null provider uses the current culture, so currency symbols,
            // thousands separators, parentheses and exponents all count as numeric.
            return double.TryParse(s, NumberStyles.Any, null, out n);
        }

        /// <summary>
        /// Returns a double containing the value of a string. Recognizes dollar and, percentage, etc.
        /// </summary>
        public static double ParseDouble(string s)
        {
            // Unlike IsNumeric, a null string throws here before parsing, so callers check
            // IsNumeric first, as Coerce and CoerceDouble do.
            bool pct = s.EndsWith("%");
            if (pct)
                s = s.Substring(0, s.Length - 1);
            double val;
            if (!double.TryParse(s, NumberStyles.Any, null, out val))
                throw new InvalidCastException("Not a number");
            // A percentage is scaled to a fraction, so "25%" becomes 0.25.
            if (pct)
                val /= 100;
            return val;
        }

        #endregion

        #region Comparison

        /// <summary>
        /// Compares two objects taking into account several special cases.
        /// Used for sorting, but may be useful in other areas.
        /// </summary>
        /// <param name="o1">First object to compare.</param>
        /// <param name="o2">Second object to compare.</param>
        public static int Compare(object o1, object o2)
        {
            // treat DBNull as null
            if (o1 == DBNull.Value) o1 = null;
            if (o2 == DBNull.Value) o2 = null;

            // null sorts below everything
            if (o1 == null && o2 != null)
                return -1;
            // Nulls and DBNull compare equal to each other and below any value, so both kinds of
            // empty cell sort first in ascending order.
            if (o1 != null && o2 == null)
                return +1;
            if (o1 == null && o2 == null)
                return 0;

            // fast if values are equal
            if (o1.Equals(o2))
                return 0;

            // if the types allow it, compare them
            try
            {
                // CompareTo throws when o2 is of an incompatible type (an int against a string,
                // say); the catch turns that into the -2 result rather than failing the sort.
                if (o1 is IComparable)
                {
                    int comp = ((IComparable)o1).CompareTo(o2);
                    // CompareTo may return any magnitude, so it is folded to -1, 0 or +1; callers
                    // can then treat -2 alone as "not comparable".
                    return comp < 0 ? -1 : comp > 0 ? +1 : 0;
                }
            }
            catch
            {
                // didn't work
            }

            // not comparable
            return -2;
        }
        #endregion

        #region Coerce types

        /// <summary>
        /// Changes the value of an object to a different type.
        /// </summary>
        /// <param name="data">Object to convert.</param>
        /// <param name="type">Type to convert to.</param>
        /// <returns>The value of the object converted to the given type or
        /// <b>null</b> if the value cannot be coerced.</returns>
        public static object Coerce(object data, Type type)
        {
            // Null data, a null target type or data already of that type comes back unchanged,
            // with no converter lookup.
            if (data == null || type == null || data.GetType() == type)
                return data;

            // use a type converter if possible
            var tc = TypeDescriptor.GetConverter(data.GetType());
            // The source type's converter is tried first and the target type's second; a failure
            // in either falls through to the next strategy instead of throwing.
            if (tc.CanConvertTo(type))
            {
                try
                {
                    return tc.ConvertTo(data, type);
                }
                catch
                {
                }
            }

            // use type converter creating from original data
            tc = TypeDescriptor.GetConverter(type);
            if (tc.CanConvertFrom(data.GetType()))
            {
                try
                {
                    return tc.ConvertFrom(data);
                }
                catch
                {
                }
            }

            // solve problems converting +%, $, and the like
            string s = data.ToString();
            // Text that does not read as a number cannot be coerced further, so null is returned
            // here.
            if (!IsNumeric(s))
            {
                return null;
            }
            // From here on the text is handled as a double, so "50%" given for Double yields 0.5.
            double val = ParseDouble(s);

            // finally, try handling the various numeric types explicitly
            try
            {
                switch (Type.GetTypeCode(type))
                {
                    case TypeCode.Boolean:
                        // Any nonzero value, including a fraction such as 0.25, maps to true.
                        return val == 0 ? false : true;
                    case TypeCode.Byte:
                        // These casts are unchecked by default, so an out-of-range double such as
                        // 300 for Byte wraps or gives an undefined value rather than throwing, and
                        // fractions are truncated toward zero.
                        return (byte)val;
                    case TypeCode.Decimal:
                        // The decimal conversion does throw for values outside its range or NaN;
                        // the catch below then makes the result null.
                        return (decimal)val;
                    case TypeCode.Double:
                        return val;
                    case TypeCode.Int16:
                        return (short)val;
                    case TypeCode.Int32:
                        return (int)val;
                    case TypeCode.Int64:
                        return (long)val;
                    case TypeCode.SByte:
                        return (sbyte)val;
                    case TypeCode.Single:
                        return (float)val;
                    case TypeCode.UInt16:
                        return (ushort)val;
                    case TypeCode.UInt32:
                        return (uint)val;
                    case TypeCode.UInt64:
                        return (ulong)val;
                }
            }
            catch
            {
            }

            // could not convert: return null
            return null;
        }
        /// <summary>
        /// Returns a double value coerced from the number provided, or NaN if
        /// the value cannot be coerced.
        /// </summary>
        /// <param name="data">Value to coerce.</param>
        public static double CoerceDouble(object data)
        {
            // Strings take the percent-aware path, so "50%" gives 0.5 and non-numeric text gives
            // NaN.
            if (data is string)
            {
                var s = data.ToString();
                if (!IsNumeric(s))
                    return double.NaN;
                return ParseDouble(s);
            }
            try
            {
                switch (Type.GetTypeCode(data.GetType()))
                {
                    // The unboxing casts need the exact boxed type, so each TypeCode case casts to
                    // its own type before widening to double.
                    case TypeCode.Byte: return (byte)data;
                    case TypeCode.Decimal: return (double)(decimal)data;
                    case TypeCode.Double: return (double)data;
                    case TypeCode.Int16: return (short)data;
                    case TypeCode.Int32: return (int)data;
                    case TypeCode.Int64: return (long)data;
                    case TypeCode.SByte: return (sbyte)data;
                    case TypeCode.Single: return (float)data;
                    case TypeCode.UInt16: return (ushort)data;
                    case TypeCode.UInt32: return (uint)data;
                    case TypeCode.UInt64: return (ulong)data;
                }
            }
            catch
            {
            }
            // Types not listed, such as bool, DateTime or char, give NaN.
            return double.NaN;
        }
        /// <summary>
        /// Returns an object of the given type from a string value.
        /// </summary>
        /// <param name="data">String that contains the value of the object.</param>
        /// <param name="type">The type of object expected.</param>
        public static object FromString(string data, Type type)
        {
            try
            {
                // Type has no converter that parses names, so Type.GetType is used; it returns
                // null for an unknown name.
                if (type == typeof(Type))
                {
                    return Type.GetType(data);
                }
                var tc = TypeDescriptor.GetConverter(type);
                // The invariant culture is used, so stored values read the same on every machine
                // locale.
                return tc.ConvertFromInvariantString(data);
            }
            catch
            {
            }
            return null;
        }
        public static string ToString(object data)
        {
            // Null data throws here at GetType, since it is not caught.
            var tc = TypeDescriptor.GetConverter(data.GetType());
            if (tc == null)
                return null;
            try
            {
                return tc.ConvertToInvariantString(data);
            }
            catch
            {
            }
            return null;
        }
        #endregion
    }
}
