/*
 * Wraps an RPC request. Method name, method URI, protocol and license key are plain pass-through
 * properties, and Parse and Serialize exchange the request with a VxByteStream. The Parameters
 * collection wrapper is fetched once, cached, and disposed together with the request.
 */
namespace Selmelin.ViaXML2
{
    using System;
    using Selmelin.CFCOM;

    public class VxRpcRequest : ComObject
    {
        /// <summary>
        /// Cached Parameters wrapper. It stays null until the first read and is released by
        /// Dispose.
        /// </summary>
        private VxRpcParameters parameters = null;

        public VxRpcRequest() : 
            base("ViaXML2.VXRpcRequest")
        {
        }

        public VxRpcRequest(IntPtr handle) : 
            base(handle)
        {
        }

        static VxRpcRequest()
        {
            Wrappers.Initialize();
            return;
        }

        /// <summary>
        /// Releases the cached Parameters wrapper before the base. A collection taken from
        /// Parameters therefore becomes unusable once the request is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if ((disposing && (this.parameters != null)))
            {
                this.parameters.Dispose();
            }
            base.Dispose(disposing);
            return;
        }

        /// <summary>
        /// Only the stream object goes in the argument array. The two-argument overloads add the
        /// encoding as a second argument, while these one-argument ones send none.
        /// </summary>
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

        public VxRpcParameters Parameters
        {
            get
            {
                if (this.parameters == null)
                {
                    // The first read fetches and caches the collection. A non-null result of
                    // another type makes the cast throw, and a null result is fetched again on the
                    // next read.
                    this.parameters = (VxRpcParameters) this.Invoke("Parameters", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
                }
                return this.parameters;
            }
        }

        public VxProtocolConstants Protocol
        {
            get
            {
                // The enum cast has no range check, so undefined numbers pass through as they are.
                return (VxProtocolConstants) this.Invoke("Protocol", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Protocol", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }
    }
}
