using System;
using System.Collections;
using ComInterop.Marshalling;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Represents an enumerator object used to iterate the items within a COM collection.
    /// </summary>
    public class ComEnumerator : IDisposable, IEnumerator
    {
        /// <summary>
        /// Initializes a new instance of the ComEnumerator class.
        /// </summary>
        /// <param name="collection">The ComObject instance whose items the ComEnumerator object iterates.</param>
        public ComEnumerator(ComObject collection)
        {
            // Throws NullReferenceException for a null collection and ComException when the bridge
            // fails.
            int hr = ComNativeBridge.NewEnum(collection.Handle, out this._hEnumObject);
            if (hr < 0)
            {
                throw new ComException(hr);
            }
        }

        /// <summary>
        /// Finalizes a ComEnumerator instance and releases associated resources.
        /// </summary>
        ~ComEnumerator()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Releases all the resources used by the ComEnumerator.
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the ComEnumerator and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">Set to false if finalizing to release only the unmanaged resources used by the ComEnumerator.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only the current item is disposed, and only when not finalizing. Items returned
            // earlier belong to the caller.
            if (disposing && this._value != null && this._value is IDisposable)
            {
                ((IDisposable) this._value).Dispose();
            }
            if (this._hEnumObject != IntPtr.Zero)
            {
                // Released even from the finalizer. Zeroing the handle makes a second Dispose a
                // no-op for it.
                ComNativeBridge.Release(this._hEnumObject);
                this._hEnumObject = IntPtr.Zero;
            }
            this._value = null;
        }

        /// <summary>
        /// Sets the enumerator to its initial position, which is before the first item in the collection.
        /// </summary>
        public virtual void Reset()
        {
            // Throws before the current item is touched, so on failure Current keeps its value.
            int hr = ComNativeBridge.EnumReset(this._hEnumObject);
            if (hr < 0)
            {
                throw new ComException(hr);
            }
            if (this._value != null)
            {
                if (this._value is IDisposable)
                {
                    ((IDisposable) this._value).Dispose();
                }
                this._value = null;
            }
        }

        /// <summary>
        /// Advances the enumerator to the next item of the collection.
        /// </summary>
        /// <returns>True if the enumerator was successfully advanced to the next item; False if the enumerator has pass the end of the collection.</returns>
        public virtual bool MoveNext()
        {
            // Cleared first, so Current is null after the end or after an exception. The previous
            // item is dropped, not disposed.
            this._value = null;

            IntPtr hValue = IntPtr.Zero;

            try
            {
                int hr = ComNativeBridge.EnumNext(this._hEnumObject, out hValue);
                // A success result with a zero handle marks the end of the collection.
                if (hr >= 0 && hValue != IntPtr.Zero)
                {
                    hr = ComNativeBridge.UnwrapVariant(hValue, out this._value);
                }
                if (hr < 0)
                {
                    throw new ComException(hr);
                }
            }
            finally
            {
                if (hValue != IntPtr.Zero)
                {
                    // The item handle is released even when unwrapping throws.
                    ComNativeBridge.DisposeHandle(hValue);
                }
            }

            // An item that unwraps to null also ends the enumeration.
            return (this._value != null);
        }

        /// <summary>
        /// Gets the current item in the collection.
        /// </summary>
        public virtual object Current
        {
            get
            {
                return this._value;
            }
        }

        private IntPtr _hEnumObject = IntPtr.Zero;
        private object _value = null;
    }
}
