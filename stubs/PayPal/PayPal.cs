// Stand-in for PayPal's website payments, which can't be had here. The site serves it at paypal/webscr.ashx,
// where web.config's PayPalUrl (whose port run.sh sets) points the photo gallery's shop: the buyer is sent
// there to pay, and the shop's IPN page posts each payment notification back to it to have it validated.
// - cmd=_xclick: the checkout page. It shows the order (receiver, item, invoice, amount, currency) and a link
//   back to the shop (cancel_return); it takes no payment, so it sends no notification.
// - cmd=_notify-validate: nothing is ever paid here, so the answer is INVALID. Only a notification whose txn_id
//   stands on a line of paypal/verified.txt in the site's folder is answered VERIFIED; no request writes that
//   file, a test writes it for the notification it posts itself.
using System;
using System.IO;
using System.Text;
using System.Web;

namespace PayPal
{
    public class WebScr : IHttpHandler
    {
        public bool IsReusable { get { return true; } }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            string body = request.HttpMethod == "POST" ? new StreamReader(request.InputStream, Encoding.ASCII).ReadToEnd() : "";
            System.Collections.Specialized.NameValueCollection fields = HttpUtility.ParseQueryString(body);
            fields.Add(request.QueryString);
            string[] commands = fields.GetValues("cmd") ?? new string[0];
            if (Array.IndexOf(commands, "_notify-validate") >= 0)
            {
                context.Response.ContentType = "text/plain";
                context.Response.Write(Verified(fields["txn_id"]) ? "VERIFIED" : "INVALID");
            }
            else if (Array.IndexOf(commands, "_xclick") >= 0) Checkout(context, fields);
            else
            {
                context.Response.StatusCode = 400;
                context.Response.Write("Unknown command.");
            }
        }

        private static bool Verified(string transaction)
        {
            string file = Path.Combine(HttpRuntime.AppDomainAppPath, "paypal", "verified.txt");
            if (string.IsNullOrEmpty(transaction) || !File.Exists(file)) return false;
            foreach (string line in File.ReadAllLines(file)) if (line.Trim() == transaction) return true;
            return false;
        }

        private static void Checkout(HttpContext context, System.Collections.Specialized.NameValueCollection order)
        {
            StringBuilder html = new StringBuilder("<!DOCTYPE html><html><head><title>Checkout</title></head><body><h1>Checkout</h1><table>");
            foreach (string name in new[] { "business", "item_name", "invoice", "amount", "currency_code" })
                html.Append("<tr><th>").Append(name).Append("</th><td id=\"").Append(name).Append("\">").Append(HttpUtility.HtmlEncode(order[name])).Append("</td></tr>");
            html.Append("</table><p>This checkout takes no payment: the order stays unpaid.</p>");
            string back = order["cancel_return"];
            if (!string.IsNullOrEmpty(back) && (back.StartsWith("http://") || back.StartsWith("https://")))
                html.Append("<p><a id=\"cancel_return\" href=\"").Append(HttpUtility.HtmlAttributeEncode(back)).Append("\">Back to the shop</a></p>");
            context.Response.ContentType = "text/html";
            context.Response.Write(html.Append("</body></html>").ToString());
        }
    }
}
