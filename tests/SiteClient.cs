// Test support shared by the C# parts' tests: a browser-like client of the running site (cookies,
// forms and postbacks) and direct access to its database.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using MySqlConnector;

namespace DnnSite.Tests
{
    /// <summary>
    /// A browser-like client for the running site, plus direct queries against its MySQL database.
    /// Get, Submit, PostMultipart and Login all end in Send, which sets Html, Url, Status, Headers
    /// and Body from the last response. The cookie container keeps the session across calls. Submit
    /// and PostMultipart rebuild the form from the current Html and resolve its action against the
    /// current Url, so a page must be fetched before either is called. The static PageOf and Sql
    /// open a new connection for every call.
    /// </summary>
    public class SiteClient
    {
        /// <summary>
        /// Each of these settings can be overridden by an environment variable; otherwise the local
        /// defaults apply.
        /// </summary>
        public static readonly string BaseUrl = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8081";
        public static readonly string SiteDir = Environment.GetEnvironmentVariable("SITE_DIR") ?? "";
        public static readonly string ConnectionString = "Server=127.0.0.1;Port=" + (Environment.GetEnvironmentVariable("DB_PORT") ?? "3307") + ";Database=dnn;User ID=dnn;Password=dnn;Allow User Variables=true";

        private readonly CookieContainer cookies = new CookieContainer();
        public string Html { get; private set; }
        public string Url { get; private set; }
        public int Status { get; private set; }
        public WebHeaderCollection Headers { get; private set; }
        public byte[] Body { get; private set; }

        /// <summary>
        /// Fetching the login page first gives Submit a form to post, along with its hidden fields
        /// and cookies; the result of the login is not checked, and the client is returned so calls
        /// can be chained.
        /// </summary>
        public SiteClient Login(string user, string password)
        {
            Get("/Login.aspx");
            Submit("cmdLogin", new Dictionary<string, string> { { "txtUsername", user }, { "txtPassword", password } });
            return this;
        }

        public string Get(string url)
        {
            return Send("GET", url, null, null);
        }

        /// <summary>Posts the current page's form back with the given fields changed; eventTarget is a button's name or a __doPostBack target.</summary>
        public string Submit(string eventTarget, IDictionary<string, string> changes = null, bool asButton = true)
        {
            Dictionary<string, string> fields = FormFields(Html);
            // A change whose value is null removes that field from the post, and any other value
            // adds or replaces it.
            if (changes != null) foreach (KeyValuePair<string, string> c in changes) { if (c.Value == null) fields.Remove(c.Key); else fields[c.Key] = c.Value; }
            if (eventTarget != null)
            {
                // With asButton false, the post copies what __doPostBack sends; an image button
                // instead posts click coordinates as name.x and name.y, and any other button posts
                // its own value under its name.
                if (!asButton) { fields["__EVENTTARGET"] = eventTarget; fields["__EVENTARGUMENT"] = ""; }
                else if (Regex.IsMatch(Html, "<input[^>]*type=\"image\"[^>]*name=\"" + Regex.Escape(eventTarget) + "\"")) { fields[eventTarget + ".x"] = "1"; fields[eventTarget + ".y"] = "1"; }
                else fields[eventTarget] = ButtonValue(eventTarget);
            }
            Match action = Regex.Match(Html, "<form[^>]*action=\"([^\"]*)\"");
            string target = action.Success ? HttpUtility.HtmlDecode(action.Groups[1].Value) : Url;
            // A relative action such as "Edit.aspx?x=1" on /a/b.aspx resolves to /a/Edit.aspx?x=1,
            // and Send later prefixes BaseUrl.
            if (!target.StartsWith("/") && !target.StartsWith("http")) target = new Uri(new Uri(Url), target).PathAndQuery;
            StringBuilder body = new StringBuilder();
            // The fields are URL-encoded and joined with "&" in the dictionary's order.
            foreach (KeyValuePair<string, string> f in fields)
                body.Append(body.Length == 0 ? "" : "&").Append(HttpUtility.UrlEncode(f.Key)).Append('=').Append(HttpUtility.UrlEncode(f.Value));
            return Send("POST", target, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body.ToString()));
        }

        /// <summary>Posts a multipart form (file uploads) to a page.</summary>
        public string PostMultipart(string eventTarget, IDictionary<string, string> changes, string fileField, string fileName, byte[] content)
        {
            Dictionary<string, string> fields = FormFields(Html);
            if (changes != null) foreach (KeyValuePair<string, string> c in changes) { if (c.Value == null) fields.Remove(c.Key); else fields[c.Key] = c.Value; }
            // Here eventTarget is always treated as an ordinary button; image buttons and
            // __doPostBack targets are not handled.
            if (eventTarget != null) fields[eventTarget] = ButtonValue(eventTarget);
            string boundary = "----dnn" + Guid.NewGuid().ToString("N");
            MemoryStream ms = new MemoryStream();
            // Field names and values are written into the multipart body as they are, without any
            // encoding.
            Action<string> write = s => { byte[] b = Encoding.UTF8.GetBytes(s); ms.Write(b, 0, b.Length); };
            foreach (KeyValuePair<string, string> f in fields)
                write("--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + f.Key + "\"\r\n\r\n" + f.Value + "\r\n");
            write("--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + fileField + "\"; filename=\"" + fileName + "\"\r\nContent-Type: application/octet-stream\r\n\r\n");
            ms.Write(content, 0, content.Length);
            // The boundary followed by "--" closes the multipart body after the raw file bytes.
            write("\r\n--" + boundary + "--\r\n");
            Match action = Regex.Match(Html, "<form[^>]*action=\"([^\"]*)\"");
            string target = action.Success ? HttpUtility.HtmlDecode(action.Groups[1].Value) : Url;
            if (!target.StartsWith("/") && !target.StartsWith("http")) target = new Uri(new Uri(Url), target).PathAndQuery;
            return Send("POST", target, "multipart/form-data; boundary=" + boundary, ms.ToArray());
        }

        private string ButtonValue(string name)
        {
            Match m = Regex.Match(Html, "<input[^>]*name=\"" + Regex.Escape(name) + "\"[^>]*>");
            if (!m.Success) return "";
            Match v = Regex.Match(m.Value, "value=\"([^\"]*)\"");
            return v.Success ? HttpUtility.HtmlDecode(v.Groups[1].Value) : "";
        }

        private string Send(string method, string url, string contentType, byte[] body)
        {
            // Send follows redirects itself, up to 10 hops, so every response is recorded the same
            // way and a POST that is redirected turns into a GET.
            for (int hops = 0; hops < 10; hops++)
            {
                // A URL beginning with "http" is used as given; any other URL is treated as a path
                // on BaseUrl.
                HttpWebRequest req = (HttpWebRequest)WebRequest.Create(url.StartsWith("http") ? url : BaseUrl + url);
                req.Method = method;
                req.CookieContainer = cookies;
                req.AllowAutoRedirect = false;
                req.Timeout = 300000;
                if (body != null)
                {
                    req.ContentType = contentType;
                    using (Stream s = req.GetRequestStream()) s.Write(body, 0, body.Length);
                }
                HttpWebResponse res;
                try { res = (HttpWebResponse)req.GetResponse(); }
                catch (WebException ex) when (ex.Response != null) { res = (HttpWebResponse)ex.Response; }
                using (res)
                {
                    MemoryStream ms = new MemoryStream();
                    res.GetResponseStream().CopyTo(ms);
                    Status = (int)res.StatusCode;
                    Headers = res.Headers;
                    Body = ms.ToArray();
                    // Url keeps the final response URI, which Submit uses to resolve relative form
                    // actions.
                    Url = res.ResponseUri.ToString();
                    string location = res.Headers["Location"];
                    if (Status >= 300 && Status < 400 && location != null)
                    {
                        url = location.StartsWith("http") || location.StartsWith("/") ? location : new Uri(res.ResponseUri, location).ToString();
                        method = "GET"; body = null;
                        continue;
                    }
                    // Html changes only on a response that is not a redirect, and the body is
                    // decoded as UTF-8.
                    Html = Encoding.UTF8.GetString(Body);
                    return Html;
                }
            }
            throw new InvalidOperationException("Too many redirects");
        }

        /// <summary>The fields a browser would post from the page's form.</summary>
        public static Dictionary<string, string> FormFields(string html)
        {
            // The whole page is scanned as if it were one form, and a later field with the same
            // name overwrites an earlier one.
            Dictionary<string, string> fields = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(html, "<input[^>]*>", RegexOptions.IgnoreCase))
            {
                string tag = m.Value;
                string name = Attr(tag, "name"), type = (Attr(tag, "type") ?? "text").ToLowerInvariant();
                if (name == null || type == "submit" || type == "image" || type == "button" || type == "file" || tag.Contains("disabled=\"disabled\"")) continue;
                // A checked checkbox that has no value posts "on", as browsers do; unchecked boxes
                // and radios post nothing.
                if ((type == "checkbox" || type == "radio") && !tag.Contains("checked")) continue;
                fields[name] = Attr(tag, "value") ?? (type == "checkbox" ? "on" : "");
            }
            foreach (Match m in Regex.Matches(html, "<textarea([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase | RegexOptions.Singleline))
            {
                string name = Attr(m.Groups[1].Value, "name");
                // A single newline right after the textarea tag is dropped, as HTML parsing does,
                // and the rest is HTML-decoded.
                if (name != null) fields[name] = HttpUtility.HtmlDecode(m.Groups[2].Value.StartsWith("\r\n") ? m.Groups[2].Value.Substring(2) : m.Groups[2].Value.TrimStart('\n'));
            }
            foreach (Match m in Regex.Matches(html, "<select([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase | RegexOptions.Singleline))
            {
                string name = Attr(m.Groups[1].Value, "name");
                if (name == null || m.Groups[1].Value.Contains("disabled")) continue;
                MatchCollection options = Regex.Matches(m.Groups[2].Value, "<option([^>]*)>", RegexOptions.IgnoreCase);
                foreach (Match o in options)
                    if (o.Groups[1].Value.Contains("selected")) { fields[name] = Attr(o.Groups[1].Value, "value"); break; }
                // A dropdown with no selected option posts its first option's value; a list box
                // (one with size=) posts nothing.
                if (!fields.ContainsKey(name) && options.Count > 0 && !m.Groups[1].Value.Contains("size=")) fields[name] = Attr(options[0].Groups[1].Value, "value");
            }
            return fields;
        }

        private static string Attr(string tag, string name)
        {
            // This only matches double-quoted attributes that have whitespace before them; it
            // returns the HTML-decoded value, or null if there is none.
            Match m = Regex.Match(tag, "\\s" + name + "=\"([^\"]*)\"", RegexOptions.IgnoreCase);
            return m.Success ? HttpUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        /// <summary>The value of a &lt;select&gt; option by its text on the current page.</summary>
        public string OptionValue(string selectName, string text)
        {
            // If the select is not found, its group is empty, so no option matches and the method
            // returns null.
            Match sel = Regex.Match(Html, "<select[^>]*name=\"" + Regex.Escape(selectName) + "\"[^>]*>(.*?)</select>", RegexOptions.Singleline);
            foreach (Match o in Regex.Matches(sel.Groups[1].Value, "<option[^>]*value=\"([^\"]*)\"[^>]*>([^<]*)</option>"))
                if (HttpUtility.HtmlDecode(o.Groups[2].Value).Trim() == text) return HttpUtility.HtmlDecode(o.Groups[1].Value);
            return null;
        }

        /// <summary>The page (tabid) the installer made for a module definition, and the module on it.</summary>
        public static int[] PageOf(string definitionFriendlyName)
        {
            using (MySqlConnection c = new MySqlConnection(ConnectionString))
            {
                c.Open();
                // For a definition used on several pages, the first TabModule by TabModuleID wins;
                // the result is {TabID, ModuleID}.
                MySqlCommand cmd = new MySqlCommand("SELECT tm.TabID, tm.ModuleID FROM TabModules tm JOIN Modules m ON m.ModuleID = tm.ModuleID JOIN ModuleDefinitions d ON d.ModuleDefID = m.ModuleDefID WHERE d.FriendlyName = @n ORDER BY tm.TabModuleID LIMIT 1", c);
                cmd.Parameters.AddWithValue("@n", definitionFriendlyName);
                using (MySqlDataReader r = cmd.ExecuteReader())
                {
                    r.Read();
                    return new[] { r.GetInt32(0), r.GetInt32(1) };
                }
            }
        }

        public static object Sql(string sql, params object[] values)
        {
            using (MySqlConnection c = new MySqlConnection(ConnectionString))
            {
                c.Open();
                MySqlCommand cmd = new MySqlCommand(sql, c);
                // Values bind by position as @p0, @p1 and so on, with null sent as DBNull; the
                // method returns the first column of the first row.
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
                return cmd.ExecuteScalar();
            }
        }
    }
}
