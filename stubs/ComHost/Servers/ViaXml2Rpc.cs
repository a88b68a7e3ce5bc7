// Part of the COM host stand-in for the XML-RPC/HTTP component that 025 wraps (ProgIDs
// ViaXML2.*): RPC requests and responses in XML-RPC (as published at xmlrpc.com) or SOAP 1.1
// (ViaXml2Soap.cs), the RPC client that posts a request over HTTP, and the RPC
// server that answers a request handed over by an HTTP server through its events PreProcess,
// UnknownMethod and PostProcess. Submit, ProcessRequest, Serialize and Parse pass the licence check.
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;

namespace ComHost.Servers
{
    /// <summary>XML-RPC values: written from and read into the values that travel through the host.</summary>
    static class XmlRpc
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        const string Iso8601 = "yyyyMMdd'T'HH':'mm':'ss";

        public static void Write(XmlWriter w, object v)
        {
            w.WriteStartElement("value");
            if (v == null || v is DBNull) w.WriteElementString("nil", "");
            else if (v is string) w.WriteElementString("string", (string)v);
            else if (v is bool) w.WriteElementString("boolean", (bool)v ? "1" : "0");
            else if (v is int || v is short || v is byte || v is Enum) w.WriteElementString("i4", Convert.ToInt32(v).ToString(Inv));
            else if (v is double || v is float || v is decimal) w.WriteElementString("double", Convert.ToDouble(v).ToString("R", Inv));
            else if (v is CurrencyWrapper) w.WriteElementString("double", Convert.ToDouble(((CurrencyWrapper)v).WrappedObject).ToString("R", Inv));
            else if (v is DateTime) w.WriteElementString("dateTime.iso8601", ((DateTime)v).ToString(Iso8601, Inv));
            else if (v is byte[]) w.WriteElementString("base64", Convert.ToBase64String((byte[])v));
            else if (v is ByteStream) w.WriteElementString("base64", ((ByteStream)v).Base64Encode());
            else if (v is RpcStruct)
            {
                w.WriteStartElement("struct");
                foreach (DictionaryEntry m in ((RpcStruct)v).Members)
                {
                    w.WriteStartElement("member");
                    w.WriteElementString("name", (string)m.Key);
                    Write(w, m.Value);
                    w.WriteEndElement();
                }
                w.WriteEndElement();
            }
            else if (v is Array)
            {
                w.WriteStartElement("array");
                w.WriteStartElement("data");
                foreach (object item in (Array)v) Write(w, item);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            else throw new Fault(Vx.UnsupportedType, "A value of type " + v.GetType().Name + " has no XML-RPC form.");
            w.WriteEndElement();
        }

        public static object Read(XmlElement value)
        {
            XmlElement t = value.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (t == null) return value.InnerText;
            string s = t.InnerText;
            try
            {
                switch (t.LocalName)
                {
                    case "i4": case "int": return int.Parse(s.Trim(), Inv);
                    case "boolean": return s.Trim() == "1";
                    case "string": return s;
                    case "double": return double.Parse(s.Trim(), Inv);
                    case "dateTime.iso8601": return DateTime.ParseExact(s.Trim(), Iso8601, Inv);
                    case "base64": return Convert.FromBase64String(s);
                    case "nil": return null;
                    case "array": return t.SelectNodes("data/value").Cast<XmlElement>().Select(Read).ToArray();
                    case "struct":
                        var r = new RpcStruct();
                        foreach (XmlElement m in t.SelectNodes("member")) r.Add(m["name"].InnerText, Read(m["value"]));
                        return r;
                }
            }
            catch (Exception x) when (x is FormatException || x is OverflowException || x is NullReferenceException)
            {
                throw new Fault(Vx.DataConversion, "Bad XML-RPC " + t.LocalName + ": " + x.Message);
            }
            throw new Fault(Vx.UnsupportedType, "Unknown XML-RPC type " + t.LocalName + ".");
        }

        public static void WriteParams(XmlWriter w, Parameters list)
        {
            w.WriteStartElement("params");
            foreach (object v in list.Values)
            {
                w.WriteStartElement("param");
                Write(w, v);
                w.WriteEndElement();
            }
            w.WriteEndElement();
        }

        public static void ReadParams(XmlElement parent, Parameters list)
        {
            foreach (XmlElement v in parent.SelectNodes("params/param/value")) list.Add(Read(v));
        }
    }

    /// <summary>What requests and responses share: method, protocol, licence key and their XML-RPC text.</summary>
    public abstract class RpcMessage
    {
        const int XMLRPC = 1;

        public string LicenseKey { get; set; }
        public string MethodName { get; set; } = "";
        public string MethodURI { get; set; } = "";
        public int Protocol { get; set; } = XMLRPC;

        public virtual void Reset()
        {
            MethodName = MethodURI = "";
            Protocol = XMLRPC;
        }

        public void Serialize(ByteStream stream, int encoding = 2)
        {
            Vx.Check(LicenseKey);
            Write(stream, encoding);
        }

        public void Parse(ByteStream stream, int encoding = 0)
        {
            Vx.Check(LicenseKey);
            Read(stream, encoding);
        }

        /// <summary>Appends the message's text to the stream.</summary>
        internal void Write(ByteStream stream, int encoding)
        {
            bool soap = (Protocol & Soap.SOAP) != 0;
            if (!soap && (Protocol & XMLRPC) == 0) throw new Fault(Vx.InvalidRPCProtocol, "The protocol is neither XML-RPC nor SOAP.");
            var text = new MemoryStream();
            using (XmlWriter w = XmlWriter.Create(text, new XmlWriterSettings { Encoding = Vx.Text(encoding) }))
            {
                w.WriteStartDocument();
                if (soap) Soap.Envelope(w, Protocol, () => WriteSoap(w));
                else Write(w);
            }
            stream.WriteBinary(text.ToArray());
        }

        /// <summary>Replaces this message with the one in the stream; encoding 0 takes the text's own.</summary>
        internal void Read(ByteStream stream, int encoding)
        {
            var doc = new XmlDocument();
            try
            {
                var bytes = new MemoryStream(stream.Bytes);
                if (encoding == 0) doc.Load(bytes);
                else doc.Load(new StreamReader(bytes, Vx.Text(encoding), true));
            }
            catch (XmlException x) { throw new Fault(Vx.XML, x.Message); }
            Reset();
            if (doc.DocumentElement.LocalName != "Envelope")
            {
                Read(doc.DocumentElement);
                return;
            }
            int protocol;
            ReadSoap(Soap.Body(doc.DocumentElement, out protocol));
            Protocol = protocol;
        }

        protected abstract void Write(XmlWriter w);
        protected abstract void Read(XmlElement root);
        protected abstract void WriteSoap(XmlWriter w);
        protected abstract void ReadSoap(XmlElement root);

        protected static void Expect(XmlElement root, string name)
        {
            if (root.LocalName != name) throw new Fault(Vx.UnknownRPCProtocol, "Expected an XML-RPC " + name + ", found " + root.LocalName + ".");
        }
    }

    [ComServer("ViaXML2.VXRpcRequest", Interface = "IVXRpcRequest", Iid = "8C92240A-A85A-11D5-B1BA-0020A6345773")]
    public class RpcRequest : RpcMessage
    {
        readonly Parameters parameters = new Parameters();

        public Parameters Parameters { get { return parameters; } }

        public override void Reset()
        {
            base.Reset();
            parameters.Clear();
        }

        protected override void Write(XmlWriter w)
        {
            if (string.IsNullOrEmpty(MethodName)) throw new Fault(Vx.MissingMethodName, "The request has no method name.");
            w.WriteStartElement("methodCall");
            w.WriteElementString("methodName", MethodName);
            XmlRpc.WriteParams(w, parameters);
            w.WriteEndElement();
        }

        protected override void Read(XmlElement root)
        {
            Expect(root, "methodCall");
            XmlElement name = root["methodName"];
            if (name == null || name.InnerText.Trim() == "") throw new Fault(Vx.MissingMethodName, "The request has no method name.");
            MethodName = name.InnerText.Trim();
            XmlRpc.ReadParams(root, parameters);
        }

        protected override void WriteSoap(XmlWriter w)
        {
            if (string.IsNullOrEmpty(MethodName)) throw new Fault(Vx.MissingMethodName, "The request has no method name.");
            if (string.IsNullOrEmpty(MethodURI)) throw new Fault(Vx.MissingMethodURI, "The request has no method URI.");
            w.WriteStartElement("m", MethodName, MethodURI);
            for (int i = 0; i < parameters.Count; i++)
            {
                if (parameters.Names[i] == "") throw new Fault(Vx.MissingParameterName, "Parameter " + (i + 1) + " has no name.");
                Soap.Write(w, parameters.Names[i], parameters.Values[i], Protocol);
            }
            w.WriteEndElement();
        }

        protected override void ReadSoap(XmlElement root)
        {
            MethodName = root.LocalName;
            MethodURI = root.NamespaceURI;
            foreach (XmlElement p in root.ChildNodes.OfType<XmlElement>()) parameters.Add(Soap.Read(p), p.LocalName);
        }
    }

    [ComServer("ViaXML2.VXRpcResponse", Interface = "IVXRpcResponse", Iid = "8C92240B-A85A-11D5-B1BA-0020A6345773")]
    public class RpcResponse : RpcMessage
    {
        readonly Parameters results = new Parameters();

        public Parameters Results { get { return results; } }

        /// <summary>The fault the response carries instead of results; null when there is none.</summary>
        public RpcFault Fault { get; set; }

        public override void Reset()
        {
            base.Reset();
            results.Clear();
            Fault = null;
        }

        protected override void Write(XmlWriter w)
        {
            w.WriteStartElement("methodResponse");
            if (Fault == null) XmlRpc.WriteParams(w, results);
            else
            {
                var body = new RpcStruct();
                int code;
                body.Add("faultCode", int.TryParse(Fault.Code, NumberStyles.Integer, CultureInfo.InvariantCulture, out code) ? (object)code : Fault.Code);
                body.Add("faultString", Fault.String);
                w.WriteStartElement("fault");
                XmlRpc.Write(w, body);
                w.WriteEndElement();
            }
            w.WriteEndElement();
        }

        protected override void Read(XmlElement root)
        {
            Expect(root, "methodResponse");
            XmlElement fault = root["fault"];
            if (fault == null)
            {
                XmlRpc.ReadParams(root, results);
                return;
            }
            RpcStruct body = XmlRpc.Read(fault["value"] ?? fault) as RpcStruct ?? new RpcStruct();
            Fault = new RpcFault
            {
                Code = body.Exists("faultCode") ? Convert.ToString(body["faultCode"], CultureInfo.InvariantCulture) : "",
                String = body.Exists("faultString") ? Convert.ToString(body["faultString"], CultureInfo.InvariantCulture) : "",
            };
        }

        /// <summary>A fault, or the results in an element named after the method + "Response"; a result without a name is "return".</summary>
        protected override void WriteSoap(XmlWriter w)
        {
            if (Fault != null)
            {
                w.WriteStartElement("SOAP-ENV", "Fault", Soap.Env);
                w.WriteElementString("faultcode", Fault.Code);
                w.WriteElementString("faultstring", Fault.String);
                if (!string.IsNullOrEmpty(Fault.Actor)) w.WriteElementString("faultactor", Fault.Actor);
                if (Fault.Detail != null) Soap.Write(w, "detail", Fault.Detail, Protocol);
                w.WriteEndElement();
                return;
            }
            if (string.IsNullOrEmpty(MethodURI)) w.WriteStartElement(MethodName + "Response");
            else w.WriteStartElement("m", MethodName + "Response", MethodURI);
            for (int i = 0; i < results.Count; i++) Soap.Write(w, results.Names[i] == "" ? "return" : results.Names[i], results.Values[i], Protocol);
            w.WriteEndElement();
        }

        protected override void ReadSoap(XmlElement root)
        {
            if (root.LocalName == "Fault" && root.NamespaceURI == Soap.Env)
            {
                Func<string, string> text = n => root[n] == null ? "" : root[n].InnerText;
                Fault = new RpcFault { Code = text("faultcode"), String = text("faultstring"), Actor = text("faultactor") };
                if (root["detail"] != null) Fault.Detail = Soap.Read(root["detail"]);
                return;
            }
            string name = root.LocalName;
            MethodName = name.EndsWith("Response", StringComparison.Ordinal) ? name.Remove(name.Length - 8) : name;
            MethodURI = root.NamespaceURI;
            foreach (XmlElement r in root.ChildNodes.OfType<XmlElement>()) results.Add(Soap.Read(r), r.LocalName);
        }
    }

    [ComServer("ViaXML2.VXRPCClient", Interface = "IVXRPCClient", Iid = "8C92240D-A85A-11D5-B1BA-0020A6345773")]
    public class RpcClient : Transfer
    {
        readonly RpcRequest request = new RpcRequest();
        readonly RpcResponse response = new RpcResponse();

        public RpcRequest Request { get { return request; } }
        public RpcResponse Response { get { return response; } }
        public string URL { get; set; } = "";
        public string Username { get; set; } = "";
        public string Password { get; set; } = "";
        public string Action { get; set; } = "";
        public int RequestEncoding { get; set; } = 2;
        public int ResponseEncoding { get; set; }

        public override void Reset()
        {
            base.Reset();
            request.Reset();
            response.Reset();
            URL = Username = Password = Action = "";
            RequestEncoding = 2;
            ResponseEncoding = 0;
        }

        /// <summary>Posts the request; a fault reply fills Response.Fault, an HTTP error status fails.</summary>
        protected override void Exchange()
        {
            var body = new ByteStream();
            request.Write(body, RequestEncoding);
            var headers = new HttpHeaders();
            headers["Content-Type"] = "text/xml";
            if ((request.Protocol & Soap.SOAP) != 0) headers["SOAPAction"] = "\"" + Action + "\"";
            var answer = new HttpResponse();
            Send("POST", URL, null, Username, Password, headers, body.Bytes, answer);
            if (answer.Status != 200) throw new Fault(Fault.E_FAIL, "HTTP " + answer.Status + " " + answer.Message);
            response.Read(answer.Body, ResponseEncoding);
        }
    }

    /// <summary>
    /// Answers an XML-RPC request that an HTTP server hands over: PreProcess, then (unless handled)
    /// UnknownMethod, each with (request, response, ref handled); a method nobody handled, a handler's
    /// failure or a bad request becomes a fault reply. PostProcess sees the response before it is sent.
    /// </summary>
    [ComServer("ViaXML2.VXRPCServer", Interface = "IVXRPCServer", Iid = "8C92240E-A85A-11D5-B1BA-0020A6345773")]
    public class RpcServer
    {
        public string LicenseKey { get; set; }
        public bool AcceptCompression { get; set; } = true;
        public bool UseCompression { get; set; }
        public int RequestEncoding { get; set; }
        public int ResponseEncoding { get; set; } = 2;

        public void Reset()
        {
            AcceptCompression = true;
            UseCompression = false;
            RequestEncoding = 0;
            ResponseEncoding = 2;
        }

        public void ProcessRequest(HttpRequest request, HttpResponse response)
        {
            Vx.Check(LicenseKey);
            if (!"POST".Equals(request.Method, StringComparison.OrdinalIgnoreCase)) throw new Fault(Vx.RequestNotPosted, "An XML-RPC request must be posted.");
            var call = new RpcRequest();
            var answer = new RpcResponse();
            try
            {
                byte[] body = request.Body.Bytes;
                int coding = Vx.Coding(request.Headers["Content-Encoding"]);
                if (coding != 0)
                {
                    if (!AcceptCompression) throw new Fault(Vx.Compression, "Compressed requests are not accepted.");
                    body = ByteStream.Unpack(body, coding);
                }
                call.Read(new ByteStream(body), RequestEncoding);
                answer.MethodName = call.MethodName;
                answer.MethodURI = call.MethodURI;
                answer.Protocol = call.Protocol;
                var handled = new ByRef(false);
                ComEvents.Fire(this, "PreProcess", call, answer, handled);
                if (!true.Equals(handled.Value)) ComEvents.Fire(this, "UnknownMethod", call, answer, handled);
                if (!true.Equals(handled.Value)) throw new Fault(Vx.UnknownMethod, "Unknown method " + call.MethodName + ".");
            }
            catch (Fault f)
            {
                answer.Results.Clear();
                bool soap = (answer.Protocol & Soap.SOAP) != 0;
                answer.Fault = new RpcFault { Code = soap ? "SOAP-ENV:Server" : f.HResult.ToString(CultureInfo.InvariantCulture), String = f.Message };
            }
            ComEvents.Fire(this, "PostProcess", call, answer);
            var text = new ByteStream();
            answer.Write(text, ResponseEncoding);
            byte[] data = text.Bytes;
            response.Reset();
            response.Headers["Content-Type"] = "text/xml";
            int method = UseCompression ? Vx.Accepted(request.Headers["Accept-Encoding"]) : 0;
            if (method != 0)
            {
                data = ByteStream.Pack(data, method);
                response.Headers["Content-Encoding"] = Vx.CodingName(method);
            }
            response.Body.Set(data);
        }
    }
}
