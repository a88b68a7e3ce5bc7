/*
 * Runs an HTTP listener through a component object and hands each incoming request to .NET code.
 * The component's ProcessRequest COM event becomes a ProcessRequestEventArgs carrying request and
 * response wrappers, and is raised as the ProcessRequest event. Settings such as port, timeout,
 * certificate and compression are forwarded to the component on each access through the inherited
 * Invoke, with flag 3 to read and 12 to write.
 */
namespace Selmelin.ViaXML2 {
	using Selmelin.CFCOM;
	using System;

	public class VxHttpServer : ComObject {
		
		private ProcessRequestEventHandler ProcessRequestEvent;
		
		public VxHttpServer() : 
				base("ViaXML2.VXHTTPServer") {
			base.ComEvent += new ComEventHandler(HandleComEvent);
		}
		
		/// <summary>
		/// this() runs first, so the event relay is registered before the license key is set.
		/// </summary>
		public VxHttpServer(string licenseKey) : 
				this() {
			this.LicenseKey = licenseKey;
		}
		
		public VxHttpServer(IntPtr handle) : 
				base(handle) {
			base.ComEvent += new ComEventHandler(HandleComEvent);
		}
		
		static VxHttpServer() {
			Wrappers.Initialize();
		}

		public void Reset() {
			this.Invoke("Reset", ((Selmelin.CFCOM.InvokeFlags)(3)));
		}
		
		public bool AcceptCompression {
			get {
				return ((bool)(this.Invoke("AcceptCompression", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("AcceptCompression", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public bool Active {
			get {
				return ((bool)(this.Invoke("Active", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Active", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public string Certificate {
			get {
				return ((string)(this.Invoke("Certificate", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Certificate", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public string LicenseKey {
			get {
				return ((string)(this.Invoke("LicenseKey", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("LicenseKey", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public int Port {
			get {
				return ((int)(this.Invoke("Port", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Port", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public int Timeout {
			get {
				return ((int)(this.Invoke("Timeout", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Timeout", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public bool UseCompression {
			get {
				return ((bool)(this.Invoke("UseCompression", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("UseCompression", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		/// <summary>
		/// Synchronized add and remove keep concurrent subscriptions on one instance from losing
		/// handlers.
		/// </summary>
		public event ProcessRequestEventHandler ProcessRequest {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.ProcessRequestEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.ProcessRequestEvent -= value;
			}
		}
		
		protected virtual void OnProcessRequest(ProcessRequestEventArgs e) {
			if ((this.ProcessRequestEvent != null)) {
				this.ProcessRequestEvent(this, e);
			}
		}
		
		/// <summary>
		/// Only the ProcessRequest event name is handled; any other name is ignored.
		/// </summary>
		private void HandleComEvent(object sender, ComEventArgs e) {
			switch (e.Name) {
				case "ProcessRequest":
					this.OnProcessRequest(new ProcessRequestEventArgs(e));
					break;
			}
		}
		
		/// <summary>
		/// Read-only pair handed to ProcessRequest handlers. The wrappers come from the COM event
		/// parameters, and the server neither caches nor disposes them.
		/// </summary>
		public class ProcessRequestEventArgs : EventArgs {
			
			public readonly VxHttpRequest Request;
			
			public readonly VxHttpResponse Response;
			
			/// <summary>
			/// Expects Parameters to be an object array with the request at index 0 and the
			/// response at index 1. A non-array, a shorter array or other element types make the
			/// casts or indexing throw, and the exception escapes through HandleComEvent.
			/// </summary>
			internal ProcessRequestEventArgs(ComEventArgs e) {
				this.Request = ((VxHttpRequest)(((object[])(e.Parameters))[0]));
				this.Response = ((VxHttpResponse)(((object[])(e.Parameters))[1]));
			}
		}
		
		public delegate void ProcessRequestEventHandler(object sender, ProcessRequestEventArgs ea);
	}
}
