/*
 * Redirects the browser to the address stored in the XSMediaFileDownload cookie, but only when
 * IsLocalUrl accepts it as pointing to this site; otherwise the page loads with no redirect.
 * OnInit wires Page_Load to the Load event before calling the base init, so the handler is in
 * place when Load fires, and load errors go to the DotNetNuke module-load exception handler.
 */
using System;
using System.Web;
using System.Web.UI;
using DotNetNuke.Entities.Users;
using DotNetNuke.Services.Exceptions;
using Brettle.Web.NeatUpload;

namespace DalveTo.MiveVio
{
    public class MediaFileDownloaderPage : System.Web.UI.Page
    {
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {    
            this.Load += new System.EventHandler(this.Page_Load);

        }

        private void Page_Load(object sender, System.EventArgs e)
        {
            try
            {
                // The cookie is read only when the browser capabilities report cookie support; a
                // missing cookie or rejected value simply falls through.
                if (this.Request.Browser.Cookies) {
                    if (Request.Cookies["XSMediaFileDownload"] != null)
                    {
                        HttpCookie oCookie = Request.Cookies["XSMediaFileDownload"];
                        if (IsLocalUrl(oCookie.Value))
                        {
                            // Passing true ends the response after the redirect, so nothing more
                            // of the page is rendered.
                            Response.Redirect(oCookie.Value, true);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                //    Module failed to load
                Exceptions.ProcessModuleLoadException(this, exc);
            }
        }

        /// <summary>
        /// Null or empty is not local. A relative value passes unless it starts with "//", "/\" or
        /// "\", forms a browser may read as a path to another host, so "/files/a.mp3" passes and
        /// "//host/a.mp3" fails. An absolute value passes only with an http or https scheme and a
        /// host equal, ignoring case, to the current request's host.
        /// </summary>
        private bool IsLocalUrl(string sUrl)
        {
            if (string.IsNullOrEmpty(sUrl))
            {
                return false;
            }
            Uri oUri;
            if (Uri.TryCreate(sUrl, UriKind.Relative, out oUri))
            {
                return !sUrl.StartsWith("//") && !sUrl.StartsWith("/\\") && !sUrl.StartsWith("\\");
            }
            if (Uri.TryCreate(sUrl, UriKind.Absolute, out oUri))
            {
                return (oUri.Scheme == Uri.UriSchemeHttp || oUri.Scheme == Uri.UriSchemeHttps) &&
                    string.Equals(oUri.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase);
            }
            return false;
        }
    }
}
