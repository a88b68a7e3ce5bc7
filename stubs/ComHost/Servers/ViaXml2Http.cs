// Part of the COM host stand-in for the XML-RPC/HTTP component that 025 wraps (ProgIDs
// ViaXML2.*): HTTP requests and responses, the HTTP client (HttpWebRequest; synchronous, or
// asynchronous with the SubmitComplete event) and the HTTP server (HttpListener on 127.0.0.1 at
// Port, raising ProcessRequest for each request). Client Submit and server Active pass the
// licence check. There is no certificate store here: a server with a Certificate does not start.
using System;
using System.Collections;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ComHost.Servers
{
    public abstract class HttpMessage
    {
        readonly ByteStream body = new ByteStream();
        readonly HttpHeaders headers = new HttpHeaders();

        public ByteStream Body { get { return body; } }
        public HttpHeaders Headers { get { return headers; } }

        public virtual void Reset()
        {
            body.Clear();
            headers.Clear();
        }
    }

    [ComServer("ViaXML2.VXHttpRequest", Interface = "IVXHttpRequest", Iid = "8C922404-A85A-11D5-B1BA-0020A6345773")]
    public class HttpRequest : HttpMessage
    {
        public string Method { get; set; } = "GET";
        public string URL { get; set; } = "";
        public string Host { get; set; } = "";
        public string Username { get; set; } = "";
        public string Password { get; set; } = "";

        public override void Reset()
        {
            base.Reset();
            Method = "GET";
            URL = Host = Username = Password = "";
        }
    }

    [ComServer("ViaXML2.VXHttpResponse", Interface = "IVXHttpResponse", Iid = "8C922405-A85A-11D5-B1BA-0020A6345773")]
    public class HttpResponse : HttpMessage
    {
        public int Status { get; set; } = 200;
        public string Message { get; set; } = "OK";

        public override void Reset()
        {
            base.Reset();
            Status = 200;
            Message = "OK";
        }
    }

    /// <summary>
    /// What the RPC and HTTP clients share: the licence check, the mode, proxy, timeout (seconds),
    /// compression and cookies, the error record and one HTTP exchange.
    /// </summary>
    public abstract class Transfer
    {
        readonly ErrorInfo error = new ErrorInfo();
        readonly CookieContainer cookies = new CookieContainer();
        volatile HttpWebRequest pending;
        int busy;

        public string LicenseKey { get; set; }
        public bool AcceptCompression { get; set; }
        public bool AcceptCookies { get; set; }
        public int CompressionMethod { get; set; }
        public int Mode { get; set; }
        public string ProxyHost { get; set; } = "";
        public int ProxyPort { get; set; }
        public string ProxyUsername { get; set; } = "";
        public string ProxyPassword { get; set; } = "";
        public int Timeout { get; set; } = 60;
        public bool Busy { get { return busy != 0; } }
        public ErrorInfo Error { get { return error; } }

        public virtual void Reset()
        {
            Cancel();
            error.Reset();
            AcceptCompression = AcceptCookies = false;
            CompressionMethod = Mode = ProxyPort = 0;
            ProxyHost = ProxyUsername = ProxyPassword = "";
            Timeout = 60;
        }

        /// <summary>Runs the exchange; in asynchronous mode (1) on a thread of its own, ending with SubmitComplete.</summary>
        public void Submit()
        {
            try { Vx.Check(LicenseKey); }
            catch (Fault f) { throw Record(f); }
            if (Interlocked.CompareExchange(ref busy, 1, 0) != 0) throw new Fault(Vx.SubmitInProgress, "A submit is in progress.");
            error.Reset();
            if (Mode != 1)
            {
                Fault f = Run();
                if (f != null) throw f;
                return;
            }
            new Thread(() =>
            {
                Run();
                try { ComEvents.Fire(this, "SubmitComplete"); }
                catch (Fault) { }
            }) { IsBackground = true }.Start();
        }

        Fault Run()
        {
            try
            {
                Exchange();
                return null;
            }
            catch (Exception x)
            {
                return Record(x as Fault ?? new Fault(Fault.E_FAIL, x.Message));
            }
            finally
            {
                pending = null;
                busy = 0;
            }
        }

        Fault Record(Fault f)
        {
            error.Number = f.HResult;
            error.Description = f.Message;
            error.Source = GetType().Name;
            return f;
        }

        public void Cancel()
        {
            HttpWebRequest r = pending;
            if (r != null) r.Abort();
        }

        protected abstract void Exchange();

        /// <summary>One HTTP exchange: sends the request as given, fills the answer's status, text, headers and body.</summary>
        protected void Send(string method, string url, string host, string user, string password, HttpHeaders headers, byte[] body, HttpResponse answer)
        {
            if (string.IsNullOrEmpty(url)) throw new Fault(Vx.MissingURL, "No URL is set.");
            Uri uri;
            if (!Uri.TryCreate(url, UriKind.Absolute, out uri) || uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps)
                throw new Fault(Vx.MalformedURL, "Malformed URL " + url + ".");
            if (ProxyHost != "" && ProxyPort == 0) throw new Fault(Vx.MissingProxyPort, "No proxy port is set.");
            var r = (HttpWebRequest)WebRequest.Create(uri);
            pending = r;
            r.Method = string.IsNullOrEmpty(method) ? "GET" : method;
            r.Timeout = r.ReadWriteTimeout = Timeout * 1000;
            r.ServicePoint.Expect100Continue = false;
            r.Proxy = ProxyHost == "" ? null : new WebProxy(ProxyHost, ProxyPort)
            {
                Credentials = ProxyUsername == "" ? null : new NetworkCredential(ProxyUsername, ProxyPassword)
            };
            if (AcceptCookies) r.CookieContainer = cookies;
            if (!string.IsNullOrEmpty(host)) r.Host = host;
            if (!string.IsNullOrEmpty(user)) r.Headers["Authorization"] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(user + ":" + password));
            foreach (DictionaryEntry h in headers.Items) Put(r, (string)h.Key, (string)h.Value);
            if (AcceptCompression) r.Headers["Accept-Encoding"] = "gzip, deflate";
            HttpWebResponse res;
            try
            {
                if (body.Length > 0)
                {
                    if (CompressionMethod != 0)
                    {
                        body = ByteStream.Pack(body, CompressionMethod);
                        r.Headers["Content-Encoding"] = Vx.CodingName(CompressionMethod);
                    }
                    r.ContentLength = body.Length;
                    using (var s = r.GetRequestStream()) s.Write(body, 0, body.Length);
                }
                try { res = (HttpWebResponse)r.GetResponse(); }
                catch (WebException x) when (x.Response != null) { res = (HttpWebResponse)x.Response; }
            }
            catch (WebException x) { throw new Fault(x.Status == WebExceptionStatus.Timeout ? Vx.Timeout : Vx.Winsock, x.Message); }
            using (res)
            {
                answer.Reset();
                answer.Status = (int)res.StatusCode;
                answer.Message = res.StatusDescription;
                foreach (string k in res.Headers) answer.Headers[k] = res.Headers[k];
                byte[] data;
                using (var s = res.GetResponseStream()) data = Vx.ReadAll(s);
                int coding = Vx.Coding(res.ContentEncoding);
                answer.Body.Set(AcceptCompression && coding != 0 ? ByteStream.Unpack(data, coding) : data);
            }
        }

        /// <summary>A request header; those that HttpWebRequest keeps as properties go there, those the exchange sets itself are left out.</summary>
        static void Put(HttpWebRequest r, string name, string value)
        {
            switch (name.ToLowerInvariant())
            {
                case "content-type": r.ContentType = value; break;
                case "user-agent": r.UserAgent = value; break;
                case "accept": r.Accept = value; break;
                case "referer": r.Referer = value; break;
                case "host": r.Host = value; break;
                case "content-length": case "connection": case "transfer-encoding": case "expect": break;
                default: r.Headers[name] = value; break;
            }
        }
    }

    [ComServer("ViaXML2.VXHTTPClient", Interface = "IVXHTTPClient", Iid = "8C922402-A85A-11D5-B1BA-0020A6345773")]
    public class HttpClient : Transfer
    {
        readonly HttpRequest request = new HttpRequest();
        readonly HttpResponse response = new HttpResponse();

        public HttpRequest Request { get { return request; } }
        public HttpResponse Response { get { return response; } }

        public override void Reset()
        {
            base.Reset();
            request.Reset();
            response.Reset();
        }

        protected override void Exchange()
        {
            Send(request.Method, request.URL, request.Host, request.Username, request.Password, request.Headers, request.Body.Bytes, response);
        }
    }

    /// <summary>
    /// Serves HTTP on 127.0.0.1 at Port while Active: each request (its body expanded when it came
    /// compressed and AcceptCompression is on) goes to the ProcessRequest event with a response to
    /// fill; a handler's failure answers 500. UseCompression compresses answers the caller accepts.
    /// </summary>
    [ComServer("ViaXML2.VXHTTPServer", Interface = "IVXHTTPServer", Iid = "8C922403-A85A-11D5-B1BA-0020A6345773")]
    public class HttpServer
    {
        HttpListener listener;

        public string LicenseKey { get; set; }
        public bool AcceptCompression { get; set; } = true;
        public bool UseCompression { get; set; }
        public string Certificate { get; set; } = "";
        public int Port { get; set; } = 80;
        public int Timeout { get; set; } = 60;

        public bool Active
        {
            get { return listener != null; }
            set
            {
                if (value == Active) return;
                if (!value)
                {
                    listener.Close();
                    listener = null;
                    return;
                }
                Vx.Check(LicenseKey);
                if (!string.IsNullOrEmpty(Certificate)) throw new Fault(Vx.CertificateNotFound, "Certificate not found: " + Certificate);
                var l = new HttpListener();
                l.Prefixes.Add("http://127.0.0.1:" + Port + "/");
                try { l.Start(); }
                catch (Exception x) when (x is HttpListenerException || x is SocketException) { throw new Fault(Vx.Winsock, x.Message); }
                listener = l;
                new Thread(() => Serve(l)) { IsBackground = true }.Start();
            }
        }

        public void Reset()
        {
            Active = false;
            AcceptCompression = true;
            UseCompression = false;
            Certificate = "";
            Port = 80;
            Timeout = 60;
        }

        void Serve(HttpListener l)
        {
            while (true)
            {
                HttpListenerContext c;
                try { c = l.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Answer(c));
            }
        }

        void Answer(HttpListenerContext c)
        {
            var request = new HttpRequest();
            var response = new HttpResponse();
            HttpListenerRequest q = c.Request;
            try
            {
                request.Method = q.HttpMethod;
                request.URL = q.RawUrl;
                request.Host = q.UserHostName ?? "";
                foreach (string k in q.Headers) request.Headers[k] = q.Headers[k];
                string auth = q.Headers["Authorization"] ?? "";
                if (auth.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
                {
                    string[] up = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6).Trim())).Split(new[] { ':' }, 2);
                    request.Username = up[0];
                    request.Password = up.Length > 1 ? up[1] : "";
                }
                byte[] body = Vx.ReadAll(q.InputStream);
                int coding = Vx.Coding(q.Headers["Content-Encoding"]);
                if (coding != 0 && AcceptCompression)
                {
                    body = ByteStream.Unpack(body, coding);
                    request.Headers["Content-Encoding"] = null;
                }
                request.Body.Set(body);
                ComEvents.Fire(this, "ProcessRequest", request, response);
            }
            catch (Exception x)
            {
                response.Reset();
                response.Status = 500;
                response.Message = "Internal Server Error";
                response.Body.WriteText(x.Message);
            }
            Reply(c.Response, request, response);
        }

        void Reply(HttpListenerResponse r, HttpRequest request, HttpResponse response)
        {
            try
            {
                byte[] data = response.Body.Bytes;
                r.StatusCode = response.Status;
                r.StatusDescription = response.Message ?? "";
                foreach (DictionaryEntry h in response.Headers.Items)
                {
                    string name = (string)h.Key, value = (string)h.Value;
                    switch (name.ToLowerInvariant())
                    {
                        case "content-type": r.ContentType = value; break;
                        case "content-length": case "transfer-encoding": case "connection": case "keep-alive": break;
                        default: r.Headers[name] = value; break;
                    }
                }
                int method = UseCompression && response.Headers["Content-Encoding"] == null ? Vx.Accepted(request.Headers["Accept-Encoding"]) : 0;
                if (method != 0)
                {
                    data = ByteStream.Pack(data, method);
                    r.Headers["Content-Encoding"] = Vx.CodingName(method);
                }
                r.ContentLength64 = data.Length;
                r.OutputStream.Write(data, 0, data.Length);
                r.Close();
            }
            catch (Exception)
            {
                r.Abort();
            }
        }
    }
}
