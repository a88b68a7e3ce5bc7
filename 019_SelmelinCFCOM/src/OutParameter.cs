namespace Selmelin.CFCOM
{
    /// <summary>
    /// Used to pass by-reference parameters in COM method calls.
    /// </summary>
    public class OutParameter
    {
        /// <summary>
        /// Initializes a new instance of the OutParameter class.
        /// </summary>
        public OutParameter()
        {
        }

        /// <summary>
        /// Initializes a new instance of the OutParameter class with the specified value.
        /// </summary>
        /// <param name="value">The initial value for the OutParameter instance.</param>
        public OutParameter(object value)
        {
            // Sent as the input value. Invoke replaces it with the value returned by reference.
            this._value = value;
        }

        /// <summary>
        /// Gets or sets the value held by an OutParameter instance.
        /// </summary>
        public object Value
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
        /// DeepDispose disposes this value, not the OutParameter that holds it.
        /// </summary>
        private object _value;
    }
}
