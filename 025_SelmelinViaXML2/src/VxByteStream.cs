/*
 * Exposes a byte buffer that lives in an external component object. Every member forwards its own
 * name and arguments to the inherited Invoke, using flag value 3 for calls and reads and 12 for
 * the one property write. The boxed result is then cast to the declared type. This class keeps no
 * state of its own: contents, size and capacity stay in the component, so the text, binary, file,
 * compression and Base64 members all act on one shared buffer. Overloads differ only in how many
 * trailing arguments they send.
 */
namespace Selmelin.ViaXML2 {
	using System;
	
	public class VxByteStream : Selmelin.CFCOM.ComObject {
		
		
		public VxByteStream() : 
				base("ViaXML2.VXByteStream") {
		}
		
		public VxByteStream(IntPtr handle) : 
				base(handle) {
		}
		
		/// <summary>
		/// Runs Wrappers.Initialize once, before the first instance is created or any static member
		/// of this type is used.
		/// </summary>
		static VxByteStream() {
			Wrappers.Initialize();
		}

		public void AttachBuffer(byte[] data) {
			this.Invoke("AttachBuffer", ((Selmelin.CFCOM.InvokeFlags)(3)), data);
		}

		public void Base64Decode(string text) {
			this.Invoke("Base64Decode", ((Selmelin.CFCOM.InvokeFlags)(3)), text);
		}

		/// <summary>
		/// The result is cast straight from object, so a null return from the component comes back
		/// as null rather than throwing.
		/// </summary>
		public string Base64Encode() {
			return ((string)(this.Invoke("Base64Encode", ((Selmelin.CFCOM.InvokeFlags)(3)))));
		}

		public void Clear() {
			this.Invoke("Clear", ((Selmelin.CFCOM.InvokeFlags)(3)));
		}

		public void Compress(VxCompressionConstants method) {
			this.Invoke("Compress", ((Selmelin.CFCOM.InvokeFlags)(3)), method);
		}

		public void Decompress(VxCompressionConstants method) {
			this.Invoke("Decompress", ((Selmelin.CFCOM.InvokeFlags)(3)), method);
		}

		public byte[] DetachBuffer() {
			return ((byte[])(this.Invoke("DetachBuffer", ((Selmelin.CFCOM.InvokeFlags)(3)))));
		}

		public void Expand(int capacity) {
			this.Invoke("Expand", ((Selmelin.CFCOM.InvokeFlags)(3)), capacity);
		}

		public void LoadFile(string filename) {
			this.Invoke("LoadFile", ((Selmelin.CFCOM.InvokeFlags)(3)), filename);
		}

		public byte[] ReadBinary() {
			return ((byte[])(this.Invoke("ReadBinary", ((Selmelin.CFCOM.InvokeFlags)(3)))));
		}

		/// <summary>
		/// This overload sends no encoding argument at all, unlike the overload below, which passes
		/// one explicitly.
		/// </summary>
		public string ReadText() {
			return ((string)(this.Invoke("ReadText", ((Selmelin.CFCOM.InvokeFlags)(3)))));
		}
		
		public string ReadText(VxEncodingConstants encoding) {
			return ((string)(this.Invoke("ReadText", ((Selmelin.CFCOM.InvokeFlags)(3)), encoding)));
		}

		public void SaveFile(string filename) {
			this.Invoke("SaveFile", ((Selmelin.CFCOM.InvokeFlags)(3)), filename);
		}
		
		public void SaveFile(string filename, bool overwrite) {
			this.Invoke("SaveFile", ((Selmelin.CFCOM.InvokeFlags)(3)), filename, overwrite);
		}
		
		public void SaveFile(string filename, bool overwrite, bool append) {
			this.Invoke("SaveFile", ((Selmelin.CFCOM.InvokeFlags)(3)), filename, overwrite, append);
		}

		public void WriteBinary(byte[] data) {
			this.Invoke("WriteBinary", ((Selmelin.CFCOM.InvokeFlags)(3)), data);
		}

		public void WriteText(string text) {
			this.Invoke("WriteText", ((Selmelin.CFCOM.InvokeFlags)(3)), text);
		}
		
		public void WriteText(string text, VxEncodingConstants encoding) {
			this.Invoke("WriteText", ((Selmelin.CFCOM.InvokeFlags)(3)), text, encoding);
		}
		
		public void WriteText(string text, VxEncodingConstants encoding, bool escape) {
			this.Invoke("WriteText", ((Selmelin.CFCOM.InvokeFlags)(3)), text, encoding, escape);
		}
		
		/// <summary>
		/// The unboxing cast throws if the component returns null or anything but a boxed int.
		/// </summary>
		public int Capacity {
			get {
				return ((int)(this.Invoke("Capacity", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
			set {
				this.Invoke("Capacity", ((Selmelin.CFCOM.InvokeFlags)(12)), value);
			}
		}
		
		public int Size {
			get {
				return ((int)(this.Invoke("Size", ((Selmelin.CFCOM.InvokeFlags)(3)))));
			}
		}
	}
}
