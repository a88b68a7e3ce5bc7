/*
 * Gives name-keyed access to a header collection held by a component object. The indexer goes
 * through the component's Item member, read with flag 3 and written with flag 12, and Clear is
 * forwarded as a call.
 */
namespace Selmelin.ViaXML2 {
	using System;
	
	public class VxHttpHeaders : Selmelin.CFCOM.ComObject {
		
		
		public VxHttpHeaders() : 
				base("ViaXML2.VXHttpHeaders") {
		}
		
		public VxHttpHeaders(IntPtr handle) : 
				base(handle) {
		}
		
		static VxHttpHeaders() {
			Wrappers.Initialize();
		}

		public void Clear() {
			this.Invoke("Clear", ((Selmelin.CFCOM.InvokeFlags)(3)));
		}
		
		public string this[string name] {
			get {
				return ((string)(this.Invoke("Item", ((Selmelin.CFCOM.InvokeFlags)(3)), name)));
			}
			set {
				this.Invoke("Item", ((Selmelin.CFCOM.InvokeFlags)(12)), name, value);
			}
		}
	}
}
