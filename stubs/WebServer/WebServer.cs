// Stand-in for the web server (Debian's xsp4 crashes on this Mono): a small HTTP server that
// serves the site through ASP.NET's own hosting API. The host object lives inside the ASP.NET
// application domain and hands each HttpListener request to HttpRuntime as a worker request.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace DotNetNuke.WebServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            string root = Path.GetFullPath(args.Length > 0 ? args[0] : ".");
            int port = args.Length > 1 ? int.Parse(args[1]) : 8080;
            Host host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", root);
            Console.WriteLine("Serving " + root + " at http://127.0.0.1:" + port + "/");
            host.Run(port);
            return 0;
        }
    }

    public class Host : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public void Run(int port)
        {
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(delegate { Serve(context); });
            }
        }

        private static void Serve(HttpListenerContext context)
        {
            try
            {
                WorkerRequest wr = new WorkerRequest(context);
                HttpRuntime.ProcessRequest(wr);
                wr.Done.WaitOne(TimeSpan.FromMinutes(5));
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex);
                try { context.Response.StatusCode = 500; context.Response.Close(); } catch { }
            }
        }
    }

    public class WorkerRequest : SimpleWorkerRequest
    {
        private readonly HttpListenerContext context;
        private readonly byte[] body;
        private readonly string path;
        private readonly string query;
        private readonly MemoryStream output = new MemoryStream();
        private readonly List<KeyValuePair<string, string>> headers = new List<KeyValuePair<string, string>>();
        private int status = 200;
        private string statusText = "OK";
        public readonly ManualResetEvent Done = new ManualResetEvent(false);

        public WorkerRequest(HttpListenerContext context)
            : base(PageOf(context.Request.RawUrl), QueryOf(context.Request.RawUrl), TextWriter.Null)
        {
            this.context = context;
            string raw = context.Request.RawUrl;
            int q = raw.IndexOf('?');
            path = q < 0 ? raw : raw.Substring(0, q);
            query = q < 0 ? "" : raw.Substring(q + 1);
            MemoryStream ms = new MemoryStream();
            if (context.Request.HasEntityBody) context.Request.InputStream.CopyTo(ms);
            body = ms.ToArray();
        }

        private static string PageOf(string raw)
        {
            int q = raw.IndexOf('?');
            return HttpUtility.UrlDecode(q < 0 ? raw : raw.Substring(0, q)).TrimStart('/');
        }

        private static string QueryOf(string raw)
        {
            int q = raw.IndexOf('?');
            return q < 0 ? "" : raw.Substring(q + 1);
        }

        public override string GetHttpVerbName() { return context.Request.HttpMethod; }
        public override string GetRawUrl() { return context.Request.RawUrl; }
        public override string GetUriPath() { return HttpUtility.UrlDecode(path); }
        public override string GetQueryString() { return query; }
        public override byte[] GetQueryStringRawBytes() { return System.Text.Encoding.UTF8.GetBytes(query); }
        public override string GetHttpVersion() { return "HTTP/1.1"; }
        public override string GetRemoteAddress() { return context.Request.RemoteEndPoint.Address.ToString(); }
        public override int GetRemotePort() { return context.Request.RemoteEndPoint.Port; }
        public override string GetLocalAddress() { return context.Request.LocalEndPoint.Address.ToString(); }
        public override int GetLocalPort() { return context.Request.LocalEndPoint.Port; }
        public override string GetServerName() { return context.Request.Url.Host; }

        public override string GetKnownRequestHeader(int index)
        {
            return context.Request.Headers[GetKnownRequestHeaderName(index)];
        }

        public override string GetUnknownRequestHeader(string name) { return context.Request.Headers[name]; }

        public override string[][] GetUnknownRequestHeaders()
        {
            List<string[]> list = new List<string[]>();
            foreach (string name in context.Request.Headers.AllKeys)
                if (GetKnownRequestHeaderIndex(name) < 0) list.Add(new string[] { name, context.Request.Headers[name] });
            return list.ToArray();
        }

        public override byte[] GetPreloadedEntityBody() { return body; }
        public override int GetPreloadedEntityBodyLength() { return body.Length; }
        public override int GetTotalEntityBodyLength() { return body.Length; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

        public override void SendStatus(int statusCode, string statusDescription)
        {
            status = statusCode;
            statusText = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            headers.Add(new KeyValuePair<string, string>(GetKnownResponseHeaderName(index), value));
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            headers.Add(new KeyValuePair<string, string>(name, value));
        }

        public override void SendResponseFromMemory(byte[] data, int length) { output.Write(data, 0, length); }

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
            throw new NotSupportedException();
        }

        public override void FlushResponse(bool finalFlush) { }

        public override void EndOfRequest()
        {
            try
            {
                HttpListenerResponse r = context.Response;
                r.StatusCode = status;
                r.StatusDescription = statusText ?? "";
                foreach (KeyValuePair<string, string> h in headers)
                {
                    string name = h.Key.ToLowerInvariant();
                    if (name == "content-length" || name == "transfer-encoding" || name == "connection") continue;
                    if (name == "content-type") r.ContentType = h.Value;
                    else if (name == "location") r.RedirectLocation = h.Value;
                    else r.Headers.Add(h.Key, h.Value);
                }
                byte[] data = output.ToArray();
                r.ContentLength64 = data.Length;
                r.OutputStream.Write(data, 0, data.Length);
                r.Close();
            }
            catch (Exception ex) { Console.Error.WriteLine(ex.Message); }
            finally { Done.Set(); }
        }
    }
}
