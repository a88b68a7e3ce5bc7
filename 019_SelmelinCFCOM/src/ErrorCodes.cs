namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents standard COM error codes.
    /// </summary>
    public class ErrorCodes
    {
        /// <summary>
        /// Holds constants only, and the private constructor blocks instances. ComException uses
        /// these field names by reflection as fallback messages, so renaming a field changes
        /// message text. In hex: E_NOTIMPL 0x80004001, E_NOINTERFACE 0x80004002, E_FAIL 0x80004005,
        /// E_UNEXPECTED 0x8000FFFF, E_ACCESSDENIED 0x80070005, E_OUTOFMEMORY 0x8007000E,
        /// E_INVALIDARG 0x80070057, and the DISP_E codes run from 0x80020003 to 0x8002000F.
        /// </summary>
        private ErrorCodes()
        {
        }

        /// <summary>
        /// E_NOTIMPL: The member is not implemented.
        /// </summary>
        public const int E_NOTIMPL = -2147467263;
        
        /// <summary>
        /// E_NOINTERFACE: The method does not support this interface.
        /// </summary>
        public const int E_NOINTERFACE = -2147467262;

        /// <summary>
        /// E_FAIL: An undetermined error occurred.
        /// </summary>
        public const int E_FAIL = -2147467259;

        /// <summary>
        /// E_UNEXPECTED: An unexpected error occurred.
        /// </summary>
        public const int E_UNEXPECTED = -2147418113;

        /// <summary>
        /// E_ACCESSDENIED: Access denied.
        /// </summary>
        public const int E_ACCESSDENIED = -2147024891;

        /// <summary>
        /// E_OUTOFMEMORY: Out of memory.
        /// </summary>
        public const int E_OUTOFMEMORY = -2147024882;
        
        /// <summary>
        /// E_INVALIDARG: One or more arguments are not valid.
        /// </summary>
        public const int E_INVALIDARG = -2147024809;

        /// <summary>
        /// DISP_E_MEMBERNOTFOUND: The requested member does not exist.
        /// </summary>
        public const int DISP_E_MEMBERNOTFOUND = -2147352573;
        
        /// <summary>
        /// DISP_E_PARAMNOTFOUND: The specified parameter was not found.
        /// </summary>
        public const int DISP_E_PARAMNOTFOUND = -2147352572;
        
        /// <summary>
        /// DISP_E_TYPEMISMATCH: The type of a parameter does not match the expected type.
        /// </summary>
        public const int DISP_E_TYPEMISMATCH = -2147352571;
        
        /// <summary>
        /// DISP_E_UNKNOWNNAME: The requested member does not exist, or the call to Invoke tried to set the value of a read-only property.
        /// </summary>
        public const int DISP_E_UNKNOWNNAME = -2147352570;
        
        /// <summary>
        /// DISP_E_BADVARTYPE: The variant type is not valid.
        /// </summary>
        public const int DISP_E_BADVARTYPE = -2147352568;
        
        /// <summary>
        /// DISP_E_EXCEPTION: The application needs to raise an exception. In this case, the structure passed in pExcepInfo should be filled in.
        /// </summary>
        public const int DISP_E_EXCEPTION = -2147352567;

        /// <summary>
        /// DISP_E_OVERFLOW: The data is too large to fit into the specified data type.
        /// </summary>
        public const int DISP_E_OVERFLOW = -2147352566;
        
        /// <summary>
        /// DISP_E_BADINDEX: An array index is out of bounds.
        /// </summary>
        public const int DISP_E_BADINDEX = -2147352565;
        
        /// <summary>
        /// DISP_E_BADPARAMCOUNT: The method expected a different number of parameters.
        /// </summary>
        public const int DISP_E_BADPARAMCOUNT = -2147352562;
        
        /// <summary>
        /// DISP_E_PARAMNOTOPTIONAL: A required parameter was omitted.
        /// </summary>
        public const int DISP_E_PARAMNOTOPTIONAL = -2147352561;
    }
}
