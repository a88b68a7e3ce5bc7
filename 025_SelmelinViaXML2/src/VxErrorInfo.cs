/*
 * Wraps an error record held by a component object. Number, Description and Source are read with
 * flag 3 and written with flag 12 through the inherited Invoke, and Reset is forwarded as a call.
 */
namespace Selmelin.ViaXML2 {
	using System;
	
	public class VxErrorInfo : Selmelin.CFCOM.ComObject {
		
		
		public VxErrorInfo() : 
				base("ViaXML2.VXErrorInfo") {
		}
		
		public VxErrorInfo(IntPtr handle) : 
				base(handle) {
		}
		
		static VxErrorInfo() {
			Wrappers.Initialize();
		}

		public void Reset() {
			this.Invoke("Reset", ((Selmelin.CFCOM.InvokeFlags)(3)));
		}
		
		public string Description {
			get {
				return ((string)(this.Invoke("Description", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Description", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		/// <summary>
		/// Unboxing throws if the component returns null or a non-int value.
		/// </summary>
		public int Number {
			get {
				return ((int)(this.Invoke("Number", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Number", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public string Source {
			get {
				return ((string)(this.Invoke("Source", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Source", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
	}
}
