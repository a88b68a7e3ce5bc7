using System;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Provides data for the ComEvent event.
    /// </summary>
    public class ComEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the ComEventArgs class.
        /// </summary>
        /// <param name="name">Name of the COM object event.</param>
        /// <param name="parameters">Parameters parameters of the COM object event.</param>
        public ComEventArgs(string name, object[] parameters)
        {
            // The event window passes an empty string, never null, when the event carries no name.
            this._name   = name;
            // Kept as passed, not copied. Handlers return values by setting Value on OutParameter
            // elements. The array is disposed after handlers return, so its items must not be
            // kept.
            this._params = parameters;
        }

        /// <summary>
        /// Gets the COM object event name.
        /// </summary>
        public string Name
        {
            get
            {
                return this._name;
            }
        }

        /// <summary>
        /// Gets the COM object event parameters.
        /// </summary>
        public object[] Parameters
        {
            get
            {
                return this._params;
            }
        }

        private string _name;
        private object[] _params;
    }
}
