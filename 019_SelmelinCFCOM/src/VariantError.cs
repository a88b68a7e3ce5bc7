using System;


namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents the DISP_E_PARAMNOTFOUND COM error code in method calls.
    /// </summary>
    public class VariantError
    {
        /// <summary>
        /// Initializes a new instance of the VariantError class.
        /// </summary>
        public VariantError()
        {
        }

        /// <summary>
        /// Initializes a new instance of the VariantError class with the specified value.
        /// </summary>
        /// <param name="value">The initial value for the VariantError instance.</param>
        public VariantError(int value)
        {
            // Any code may be stored. The parameterless constructor leaves 0.
            this._value = value;
        }

        /// <summary>
        /// Gets or sets the value held by a VariantError instance.
        /// </summary>
        public int Value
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
            // Equal when the codes match. Null and other types are never equal.
            return (obj is VariantError && (obj as VariantError)._value == this._value);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>A hash code for the current Object.</returns>
        public override int GetHashCode()
        {
            // Consistent with Equals: equal codes give equal hashes.
            return this._value.GetHashCode();
        }

        private int _value;
    }
}
