using System;
using System.Collections;
using System.ComponentModel;
using Microsoft.WindowsCE.Forms;
using ComInterop.Marshalling;


namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents a COM object with automation interface (IDispatch).
    /// </summary>
    public class ComObject : Component, IDisposable, IEnumerable
    {
        /// <summary>
        /// Initializes a new instance of the ComObject class.
        /// </summary>
        public ComObject()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ComObject class using the specified ProgID.
        /// </summary>
        /// <param name="progID">The ProgID used to identify the COM object class.</param>
        public ComObject(string progID)
        {
            // Throws ComException when the ProgID cannot be opened.
            this.ProgID = progID;
        }

        /// <summary>
        /// Initializes a new instance of the ComObject class using the specified handle.
        /// </summary>
        /// <param name="handle">A handle to the COM object.</param>
        public ComObject(IntPtr handle)
        {
            // The given handle is taken over through the Handle setter.
            this.Handle = handle;
        }

        /// <summary>
        /// Finalizes a ComObject and releases associated resources.
        /// </summary>
        ~ComObject()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Releases all the unmanaged resources used by the ComObject.
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the Component and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">Set to false if finalizing to release only the unmanaged resources used by the Component.</param>
        protected override void Dispose(bool disposing)
        {
            // From the finalizer the event window is not disposed, because it is a managed object
            // that may already have been finalized.
            this.ReleaseObject(!disposing);
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns an IEnumerator that can iterate through the items within the object.
        /// </summary>
        /// <returns>An IEnumerator for the object.</returns>
        public virtual IEnumerator GetEnumerator()
        {
            // Each call opens a new enumerator. foreach disposes it at loop end; other callers
            // must dispose it themselves.
            return new ComEnumerator(this);
        }

        /// <summary>
        /// Calls a member of the object's automation interface (IDispatch).
        /// </summary>
        /// <param name="member">The name of the member.</param>
        /// <param name="flags">The bind flags.</param>
        /// <param name="parameters">An array of parameters passed to the member. The OutParameter class can be used to pass by-reference values.</param>
        /// <returns>The return value of the method call.</returns>
        public virtual object Invoke(string member, InvokeFlags flags, params object[] parameters)
        {
            object result = null;

            IntPtr hParams  = IntPtr.Zero;
            IntPtr hResult  = IntPtr.Zero;
            IntPtr hExcep   = IntPtr.Zero;
            IntPtr hRefParam = IntPtr.Zero;

            try
            {
                string msg = null;

                // All arguments travel as one wrapped array. OutParameter slots are read back by
                // the same index after the call.
                int hr = ComNativeBridge.WrapVariant(parameters, out hParams);

                if (hr >= 0)
                {
                    // InvokeFlags is narrowed to 16 bits for the bridge call.
                    hr = ComNativeBridge.InvokeNamedSafe(this._objHandle, member, (ushort) flags, hParams, out hResult, out hExcep);

                    if (hr >= 0)
                    {
                        // A zero result handle leaves the return value null.
                        if (hResult != IntPtr.Zero)
                        {
                            hr = ComNativeBridge.UnwrapVariant(hResult, out result);
                        }

                        if (hr >= 0)
                        {
                            for (int i = 0; i < parameters.Length; i++)
                            {
                                if (parameters[i] is OutParameter)
                                {
                                    // Only OutParameter slots are read back, by position. Other
                                    // arguments are never changed.
                                    ComNativeBridge.GetElement(hParams, i, out hRefParam);
                                    if (hRefParam != IntPtr.Zero)
                                    {
                                        object value = null;
                                        ComNativeBridge.UnwrapVariant(hRefParam, out value);
                                        ((OutParameter) parameters[i]).Value = value;
                                        ComNativeBridge.DisposeHandle(hRefParam);
                                        // Zeroed after disposal so the finally block does not
                                        // release it twice.
                                        hRefParam = IntPtr.Zero;
                                    }
                                }
                            }
                        }
                    }
                    else if (hExcep != IntPtr.Zero)
                    {
                        object excep = null;
                        ComNativeBridge.UnwrapVariant(hExcep, out excep);
                        // Only a string payload becomes the message. Otherwise ComException looks
                        // up text from the code.
                        if (excep is string)
                        {
                            msg = excep as string;
                        }
                    }
                }

                if (hr < 0)
                {
                    throw new ComException(hr, msg);
                }
            }
            finally
            {
                // Every handle is released whether the call succeeds or throws.
                if (hRefParam != IntPtr.Zero) ComNativeBridge.DisposeHandle(hRefParam);
                if (hExcep    != IntPtr.Zero) ComNativeBridge.DisposeHandle(hExcep);
                if (hResult   != IntPtr.Zero) ComNativeBridge.DisposeHandle(hResult);
                if (hParams   != IntPtr.Zero) ComNativeBridge.DisposeHandle(hParams);
            }

            return result;
        }

        /// <summary>
        /// Gets the interface name of the hosted COM object.
        /// </summary>
        /// <returns>The interface name.</returns>
        public virtual string GetInterfaceName()
        {
            return ComNativeBridge.ReadBstr(this._objHandle);
        }

        /// <summary>
        /// Gets the interface GUID of the hosted COM object.
        /// </summary>
        /// <returns>The interface GUID.</returns>
        public virtual Guid GetInterfaceGuid()
        {
            return ComNativeBridge.ReadGuid(this._objHandle);
        }
        
        /// <summary>
        /// Gets or sets the handle to the hosted COM object.
        /// </summary>
        public virtual IntPtr Handle
        {
            get
            {
                return this._objHandle;
            }
            set
            {
                // The previous object and its event window are released first. Assigning
                // IntPtr.Zero leaves the object empty, and ProgID reads empty afterwards.
                this.ReleaseObject(false);
                
                if (value != IntPtr.Zero)
                {
                    ComNativeBridge.AddRef(value);
                    this._objHandle = value;
                    
                    // Subscribers added before an object existed get their event window attached
                    // now.
                    if (this._comEvent != null)
                    {
                        this.ConnectEvents();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the ProgID used to identify the hosted COM object class.
        /// </summary>
        public virtual string ProgID
        {
            get
            {
                return this._progid;
            }
            set
            {
                // As with Handle, the old object is released first, and null or empty only clears.
                this.ReleaseObject(false);

                if (value != null && value.Length > 0)
                {
                    int hr = ComNativeBridge.OpenByName(value, out this._objHandle);
                    
                    if (hr < 0)
                    {
                        // On failure ProgID stays empty and no event window is attached.
                        throw new ComException(hr);
                    }

                    this._progid = value;

                    if (this._comEvent != null)
                    {
                        this.ConnectEvents();
                    }
                }
            }
        }

        /// <summary>
        /// Occurs when the hosted COM object fires an event.
        /// </summary>
        public event ComEventHandler ComEvent
        {
            add
            {
                // The event window is attached only for the first subscriber.
                if (this._comEvent == null)
                {
                    this.ConnectEvents();
                }

                // Removing before adding keeps the same delegate from being subscribed twice.
                this._comEvent -= value;
                this._comEvent += value;
            }
            remove
            {
                this._comEvent -= value;

                // Dropping the last subscriber detaches the event window.
                if (this._comEvent == null)
                {
                    this.DisconnectEvents(false);
                }
            }
        }

        /// <summary>
        /// Raises the ComEvent event.
        /// </summary>
        /// <param name="e">A ComEventArgs that contains the event data.</param>
        protected virtual void OnComEvent(ComEventArgs e)
        {
            if (this._comEvent != null)
            {
                this._comEvent(this, e);
            }
        }

        private void ReleaseObject(bool calledFromFinalizer)
        {
            // Must run while _objHandle is still set, because detaching passes the handle together
            // with the cookie.
            this.DisconnectEvents(calledFromFinalizer);
            
            if (this._objHandle != IntPtr.Zero)
            {
                ComNativeBridge.Release(this._objHandle);
            }

            this._objHandle = IntPtr.Zero;
            this._progid    = String.Empty;
        }

        private void ConnectEvents()
        {
            // Keeps a single event window per object.
            this.DisconnectEvents(false);

            if (this._objHandle != IntPtr.Zero)
            {
                // With no object nothing is attached. Handle or ProgID attaches a window later if
                // subscribers remain.
                this._hWnd = new ComEventWindow(this);

                int hr = ComNativeBridge.Advise(this._objHandle, this._hWnd.Hwnd, out this._cookie);

                // On failure the subscription is kept but no events arrive. _hWnd is cleared, so
                // DisconnectEvents skips the bridge call.
                if (hr < 0)
                {
                    this._hWnd.Dispose();
                    this._hWnd  = null;
                    this._cookie = 0;
                }
            }
        }

        private void DisconnectEvents(bool calledFromFinalizer)
        {
            if (this._hWnd != null)
            {
                ComNativeBridge.Unadvise(this._objHandle, this._cookie);

                // From a finalizer the managed window is left to its own finalizer.
                if (!calledFromFinalizer)
                {
                    this._hWnd.Dispose();
                }
            }

            this._hWnd   = null;
            this._cookie = 0;
        }

        /// <summary>
        /// Adds a control license to the current process.
        /// </summary>
        /// <param name="license">The control license text.</param>
        public static void AddLicense(string license)
        {
            ComNativeBridge.RegisterNameValue(license);
        }

        /// <summary>
        /// Adds a managed wrapper class for an event interface.
        /// </summary>
        /// <param name="guid">The interface GUID.</param>
        /// <param name="type">Wrapper class type.</param>
        public static void AddWrapper(Guid guid, Type type)
        {
            ComNativeBridge.RegisterComClass(guid, type);
        }

        /// <summary>
        /// Disposes the object(s) held by an IDisposable or array.
        /// </summary>
        /// <param name="o">The object or array to dispose.</param>
        public static void DeepDispose(object o)
        {
            // A disposable is disposed without looking inside it. Null does nothing.
            IDisposable d = o as IDisposable;
            
            if (d != null)
            {
                d.Dispose();
            }
            else
            {
                Array a = o as Array;
                
                if (a != null)
                {
                    Type t = o.GetType().GetElementType();
                    // Recurses only into arrays whose elements could hold disposables, such as
                    // object[], IDisposable[] or nested arrays. Arrays like int[] are skipped.
                    if (t == null || t == typeof(object) || typeof(IDisposable).IsAssignableFrom(t) || typeof(Array).IsAssignableFrom(t))
                    {
                        foreach (object item in a)
                        {
                            DeepDispose(item);
                        }
                    }
                }
                else
                {
                    OutParameter p = o as OutParameter;
                    
                    if (p != null)
                    {
                        // The held value is disposed, not the OutParameter itself.
                        DeepDispose(p.Value);
                    }
                }
            }
        }

        private class ComEventWindow : Microsoft.WindowsCE.Forms.MessageWindow
        {
            /// <summary>
            /// Equal to WM_USER, the first message number free for private use.
            /// </summary>
            private const int WM_COM_EVENT = 0x0400;

            public ComEventWindow(ComObject owner)
            {
                this._owner = owner;
            }

            protected override void WndProc(ref Message m)
            {
                // Base handling runs first. Result is then overwritten for COM event messages.
                base.WndProc(ref m);

                if (m.Msg == WM_COM_EVENT)
                {
                    m.Result = IntPtr.Zero;

                    object[] parameters = null;

                    try
                    {
                        string eventName = null;

                        // WParam holds an array whose element 0 is the event name. On failure,
                        // elements 1 and 2 receive the error code and message.
                        if (m.WParam != IntPtr.Zero)
                        {
                            object name = null;
                            ComNativeBridge.UnwrapVariant(m.WParam, out name);
                            if (name is object[])
                            {
                                object[] arr = name as object[];
                                if (arr.Length >= 1 && arr[0] is string)
                                {
                                    eventName = (string) arr[0];
                                }
                            }
                        }

                        // A missing name becomes an empty string, so handlers never see null.
                        if (eventName == null)
                        {
                            eventName = String.Empty;
                        }

                        if (m.LParam != IntPtr.Zero)
                        {
                            object parms = null;
                            ComNativeBridge.UnwrapVariant(m.LParam, out parms);
                            if (parms is object[])
                            {
                                parameters = parms as object[];
                            }
                        }

                        if (parameters == null)
                        {
                            // Handlers always get an array, which is empty when the event has no
                            // parameters.
                            parameters = new object[0];
                        }

                        ComEventArgs e = new ComEventArgs(eventName, parameters);
                        this._owner.OnComEvent(e);

                        // After handlers return, OutParameter values are written back into the
                        // LParam array at the same index.
                        for (int i = 0; i < parameters.Length; i++)
                        {
                            if (parameters[i] is OutParameter)
                            {
                                IntPtr hParam = IntPtr.Zero;
                                ComNativeBridge.WrapVariant(parameters[i], out hParam);
                                if (hParam != IntPtr.Zero)
                                {
                                    ComNativeBridge.PutElement(m.LParam, i, hParam);
                                    ComNativeBridge.DisposeHandle(hParam);
                                }
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // Exceptions other than ComException report E_FAIL. The code is declared
                        // as object so that the boxed value is wrapped.
                        object hr = ErrorCodes.E_FAIL;

                        if (e is ComException)
                        {
                            hr = ((ComException) e).ErrorCode;
                        }

                        IntPtr hError = IntPtr.Zero;
                        ComNativeBridge.WrapVariant(hr, out hError);
                        if (hError != IntPtr.Zero)
                        {
                            ComNativeBridge.PutElement(m.WParam, 1, hError);
                            ComNativeBridge.DisposeHandle(hError);
                        }
                        
                        object msg = e.Message;
                        IntPtr hMessage = IntPtr.Zero;
                        ComNativeBridge.WrapVariant(msg, out hMessage);
                        if (hMessage != IntPtr.Zero)
                        {
                            ComNativeBridge.PutElement(m.WParam, 2, hMessage);
                            ComNativeBridge.DisposeHandle(hMessage);
                        }

                        // Signals that error details were written into WParam.
                        m.Result = (IntPtr) ErrorCodes.DISP_E_EXCEPTION;
                    }
                    finally
                    {
                        // Runs after write-back, so handlers must not keep parameter objects.
                        ComObject.DeepDispose(parameters);
                    }
                }
            }

            private ComObject _owner;
        }

        private string _progid = String.Empty;
        private IntPtr _objHandle = IntPtr.Zero;
        private ComEventHandler _comEvent = null;
        private ComEventWindow _hWnd = null;
        private uint _cookie = 0;
    }
}
