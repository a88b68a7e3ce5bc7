// Part of the COM host stand-in for the XML-RPC/HTTP component that 025 wraps (ProgIDs
// ViaXML2.*): its licence check and error codes, and the objects that need no licence: byte
// stream (text, binary, Base64, Deflate/Gzip, files), RPC struct, parameter list, fault, error
// record and HTTP headers. The licence check refuses every key and a missing key; no key is made.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security;
using System.Text;
using System.Threading;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ViaXML2.Tests")]

namespace ComHost.Servers
{
    /// <summary>The component's error codes (025's VxErrorConstants), its licence check and text encodings.</summary>
    public static class Vx
    {
        internal const int NoLicenseKey = unchecked((int)0x80041000), InvalidLicenseKey = unchecked((int)0x80041001),
            Winsock = unchecked((int)0x80041003), Timeout = unchecked((int)0x80041004), XML = unchecked((int)0x80041005),
            InvalidEncoding = unchecked((int)0x80041010), CreateFile = unchecked((int)0x80041011), OpenFile = unchecked((int)0x80041012),
            Compression = unchecked((int)0x80041015), SubmitInProgress = unchecked((int)0x80041020), MissingURL = unchecked((int)0x80041022),
            MalformedURL = unchecked((int)0x80041023), MissingProxyPort = unchecked((int)0x80041025), CertificateNotFound = unchecked((int)0x80041027),
            InvalidRPCProtocol = unchecked((int)0x80041030), DataConversion = unchecked((int)0x80041031), UnsupportedType = unchecked((int)0x80041032),
            MissingMethodName = unchecked((int)0x80041033), MissingMethodURI = unchecked((int)0x80041034),
            MissingParameterName = unchecked((int)0x80041035), MissingSOAPBody = unchecked((int)0x8004103A),
            MissingSOAPRoot = unchecked((int)0x8004103B), UnknownRPCProtocol = unchecked((int)0x80041038), UnknownMethod = unchecked((int)0x80041042),
            RequestNotPosted = unchecked((int)0x80041044);
        static int open;

        /// <summary>
        /// Opens the licence gate until the returned object is disposed. Only the tests' assembly can
        /// call this, around its own run; no key opens the gate.
        /// </summary>
        internal static IDisposable OpenGateForTest()
        {
            Interlocked.Increment(ref open);
            return new Gate();
        }

        sealed class Gate : IDisposable
        {
            int closed;
            public void Dispose() { if (Interlocked.Exchange(ref closed, 1) == 0) Interlocked.Decrement(ref open); }
        }

        /// <summary>The check of a licensed call: a missing key and every key are refused.</summary>
        internal static void Check(string key)
        {
            if (Volatile.Read(ref open) > 0) return;
            // Any non-empty key ends in InvalidLicenseKey here, unlike the real component, which
            // accepts a valid key. Licensed calls pass only while at least one gate from
            // OpenGateForTest is still undisposed.
            throw string.IsNullOrEmpty(key) ? new Fault(NoLicenseKey, "No license key.") : new Fault(InvalidLicenseKey, "Invalid license key.");
        }

        /// <summary>VxEncodingConstants: 0 unknown (UTF-8, or what the text's mark says), 1 ANSI, 2 UTF-8, 3 UTF-16.</summary>
        internal static Encoding Text(int encoding)
        {
            switch (encoding)
            {
                case 0: case 2: return new UTF8Encoding(false);
                case 1: return Encoding.GetEncoding(1252);
                case 3: return Encoding.Unicode;
            }
            throw new Fault(InvalidEncoding, "Invalid encoding " + encoding + ".");
        }

        /// <summary>VxCompressionConstants of a Content-Encoding; 0 for none.</summary>
        internal static int Coding(string name)
        {
            switch ((name ?? "").Trim().ToLowerInvariant())
            {
                case "": case "identity": return 0;
                case "deflate": return 1;
                case "gzip": case "x-gzip": return 2;
            }
            throw new Fault(Compression, "Unknown content encoding " + name + ".");
        }

        internal static string CodingName(int method) { return method == 1 ? "deflate" : "gzip"; }

        /// <summary>The compression that an Accept-Encoding allows, 0 for none.</summary>
        internal static int Accepted(string accept)
        {
            accept = accept ?? "";
            return accept.Contains("gzip") ? 2 : accept.Contains("deflate") ? 1 : 0;
        }

        internal static byte[] ReadAll(Stream s)
        {
            var m = new MemoryStream();
            s.CopyTo(m);
            return m.ToArray();
        }
    }

    [ComServer("ViaXML2.VXByteStream", Interface = "IVXByteStream", Iid = "8C922401-A85A-11D5-B1BA-0020A6345773")]
    public class ByteStream
    {
        byte[] buffer = new byte[0];
        int size;

        public ByteStream() { }
        internal ByteStream(byte[] data) { Set(data); }

        public int Size { get { return size; } }

        public int Capacity
        {
            get { return buffer.Length; }
            set
            {
                if (value < size) throw new Fault(Fault.E_INVALIDARG, "The capacity is less than the size.");
                Array.Resize(ref buffer, value);
            }
        }

        internal byte[] Bytes { get { return buffer.Take(size).ToArray(); } }

        internal void Set(byte[] data)
        {
            buffer = data ?? new byte[0];
            size = buffer.Length;
        }

        void Append(byte[] data)
        {
            if (size + data.Length > buffer.Length) Expand(Math.Max(size + data.Length, buffer.Length * 2));
            Buffer.BlockCopy(data, 0, buffer, size, data.Length);
            size += data.Length;
        }

        public void Expand(int capacity) { if (capacity > buffer.Length) Array.Resize(ref buffer, capacity); }
        public void Clear() { Set(null); }
        public void AttachBuffer(byte[] data) { Set(data); }

        public byte[] DetachBuffer()
        {
            byte[] data = Bytes;
            Clear();
            return data;
        }

        public void WriteBinary(byte[] data) { Append(data ?? new byte[0]); }
        public byte[] ReadBinary() { return Bytes; }

        public void WriteText(string text, int encoding = 0, bool escape = false)
        {
            text = text ?? "";
            Append(Vx.Text(encoding).GetBytes(escape ? SecurityElement.Escape(text) : text));
        }

        public string ReadText(int encoding = 0)
        {
            using (var r = new StreamReader(new MemoryStream(buffer, 0, size), Vx.Text(encoding), true)) return r.ReadToEnd();
        }

        public string Base64Encode() { return Convert.ToBase64String(buffer, 0, size); }

        public void Base64Decode(string text)
        {
            try { Append(Convert.FromBase64String(text ?? "")); }
            catch (FormatException x) { throw new Fault(Vx.DataConversion, x.Message); }
        }

        public void Compress(int method) { if (method != 0) Set(Pack(Bytes, method)); }
        public void Decompress(int method) { if (method != 0) Set(Unpack(Bytes, method)); }

        static Stream Codec(Stream s, int method, CompressionMode mode)
        {
            if (method == 1) return new DeflateStream(s, mode);
            if (method == 2) return new GZipStream(s, mode);
            throw new Fault(Fault.E_INVALIDARG, "Unknown compression method " + method + ".");
        }

        internal static byte[] Pack(byte[] data, int method)
        {
            var m = new MemoryStream();
            using (Stream z = Codec(m, method, CompressionMode.Compress)) z.Write(data, 0, data.Length);
            return m.ToArray();
        }

        internal static byte[] Unpack(byte[] data, int method)
        {
            try
            {
                using (Stream z = Codec(new MemoryStream(data), method, CompressionMode.Decompress)) return Vx.ReadAll(z);
            }
            catch (Exception x) when (!(x is Fault)) { throw new Fault(Vx.Compression, x.Message); }
        }

        public void LoadFile(string filename)
        {
            try { Set(File.ReadAllBytes(filename)); }
            catch (Exception x) when (x is IOException || x is UnauthorizedAccessException) { throw new Fault(Vx.OpenFile, x.Message); }
        }

        /// <summary>Writes the contents to the file: appended, or replacing it, or only as a new file when neither is asked.</summary>
        public void SaveFile(string filename, bool overwrite = true, bool append = false)
        {
            try
            {
                using (var f = new FileStream(filename, append ? FileMode.Append : overwrite ? FileMode.Create : FileMode.CreateNew)) f.Write(buffer, 0, size);
            }
            catch (Exception x) when (x is IOException || x is UnauthorizedAccessException) { throw new Fault(Vx.CreateFile, x.Message); }
        }
    }

    [ComServer("ViaXML2.VXRPCStruct", Interface = "IVXRPCStruct", Iid = "8C922409-A85A-11D5-B1BA-0020A6345773")]
    public class RpcStruct
    {
        internal readonly OrderedDictionary Members = new OrderedDictionary();

        public string TypeName { get; set; } = "";
        public string TypeURI { get; set; } = "";
        public int Count { get { return Members.Count; } }
        public object[] Items { get { return Members.Values.Cast<object>().ToArray(); } }
        public object[] Keys { get { return Members.Keys.Cast<object>().ToArray(); } }

        public bool Exists(string key) { return Members.Contains(key ?? ""); }

        public void Add(string key, object value)
        {
            if (Exists(key)) throw new Fault(Fault.E_INVALIDARG, "The struct already has a member " + key + ".");
            Members.Add(key ?? "", value);
        }

        public void Remove(string key) { Members.Remove(Need(key)); }

        public void Reset()
        {
            Members.Clear();
            TypeName = TypeURI = "";
        }

        public object this[string key]
        {
            get { return Members[Need(key)]; }
            set { Members[key ?? ""] = value; }
        }

        string Need(string key)
        {
            if (!Exists(key)) throw new Fault(Fault.DISP_E_BADINDEX, "The struct has no member " + key + ".");
            return key;
        }
    }

    /// <summary>
    /// The entries of a parameter list, each a value with a name (empty when added without one),
    /// found by 1-based position or by name. The names' indexed property sits in this base class
    /// because one class declares only one name for its indexers.
    /// </summary>
    public abstract class NamedValues
    {
        internal readonly List<string> Names = new List<string>();
        internal readonly List<object> Values = new List<object>();

        [IndexerName("Name")]
        public string this[object index]
        {
            get { return Names[At(index)]; }
            set { Names[At(index)] = value ?? ""; }
        }

        internal int At(object index)
        {
            string name = index as string;
            int i = name == null ? Convert.ToInt32(index) - 1 : name == "" ? -1 : Names.IndexOf(name);
            if (i < 0 || i >= Values.Count) throw new Fault(Fault.DISP_E_BADINDEX, "There is no parameter " + index + ".");
            return i;
        }
    }

    [ComServer("ViaXML2.VXRpcParameters", Interface = "IVXRpcParameters", Iid = "8C92240C-A85A-11D5-B1BA-0020A6345773")]
    public class Parameters : NamedValues
    {
        public int Count { get { return Values.Count; } }

        public void Add(object value, string name = "")
        {
            Values.Add(value);
            Names.Add(name ?? "");
        }

        public void Clear()
        {
            Values.Clear();
            Names.Clear();
        }

        public void Remove(object index)
        {
            int i = At(index);
            Values.RemoveAt(i);
            Names.RemoveAt(i);
        }

        [IndexerName("Value")]
        public new object this[object index]
        {
            get { return Values[At(index)]; }
            set { Values[At(index)] = value; }
        }
    }

    [ComServer("ViaXML2.VXRpcFault", Interface = "IVXRpcFault", Iid = "8C922408-A85A-11D5-B1BA-0020A6345773")]
    public class RpcFault
    {
        public string Code { get; set; } = "";
        public string String { get; set; } = "";
        public string Actor { get; set; } = "";
        public object Detail { get; set; }

        public void Reset()
        {
            Code = String = Actor = "";
            Detail = null;
        }
    }

    [ComServer("ViaXML2.VXErrorInfo", Interface = "IVXErrorInfo", Iid = "8C922407-A85A-11D5-B1BA-0020A6345773")]
    public class ErrorInfo
    {
        public int Number { get; set; }
        public string Description { get; set; } = "";
        public string Source { get; set; } = "";

        public void Reset()
        {
            Number = 0;
            Description = Source = "";
        }
    }

    [ComServer("ViaXML2.VXHttpHeaders", Interface = "IVXHttpHeaders", Iid = "8C922406-A85A-11D5-B1BA-0020A6345773")]
    public class HttpHeaders
    {
        internal readonly OrderedDictionary Items = new OrderedDictionary(StringComparer.OrdinalIgnoreCase);

        public void Clear() { Items.Clear(); }

        /// <summary>A header by name (any case); null when absent. Setting null removes it.</summary>
        public string this[string name]
        {
            get { return (string)Items[name ?? ""]; }
            set { if (value == null) Items.Remove(name ?? ""); else Items[name ?? ""] = value; }
        }
    }
}
