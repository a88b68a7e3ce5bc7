/*
 * Wraps an RPC fault object with string properties and a Detail value, forwarding each member by
 * name to the base Invoke. Only Detail keeps local state: its last fetched value is held so it can
 * be disposed later.
 */
namespace Selmelin.ViaXML2
{
    using System;
    using Selmelin.CFCOM;

    public class VxRpcFault : ComObject
    {
        /// <summary>
        /// Holds the last value returned by the Detail getter, kept so it can be disposed when
        /// replaced or when this wrapper is disposed. The Detail setter never updates it.
        /// </summary>
        private object detail = null;

        public VxRpcFault() : 
            base("ViaXML2.VXRpcFault")
        {
        }

        public VxRpcFault(IntPtr handle) : 
            base(handle)
        {
        }

        static VxRpcFault()
        {
            Wrappers.Initialize();
            return;
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the held detail only if it implements IDisposable. Plain values such as
            // strings or numbers are left alone, and the base always runs.
            if ((disposing && (this.detail is IDisposable)))
            {
                (this.detail as IDisposable).Dispose();
            }
            base.Dispose(disposing);
            return;
        }

        public void Reset()
        {
            this.Invoke("Reset", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        public string Actor
        {
            get
            {
                return (string) this.Invoke("Actor", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Actor", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string Code
        {
            get
            {
                return (string) this.Invoke("Code", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("Code", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public object Detail
        {
            get
            {
                // Each read disposes the previously returned detail and then fetches a fresh one.
                // A reference from an earlier read must not be used after Detail is read again.
                if (this.detail is IDisposable)
                {
                    (this.detail as IDisposable).Dispose();
                }
                return (this.detail = this.Invoke("Detail", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]));
            }
            set
            {
                // Writes go straight to the wrapped object, and the value held from the last read
                // stays as it was.
                this.Invoke("Detail", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }

        public string String
        {
            get
            {
                return (string) this.Invoke("String", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
            set
            {
                this.Invoke("String", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { value });
                return;
            }
        }
    }
}
