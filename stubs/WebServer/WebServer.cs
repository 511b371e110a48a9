// Stand-in for the web server (Debian's xsp4 crashes on this Mono): a small HTTP server that
// serves the site through ASP.NET's own hosting API. HttpListener takes each request here; the
// host object inside the ASP.NET application domain runs it as a worker request. When ASP.NET
// restarts the application (a changed file, too many recompilations), a new host is made.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace DotNetNuke.WebServer
{
    [Serializable]
    public class RequestData
    {
        public string Verb, RawUrl, RemoteAddress, LocalAddress, ServerName;
        public int RemotePort, LocalPort;
        public string[][] Headers;
        public byte[] Body;
    }

    [Serializable]
    public class ResponseData
    {
        public int Status = 200;
        public string StatusText = "OK";
        public List<KeyValuePair<string, string>> Headers = new List<KeyValuePair<string, string>>();
        public byte[] Body = new byte[0];
    }

    public static class Program
    {
        private static string root;
        private static Host host;
        private static readonly object HostLock = new object();

        public static int Main(string[] args)
        {
            // The application's folder ends with a separator, as ASP.NET makes it (AppDomain.BaseDirectory).
            root = Path.GetFullPath(args.Length > 0 ? args[0] : ".").TrimEnd('/') + "/";
            int port = args.Length > 1 ? int.Parse(args[1]) : 8080;
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Serving " + root + " at http://127.0.0.1:" + port + "/");
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(delegate { Serve(context); });
            }
        }

        private static Host GetHost(Host failed)
        {
            lock (HostLock)
            {
                if (host == null || host == failed)
                    host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", root);
                return host;
            }
        }

        /// <summary>The data of a body in HTTP/1.1 chunks (a line with the size in hex, then the data; up to the chunk of size 0).</summary>
        private static byte[] Dechunk(byte[] framed)
        {
            MemoryStream data = new MemoryStream();
            int i = 0;
            while (i < framed.Length)
            {
                int end = Array.IndexOf(framed, (byte)'\n', i);
                if (end < 0) break;
                string size = System.Text.Encoding.ASCII.GetString(framed, i, end - i).Split(';')[0].Trim();
                i = end + 1;
                if (size == "") continue;
                if (size == "0") break;
                data.Write(framed, i, Convert.ToInt32(size, 16));
                i += Convert.ToInt32(size, 16);
            }
            return data.ToArray();
        }

        private static void Serve(HttpListenerContext context)
        {
            try
            {
                HttpListenerRequest q = context.Request;
                MemoryStream body = new MemoryStream();
                if (q.HasEntityBody) q.InputStream.CopyTo(body);
                List<string[]> headers = new List<string[]>();
                foreach (string name in q.Headers.AllKeys) headers.Add(new[] { name, q.Headers[name] });
                // A path starting "//" (a link made of the site address and "/" + a rooted path) is taken as "/".
                string rawUrl = "/" + q.RawUrl.TrimStart('/');
                // The site's root serves its default document, the home page.
                if (rawUrl == "/" || rawUrl.StartsWith("/?")) rawUrl = "/Default.aspx" + rawUrl.Substring(1);
                RequestData request = new RequestData
                {
                    Verb = q.HttpMethod, RawUrl = rawUrl, Headers = headers.ToArray(), Body = body.ToArray(),
                    RemoteAddress = q.RemoteEndPoint.Address.ToString(), RemotePort = q.RemoteEndPoint.Port,
                    LocalAddress = q.LocalEndPoint.Address.ToString(), LocalPort = q.LocalEndPoint.Port, ServerName = q.Url.Host
                };
                ResponseData response = null;
                Host current = GetHost(null);
                for (int attempt = 0; response == null && attempt < 3; attempt++)
                {
                    try { response = current.Process(request); }
                    catch (AppDomainUnloadedException) { current = GetHost(current); }
                    catch (System.Runtime.Remoting.RemotingException) { current = GetHost(current); }
                }
                HttpListenerResponse r = context.Response;
                r.StatusCode = response.Status;
                r.StatusDescription = response.StatusText ?? "";
                foreach (KeyValuePair<string, string> h in response.Headers)
                {
                    string name = h.Key.ToLowerInvariant();
                    if (name == "content-length" || name == "transfer-encoding" || name == "connection") continue;
                    if (name == "content-type") r.ContentType = h.Value;
                    else if (name == "location") r.RedirectLocation = h.Value;
                    else r.Headers.Add(h.Key, h.Value);
                }
                // a response the application flushed before its end comes framed in chunks: it is sent whole
                if (response.Headers.Exists(h => h.Key.ToLowerInvariant() == "transfer-encoding" && h.Value.ToLowerInvariant().Contains("chunked"))) response.Body = Dechunk(response.Body);
                r.ContentLength64 = response.Body.Length;
                r.OutputStream.Write(response.Body, 0, response.Body.Length);
                r.Close();
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex);
                try { context.Response.StatusCode = 500; context.Response.Close(); } catch { }
            }
        }
    }

    public class Host : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public ResponseData Process(RequestData request)
        {
            WorkerRequest wr = new WorkerRequest(request);
            try
            {
                HttpRuntime.ProcessRequest(wr);
                // The host waits at most five minutes for EndOfRequest. If the request is still
                // running after that, the status and headers set so far go out with an empty body,
                // while the page keeps running.
                wr.Done.WaitOne(TimeSpan.FromMinutes(5));
            }
            catch (ThreadAbortException)
            {
                Thread.ResetAbort();
                wr.Done.WaitOne(TimeSpan.FromMinutes(5));
            }
            // Response.End in a catch (Exception) of code built by the dotnet compiler leaves the thread's abort
            // pending on Mono, where it would break the next request the thread serves.
            if ((Thread.CurrentThread.ThreadState & ThreadState.AbortRequested) != 0) Thread.ResetAbort();
            return wr.Response;
        }
    }

    public class WorkerRequest : SimpleWorkerRequest
    {
        private readonly RequestData request;
        private readonly string path;
        private readonly string query;
        private readonly MemoryStream output = new MemoryStream();
        private bool closed;
        public readonly ResponseData Response = new ResponseData();
        public readonly ManualResetEvent Done = new ManualResetEvent(false);

        public WorkerRequest(RequestData request)
            : base(HttpUtility.UrlDecode(PathOf(request.RawUrl)).TrimStart('/'), QueryOf(request.RawUrl), TextWriter.Null)
        {
            this.request = request;
            path = PathOf(request.RawUrl);
            query = QueryOf(request.RawUrl);
        }

        private static string PathOf(string raw)
        {
            int q = raw.IndexOf('?');
            return q < 0 ? raw : raw.Substring(0, q);
        }

        private static string QueryOf(string raw)
        {
            int q = raw.IndexOf('?');
            return q < 0 ? "" : raw.Substring(q + 1);
        }

        private string Header(string name)
        {
            foreach (string[] h in request.Headers)
                if (string.Equals(h[0], name, StringComparison.OrdinalIgnoreCase)) return h[1];
            return null;
        }

        public override string GetHttpVerbName() { return request.Verb; }
        public override string GetRawUrl() { return request.RawUrl; }
        public override string GetUriPath() { return HttpUtility.UrlDecode(path); }
        public override string GetFilePath() { return GetUriPath(); }
        /// <summary>
        /// Path info is always empty, so the whole decoded path is taken as the file path: for
        /// /page.aspx/extra the file looked up is "page.aspx/extra", whereas IIS serves page.aspx
        /// and gives "/extra" as path info.
        /// </summary>
        public override string GetPathInfo() { return ""; }
        public override string GetFilePathTranslated() { return MapPath(GetUriPath()); }
        public override string GetAppPath() { return "/"; }
        public override string GetAppPathTranslated() { return HttpRuntime.AppDomainAppPath; }
        public override string MapPath(string virtualPath) { return FindIgnoringCase(Path.Combine(HttpRuntime.AppDomainAppPath, (virtualPath ?? "").TrimStart('/', '~'))); }

        /// <summary>Windows finds a file whatever the case of its path, and the parts write theirs in several cases: a path that isn't there is looked up ignoring case.</summary>
        private static string FindIgnoringCase(string path)
        {
            string root = HttpRuntime.AppDomainAppPath.TrimEnd('/');
            if (File.Exists(path) || Directory.Exists(path) || !path.StartsWith(root)) return path;
            string found = root;
            foreach (string part in path.Substring(root.Length).Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string next = Path.Combine(found, part);
                if (!File.Exists(next) && !Directory.Exists(next) && Directory.Exists(found))
                    foreach (string entry in Directory.GetFileSystemEntries(found))
                        if (string.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase)) { next = entry; break; }
                found = next;
            }
            return found;
        }
        public override string GetQueryString() { return query; }
        public override byte[] GetQueryStringRawBytes() { return System.Text.Encoding.UTF8.GetBytes(query); }
        /// <summary>
        /// The protocol version is always reported as HTTP/1.1, whatever version the client sent.
        /// </summary>
        public override string GetHttpVersion() { return "HTTP/1.1"; }
        public override string GetRemoteAddress() { return request.RemoteAddress; }
        public override int GetRemotePort() { return request.RemotePort; }
        public override string GetLocalAddress() { return request.LocalAddress; }
        public override int GetLocalPort() { return request.LocalPort; }
        public override string GetServerName() { return request.ServerName; }
        public override string GetKnownRequestHeader(int index) { return Header(GetKnownRequestHeaderName(index)); }
        public override string GetUnknownRequestHeader(string name) { return Header(name); }

        public override string[][] GetUnknownRequestHeaders()
        {
            List<string[]> list = new List<string[]>();
            foreach (string[] h in request.Headers)
                if (GetKnownRequestHeaderIndex(h[0]) < 0) list.Add(h);
            return list.ToArray();
        }

        public override byte[] GetPreloadedEntityBody() { return request.Body; }
        public override int GetPreloadedEntityBodyLength() { return request.Body.Length; }
        public override int GetTotalEntityBodyLength() { return request.Body.Length; }
        /// <summary>
        /// The whole request body is read into memory before the page runs, and ReadEntityBody
        /// gives nothing more, so a large upload is held in memory in full rather than read as it
        /// arrives.
        /// </summary>
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

        public override void SendStatus(int statusCode, string statusDescription)
        {
            Response.Status = statusCode;
            Response.StatusText = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        /// <summary>Mono sends a text's Content-Type without the charset the response is written in: it is added, as ASP.NET does.</summary>
        public override void SendUnknownResponseHeader(string name, string value)
        {
            HttpContext context = HttpContext.Current;
            if (string.Equals(name, "Content-Type", StringComparison.OrdinalIgnoreCase) && value.StartsWith("text/") && !value.Contains("charset=")
                && context != null && !string.IsNullOrEmpty(context.Response.Charset)) value += "; charset=" + context.Response.Charset;
            Response.Headers.Add(new KeyValuePair<string, string>(name, value));
        }

        public override void SendResponseFromMemory(byte[] data, int length) { if (!closed) output.Write(data, 0, length); }

        /// <summary>Response.Close ends the response: what the page writes after it is not sent (as IIS drops it).</summary>
        public override void CloseConnection() { closed = true; }

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (FileStream fs = File.OpenRead(filename))
            {
                fs.Seek(offset, SeekOrigin.Begin);
                byte[] buffer = new byte[length < 0 ? fs.Length - offset : length];
                int read = fs.Read(buffer, 0, buffer.Length);
                output.Write(buffer, 0, read);
            }
        }

        public override void SendResponseFromFile(IntPtr handle, long offset, long length)
        {
            // Sending a file by handle throws NotSupportedException here, where a full web server
            // writes the file's bytes.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Flushing does nothing: output collects in memory until EndOfRequest, so no part of a
        /// page reaches the client before the page ends, unlike IIS, which sends flushed output at
        /// once.
        /// </summary>
        public override void FlushResponse(bool finalFlush) { }

        public override void EndOfRequest()
        {
            Response.Body = output.ToArray();
            Done.Set();
        }
    }
}

namespace DotNetNuke.WebServer
{
    /// <summary>
    /// The site's C# compiler for markup. Mono marks the code of markup parsed at run time
    /// (TemplateControl.ParseControl) with "#line 0", which its compiler refuses; those marks are dropped.
    /// </summary>
    public class CSharpProvider : Microsoft.CSharp.CSharpCodeProvider
    {
        public override System.CodeDom.Compiler.CompilerResults CompileAssemblyFromDom(System.CodeDom.Compiler.CompilerParameters options, params System.CodeDom.CodeCompileUnit[] compilationUnits)
        {
            string[] sources = new string[compilationUnits.Length];
            for (int i = 0; i < sources.Length; i++)
            {
                StringWriter writer = new StringWriter();
                GenerateCodeFromCompileUnit(compilationUnits[i], writer, new System.CodeDom.Compiler.CodeGeneratorOptions());
                sources[i] = System.Text.RegularExpressions.Regex.Replace(writer.ToString(), "^\\s*#line 0 \"\"\\s*$", "", System.Text.RegularExpressions.RegexOptions.Multiline);
            }
            return CompileAssemblyFromSource(options, sources);
        }
    }
}
