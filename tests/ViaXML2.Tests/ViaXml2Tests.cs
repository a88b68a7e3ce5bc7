/*
 * Tests the ViaXML2 classes: byte streams, RPC structs and parameters, request serialization, and
 * HTTP and RPC clients and servers talking over loopback. Most tests open the licence gate in a
 * using block, so it closes again when the block ends. The licence test runs without the gate and
 * expects each call to be refused. RpcSite passes every HTTP request to an RPC server, and Call
 * builds a client, submits it and hands it back. Failures show up as ComException, with an
 * ErrorCode taken from VxErrorConstants.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Selmelin.CFCOM;
using Selmelin.ViaXML2;
using Xunit;
using Gate = ComHost.Servers.Vx;

// One class: its tests run one after another, so a test's open licence gate is seen by that test only.
public class ViaXml2Tests
{
    /// <summary>
    /// Handlers for the RPC tests. Fail throws so that the server has a failing handler to turn
    /// into a fault.
    /// </summary>
    public class Calc
    {
        public int Add(int a, int b) { return a + b; }
        public int Sub(int a, int b) { return a - b; }
        public string Fail(string why) { throw new InvalidOperationException(why); }
    }

    /// <summary>
    /// Binding to port 0 lets the OS choose a free port. The listener is stopped right away, so
    /// nothing listens on the port that is returned.
    /// </summary>
    static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    /// <summary>An HTTP server on 127.0.0.1 whose requests go to an RPC server; stopped by Dispose.</summary>
    sealed class RpcSite : IDisposable
    {
        public readonly VxHttpServer Http = new VxHttpServer();
        public readonly VxRpcServer Rpc = new VxRpcServer();
        public readonly string Url;

        public RpcSite()
        {
            // The port is set before Active is turned on.
            Http.Port = FreePort();
            Url = "http://127.0.0.1:" + Http.Port + "/RPC2";
            // Each request and response object is passed to the RPC server, which fills in the
            // response.
            Http.ProcessRequest += (s, e) => Rpc.ProcessRequest(e.Request, e.Response);
            Http.Active = true;
        }

        public void Dispose()
        {
            // Switched off before disposal, so the server stops listening before its object goes
            // away.
            Http.Active = false;
            Http.Dispose();
            Rpc.Dispose();
        }
    }

    static VxRpcClient Call(string url, string method, params object[] args)
    {
        var client = new VxRpcClient { URL = url };
        client.Request.MethodName = method;
        // Arguments are added by position. Positions start at 1, as Results[1] shows in the
        // callers.
        foreach (object a in args) client.Request.Parameters.Add(a);
        // The caller owns the returned client, disposes it, and reads client.Response straight
        // away.
        client.Submit();
        return client;
    }

    [Fact]
    public void ByteStreamWritesAndReadsTextAndBinary()
    {
        using (var s = new VxByteStream())
        {
            // With the third argument true, markup is escaped: "a<b" is stored as "a&lt;b".
            s.WriteText("a<b", VxEncodingConstants.UTF16, true);
            Assert.Equal("a&lt;b", s.ReadText(VxEncodingConstants.UTF16));
            s.Clear();
            // Without an encoding argument the text is stored as UTF-8. "h" is one byte, "é" is
            // two (C3 A9) and "!" is one, so Size is 4.
            s.WriteText("h\u00e9");
            s.WriteBinary(new byte[] { 0x21 });
            Assert.Equal(4, s.Size);
            Assert.Equal(new byte[] { 0x68, 0xC3, 0xA9, 0x21 }, s.ReadBinary());
            Assert.Equal("h\u00e9!", s.ReadText());
            // Capacity can be raised. Setting it to 2, below the 4 bytes already stored, throws.
            s.Capacity = 100;
            Assert.Equal(100, s.Capacity);
            Assert.Throws<ComException>(() => s.Capacity = 2);
        }
    }

    [Fact]
    public void ByteStreamCompressesAndExpands()
    {
        // 2003 mostly repeated characters, which both methods shrink below 100 bytes.
        string text = new string('x', 2000) + "end";
        foreach (var method in new[] { VxCompressionConstants.Deflate, VxCompressionConstants.Gzip })
            using (var s = new VxByteStream())
            {
                s.WriteText(text);
                s.Compress(method);
                Assert.True(s.Size < 100);
                s.Decompress(method);
                Assert.Equal(text, s.ReadText());
            }
        using (var s = new VxByteStream())
        {
            s.WriteText("plain");
            // Plain text is not gzip data, so expanding it fails with the Compression code.
            var e = Assert.Throws<ComException>(() => s.Decompress(VxCompressionConstants.Gzip));
            Assert.Equal((int)VxErrorConstants.Compression, e.ErrorCode);
        }
    }

    [Fact]
    public void ByteStreamSavesAndLoadsAFile()
    {
        string file = Path.Combine(Path.GetTempPath(), "vx-" + Guid.NewGuid().ToString("N") + ".bin");
        try
        {
            using (var s = new VxByteStream())
            {
                s.WriteText("one");
                // The first save writes "one". The save with (false, true) appends, which gives
                // "oneone". The save with (false, false) fails with CreateFile because the file is
                // already there.
                s.SaveFile(file);
                s.SaveFile(file, false, true);
                Assert.Equal((int)VxErrorConstants.CreateFile, Assert.Throws<ComException>(() => s.SaveFile(file, false, false)).ErrorCode);
                s.Clear();
                s.LoadFile(file);
                Assert.Equal("oneone", s.ReadText());
            }
            // Once the file is deleted, LoadFile fails with OpenFile.
            File.Delete(file);
            using (var s = new VxByteStream())
                Assert.Equal((int)VxErrorConstants.OpenFile, Assert.Throws<ComException>(() => s.LoadFile(file)).ErrorCode);
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void StructAddsReadsAndRemovesMembers()
    {
        using (var s = new VxRpcStruct())
        {
            // Keys keep insertion order. The indexer replaces an existing value (36 becomes 37), a
            // second Add of the same key throws, and reading a removed key throws.
            s.Add("name", "Ada");
            s.Add("age", 36);
            s["age"] = 37;
            Assert.Equal(new object[] { "name", "age" }, s.Keys);
            Assert.Equal(new object[] { "Ada", 37 }, s.Items);
            Assert.Throws<ComException>(() => s.Add("name", "Grace"));
            s.Remove("name");
            Assert.False(s.Exists("name"));
            Assert.Equal(1, s.Count);
            Assert.Throws<ComException>(() => s["name"]);
        }
    }

    [Fact]
    public void ParametersByPositionAndName()
    {
        using (var p = new VxRpcParameters())
        {
            // Parameters are numbered from 1. Add(value, name) gives an entry a name, and Name[i]
            // reads or sets the name at a position. After "n" at position 1 is removed, "x" moves
            // up to position 1. Position 0 and unknown names throw.
            p.Add(10);
            p.Add("x", "label");
            Assert.Equal(10, p[1]);
            Assert.Equal("x", p["label"]);
            Assert.Equal("label", p.Name[2]);
            p[1] = 11;
            p.Name[1] = "n";
            Assert.Equal(11, p["n"]);
            p.Remove("n");
            Assert.Equal(1, p.Count);
            Assert.Equal("x", p[1]);
            Assert.Throws<ComException>(() => p[0]);
            Assert.Throws<ComException>(() => p["missing"]);
        }
    }

    [Fact]
    public void LicensedCallsAreRefusedWithoutAndWithAKey()
    {
        // With the gate closed, submitting without a key gives NoLicenseKey, and client.Error
        // records the same number. Setting "ANY-KEY" gives InvalidLicenseKey instead. The server
        // refuses to activate, and serializing a request is refused too.
        using (var client = new VxRpcClient { URL = "http://127.0.0.1:1/" })
        {
            client.Request.MethodName = "m";
            Assert.Equal((int)VxErrorConstants.NoLicenseKey, Assert.Throws<ComException>(() => client.Submit()).ErrorCode);
            Assert.Equal((int)VxErrorConstants.NoLicenseKey, client.Error.Number);
            client.LicenseKey = "ANY-KEY";
            Assert.Equal((int)VxErrorConstants.InvalidLicenseKey, Assert.Throws<ComException>(() => client.Submit()).ErrorCode);
        }
        using (var server = new VxHttpServer { Port = FreePort() })
        {
            Assert.Equal((int)VxErrorConstants.NoLicenseKey, Assert.Throws<ComException>(() => server.Active = true).ErrorCode);
            Assert.False(server.Active);
        }
        using (var http = new VxHttpClient("ANY-KEY"))
            Assert.Equal((int)VxErrorConstants.InvalidLicenseKey, Assert.Throws<ComException>(() => http.Submit()).ErrorCode);
        using (var request = new VxRpcRequest { MethodName = "m" })
        using (var s = new VxByteStream())
            Assert.Equal((int)VxErrorConstants.NoLicenseKey, Assert.Throws<ComException>(() => request.Serialize(s)).ErrorCode);
    }

    [Fact]
    public void RequestSerializesAndParsesXmlRpcValues()
    {
        // The gate stays open only inside this block.
        using (Gate.OpenGateForTest())
        using (var request = new VxRpcRequest { MethodName = "put" })
        using (var inner = new VxRpcStruct())
        using (var s = new VxByteStream())
        using (var back = new VxRpcRequest())
        {
            // The date is written in compact ISO 8601 form, 20010203T04:05:06, as the assertion
            // below checks.
            inner.Add("when", new DateTime(2001, 2, 3, 4, 5, 6));
            inner.Add("list", new object[] { 1, "two", true });
            request.Parameters.Add(inner);
            request.Parameters.Add(new byte[] { 7, 8 });
            request.Parameters.Add(2.5);
            // The stream is written as UTF-16, so it has to be read back with the same encoding.
            request.Serialize(s, VxEncodingConstants.UTF16);
            Assert.Contains("<dateTime.iso8601>20010203T04:05:06</dateTime.iso8601>", s.ReadText(VxEncodingConstants.UTF16));
            // Parsing the same stream into a second request gives back the struct at position 1,
            // with its date and its mixed array, then the bytes and the double, with equal values.
            back.Parse(s);
            Assert.Equal("put", back.MethodName);
            var got = (VxRpcStruct)back.Parameters[1];
            Assert.Equal(new DateTime(2001, 2, 3, 4, 5, 6), got["when"]);
            Assert.Equal(new object[] { 1, "two", true }, got["list"]);
            Assert.Equal(new byte[] { 7, 8 }, back.Parameters[2]);
            Assert.Equal(2.5, back.Parameters[3]);
            s.Clear();
            // A methodCall without a methodName element is refused with MissingMethodName.
            s.WriteText("<methodCall><params/></methodCall>");
            Assert.Equal((int)VxErrorConstants.MissingMethodName, Assert.Throws<ComException>(() => back.Parse(s)).ErrorCode);
        }
    }

    [Fact]
    public void XmlRpcCallReachesARegisteredMethod()
    {
        using (Gate.OpenGateForTest())
        using (var site = new RpcSite())
        {
            string seen = null;
            int results = -1;
            // The RPC name "math.add" is mapped to Calc.Add. PreProcess sees the request before
            // dispatch, and PostProcess sees the finished response, which holds one result: 2 + 3
            // = 5.
            site.Rpc.AddMethod("math.add", new Calc(), "Add");
            site.Rpc.PreProcess += (s, e) => seen = e.Request.MethodName;
            site.Rpc.PostProcess += (s, e) => results = e.Response.Results.Count;
            using (var client = Call(site.Url, "math.add", 2, 3))
            {
                Assert.Null(client.Response.Fault);
                Assert.Equal(5, client.Response.Results[1]);
            }
            Assert.Equal("math.add", seen);
            Assert.Equal(1, results);
        }
    }

    [Fact]
    public void SoapCallPassesParametersByName()
    {
        using (Gate.OpenGateForTest())
        using (var site = new RpcSite())
        using (var client = new VxRpcClient { URL = site.Url, Action = "urn:calc#Sub" })
        {
            // The name "Sub" is registered without a separate member name, and the call reaches
            // Calc.Sub.
            site.Rpc.AddMethod("Sub", new Calc());
            client.Request.Protocol = VxProtocolConstants.SOAP | VxProtocolConstants.RPCEncoded | VxProtocolConstants.Schema2001;
            client.Request.MethodName = "Sub";
            client.Request.MethodURI = "urn:calc";
            // The parameters are bound by name, not by order. b = 3 is added before a = 2, yet the
            // result is a - b = 2 - 3 = -1, returned under the name "return".
            client.Request.Parameters.Add(3, "b");
            client.Request.Parameters.Add(2, "a");
            client.Submit();
            Assert.NotEqual(0, (int)(client.Response.Protocol & VxProtocolConstants.SOAP));
            Assert.Equal("urn:calc", client.Response.MethodURI);
            Assert.Equal(-1, client.Response.Results["return"]);
            // Under SOAP, a name that was never registered comes back as a fault with code
            // SOAP-ENV:Server.
            client.Request.MethodName = "Missing";
            client.Submit();
            Assert.Equal("SOAP-ENV:Server", client.Response.Fault.Code);
        }
    }

    [Fact]
    public void UnknownMethodHandlerAnswersAndPreProcessCanTakeOver()
    {
        using (Gate.OpenGateForTest())
        using (var site = new RpcSite())
        {
            // Unregistered names reach this handler, which answers with the name in upper case:
            // "echo" gives "ECHO".
            site.Rpc.UnknownMethod += (s, e) =>
            {
                e.Response.Results.Add(e.Request.MethodName.ToUpper());
                e.Handled = true;
            };
            // For "early", PreProcess sets Handled, and the reply's first result is its "pre".
            site.Rpc.PreProcess += (s, e) =>
            {
                if (e.Request.MethodName != "early") return;
                e.Response.Results.Add("pre");
                e.Handled = true;
            };
            using (var client = Call(site.Url, "echo"))
                Assert.Equal("ECHO", client.Response.Results[1]);
            using (var client = Call(site.Url, "early"))
                Assert.Equal("pre", client.Response.Results[1]);
        }
    }

    [Fact]
    public void FaultRepliesForAnUnknownMethodAndAFailingHandler()
    {
        using (Gate.OpenGateForTest())
        using (var site = new RpcSite())
        {
            site.Rpc.AddMethod("fail", new Calc(), "Fail");
            // With no UnknownMethod handler, the fault code is the UnknownMethod number as text,
            // the fault message contains the method name, and there are no results.
            using (var client = Call(site.Url, "nothing.here"))
            {
                VxRpcFault fault = client.Response.Fault;
                Assert.Equal(((int)VxErrorConstants.UnknownMethod).ToString(), fault.Code);
                Assert.Contains("nothing.here", fault.String);
                Assert.Equal(0, client.Response.Results.Count);
            }
            // A handler that throws also ends in a fault.
            using (var client = Call(site.Url, "fail", "why"))
                Assert.NotNull(client.Response.Fault);
        }
    }

    [Fact]
    public void HttpClientGetsAndPostsToTheHttpServer()
    {
        using (Gate.OpenGateForTest())
        using (var server = new VxHttpServer { Port = FreePort() })
        {
            // The handler echoes the request method in a header. "/missing" gets 404. Any other
            // URL gets URL:tag:body in the response body.
            server.ProcessRequest += (s, e) =>
            {
                e.Response.Headers["X-Method"] = e.Request.Method;
                e.Response.Headers["Content-Type"] = "text/plain";
                if (e.Request.URL == "/missing") { e.Response.Status = 404; e.Response.Message = "Not Found"; return; }
                e.Response.Body.WriteText(e.Request.URL + ":" + e.Request.Headers["X-Tag"] + ":" + e.Request.Body.ReadText());
            };
            // Server compression, together with the client's AcceptCompression and Gzip settings,
            // makes the response carry Content-Encoding gzip, while Body.ReadText still returns
            // plain text.
            server.UseCompression = true;
            server.Active = true;
            try
            {
                string root = "http://127.0.0.1:" + server.Port;
                using (var client = new VxHttpClient())
                {
                    client.Request.URL = root + "/missing";
                    client.Submit();
                    Assert.Equal(404, client.Response.Status);
                    // The header is written as "X-Method" but read as "x-method", and it shows
                    // that the first request used GET.
                    Assert.Equal("GET", client.Response.Headers["x-method"]);

                    // The same client is used again: the method, URL, header and body are all set
                    // on its existing Request.
                    client.Request.Method = "POST";
                    client.Request.URL = root + "/form?a=1";
                    client.Request.Headers["X-Tag"] = "t";
                    client.Request.Body.WriteText("payload");
                    client.CompressionMethod = VxCompressionConstants.Gzip;
                    client.AcceptCompression = true;
                    client.Submit();
                    Assert.Equal(200, client.Response.Status);
                    Assert.Equal("gzip", client.Response.Headers["Content-Encoding"]);
                    // The URL the server sees keeps its query string, "/form?a=1".
                    Assert.Equal("/form?a=1:t:payload", client.Response.Body.ReadText());
                }
            }
            finally { server.Active = false; }
        }
    }

    [Fact]
    public void AsynchronousSubmitEndsWithSubmitComplete()
    {
        // In asynchronous mode Submit can return before the reply arrives, so the test waits up to
        // 10 seconds for SubmitComplete to signal.
        using (Gate.OpenGateForTest())
        using (var site = new RpcSite())
        using (var done = new ManualResetEventSlim())
        using (var client = new VxRpcClient { URL = site.Url, Mode = VxModeConstants.Asynchronous })
        {
            site.Rpc.AddMethod("add", new Calc(), "Add");
            client.SubmitComplete += (s, e) => done.Set();
            client.Request.MethodName = "add";
            client.Request.Parameters.Add(40);
            client.Request.Parameters.Add(2);
            client.Submit();
            Assert.True(done.Wait(10000));
            Assert.False(client.Busy);
            Assert.Equal(0, client.Error.Number);
            // 40 + 2 = 42 at result position 1, with Busy cleared and no error recorded.
            Assert.Equal(42, client.Response.Results[1]);
        }
    }

    [Fact]
    public void SubmitFailuresAreRecordedInError()
    {
        using (Gate.OpenGateForTest())
        using (var client = new VxRpcClient())
        {
            client.Request.MethodName = "m";
            // A missing URL gives MissingURL. An unparsable URL gives MalformedURL. A free port
            // that nothing listens on gives Winsock, which is also kept in Error, and Busy ends up
            // false.
            Assert.Equal((int)VxErrorConstants.MissingURL, Assert.Throws<ComException>(() => client.Submit()).ErrorCode);
            client.URL = "not a url";
            Assert.Equal((int)VxErrorConstants.MalformedURL, Assert.Throws<ComException>(() => client.Submit()).ErrorCode);
            client.URL = "http://127.0.0.1:" + FreePort() + "/";
            Assert.Equal((int)VxErrorConstants.Winsock, Assert.Throws<ComException>(() => client.Submit()).ErrorCode);
            Assert.Equal((int)VxErrorConstants.Winsock, client.Error.Number);
            Assert.False(client.Busy);
        }
    }
}
