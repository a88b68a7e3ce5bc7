using System;
using System.Reflection;
using ComInterop.Marshalling;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents the exception thrown when a COM object returns an error.
    /// </summary>
    public class ComException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the ComException class with default values.
        /// </summary>
        public ComException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ComException class with the specified error code.
        /// </summary>
        /// <param name="errorCode">The error code.</param>
        public ComException(int errorCode) : base(MessageFrom(errorCode, null))
        {
            this._errorCode = errorCode;
        }

        /// <summary>
        /// Initializes a new instance of the ComException class with the specified error code and message.
        /// </summary>
        /// <param name="errorCode">The error code.</param>
        /// <param name="message">The exception message text.</param>
        public ComException(int errorCode, string message) : base(MessageFrom(errorCode, message))
        {
            this._errorCode = errorCode;
        }

        /// <summary>
        /// Initializes a new instance of the ComException class with the specified error code, exception message and inner exception.
        /// </summary>
        /// <param name="errorCode">The error code.</param>
        /// <param name="message">The exception message text.</param>
        /// <param name="inner">The inner nested exception.</param>
        public ComException(int errorCode, string message, Exception inner) : base(MessageFrom(errorCode, message), inner)
        {
            this._errorCode = errorCode;
        }

        /// <summary>
        /// Gets the error code.
        /// </summary>
        public int ErrorCode
        {
            get
            {
                return this._errorCode;
            }
        }

        private static string MessageFrom(int errorCode, string message)
        {
            // Message sources in order: the caller's text, then the bridge lookup by code, then
            // the matching ErrorCodes field name, then "Unknown Error".
            string msg = (message != null && message.Length > 0) ? message : ComNativeBridge.ReadStringFromId(errorCode);
            
            if (msg == null || msg.Length == 0)
            {
                msg = null;
                // Reflects over the public constants, so a field added to ErrorCodes becomes
                // message text with no other change. The loop stops at the first match.
                FieldInfo[] fields = typeof(ErrorCodes).GetFields();
                for (int i = 0, n = fields.Length; i < n && msg == null; i++)
                {
                    if (fields[i].GetValue(null).Equals(errorCode))
                    {
                        msg = fields[i].Name;
                    }
                }
                if (msg == null)
                {
                    msg = "Unknown Error";
                }
            }

            // Negative codes print as unsigned hex. For example, E_FAIL (-2147467259) gives
            // "0x80004005: E_FAIL" when no other text is found.
            return String.Format("0x{0:X}: {1}", errorCode, msg);
        }

        /// <summary>
        /// Stays 0 when the parameterless constructor is used.
        /// </summary>
        private int _errorCode;
    }
}
