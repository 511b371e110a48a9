// Stand-in for the Facebook Graph, Twitter and bit.ly services, which can't be had here. The site serves
// it under social/ (facebook.ashx, twitter.ashx, bitly.ashx) and the publishing part's global settings
// point at it by default (web.config's SocialNetworkingUrl). It answers the calls the code makes: a post
// to a profile's or page's feed, a status update and a short link; each post is recorded as one line of
// social/posts.log (number, service, target, text, link), each short link as one line of social/links.log
// (number, long URL).
using System;
using System.Collections.Specialized;
using System.IO;
using System.Text;
using System.Web;

namespace SocialNetworking
{
    public static class Records
    {
        private static readonly object Lock = new object();

        private static string File(string name) { return Path.Combine(HttpRuntime.AppDomainAppPath, "social", name); }

        /// <summary>Appends one record, its number (from 1) and the tab-separated fields, and returns the number.</summary>
        public static int Add(string name, params string[] fields)
        {
            lock (Lock)
            {
                int n = ReadAll(name).Length + 1;
                for (int i = 0; i < fields.Length; i++) fields[i] = (fields[i] ?? "").Replace('\t', ' ').Replace('\r', ' ').Replace('\n', ' ');
                Directory.CreateDirectory(Path.GetDirectoryName(File(name)));
                System.IO.File.AppendAllText(File(name), n + "\t" + string.Join("\t", fields) + "\n", new UTF8Encoding(false));
                return n;
            }
        }

        public static string[] ReadAll(string name)
        {
            lock (Lock)
                return System.IO.File.Exists(File(name)) ? System.IO.File.ReadAllLines(File(name), Encoding.UTF8) : new string[0];
        }

        public static void Answer(HttpContext context, int status, string contentType, string body)
        {
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType;
            context.Response.Write(body);
        }
    }

    /// <summary>Graph API: POST ?id={user_id}&amp;access_token=… with message, link, name, description, picture in the body; GET ?accounts=me lists the pages (none).</summary>
    public class Facebook : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            if (string.IsNullOrEmpty(request.QueryString["access_token"]))
            {
                Records.Answer(context, 400, "application/json", "{\"error\":{\"message\":\"An active access token must be used\",\"type\":\"OAuthException\"}}");
                return;
            }
            if (request.HttpMethod == "GET" && request.QueryString["accounts"] != null)
            {
                Records.Answer(context, 200, "application/json", "{\"data\":[]}");
                return;
            }
            string id = request.QueryString["id"];
            if (request.HttpMethod != "POST" || string.IsNullOrEmpty(id))
            {
                Records.Answer(context, 400, "application/json", "{\"error\":{\"message\":\"Unsupported request\",\"type\":\"GraphMethodException\"}}");
                return;
            }
            NameValueCollection post = HttpUtility.ParseQueryString(new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd());
            int n = Records.Add("posts.log", "facebook", id, post["message"], post["link"]);
            Records.Answer(context, 200, "application/json", "{\"id\":\"" + id + "_" + n + "\"}");
        }
    }

    /// <summary>statuses/update: POST ?status=… signed with OAuth (consumer key, token, signature in the Authorization header).</summary>
    public class Twitter : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            string auth = request.Headers["Authorization"] ?? "";
            string token = Field(auth, "oauth_token");
            if (!auth.StartsWith("OAuth ") || token == "" || Field(auth, "oauth_consumer_key") == "" || Field(auth, "oauth_signature") == "")
            {
                Records.Answer(context, 401, "application/xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><hash><error>Could not authenticate you.</error></hash>");
                return;
            }
            string status = request.QueryString["status"];
            if (request.HttpMethod != "POST" || string.IsNullOrEmpty(status))
            {
                Records.Answer(context, 403, "application/xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><hash><error>Status is missing.</error></hash>");
                return;
            }
            int n = Records.Add("posts.log", "twitter", Uri.UnescapeDataString(token), status, "");
            Records.Answer(context, 200, "application/xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><status><id>" + n + "</id><text>" + HttpUtility.HtmlEncode(status) + "</text></status>");
        }

        private static string Field(string header, string name)
        {
            int i = header.IndexOf(name + "=\"", StringComparison.Ordinal);
            if (i < 0) return "";
            i += name.Length + 2;
            int end = header.IndexOf('"', i);
            return end < 0 ? "" : header.Substring(i, end - i);
        }
    }

    /// <summary>v3/shorten: GET ?login=…&amp;apiKey=…&amp;longUrl=…&amp;format=xml gives a short link; GET ?s=code leads to the long URL.</summary>
    public class Bitly : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            string code = request.QueryString["s"];
            if (code != null)
            {
                foreach (string line in Records.ReadAll("links.log"))
                {
                    string[] fields = line.Split('\t');
                    if (fields[0] == code) { context.Response.Redirect(fields[1], false); return; }
                }
                Records.Answer(context, 404, "text/plain", "No such short link.");
                return;
            }
            string longUrl = request.QueryString["longUrl"];
            if (string.IsNullOrEmpty(request.QueryString["login"]) || string.IsNullOrEmpty(request.QueryString["apiKey"]))
                Shortened(context, 500, "INVALID_LOGIN", "");
            else if (string.IsNullOrEmpty(longUrl) || !Uri.IsWellFormedUriString(longUrl, UriKind.Absolute))
                Shortened(context, 500, "INVALID_URI", "");
            else
            {
                int n = Records.Add("links.log", longUrl);
                Shortened(context, 200, "OK", request.Url.GetLeftPart(UriPartial.Path) + "?s=" + n);
            }
        }

        private static void Shortened(HttpContext context, int status, string text, string url)
        {
            Records.Answer(context, 200, "text/xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<response><status_code>" + status + "</status_code><status_txt>" + text +
                "</status_txt><data>" + (url == "" ? "" : "<url>" + HttpUtility.HtmlEncode(url) + "</url><long_url>" + HttpUtility.HtmlEncode(context.Request.QueryString["longUrl"]) + "</long_url>") + "</data></response>");
        }
    }
}
