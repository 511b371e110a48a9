// Stand-in for DNN's application: on start the host installs the parts (see Installer).
using System;
using System.Collections.Generic;
using System.Text;
using System.Web;

namespace DotNetNuke.Common
{
    public class Global : HttpApplication
    {
        protected void Application_Start(object sender, EventArgs e)
        {
            System.Web.Configuration.HttpCapabilitiesBase.BrowserCapabilitiesProvider = new BrowserCapabilitiesProvider();
            DotNetNuke.Services.Installer.Installer.InstallAll();
        }

        /// <summary>
        /// Mono's browser list predates today's browsers and takes them for browsers without cookies;
        /// ASP.NET's own browser definitions give them cookies, and so does the site.
        /// </summary>
        private class BrowserCapabilitiesProvider : System.Web.Configuration.HttpCapabilitiesDefaultProvider
        {
            public override HttpBrowserCapabilities GetBrowserCapabilities(HttpRequest request)
            {
                HttpBrowserCapabilities capabilities = base.GetBrowserCapabilities(request);
                capabilities.Capabilities["cookies"] = "true";
                return capabilities;
            }
        }

        /// <summary>
        /// Pages and resources of the site are shown in the language of the "language" parameter. An end
        /// (Response.End) that Mono left pending on the thread from an earlier request is not this request's
        /// (PageBase.Render renders nothing after an end).
        /// </summary>
        protected void Application_BeginRequest(object sender, EventArgs e)
        {
            if ((System.Threading.Thread.CurrentThread.ThreadState & System.Threading.ThreadState.AbortRequested) != 0) System.Threading.Thread.ResetAbort();
            string language = Request.QueryString["language"];
            if (string.IsNullOrEmpty(language) || Array.IndexOf(DotNetNuke.Services.Localization.Localization.EnabledLocales, language) < 0) language = "en-US";
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(language);
            System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            RewriteFriendlyUrl();
        }

        /// <summary>
        /// DNN's friendly URLs carry parameters as path segments ("/tabid/4/pfcatid/3/Default.aspx", or a
        /// "pfcatid/3/" item that a module hands to NavigateURL); as DNN's URL rewriting does, each
        /// name/value pair of segments becomes a query value of the page.
        /// </summary>
        private void RewriteFriendlyUrl()
        {
            string appPath = Request.ApplicationPath.TrimEnd('/');
            List<string> query = new List<string>();
            string[] segments = Request.Path.Substring(appPath.Length).Trim('/').Split('/');
            bool inPath = segments.Length > 2 && segments.Length % 2 == 1 && Request.Path.EndsWith(".aspx", StringComparison.OrdinalIgnoreCase) && !System.IO.File.Exists(Request.PhysicalPath);
            if (inPath) query.Add(string.Join("/", segments, 0, segments.Length - 1));
            bool rewrite = inPath;
            foreach (string item in Request.Url.Query.TrimStart('?').Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                query.Add(item);
                rewrite |= item.IndexOf('=') < 0 && item.IndexOf('/') > 0;
            }
            if (!rewrite) return;
            for (int i = 0; i < query.Count; i++)
            {
                if (query[i].IndexOf('=') >= 0) continue;
                string[] pair = query[i].Trim('/').Split('/');
                StringBuilder values = new StringBuilder();
                for (int j = 0; j + 1 < pair.Length; j += 2) values.Append(j == 0 ? "" : "&").Append(pair[j]).Append('=').Append(pair[j + 1]);
                query[i] = values.ToString();
            }
            Context.RewritePath(inPath ? appPath + "/" + segments[segments.Length - 1] : Request.Path, "", string.Join("&", query.ToArray()));
        }
    }
}
