/*
 * Sends email over SMTP using settings held in properties, and offers a plain-text error report
 * helper built on the same send path. Callers set host, port, SSL flag and credentials, optionally
 * add files to Attachments, then call SendMail. SendMail builds a fresh SmtpClient and MailMessage
 * for each call and disposes both afterwards. The attachment list is the only state kept between
 * calls: every send reuses it until Dispose empties it. The ReportStatus event is raised only when
 * a delivery retry is about to happen.
 */
using Telmevio.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Threading;

namespace Telmevio.DocuRouter.Common
{
    public class MailProvider : IDisposable
    {

        /// <summary>
        /// Stays null until Attachments is first read; SendMail and Dispose test the field
        /// directly, so neither of them allocates a list.
        /// </summary>
        List<AttachmentFile> _attachmentFiles;


        public event EventHandler<EventArgs<string>> ReportStatus;

        public void OnReportStatus(string message)
        {
            var args = new EventArgs<string>(message);
            // Reading the event into a local reads it once, so the null check and the call see the
            // same handler list even if a handler unsubscribes in between.
            var handler = ReportStatus;

            handler?.Invoke(this, args);
        }

        public string SmtpHost { get; set; }

        public int SmtpPort { get; set; }

        public bool EnableSsl { get; set; }

        public string SmtpUsername { get; set; }

        public string SmtpPassword { get; set; }

        public string SmtpDomain { get; set; }

        public List<AttachmentFile> Attachments
        {
            get { return _attachmentFiles ?? (_attachmentFiles = new List<AttachmentFile>()); }
        }

        public bool SendMail(string from, string recipient, string cc, string bcc, string replyTo,
            string subject, string body, bool sendAsHtml)
        {
            // Hosts matched against this list get STARTTLS on port 587 further down, whatever
            // SmtpPort and EnableSsl say.
            var standardHosts = new List<string>() { "smtp.office365.com", "smtp.ionos.de" };

            var port = SmtpPort;
            var enableSsl = EnableSsl;

            // A port of 0 means unset: it becomes 587 when EnableSsl is true and 25 otherwise,
            // though a matched standard host still overrides it later.
            if (port == 0)
            {
                port = enableSsl ? 587 : 25;
            }

            var host = string.Empty;
            var standardHost = false;


            // The first listed name found inside SmtpHost wins, and host keeps that listed name
            // for the TargetName set below.
            foreach (var standardHostName in standardHosts)
            {
                if (!SmtpHost.ContainsInvariant(standardHostName))
                {
                    continue;
                }

                enableSsl = true;
                standardHost = true;
                host = standardHostName;
                break;
            }

            // The client connects to SmtpHost exactly as configured, not to the matched standard
            // name.
            var client = new SmtpClient(SmtpHost);
            client.EnableSsl = EnableSsl;
            client.Port = port;

            

            // Without a user name no credentials are set, and the client keeps its defaults.
            if (!string.IsNullOrWhiteSpace(SmtpUsername))
            {
                client.UseDefaultCredentials = false;

                var domain = SmtpDomain;
                var userName = SmtpUsername;

                if (SmtpUsername.Contains('\\'))
                {
                    domain = SmtpUsername.Split(new char[] { '\\' })[0].Trim();
                    userName = SmtpUsername.Split(new char[] { '\\' })[1].Trim();
                }

                client.Credentials = new NetworkCredential(userName, SmtpPassword, domain);
            }

            // This runs after the general settings so its values win; TargetName sets the service
            // principal name the client uses for authentication under extended protection.
            if (standardHost)
            {
                client.EnableSsl = true;
                client.Port = 587;
                client.TargetName = "STARTTLS/" + host;
            }

            var msg = new MailMessage();
            msg.From = new MailAddress(from);
            // When recipient is blank, the To list stays empty.
            var recipients = SplitAddresses(recipient);

            foreach (var r in recipients)
                msg.To.Add(r);

            if (!string.IsNullOrWhiteSpace(cc))
                foreach (var address in SplitAddresses(cc))
                    msg.CC.Add(address);

            if (!string.IsNullOrWhiteSpace(bcc))
                foreach (var address in SplitAddresses(bcc))
                    msg.Bcc.Add(address);

            if (!string.IsNullOrWhiteSpace(replyTo))
                foreach (var address in SplitAddresses(replyTo))
                    msg.ReplyToList.Add(address);

            msg.Subject = subject;
            msg.IsBodyHtml = sendAsHtml;
            msg.Body = body;

            // Each file is opened by its path, and the Attachment objects then belong to msg, so
            // disposing msg in the finally block releases them.
            if (_attachmentFiles != null)
            {
                foreach (var file in _attachmentFiles)
                {
                    var attachment = new Attachment(file.Path);
                    var contentDisposition = attachment.ContentDisposition;
                    contentDisposition.FileName = file.AliasName;
                    attachment.Name = file.AliasName; // Mono writes the file name from Name
                    msg.Attachments.Add(attachment);
                }
            }

            try
            {

                try
                {
                    client.Send(msg);
                }
                catch (SmtpFailedRecipientsException e)
                {
                    // For each failed recipient whose mailbox is busy or unavailable, the code
                    // waits 5 seconds and resends the whole message to everyone. Any other status
                    // code ends the loop with an exception naming that recipient.
                    for (var i = 0; i < e.InnerExceptions.Length; i++)
                    {
                        var status = e.InnerExceptions[i].StatusCode;

                        if (status == SmtpStatusCode.MailboxBusy || status == SmtpStatusCode.MailboxUnavailable)
                        {

                            OnReportStatus("Send Email failed - retrying in 5 seconds.");
                            Thread.Sleep(5000);
                            client.Send(msg);
                        }
                        else
                        {
                            throw new Exception(string.Format("Failed to deliver message to {0}", e.InnerExceptions[i].FailedRecipient));
                        }
                    }
                }
                catch (Exception e)
                {
                    // Only exceptions from the first Send other than SmtpFailedRecipientsException
                    // are wrapped here. Those thrown inside the handler above, including a failing
                    // retry, pass out unwrapped, because sibling catch clauses do not catch them.
                    throw new Exception(string.Format("Exception caught in RetryIfBusy(): {0}", e.Message));
                }
            }
            finally
            {

                // This runs on success and failure alike, so the attachment files and the
                // connection are released before any exception leaves the method.
                msg.Dispose();
                client.Dispose();
            }

            // Failure is reported only by exception; a call that completes always returns true.
            return true;
        }

        /// <summary>
        /// Sends a plain-text report with no copies or reply-to, its title prefixed with the
        /// product name and the local time formatted as yyyy-MM-dd HH:mm:ss.
        /// </summary>
        public void SendSimpleErrorReport(string from, string recipient, string errorTitle,
            string errorMessage, Exception exception)
        {
            // The "HH" format gives the 24-hour clock, so 14:05 is shown as 14:05.
            errorTitle = Utils.GetProductName() + " - " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - " + errorTitle;
            var message = "Something went wrong: \n" + errorMessage;

            // With no exception, only the message text is sent. Otherwise its message and stack
            // trace are appended, but those of inner exceptions are not.
            if (exception != null)
                message += "\n\nError Details:\n" + exception.Message + "\n\nStack Trace:\n" + exception.StackTrace;

            SendMail(from, recipient, string.Empty, string.Empty, string.Empty, errorTitle, message, false);
        }

        List<string> SplitAddresses(string addresses)
        {

            if (string.IsNullOrWhiteSpace(addresses))
                return new List<string>();

            // "a;;b" yields ["a", "b"]: empty pieces are dropped, but entries are not trimmed, so
            // a space after a semicolon stays in the address.
            var splitted = addresses.Split(new[] { ";" }, StringSplitOptions.RemoveEmptyEntries);

            if (splitted.Length == 0)
                return new List<string>();

            return splitted.ToList();

        }



        /// <summary>
        /// Releases only the attachment list; reading Attachments afterwards starts a new empty
        /// list.
        /// </summary>
        public void Dispose()
        {
            _attachmentFiles?.Clear();
            _attachmentFiles = null;
        }
    }
}
