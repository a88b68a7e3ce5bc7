/*
 * Fills, once per process, the table that maps each ViaXML2 COM class GUID to its managed wrapper
 * type, so ComObject can pick a wrapper for the objects it receives. Initialize is called from the
 * wrappers' static constructors, so it may be entered many times and from several threads. The
 * lock and the flag ensure registration happens only once.
 */
using System;
using Selmelin.CFCOM;

namespace Selmelin.ViaXML2 {
	// Registers the wrapper types for the ViaXML2 COM classes
	internal class Wrappers {
		/* private class fields */
		private static bool initialized = false;

		/* public class methods */
		public static void Initialize() {
			// The flag is tested inside the lock, so two threads cannot both pass the check and
			// register twice.
			lock (typeof(Wrappers)) {
				if (initialized) {
					return;
				}
				ComObject.AddWrapper(new Guid("8C922401-A85A-11D5-B1BA-0020A6345773"), typeof(VxByteStream));
				ComObject.AddWrapper(new Guid("8C922402-A85A-11D5-B1BA-0020A6345773"), typeof(VxHttpClient));
				ComObject.AddWrapper(new Guid("8C922403-A85A-11D5-B1BA-0020A6345773"), typeof(VxHttpServer));
				ComObject.AddWrapper(new Guid("8C922404-A85A-11D5-B1BA-0020A6345773"), typeof(VxHttpRequest));
				ComObject.AddWrapper(new Guid("8C922405-A85A-11D5-B1BA-0020A6345773"), typeof(VxHttpResponse));
				ComObject.AddWrapper(new Guid("8C922406-A85A-11D5-B1BA-0020A6345773"), typeof(VxHttpHeaders));
				ComObject.AddWrapper(new Guid("8C922407-A85A-11D5-B1BA-0020A6345773"), typeof(VxErrorInfo));
				ComObject.AddWrapper(new Guid("8C922408-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcFault));
				ComObject.AddWrapper(new Guid("8C922409-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcStruct));
				ComObject.AddWrapper(new Guid("8C92240A-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcRequest));
				ComObject.AddWrapper(new Guid("8C92240B-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcResponse));
				ComObject.AddWrapper(new Guid("8C92240C-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcParameters));
				ComObject.AddWrapper(new Guid("8C92240D-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcClient));
				ComObject.AddWrapper(new Guid("8C92240E-A85A-11D5-B1BA-0020A6345773"), typeof(VxRpcServer));
				// Set only after all fourteen AddWrapper calls finish. If one of them throws, the
				// flag stays false and the next call runs the whole list again.
				initialized = true;
			}
		}
	}
}
