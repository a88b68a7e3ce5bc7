/*
 * Holds the status, message, headers and body of an HTTP response from a component object. Status
 * and Message are read and written on each access, Body and Headers are cached after their first
 * non-null fetch, and Dispose releases the cached ones first.
 */
namespace Selmelin.ViaXML2 {
	using System;
	
	public class VxHttpResponse : Selmelin.CFCOM.ComObject {
		
		private VxByteStream body = null;
		
		private VxHttpHeaders headers = null;
		
		public VxHttpResponse() : 
				base("ViaXML2.VXHttpResponse") {
		}
		
		public VxHttpResponse(IntPtr handle) : 
				base(handle) {
		}
		
		static VxHttpResponse() {
			Wrappers.Initialize();
		}

		public void Reset() {
			this.Invoke("Reset", ((Selmelin.CFCOM.InvokeFlags)(3)));
		}
		
		public VxByteStream Body {
			get {
				if ((this.body != null)) {
					return this.body;
				}
				return this.body = ((VxByteStream)(this.Invoke("Body", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
		}
		
		public VxHttpHeaders Headers {
			get {
				if ((this.headers != null)) {
					return this.headers;
				}
				return this.headers = ((VxHttpHeaders)(this.Invoke("Headers", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
		}
		
		public string Message {
			get {
				return ((string)(this.Invoke("Message", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Message", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		/// <summary>
		/// Unboxing the result throws if the component returns null or a non-int value.
		/// </summary>
		public int Status {
			get {
				return ((int)(this.Invoke("Status", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Status", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		/// <summary>
		/// The base Dispose runs whether or not disposing is true; cached wrappers are released
		/// only on explicit disposal.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if ((body != null)) {
					body.Dispose();
				}
				if ((headers != null)) {
					headers.Dispose();
				}
			}
			base.Dispose(disposing);
		}
	}
}
