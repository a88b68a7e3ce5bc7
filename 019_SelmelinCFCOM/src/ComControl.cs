using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ComInterop.Marshalling;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents a Windows control hosting a COM object.
    /// </summary>
    public class ComControl : Control
    {
        #region Coredll methods

        /// <summary>
        /// GetCapture is read right after Capture is set, so it returns this control's own native
        /// window. That window becomes the parent handle passed to the bridge.
        /// </summary>
        [DllImport("coredll", EntryPoint = "GetCapture")]
        private static extern IntPtr GetCapture();
        
        [DllImport("coredll", EntryPoint = "SetFocus")]
        private static extern IntPtr SetFocus(IntPtr hWnd);

        [DllImport("coredll", EntryPoint = "MoveWindow")]
        private static extern bool MoveWindow(IntPtr hWnd, int X, int Y, int nWidth, int nHeight, bool bRepaint);

        [DllImport("coredll", EntryPoint = "DestroyWindow")]
        private static extern bool DestroyWindow(IntPtr hWnd);

        #endregion

        /// <summary>
        /// Initializes a new instance of the ComControl class.
        /// </summary>
        public ComControl()
        {
            // Default size for a new control. The hosted window is resized to match on every
            // resize.
            this.Bounds = new Rectangle(0, 0, 120, 80);
        }

        /// <summary>
        /// Finalizes a ComControl and releases associated resources.
        /// </summary>
        ~ComControl()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the Control and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">Set to false if finalizing to release only the unmanaged resources used by the Control.</param>
        protected override void Dispose(bool disposing)
        {
            // From the finalizer the inner ComObject is left alone, because it may already have
            // been finalized. The hosted window is still destroyed.
            this.ReleaseObject(!disposing);
            base.Dispose(disposing);
        }

        /// <summary>
        /// Invokes a member of the hosted COM object.
        /// </summary>
        /// <param name="member">The name of the member.</param>
        /// <param name="flags">The bind flags.</param>
        /// <param name="parameters">An array of parameters passed to the member. The OutParameter class can be used to pass by-reference values.</param>
        /// <returns>The return value of the method call.</returns>
        public virtual object Invoke(string member, InvokeFlags flags, params object[] parameters)
        {
            return this._comObject.Invoke(member, flags, parameters);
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
                // The existing object and window are released first, so assigning null or an empty
                // string only clears the control.
                this.ReleaseObject(false);

                if (value != null && value.Length > 0)
                {
                    // Toggling Capture briefly makes this control the capture window, so
                    // GetCapture returns its handle.
                    this.Capture = true;
                    this._captured = GetCapture();
                    this.Capture = false;
                    
                    IntPtr hObject = IntPtr.Zero;
                    // On success the bridge fills in the hosted window handle and an object
                    // handle.
                    int hr = ComNativeBridge.CreateControl(this._captured, value, out this._hwnd, out hObject);

                    if (hr >= 0)
                    {
                        // Handed to the ComObject before Release is called on the local copy.
                        // Event subscriptions already held by the ComObject are attached at this
                        // point.
                        this._comObject.Handle = hObject;
                        ComNativeBridge.Release(hObject);
                        this._progid = value;
                    }
                    else
                    {
                        // On failure ProgID stays empty, because ReleaseObject already cleared it.
                        throw new ComException(hr);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the hosted COM object instance.
        /// </summary>
        public virtual ComObject ComObject
        {
            get
            {
                return this._comObject;
            }
        }

        /// <summary>
        /// Occurs when the hosted COM object fires an event.
        /// </summary>
        public event ComEventHandler ComEvent
        {
            add
            {
                // Subscriptions live on the inner ComObject, so handlers receive that ComObject as
                // sender, not this control.
                this._comObject.ComEvent += value;
            }
            remove
            {
                this._comObject.ComEvent -= value;
            }
        }

        /// <summary>
        /// Raises the GotFocus event.
        /// </summary>
        /// <param name="e">An EventArgs that contains the event data.</param>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            if (this._hwnd != IntPtr.Zero)
            {
                // Focus is passed on so keyboard input reaches the hosted window.
                SetFocus(this._hwnd);
            }
        }

        /// <summary>
        /// Raises the Resize event.
        /// </summary>
        /// <param name="e">An EventArgs that contains the event data.</param>
        protected override void OnResize(EventArgs e)
        {
            if (this._hwnd != IntPtr.Zero)
            {
                // The hosted window always fills this control from its top-left corner.
                MoveWindow(this._hwnd, 0, 0, this.Width, this.Height, true);
            }
            base.OnResize(e);
        }

        private void ReleaseObject(bool calledFromFinalizer)
        {
            if (!calledFromFinalizer)
            {
                this._comObject.Dispose();
            }

            if (this._hwnd != IntPtr.Zero)
            {
                DestroyWindow(this._hwnd);
            }
            
            // Cleared so that ProgID reads empty and focus and resize stop forwarding.
            this._progid   = String.Empty;
            this._captured = IntPtr.Zero;
            this._hwnd     = IntPtr.Zero;
        }

        /// <summary>
        /// Adds a control license to the current process.
        /// </summary>
        /// <param name="license">The control license text.</param>
        public static void AddLicense(string license)
        {
            ComNativeBridge.RegisterNameValue(license);
        }

        private string _progid = String.Empty;
        private IntPtr _captured = IntPtr.Zero;
        private IntPtr _hwnd = IntPtr.Zero;
        private ComObject _comObject = new ComObject();
    }
}
