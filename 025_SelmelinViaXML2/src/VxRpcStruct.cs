/*
 * Wraps a COM keyed collection. Every member forwards by name to the COM object through Invoke and
 * casts the returned value to the declared type, so a wrong COM return type shows up as
 * InvalidCastException.
 */
using System.Reflection;
using Selmelin.CFCOM;
using System;

namespace Selmelin.ViaXML2 {
	// ViaXML2.VXRPCStruct
	public class VxRpcStruct: ComObject {
		/* public constructors */
		public VxRpcStruct(): base("ViaXML2.VXRPCStruct") {
		}
		/// <summary>
		/// Wraps an existing COM object handle instead of creating a new one.
		/// </summary>
		public VxRpcStruct(IntPtr handle): base(handle) {
		}

		/* static initializer */
		static VxRpcStruct() {
			// Ensures the wrapper types are registered before any instance exists.
			Wrappers.Initialize();
		}

		/* public methods */
		public void Add(string key, object value) {
			Invoke("Add", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty, key, value);
		}
		public bool Exists(string key) {
			return (bool) Invoke("Exists", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty, key);
		}
		public void Remove(string key) {
			Invoke("Remove", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty, key);
		}
		public void Reset() {
			Invoke("Reset", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
		}

		/* public properties */
		public int Count {
			get {
				return (int) Invoke("Count", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
		}
		/// <summary>
		/// Maps to the COM Item property, passing the key as an argument. The setter passes the key
		/// first, then the value.
		/// </summary>
		public object this[string key] {
			get {
				return Invoke("Item", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty, key);
			}
			set {
				Invoke("Item", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, key, value);
			}
		}
		/// <summary>
		/// Items and Keys each return an array produced by the COM side and cast to object[].
		/// </summary>
		public object [] Items {
			get {
				return (object []) Invoke("Items", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
		}
		public object [] Keys {
			get {
				return (object []) Invoke("Keys", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
		}
		public string TypeName {
			get {
				return (string) Invoke("TypeName", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("TypeName", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
		public string TypeURI {
			get {
				return (string) Invoke("TypeURI", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("TypeURI", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
	}
}
