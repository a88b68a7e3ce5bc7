/*
 * Wraps a COM-style RPC client object. Each property and method sends its member name, flags and
 * arguments to the base ComObject's Invoke, then casts the returned object to the declared type.
 * Reads and methods pass Method with PropertyGet, and writes pass PropertyPut with PropertyPutRef.
 * The Error, Request and Response wrappers are fetched once and cached in fields, so later reads
 * return the same instance, and Dispose releases them. Events from the wrapped object arrive
 * through the base ComEvent, and HandleComEvent turns the one named SubmitComplete into the .NET
 * SubmitComplete event.
 */
namespace Selmelin.ViaXML2
{
    using System;
    using System.Runtime.CompilerServices;
    using Selmelin.CFCOM;

    public class VxRpcClient : ComObject
    {
        /// <summary>
        /// Delegate list behind the SubmitComplete event. It stays null until a handler is added,
        /// which is why OnSubmitComplete checks it before calling.
        /// </summary>
        private EventHandler submitComplete;
        /// <summary>
        /// Filled lazily by the Error, Request and Response getters. Null means not fetched yet, or
        /// the fetch returned null. Dispose releases whichever of these are set.
        /// </summary>
        private VxErrorInfo error = null;
        private VxRpcRequest request = null;
        private VxRpcResponse response = null;

        /// <summary>
        /// Creates a new wrapped object from the identifier string passed to the base constructor.
        /// </summary>
        public VxRpcClient() : 
            base("ViaXML2.VXRPCClient")
        {
            // Hooks the base event stream so SubmitComplete can be forwarded. This constructor
            // subscribes directly, and the license-key constructor subscribes through this(), so
            // each subscribes once.
            base.ComEvent += new ComEventHandler(this.HandleComEvent);
        }

        /// <summary>
        /// Runs the parameterless constructor first, so the wrapped object exists and the event
        /// hook is in place before LicenseKey is written through Invoke.
        /// </summary>
        public VxRpcClient(string licenseKey) : this()
        {
            this.LicenseKey = licenseKey;
        }

        /// <summary>
        /// Wraps an existing handle instead of creating a new object. It does not chain to the
        /// parameterless constructor, so it must subscribe to ComEvent itself.
        /// </summary>
        public VxRpcClient(IntPtr handle) : 
            base(handle)
        {
            base.ComEvent += new ComEventHandler(this.HandleComEvent);
        }

        /// <summary>
        /// The runtime runs this once, before the first instance is built or a static member is
        /// used, so Wrappers.Initialize precedes any Invoke from this class.
        /// </summary>
        static VxRpcClient()
        {
            Wrappers.Initialize();
            return;
        }

        public void Cancel()
        {
            // Sends an empty argument array and discards whatever Invoke returns, as Reset and
            // Submit also do.
            this.Invoke("Cancel", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        /// <summary>
        /// With disposing true, the cached child wrappers are released before the base releases
        /// this object. With disposing false, only base.Dispose runs. Any Error, Request or
        /// Response instance a caller obtained is disposed here too, so it must not be used after
        /// the client is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.error != null)
                {
                    this.error.Dispose();
                }
                if (this.request != null)
                {
                    this.request.Dispose();
                }
                if (this.response != null)
                {
                    this.response.Dispose();
                }
            }
            base.Dispose(disposing);
            return;
        }

        public void Reset()
        {
            this.Invoke("Reset", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        public void Submit()
        {
            this.Invoke("Submit", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        public bool AcceptCompression
        {
            get
            {
                // This is an unboxing cast, so it throws if Invoke returns null or anything other
                // than a boxed bool.
                return (bool) this.Invoke("AcceptCompression", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                // Setters pass the new value as the single argument with the put flags. They never
                // touch the cached wrapper fields.
                this.Invoke("AcceptCompression", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public bool AcceptCookies
        {
            get
            {
                return (bool) this.Invoke("AcceptCookies", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("AcceptCookies", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string Action
        {
            get
            {
                return (string) this.Invoke("Action", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Action", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public event EventHandler SubmitComplete
        {
            // Synchronized makes add and remove lock on this instance, so concurrent subscriptions
            // and removals cannot lose each other's handlers.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.submitComplete += value;
                return;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.submitComplete -= value;
                return;
            }
        }

        public bool Busy
        {
            get
            {
                return (bool) this.Invoke("Busy", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
        }

        public VxCompressionConstants CompressionMethod
        {
            get
            {
                // The enum cast does no range check, so a number with no matching named constant
                // still comes back as an enum value.
                return (VxCompressionConstants) this.Invoke("CompressionMethod", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("CompressionMethod", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        /// <summary>
        /// Raises SubmitComplete with this client as sender, and does nothing when no handler is
        /// subscribed. Override it to react before, or instead of, the handlers.
        /// </summary>
        protected virtual void OnSubmitComplete(EventArgs e)
        {
            if (this.submitComplete != null)
            {
                this.submitComplete(this, e);
            }
            return;
        }

        public VxErrorInfo Error
        {
            get
            {
                // Fetched on first read and cached. If Invoke returns null, the field stays null
                // and the next read asks again. A non-null result of another type makes the cast
                // throw.
                if (this.error == null)
                {
                    this.error = (VxErrorInfo) this.Invoke("Error", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
                }
                return this.error;
            }
        }

        /// <summary>
        /// Dispatches on the event name. Only SubmitComplete is forwarded, and any other name,
        /// including null, falls through and is ignored.
        /// </summary>
        private void HandleComEvent(object sender, ComEventArgs e)
        {
            switch (e.Name)
            {
                case "SubmitComplete":
                    // The incoming event arguments are dropped, and handlers always receive
                    // EventArgs.Empty.
                    this.OnSubmitComplete(EventArgs.Empty);
                    return;
            }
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

        public VxModeConstants Mode
        {
            get
            {
                return (VxModeConstants) this.Invoke("Mode", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Mode", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string Password
        {
            get
            {
                return (string) this.Invoke("Password", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Password", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string ProxyHost
        {
            get
            {
                return (string) this.Invoke("ProxyHost", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("ProxyHost", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string ProxyPassword
        {
            get
            {
                return (string) this.Invoke("ProxyPassword", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("ProxyPassword", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public int ProxyPort
        {
            get
            {
                return (int) this.Invoke("ProxyPort", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("ProxyPort", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string ProxyUsername
        {
            get
            {
                return (string) this.Invoke("ProxyUsername", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("ProxyUsername", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        /// <summary>
        /// Same lazy caching as Error. Every caller shares this instance, and it is disposed along
        /// with the client.
        /// </summary>
        public VxRpcRequest Request
        {
            get
            {
                if (this.request == null)
                {
                    this.request = (VxRpcRequest) this.Invoke("Request", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
                }
                return this.request;
            }
        }

        public VxEncodingConstants RequestEncoding
        {
            get
            {
                return (VxEncodingConstants) this.Invoke("RequestEncoding", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("RequestEncoding", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public VxRpcResponse Response
        {
            get
            {
                if (this.response == null)
                {
                    this.response = (VxRpcResponse) this.Invoke("Response", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
                }
                return this.response;
            }
        }

        public VxEncodingConstants ResponseEncoding
        {
            get
            {
                return (VxEncodingConstants) this.Invoke("ResponseEncoding", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("ResponseEncoding", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public int Timeout
        {
            get
            {
                return (int) this.Invoke("Timeout", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Timeout", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string URL
        {
            get
            {
                return (string) this.Invoke("URL", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("URL", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string Username
        {
            get
            {
                return (string) this.Invoke("Username", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Username", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }
    }
}
