// Stand-in for YouTube, which can't be reached here. The site serves it under youtube/ (web.config's
// YouTubeUrl, whose port run.sh sets), and the module Redirect, listed in web.config's httpModules, sends
// the site's own requests for http://www.youtube.com/<page>?<query> there, as youtube/<page>.ashx?<query>.
// It holds the videos put into the site's youtube/ folder: <id>.txt (title, description and keywords, one
// to a line) and <id>.jpg (the thumbnail, served as a file). watch.ashx?v=<id> answers the head of a video's
// watch page (its title, description, keywords and og:image); an id it doesn't hold is not found (404).
using System;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace YouTube
{
    public class Redirect : IHttpModule, IWebRequestCreate
    {
        public void Init(HttpApplication application)
        {
            WebRequest.RegisterPrefix("http://www.youtube.com/", this);
        }

        public WebRequest Create(Uri uri)
        {
            return WebRequest.CreateDefault(new Uri(ConfigurationManager.AppSettings["YouTubeUrl"] + uri.AbsolutePath.Trim('/') + ".ashx" + uri.Query));
        }

        public void Dispose() { }
    }

    public class Watch : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            string id = context.Request.QueryString["v"] ?? "";
            string file = Path.Combine(HttpRuntime.AppDomainAppPath, "youtube", id + ".txt");
            if (!Regex.IsMatch(id, "^[A-Za-z0-9_-]+$") || !File.Exists(file))
            {
                context.Response.StatusCode = 404;
                context.Response.Write("This video is unavailable.");
                return;
            }
            string[] lines = File.ReadAllLines(file);
            StringBuilder html = new StringBuilder("<!DOCTYPE html><html><head>");
            string[] names = { "title", "description", "keywords" };
            for (int i = 0; i < names.Length; i++)
                html.Append("<meta name=\"").Append(names[i]).Append("\" content=\"").Append(HttpUtility.HtmlAttributeEncode(i < lines.Length ? lines[i] : "")).Append("\">");
            html.Append("<meta property=\"og:image\" content=\"").Append(ConfigurationManager.AppSettings["YouTubeUrl"]).Append(id).Append(".jpg\">");
            html.Append("<title>").Append(HttpUtility.HtmlEncode(lines.Length > 0 ? lines[0] : "")).Append("</title></head><body></body></html>");
            context.Response.ContentType = "text/html";
            context.Response.Write(html.ToString());
        }
    }
}
