// Part of the COM host stand-in for the XML-RPC/HTTP component that 025 wraps (ProgIDs
// ViaXML2.*): SOAP 1.1 envelopes and values for its RPC requests and responses, RPC-encoded
// (values typed with xsi:type, arrays as SOAP-ENC:Array) or literal, on XML Schema 2001 or 1999.
using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;

namespace ComHost.Servers
{
    static class Soap
    {
        public const string Env = "http://schemas.xmlsoap.org/soap/envelope/", Enc = "http://schemas.xmlsoap.org/soap/encoding/";
        public const int SOAP = 2, RPCEncoded = 4, DocLiteral = 8, Schema1999 = 0x10, Schema2001 = 0x20;
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static string Xsd(int protocol) { return (protocol & Schema1999) != 0 ? "http://www.w3.org/1999/XMLSchema" : "http://www.w3.org/2001/XMLSchema"; }

        /// <summary>Writes an envelope around what body writes.</summary>
        public static void Envelope(XmlWriter w, int protocol, Action body)
        {
            w.WriteStartElement("SOAP-ENV", "Envelope", Env);
            w.WriteAttributeString("xmlns", "xsi", null, Xsd(protocol) + "-instance");
            w.WriteAttributeString("xmlns", "xsd", null, Xsd(protocol));
            if ((protocol & RPCEncoded) != 0)
            {
                w.WriteAttributeString("xmlns", "SOAP-ENC", null, Enc);
                w.WriteAttributeString("SOAP-ENV", "encodingStyle", Env, Enc);
            }
            w.WriteStartElement("SOAP-ENV", "Body", Env);
            body();
            w.WriteEndElement();
            w.WriteEndElement();
        }

        /// <summary>The first element in the envelope's body, and the protocol that the envelope shows.</summary>
        public static XmlElement Body(XmlElement envelope, out int protocol)
        {
            XmlElement body = envelope.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == "Body" && e.NamespaceURI == Env);
            if (body == null) throw new Fault(Vx.MissingSOAPBody, "The envelope has no body.");
            XmlElement root = body.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (root == null) throw new Fault(Vx.MissingSOAPRoot, "The envelope's body is empty.");
            protocol = SOAP | (envelope.OuterXml.Contains("/1999/XMLSchema") ? Schema1999 : Schema2001)
                | (envelope.SelectSingleNode("//@*[local-name()='encodingStyle']") != null ? RPCEncoded : DocLiteral);
            return root;
        }

        public static void Write(XmlWriter w, string name, object v, int protocol)
        {
            bool typed = (protocol & RPCEncoded) != 0;
            string xsi = Xsd(protocol) + "-instance";
            Action<string> type = t => { if (typed) w.WriteAttributeString("type", xsi, t); };
            w.WriteStartElement(name);
            if (v is CurrencyWrapper) v = ((CurrencyWrapper)v).WrappedObject;
            if (v == null || v is DBNull) w.WriteAttributeString("nil", xsi, "true");
            else if (v is string) { type("xsd:string"); w.WriteString((string)v); }
            else if (v is bool) { type("xsd:boolean"); w.WriteString((bool)v ? "true" : "false"); }
            else if (v is int || v is short || v is byte || v is Enum) { type("xsd:int"); w.WriteString(Convert.ToInt32(v).ToString(Inv)); }
            else if (v is double || v is float || v is decimal) { type("xsd:double"); w.WriteString(Convert.ToDouble(v).ToString("R", Inv)); }
            else if (v is DateTime) { type("xsd:dateTime"); w.WriteString(((DateTime)v).ToString("yyyy-MM-dd'T'HH':'mm':'ss", Inv)); }
            else if (v is byte[] || v is ByteStream)
            {
                type((protocol & Schema1999) != 0 ? "SOAP-ENC:base64" : "xsd:base64Binary");
                w.WriteString(v is ByteStream ? ((ByteStream)v).Base64Encode() : Convert.ToBase64String((byte[])v));
            }
            else if (v is RpcStruct)
            {
                var s = (RpcStruct)v;
                if (s.TypeURI != "") w.WriteAttributeString("xmlns", "t", null, s.TypeURI);
                if (s.TypeName != "") type((s.TypeURI != "" ? "t:" : "") + s.TypeName);
                foreach (DictionaryEntry m in s.Members) Write(w, (string)m.Key, m.Value, protocol);
            }
            else if (v is Array)
            {
                var a = (Array)v;
                type("SOAP-ENC:Array");
                if (typed) w.WriteAttributeString("arrayType", Enc, "xsd:anyType[" + a.Length + "]");
                foreach (object item in a) Write(w, "item", item, protocol);
            }
            else throw new Fault(Vx.UnsupportedType, "A value of type " + v.GetType().Name + " has no SOAP form.");
            w.WriteEndElement();
        }

        /// <summary>A value by its xsi:type; an element with elements inside is a struct (or an array), one without a type is text.</summary>
        public static object Read(XmlElement e)
        {
            string nil = Attr(e, "nil") ?? Attr(e, "null");
            if (nil == "true" || nil == "1") return null;
            string type = Attr(e, "type") ?? "", local = type.Substring(type.IndexOf(':') + 1);
            var kids = e.ChildNodes.OfType<XmlElement>().ToList();
            if (local == "Array" || Attr(e, "arrayType") != null) return kids.Select(Read).ToArray();
            if (kids.Count > 0)
            {
                var s = new RpcStruct { TypeName = local, TypeURI = type.Contains(":") ? e.GetNamespaceOfPrefix(type.Remove(type.IndexOf(':'))) : "" };
                foreach (XmlElement k in kids) s.Add(k.LocalName, Read(k));
                return s;
            }
            string text = e.InnerText;
            try
            {
                switch (local)
                {
                    case "int": case "short": case "byte": case "integer": case "long": return int.Parse(text.Trim(), Inv);
                    case "boolean": return text.Trim() == "true" || text.Trim() == "1";
                    case "double": case "float": case "decimal": return double.Parse(text.Trim(), Inv);
                    case "dateTime": case "timeInstant": return DateTime.Parse(text.Trim(), Inv, DateTimeStyles.RoundtripKind);
                    case "base64Binary": case "base64": return Convert.FromBase64String(text);
                }
            }
            catch (Exception x) when (x is FormatException || x is OverflowException)
            {
                throw new Fault(Vx.DataConversion, "Bad SOAP " + local + ": " + x.Message);
            }
            return text;
        }

        static string Attr(XmlElement e, string local)
        {
            XmlAttribute a = e.Attributes.Cast<XmlAttribute>().FirstOrDefault(x => x.LocalName == local && x.NamespaceURI != "" && x.Prefix != "xmlns");
            return a == null ? null : a.Value;
        }
    }
}
