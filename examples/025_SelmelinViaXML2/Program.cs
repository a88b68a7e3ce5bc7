// Example for 025 (XML-RPC and HTTP wrappers): a byte stream (text, Base64, Gzip), an RPC struct,
// and a client call that the component's licence check refuses (no key, then a made-up key).
// Usage: mono ViaXml2Example.exe [URL]
using System;
using Selmelin.CFCOM;
using Selmelin.ViaXML2;

static class Program
{
    static void Main(string[] args)
    {
        using (var stream = new VxByteStream())
        {
            stream.WriteText("Hello, <world>", VxEncodingConstants.UTF8, true);
            Console.WriteLine("text:   " + stream.ReadText());
            Console.WriteLine("base64: " + stream.Base64Encode());
            int size = stream.Size;
            stream.Compress(VxCompressionConstants.Gzip);
            int packed = stream.Size;
            stream.Decompress(VxCompressionConstants.Gzip);
            Console.WriteLine("gzip:   {0} -> {1} -> {2} bytes: {3}", size, packed, stream.Size, stream.ReadText());
        }
        using (var person = new VxRpcStruct())
        {
            person.Add("name", "Ada");
            person.Add("born", 1815);
            foreach (object key in person.Keys) Console.WriteLine("struct: {0} = {1}", key, person[(string)key]);
        }
        using (var client = new VxRpcClient { URL = args.Length > 0 ? args[0] : "http://localhost:8080/RPC2" })
        {
            client.Request.MethodName = "examples.getStateName";
            client.Request.Parameters.Add(41);
            foreach (string key in new[] { null, "TRIAL-KEY" })
            {
                client.LicenseKey = key;
                try { client.Submit(); }
                catch (ComException e) { Console.WriteLine("submit: {0} ({1})", e.Message, (VxErrorConstants)e.ErrorCode); }
            }
        }
    }
}
