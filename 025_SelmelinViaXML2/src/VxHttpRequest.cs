/*
 * Describes an outgoing HTTP request held by a component object. Host, method, URL and credentials
 * are forwarded to the component on each access, while the Body byte stream and Headers collection
 * are fetched once and cached. Dispose releases those cached wrappers before the request itself.
 */
namespace Selmelin.ViaXML2 {
	using System;

	public class VxHttpRequest : Selmelin.CFCOM.ComObject {

		private VxByteStream body = null;
		private VxHttpHeaders headers = null;

		public VxHttpRequest() : base("ViaXML2.VXHttpRequest") {}
		public VxHttpRequest(IntPtr handle) : base(handle) {}
		
		static VxHttpRequest() {
			Wrappers.Initialize();
		}
		/// <summary>
		/// Forwarded as a call only; the cached body and headers fields are left as they are.
		/// </summary>
		public void Reset() {
			this.Invoke("Reset", (Selmelin.CFCOM.InvokeFlags)(3));
		}
		/// <summary>
		/// Caches the first non-null result, so later reads return the same wrapper; a null result
		/// is fetched again on the next read.
		/// </summary>
		public VxByteStream Body {
			get {
				if ((body != null)) {
					return body;
				}
				return body = ((VxByteStream)(this.Invoke("Body", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public VxHttpHeaders Headers {
			get {
				if ((headers != null)) {
					return headers;
				}
				return headers = ((VxHttpHeaders)(this.Invoke("Headers", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public string Host {
			get {
				return ((string)(this.Invoke("Host", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Host", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string Method {
			get {
				return ((string)(this.Invoke("Method", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Method", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string Password {
			get {
				return ((string)(this.Invoke("Password", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Password", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string URL {
			get {
				return ((string)(this.Invoke("URL", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("URL", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string Username {
			get {
				return ((string)(this.Invoke("Username", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Username", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		/// <summary>
		/// Disposes only the wrappers already fetched, and only when disposing is true; the base
		/// releases the request last.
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
