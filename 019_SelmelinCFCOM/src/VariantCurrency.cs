using System;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents the CY COM currency structure.
    /// </summary>
    public class VariantCurrency
    {
        /// <summary>
        /// Initializes a new instance of the VariantCurrency class.
        /// </summary>
        public VariantCurrency()
        {
        }

        /// <summary>
        /// Initializes a new instance of the VariantCurrency class with the specified value.
        /// </summary>
        /// <param name="value">The initial value for the VariantCurrency instance.</param>
        public VariantCurrency(decimal value)
        {
            this._value = value;
        }

        /// <summary>
        /// Gets or sets the value held by a VariantCurrency instance.
        /// </summary>
        public decimal Value
        {
            get
            {
                return this._value;
            }
            set
            {
                this._value = value;
            }
        }

        /// <summary>
        /// Determines whether the specified Object is the same object as the current Object.
        /// </summary>
        /// <param name="obj">Another object to compare to.</param>
        /// <returns>True if the specified Object is equal to the current Object; otherwise, False.</returns>
        public override bool Equals(object obj)
        {
            // Compares decimal values, so instances holding 1.0m and 1.00m are equal. Null and
            // other types are never equal.
            return (obj is VariantCurrency && (obj as VariantCurrency)._value == this._value);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>A hash code for the current Object.</returns>
        public override int GetHashCode()
        {
            // Derived from the value, so equal instances hash alike.
            return this._value.GetHashCode();
        }

        /// <summary>
        /// Defaults to zero when the parameterless constructor is used.
        /// </summary>
        private decimal _value;
    }
}
