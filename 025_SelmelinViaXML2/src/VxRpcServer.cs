/*
 * Wraps a COM RPC server and adds a managed dispatch layer on top of it. Callers register external
 * method names mapped to .NET objects or Types in a shared Hashtable. When the COM object raises
 * UnknownMethod, the wrapper looks the name up and finds the method by reflection. It fills the
 * arguments from the request parameters, invokes the method and appends the result to the
 * response. COM events arrive through HandleComEvent, which turns them into the managed
 * PreProcess, PostProcess and UnknownMethod events. Properties and methods forward to the COM
 * object by name through Invoke.
 */
using System.Reflection;
using Selmelin.CFCOM;
using System;
using System.Collections;
using System.Runtime.CompilerServices;

namespace Selmelin.ViaXML2 {
	// ViaXML2.VXRPCServer
	public class VxRpcServer: ComObject {
		/* private instance fields */
		private Hashtable methods = new Hashtable();

		/* private events */
		private PostProcessEventHandler postProcess;
		private PreProcessEventHandler preProcess;
		private UnknownMethodEventHandler unknownMethod;

		/* public constructors */
		public VxRpcServer(): base("ViaXML2.VXRPCServer") {
			// Every COM event reaches this class through this subscription. Without it, no managed
			// events are raised and registered methods are never dispatched.
			ComEvent += new ComEventHandler(HandleComEvent);
		}
		/// <summary>
		/// Chains to this() so the event subscription is in place before the license key is sent to
		/// the COM object.
		/// </summary>
		public VxRpcServer(string licenseKey): this() {
			LicenseKey = licenseKey;
		}
		/// <summary>
		/// Wraps an existing COM object handle and hooks up the same event routing as the default
		/// constructor.
		/// </summary>
		public VxRpcServer(IntPtr handle): base(handle) {
			ComEvent += new ComEventHandler(HandleComEvent);
		}

		/* static initializer */
		static VxRpcServer() {
			// Runs once per AppDomain before the first instance is created, so the GUID-to-wrapper
			// table is filled before any COM object is wrapped.
			Wrappers.Initialize();
		}

		/* public methods */
		public void AddMethod(string externalName, object dispatchObject) {
			// Hashtable.Add throws ArgumentException if externalName is already registered. A null
			// internalName means the .NET method is looked up under externalName.
			methods.Add(externalName, new MethodEntry(dispatchObject, null, null));
		}
		public void AddMethod(string externalName, object dispatchObject, string internalName) {
			methods.Add(externalName, new MethodEntry(dispatchObject, internalName, null));
		}
		/// <summary>
		/// dispatchObject may be an instance, in which case instance methods are searched, or a
		/// Type, in which case static methods are searched. A non-empty internalName replaces
		/// externalName for the reflection lookup. resultName labels the value added to the
		/// response.
		/// </summary>
		public void AddMethod(string externalName, object dispatchObject, string internalName, string resultName) {
			if (externalName == null) {
				throw new ArgumentNullException("externalName");
			}
			if (dispatchObject == null) {
				throw new ArgumentNullException("dispatchObject");
			}
			methods.Add(externalName, new MethodEntry(dispatchObject, internalName, resultName));
		}
		public void ProcessRequest(object request, object response) {
			Invoke("ProcessRequest", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty, request, response);
		}
		public void Reset() {
			Invoke("Reset", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
		}

		/* public properties */
		public bool AcceptCompression {
			get {
				return (bool)Invoke("AcceptCompression", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("AcceptCompression", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
		public string LicenseKey {
			get {
				return (string)Invoke("LicenseKey", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("LicenseKey", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
		public VxEncodingConstants RequestEncoding {
			get {
				return (VxEncodingConstants)Invoke("RequestEncoding", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("RequestEncoding", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
		public VxEncodingConstants ResponseEncoding {
			get {
				return (VxEncodingConstants)Invoke("ResponseEncoding", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("ResponseEncoding", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}
		public bool UseCompression {
			get {
				return (bool)Invoke("UseCompression", InvokeFlags.InvokeMethod | InvokeFlags.GetProperty);
			}
			set {
				Invoke("UseCompression", InvokeFlags.SetProperty | InvokeFlags.SetPropertyRef, value);
			}
		}

		/* public events */
		public event PostProcessEventHandler PostProcess {
			// Synchronized locks on this instance, so concurrent add and remove calls cannot lose
			// a handler in the delegate combine.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				postProcess += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				postProcess -= value;
			}
		}
		public event PreProcessEventHandler PreProcess {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				preProcess += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				preProcess -= value;
			}
		}
		public event UnknownMethodEventHandler UnknownMethod {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {
				unknownMethod += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {
				unknownMethod -= value;
			}
		}

		/* protected methods */
		protected virtual void OnPostProcess(PostProcessEventArgs e) {
			// With no subscribers the delegate field is null and the event is skipped.
			if (postProcess != null) {
				postProcess(this, e);
			}
		}
		protected virtual void OnPreProcess(PreProcessEventArgs e) {
			if (preProcess != null) {
				preProcess(this, e);
			}
		}
		protected virtual void OnUnknownMethod(UnknownMethodEventArgs e) {
			if (unknownMethod != null) {
				unknownMethod(this, e);
			}
		}

		/* private methods */
		private void HandleComEvent(object sender, ComEventArgs e) {
			// Event names other than these three are ignored. Parameters[0] is the request, [1]
			// the response and [2] an out slot that reports handling back to COM.
			switch (e.Name) {
			case "PreProcess":
				PreProcessEventArgs preEvent = new PreProcessEventArgs(e);
				OnPreProcess(preEvent);
				// Writing OutParameter(true) into slot 2 tells the COM server the request was
				// handled. The slot is left untouched when no handler set Handled.
				if (preEvent.Handled) {
					((object []) e.Parameters)[2] = new OutParameter(true);
				}
				break;
			case "PostProcess":
				PostProcessEventArgs postEvent = new PostProcessEventArgs(e);
				OnPostProcess(postEvent);
				break;
			case "UnknownMethod":
				UnknownMethodEventArgs unknownEvent = new UnknownMethodEventArgs(e);
				// Registered methods take priority: subscribers to UnknownMethod see only names
				// that PerformDispatch could not resolve.
				if (PerformDispatch(unknownEvent.Request, unknownEvent.Response)) {
					unknownEvent.Handled = true;
				} else {
					OnUnknownMethod(unknownEvent);
				}
				if (unknownEvent.Handled) {
					((object []) e.Parameters)[2] = new OutParameter(true);
				}
				break;
			}
		}
		/// <summary>
		/// Returns false when the name is not registered or no matching method exists. Exceptions
		/// from the invoked method propagate to the caller after the finally block runs.
		/// </summary>
		private bool PerformDispatch(VxRpcRequest request, VxRpcResponse response) {
			// retrieve method entry
			string methodName = request.MethodName;
			// The Hashtable indexer returns null for a missing key, which leads to the false
			// return.
			MethodEntry entry = (MethodEntry) methods[methodName];
			if (entry == null) {
				return false;
			}
			// retrieve dispatch type and name information
			object targetObj = entry.Target;
			// A Type target selects static dispatch, so the invocation target becomes null.
			Type targetType = targetObj as Type;
			if (targetType != null) {
				targetObj = null;
			} else {
				targetType = targetObj.GetType();
			}
			// An empty or null internalName falls back to the external name taken from the
			// request.
			if (entry.Method != null && entry.Method.Length > 0) {
				methodName = entry.Method;
			}
			// retrieve method information
			BindingFlags bindingFlags = BindingFlags.DeclaredOnly | BindingFlags.Public | BindingFlags.NonPublic;
			// Because of DeclaredOnly, inherited methods are not found. Type.GetMethod throws
			// AmbiguousMatchException if the name matches more than one overload.
			if (targetObj == null) {
				bindingFlags |= BindingFlags.Static;
			} else {
				bindingFlags |= BindingFlags.Instance;
			}
			MethodInfo method = targetType.GetMethod(methodName, bindingFlags);
			if (method == null) {
				return false;
			}
			// retrieve result name
			string resultName = entry.Result;
			if (resultName == null) {
				resultName = String.Empty;
			}
			// create argument list
			object []	args = null;
			object result = null;
			try {
				// iterate over arguments
				ParameterInfo []	parameters = method.GetParameters();
				VxProtocolConstants protocol = request.Protocol;
				args = new object [parameters.Length];
				for (int n = 0; n < args.Length; ++n) {
					// SOAP requests are bound by .NET parameter name. Other protocols are bound by
					// position, offset by one. For example, with Add(int a, int b) over XML-RPC, a
					// = Parameters[1] and b = Parameters[2].
					if ((protocol & VxProtocolConstants.SOAP) != 0) {
						args[n] = request.Parameters[parameters[n].Name];
					} else {
						args[n] = request.Parameters[n + 1];
					}
				}
				// invoke method
				result = method.Invoke(targetObj, args);
				// The result is labelled with an empty name when no resultName was registered.
				response.Results.Add(result, entry.Result != null ? entry.Result : String.Empty);
				return true;
			}
			finally {
				// Runs on both success and failure, after the result has been added to the
				// response.
				DeepDispose(args);
				DeepDispose(result);
			}
		}

		/* public delegates */
		public delegate void PostProcessEventHandler(object sender, PostProcessEventArgs e);
		public delegate void PreProcessEventHandler(object sender, PreProcessEventArgs e);
		public delegate void UnknownMethodEventHandler(object sender, UnknownMethodEventArgs e);

		/* public classes */
		public class PostProcessEventArgs: EventArgs {
			/* internal constructors */
			internal PostProcessEventArgs(ComEventArgs e) {
				// Slots 0 and 1 are cast directly; InvalidCastException follows if COM passes
				// other types.
				Request = (VxRpcRequest) ((object []) e.Parameters)[0];
				Response = (VxRpcResponse) ((object []) e.Parameters)[1];
			}

			/* public instance fields */
			public readonly VxRpcRequest Request = null;
			public readonly VxRpcResponse Response = null;
		}
		public class PreProcessEventArgs: EventArgs {
			/* internal constructors */
			internal PreProcessEventArgs(ComEventArgs e) {
				Request = (VxRpcRequest) ((object []) e.Parameters)[0];
				Response = (VxRpcResponse) ((object []) e.Parameters)[1];
			}

			/* public instance fields */
			public readonly VxRpcRequest Request = null;
			public readonly VxRpcResponse Response = null;
			/// <summary>
			/// Set by a subscriber and read by HandleComEvent after all handlers have returned.
			/// </summary>
			public bool Handled = false;
		}
		public class UnknownMethodEventArgs: EventArgs {
			/* internal constructors */
			internal UnknownMethodEventArgs(ComEventArgs e) {
				Request = (VxRpcRequest) ((object []) e.Parameters)[0];
				Response = (VxRpcResponse) ((object []) e.Parameters)[1];
			}

			/* public instance fields */
			public readonly VxRpcRequest Request = null;
			public readonly VxRpcResponse Response = null;
			public bool Handled = false;
		}

		/* private classes */
		private class MethodEntry {
			/* public constructors */
			public MethodEntry(object target, string method, string result) {
				// Immutable record of one registration, stored under its external name.
				Target = target;
				Method = method;
				Result = result;
			}

			/* public instance fields */
			public readonly object Target;
			public readonly string Method;
			public readonly string Result;
		}
	}
}
