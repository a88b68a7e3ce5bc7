/*
 * Drives an HTTP exchange through a component object: callers fill in the Request wrapper, call
 * Submit and read the Response wrapper. The component's SubmitComplete COM event is relayed to the
 * .NET SubmitComplete event. The Request, Response and Error wrappers are fetched on first read
 * and cached in fields, and Dispose releases whichever of them were fetched before releasing the
 * client itself. Every other member forwards its name to the inherited Invoke, with flag 3 for
 * calls and reads and 12 for writes.
 */
namespace Selmelin.ViaXML2 {
	using Selmelin.CFCOM;
	using System;

	public class VxHttpClient : ComObject {

		/// <summary>
		/// Backing delegate for SubmitComplete; it stays null until a handler is added.
		/// </summary>
		private EventHandler SubmitCompleteEvent;
		private VxErrorInfo error = null;
		private VxHttpRequest request = null;
		private VxHttpResponse response = null;

		/// <summary>
		/// Subscribes to the base ComEvent so that component events reach HandleComEvent; the
		/// IntPtr constructor does the same for a wrapped existing handle.
		/// </summary>
		public VxHttpClient() : base("ViaXML2.VXHTTPClient") {
			base.ComEvent += new ComEventHandler(HandleComEvent);
		}
		/// <summary>
		/// Chaining to this() registers the event relay before the license key is sent to the
		/// component.
		/// </summary>
		public VxHttpClient(string licenseKey) : this() {
			this.LicenseKey = licenseKey;
		}
		public VxHttpClient(IntPtr handle) : base(handle) {
			base.ComEvent += new ComEventHandler(HandleComEvent);
		}
		static VxHttpClient() {
			Wrappers.Initialize();
		}
		public void Cancel() {
			this.Invoke("Cancel", (Selmelin.CFCOM.InvokeFlags)(3));
		}
		public void Reset() {
			this.Invoke("Reset", (Selmelin.CFCOM.InvokeFlags)(3));
		}
		public void Submit() {
			this.Invoke("Submit", (Selmelin.CFCOM.InvokeFlags)(3));
		}
		public bool AcceptCompression {
			get {
				return ((bool)(this.Invoke("AcceptCompression", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("AcceptCompression", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public bool AcceptCookies {
			get {
				return ((bool)(this.Invoke("AcceptCookies", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("AcceptCookies", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public bool Busy {
			get {
				return ((bool)(this.Invoke("Busy", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public VxCompressionConstants CompressionMethod {
			get {
				return ((VxCompressionConstants)(this.Invoke("CompressionMethod", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("CompressionMethod", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		/// <summary>
		/// The first non-null result is cached and returned on later reads without asking the
		/// component again. A null result is not cached, so the next read asks again.
		/// </summary>
		public VxErrorInfo Error {
			get {
				if ((error != null)) {
					return error;
				}
				return error = ((VxErrorInfo)(this.Invoke("Error", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public string LicenseKey {
			get {
				return ((string)(this.Invoke("LicenseKey", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("LicenseKey", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public VxModeConstants Mode {
			get {
				return ((VxModeConstants)(this.Invoke("Mode", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Mode", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string ProxyHost {
			get {
				return ((string)(this.Invoke("ProxyHost", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("ProxyHost", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string ProxyPassword {
			get {
				return ((string)(this.Invoke("ProxyPassword", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("ProxyPassword", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public int ProxyPort {
			get {
				return ((int)(this.Invoke("ProxyPort", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("ProxyPort", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public string ProxyUsername {
			get {
				return ((string)(this.Invoke("ProxyUsername", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("ProxyUsername", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		public VxHttpRequest Request {
			get {
				if ((request != null)) {
					return request;
				}
				return request = ((VxHttpRequest)(this.Invoke("Request", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public VxHttpResponse Response {
			get {
				if ((response != null)) {
					return response;
				}
				return response = ((VxHttpResponse)(this.Invoke("Response", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
		}
		public int Timeout {
			get {
				return ((int)(this.Invoke("Timeout", (Selmelin.CFCOM.InvokeFlags)(3))));
			}
			set {
				this.Invoke("Timeout", (Selmelin.CFCOM.InvokeFlags)(12), value);
			}
		}
		/// <summary>
		/// Add and remove are marked Synchronized, so concurrent subscriptions on one instance do
		/// not lose handlers.
		/// </summary>
		public event EventHandler SubmitComplete {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				SubmitCompleteEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				SubmitCompleteEvent -= value;
			}
		}
		/// <summary>
		/// Only the cached wrappers are disposed, and only when disposing is true; base.Dispose
		/// runs last in both cases.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if ((error != null)) {
					error.Dispose();
				}
				if ((request != null)) {
					request.Dispose();
				}
				if ((response != null)) {
					response.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		protected virtual void OnSubmitComplete(EventArgs e) {
			if ((SubmitCompleteEvent != null)) {
				SubmitCompleteEvent(this, e);
			}
		}
		/// <summary>
		/// Event names other than SubmitComplete are ignored. Handlers receive EventArgs.Empty,
		/// which carries none of the COM event's parameters.
		/// </summary>
		private void HandleComEvent(object sender, ComEventArgs e) {
			switch (e.Name) {
				case "SubmitComplete":
					OnSubmitComplete(EventArgs.Empty);
					break;
			}
		}
	}
}
