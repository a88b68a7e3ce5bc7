/*
 * Wraps an RPC response with the same pass-through properties and Parse/Serialize calls as the
 * request wrapper, plus a Fault and a Results collection. Results is fetched once and cached.
 * Fault is fetched again on every read, and each read disposes the wrapper returned by the
 * previous one. Dispose releases whichever of the two wrappers is held.
 */
namespace Selmelin.ViaXML2
{
    using System;
    using Selmelin.CFCOM;

    public class VxRpcResponse : ComObject
    {
        /// <summary>
        /// Holds the last Fault wrapper handed out and the cached Results wrapper. Both are
        /// disposed along with the response.
        /// </summary>
        private VxRpcFault fault = null;
        private VxRpcParameters results = null;

        public VxRpcResponse() : 
            base("ViaXML2.VXRpcResponse")
        {
        }

        public VxRpcResponse(IntPtr handle) : 
            base(handle)
        {
        }

        static VxRpcResponse()
        {
            Wrappers.Initialize();
            return;
        }

        protected override void Dispose(bool disposing)
        {
            // Child wrappers are released only when disposing is true, and the base runs
            // afterwards in either case.
            if (disposing)
            {
                if (this.fault != null)
                {
                    this.fault.Dispose();
                }
                if (this.results != null)
                {
                    this.results.Dispose();
                }
            }
            base.Dispose(disposing);
            return;
        }

        public void Parse(VxByteStream stream)
        {
            this.Invoke("Parse", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { stream });
            return;
        }

        public void Parse(VxByteStream stream, VxEncodingConstants encoding)
        {
            this.Invoke("Parse", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { stream, encoding });
            return;
        }

        public void Reset()
        {
            this.Invoke("Reset", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        public void Serialize(VxByteStream stream)
        {
            this.Invoke("Serialize", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { stream });
            return;
        }

        public void Serialize(VxByteStream stream, VxEncodingConstants encoding)
        {
            this.Invoke("Serialize", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { stream, encoding });
            return;
        }

        public VxRpcFault Fault
        {
            get
            {
                // Disposes the previous fault before fetching, so any Fault reference kept from an
                // earlier read is already disposed after this call.
                if (this.fault != null)
                {
                    this.fault.Dispose();
                }
                // Uses as rather than a cast. A null result, or an object of another type, yields
                // null instead of throwing, and the field then holds null.
                return (this.fault = this.Invoke("Fault", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]) as VxRpcFault);
            }
            set
            {
                // Passes the given fault to the wrapped object without storing it. The held field
                // still refers to the last read, and this call does not dispose it.
                this.Invoke("Fault", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string LicenseKey
        {
            get
            {
                return (string) this.Invoke("LicenseKey", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("LicenseKey", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string MethodName
        {
            get
            {
                return (string) this.Invoke("MethodName", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("MethodName", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string MethodURI
        {
            get
            {
                return (string) this.Invoke("MethodURI", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("MethodURI", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public VxProtocolConstants Protocol
        {
            get
            {
                return (VxProtocolConstants) this.Invoke("Protocol", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Protocol", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public VxRpcParameters Results
        {
            get
            {
                // Cached lazily like Request.Parameters, so every caller shares this instance
                // until the response is disposed.
                if (this.results == null)
                {
                    this.results = (VxRpcParameters) this.Invoke("Results", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
                }
                return this.results;
            }
        }
    }
}
