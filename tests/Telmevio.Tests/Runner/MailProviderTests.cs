/*
 * Sends mail through MailProvider to the SMTP sink of the shared RunnerServices fixture and
 * inspects what arrived. It also checks, against a bare listener, that a host recognised as
 * standard is contacted on port 587 with STARTTLS. The fixture lives for the whole class, while
 * xUnit builds the class anew for each test, so ClearMails in the constructor gives each test an
 * empty mailbox.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using MimeKit;
using Telmevio.DocuRouter.Common;
using Xunit;

namespace Telmevio.Tests.Runner
{
    /// <summary>
    /// MailProvider as a library, against the SMTP sink.
    /// </summary>
    public class MailProviderTests : IClassFixture<RunnerServices>
    {
        private readonly RunnerServices _s;

        public MailProviderTests(RunnerServices services)
        {
            _s = services;
            _s.ClearMails();
        }

        /// <summary>
        /// Points at the local sink on the fixture's port.
        /// </summary>
        private MailProvider Provider() => new MailProvider { SmtpHost = "127.0.0.1", SmtpPort = _s.SmtpPort };

        [Fact]
        public void SendsHtmlWithAttachmentsUnderAliasNamesAndErrorReports()
        {
            var provider = Provider();
            provider.Attachments.Add(new AttachmentFile { Path = _s.Pdf("Report 1"), AliasName = "Alias.pdf" });

            Assert.True(provider.SendMail("robot@example.com", "a@example.com;b@example.com", "c@example.com;d@example.com", "e@example.com;f@example.com",
                                          "desk@example.com", "Subject", "<b>Hi</b>", true));
            // The report's subject ends with its title, and its body carries both the message and
            // the exception's message.
            Provider().SendSimpleErrorReport("robot@example.com", "admin@example.com", "Run failed", "No connection", new InvalidOperationException("Boom"));

            var mails = _s.Mails();
            Assert.Equal(2, mails.Count);
            Assert.Equal(new[] { "a@example.com", "b@example.com" }, mails[0].To.Mailboxes.Select(m => m.Address));
            Assert.Equal(new[] { "c@example.com", "d@example.com" }, mails[0].Cc.Mailboxes.Select(m => m.Address));
            // Each list is split at ';': all six addresses are envelope recipients, but e and f
            // appear in neither To nor Cc.
            Assert.Equal("a@example.com, b@example.com, c@example.com, d@example.com, e@example.com, f@example.com", mails[0].Headers["X-RcptTo"]);
            Assert.Equal("<b>Hi</b>", mails[0].HtmlBody.Trim());
            Assert.Equal("Alias.pdf", Assert.Single(mails[0].Attachments).ContentDisposition.FileName);
            Assert.EndsWith(" - Run failed", mails[1].Subject);
            Assert.Contains("No connection", mails[1].TextBody);
            Assert.Contains("Boom", mails[1].TextBody);
        }

        [Fact]
        public void StandardHostIsReachedOnPort587WithStartTls()
        {
            // "::1%smtp.office365.com" names the local host and contains a standard host's name.
            var listener = new TcpListener(IPAddress.IPv6Loopback, 587);
            listener.Start();
            // Plays a server that greets, answers EHLO with a STARTTLS capability and returns the
            // first two commands it got, joined by "|".
            var commands = Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                using (var reader = new StreamReader(client.GetStream()))
                using (var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 standard host");
                    var hello = reader.ReadLine();
                    writer.WriteLine("250-standard host");
                    writer.WriteLine("250 STARTTLS");
                    return hello + "|" + reader.ReadLine();
                }
            });
            try
            {
                // SmtpPort and EnableSsl point elsewhere, so a connection on port 587 followed by
                // STARTTLS shows that the standard-host rule overrides them.
                var provider = new MailProvider { SmtpHost = "::1%smtp.office365.com", SmtpPort = _s.SmtpPort, EnableSsl = false };

                // The send fails once the fake server stops answering after STARTTLS.
                Assert.ThrowsAny<Exception>(() => provider.SendMail("robot@example.com", "a@example.com", "", "", "", "S", "B", false));

                // The bounded wait makes a provider that never connects fail instead of hanging.
                Assert.True(commands.Wait(10000));
                Assert.StartsWith("EHLO", commands.Result);
                Assert.EndsWith("|STARTTLS", commands.Result);
            }
            finally
            {
                // Frees port 587 even when an assertion fails.
                listener.Stop();
            }
        }
    }
}
