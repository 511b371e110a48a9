// Stand-in for DNN's application: on start the host installs the parts (see Installer).
using System;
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

        /// <summary>Pages and resources of the site are shown in the language of the "language" parameter.</summary>
        protected void Application_BeginRequest(object sender, EventArgs e)
        {
            string language = Request.QueryString["language"];
            if (string.IsNullOrEmpty(language) || Array.IndexOf(DotNetNuke.Services.Localization.Localization.EnabledLocales, language) < 0) language = "en-US";
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(language);
            System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture;
        }
    }
}
