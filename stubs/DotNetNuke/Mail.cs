// Stand-in for DNN's mail service: SMTP can't be had here, so each message is written as a .eml
// file to the site's pickup folder (mail/) by .NET's own SmtpClient. The SMTP settings are ignored.
using System;
using System.IO;
using System.Net.Mail;
using System.Text;

namespace DotNetNuke.Services.Mail
{
    public enum MailFormat { Text, Html }

    public enum MailPriority { Normal, Low, High }

    public class Mail
    {
        public static string PickupFolder { get { return Path.Combine(DotNetNuke.Common.Globals.ApplicationMapPath, "mail"); } }

        /// <summary>Writes the message to the pickup folder; "" when it is written, else why not.</summary>
        public static string SendMail(string mailFrom, string mailTo, string cc, string bcc, MailPriority priority, string subject,
            MailFormat bodyFormat, Encoding bodyEncoding, string body, string attachment,
            string smtpServer, string smtpAuthentication, string smtpUsername, string smtpPassword)
        {
            try
            {
                MailMessage message = new MailMessage { From = new MailAddress(mailFrom), Subject = subject ?? "", Body = body ?? "",
                    IsBodyHtml = bodyFormat == MailFormat.Html, BodyEncoding = bodyEncoding ?? Encoding.UTF8, SubjectEncoding = Encoding.UTF8,
                    Priority = priority == MailPriority.High ? System.Net.Mail.MailPriority.High : priority == MailPriority.Low ? System.Net.Mail.MailPriority.Low : System.Net.Mail.MailPriority.Normal };
                AddAll(message.To, mailTo);
                AddAll(message.CC, cc);
                AddAll(message.Bcc, bcc);
                if (message.To.Count == 0) return "No recipient";
                foreach (string file in (attachment ?? "").Split(new[] { '|', ';' }, StringSplitOptions.RemoveEmptyEntries))
                    if (File.Exists(file)) message.Attachments.Add(new Attachment(file));
                Directory.CreateDirectory(PickupFolder);
                new SmtpClient { DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, PickupDirectoryLocation = PickupFolder }.Send(message);
                return "";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        /// <summary>The older form: the body type is "Html" or "Text".</summary>
        public static string SendMail(string mailFrom, string mailTo, string bcc, string subject, string body, string attachment,
            string bodyType, string smtpServer, string smtpAuthentication, string smtpUsername, string smtpPassword)
        {
            return SendMail(mailFrom, mailTo, "", bcc, MailPriority.Normal, subject,
                string.Equals(bodyType, "html", StringComparison.OrdinalIgnoreCase) ? MailFormat.Html : MailFormat.Text, Encoding.UTF8,
                body, attachment, smtpServer, smtpAuthentication, smtpUsername, smtpPassword);
        }

        private static void AddAll(MailAddressCollection list, string addresses)
        {
            foreach (string a in (addresses ?? "").Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                if (a.Trim() != "") list.Add(new MailAddress(a.Trim()));
        }
    }
}
