/*
 * Runs whole routing scenarios end to end. Each test fills a file cabinet with index values and
 * generated PDFs, then writes a settings file with one or more configurations. It then runs
 * ConfigurationProcessor for a named configuration and checks the mails the SMTP sink saved, the
 * index values written back to the cabinet, or files on disk. The RunnerServices fixture and its
 * services are shared by all tests of the class, but each test has its own cabinet and dialog
 * GUIDs. In each test the cabinet and settings file must exist before Run is called.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using MimeKit;
using Telmevio.Database;
using Telmevio.DocuRouter.Common;
using Xunit;
using static Telmevio.Tests.Runner.RunnerServices;

namespace Telmevio.Tests.Runner
{
    /// <summary>
    /// Routing behind the licence check (the licence stand-in refuses): ConfigurationProcessor is created and
    /// called as MailRobot's Program does, against the DocuWare stand-in, the SMTP sink and MariaDB.
    /// </summary>
    public class ProcessingTests : IClassFixture<RunnerServices>
    {
        /// <summary>
        /// Search dialog fields; Doc fills every one of them, and the default configuration
        /// searches STATUS, names files by NO and mails to EMAIL.
        /// </summary>
        private static readonly string[] Fields = { "NO", "EMAIL", "STATUS", "CUSTOMER", "PIN", "KIND" };

        private readonly RunnerServices _s;
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own cabinet and dialog
        /// and cannot see another test's documents.
        /// </summary>
        private readonly Guid _cabinet = Guid.NewGuid();
        private readonly Guid _dialog = Guid.NewGuid();

        public ProcessingTests(RunnerServices services)
        {
            _s = services;
            // The fixture's sink keeps mails across tests, so clearing it here makes Mails()
            // return only what the current test sent.
            _s.ClearMails();
        }

        private static Dictionary<string, string> Doc(string no, string status = "new", string kind = "") =>
            new Dictionary<string, string> { { "NO", no }, { "EMAIL", "c" + no + "@example.com" }, { "STATUS", status }, { "CUSTOMER", "10001" }, { "PIN", "pin" + no }, { "KIND", kind } };

        /// <summary>
        /// Documents get ids 1, 2, ... in argument order, each with a PDF showing "Invoice n".
        /// </summary>
        private void Documents(params string[] numbers) =>
            _s.Cabinet(_cabinet, _dialog, Fields, numbers.Select(n => (Doc(n), _s.Pdf("Invoice " + n))).ToArray());

        /// <summary>
        /// Each call builds a new processor over the settings file and processes only the named
        /// configuration.
        /// </summary>
        private static void Run(string settings, string configuration) => new ConfigurationProcessor(settings).ProcessConfiguration(configuration, false);

        /// <summary>
        /// Attachment file names in message order, e.g. "Invoice_4711.pdf, note.txt", so one
        /// assertion checks names and order.
        /// </summary>
        private static string Attachments(MimeMessage message) => string.Join(", ", message.Attachments.Select(a => a.ContentDisposition.FileName));

        /// <summary>
        /// Writes the attachment to a temporary file and runs the pdfinfo tool on it, adding -upw
        /// with the password when one is given.
        /// </summary>
        private static string Pdfinfo(MimeEntity attachment, string password)
        {
            var file = Path.GetTempFileName();
            using (var stream = File.Create(file))
                ((MimePart)attachment).Content.DecodeTo(stream);
            var info = Process.Start(new ProcessStartInfo("pdfinfo", (password == null ? "" : "-upw " + password + " ") + file)
                                         { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true });
            // Standard error is appended because pdfinfo reports a wrong password there, which the
            // merge test looks for.
            return info.StandardOutput.ReadToEnd() + info.StandardError.ReadToEnd();
        }

        [Fact]
        public void FoundDocumentIsMailedWithStaticSqlAndFieldValues()
        {
            using (var sql = new SqlProvider(DatabaseType.MySql, Database.SqlProviderTests.MySqlConnection))
            {
                // Dropping first lets the test run again against the same database.
                sql.ExecuteNonQuery("drop table if exists runner_customers");
                sql.ExecuteNonQuery("create table runner_customers (number varchar(20), contact varchar(50))");
                // The customer number holds an apostrophe, written as '' inside the SQL literal.
                sql.ExecuteNonQuery("insert into runner_customers values ('O''Hara', 'Anna Berg')");
            }
            var pdf = _s.Pdf("Invoice 4711");
            var document = Doc("4711");
            // With "O'Hara" inside '{DW:CUSTOMER}', the lookup still has to find the row; the
            // expected "Anna Berg" shows that it did.
            document["CUSTOMER"] = "O'Hara";
            // The second document has status "done", so the default search for "new" skips it, and
            // Assert.Single checks that only 4711 is mailed.
            _s.Cabinet(_cabinet, _dialog, Fields, (document, pdf), (Doc("4712", "done"), _s.Pdf("Invoice 4712")));
            // Variables refer to each other: BodyPlainText uses Contact and Customers from SQL and
            // Signature, which uses DW:CUSTOMER. The SQL defaults do not appear in the expected
            // body.
            var settings = _s.SettingsFile(_s.Configuration("Invoices", _cabinet, _dialog,
                Sql("Contact", "select contact from runner_customers where number = '{DW:CUSTOMER}'", "Sir or Madam"),
                Sql("Customers", "select count(*) from runner_customers", "none"), Variable("BodyPlainText", "Dear {Contact} ({Customers}), {Signature}"),
                Variable("CC", "office@example.com"), Variable("ReplyTo", "desk@example.com"), Variable("Signature", "customer {DW:CUSTOMER}")));

            Run(settings, "Invoices");

            var mail = Assert.Single(_s.Mails());
            // Traced: To from EMAIL, Cc and ReplyTo from the variables, From from the default
            // Sender, Subject "Invoice {DW:NO}", body with Contact "Anna Berg", count 1 and the
            // signature.
            Assert.Equal("c4711@example.com|office@example.com|desk@example.com|robot@example.com|Invoice 4711|Dear Anna Berg (1), customer O'Hara",
                         string.Join("|", mail.To, mail.Cc, mail.ReplyTo, mail.From, mail.Subject, mail.TextBody.Trim()));
            var attachment = (MimePart)Assert.Single(mail.Attachments);
            // Default Filename "Invoice_{DW:NO}" gives "Invoice_4711" plus the .pdf extension.
            Assert.Equal("Invoice_4711.pdf", attachment.FileName);
            var content = new MemoryStream();
            attachment.Content.DecodeTo(content);
            // The attachment's bytes equal the stored PDF, so the document is mailed unchanged.
            Assert.Equal(File.ReadAllBytes(pdf), content.ToArray());
        }

        [Fact]
        public void AppendixComesFromASecondSearchOrFromFiles()
        {
            Documents("4711");
            var appendixCabinet = Guid.NewGuid();
            // Two documents with NO 4711 and one with 9999; only the two matching ones should
            // become appendices.
            _s.Cabinet(appendixCabinet, Guid.NewGuid(), Fields, (Doc("4711", "x", "Conditions"), _s.Pdf("Terms")), (Doc("9999", "x", "Other"), _s.Pdf("Other")),
                       (Doc("4711", "x", "Conditions"), _s.Pdf("Terms 2")));
            var note = Path.Combine(_s.Folder, "note.txt");
            File.WriteAllText(note, "note");
            // "Search" takes appendices from the second cabinet and names them "Terms_{DWA:KIND}".
            // "Files" lists paths separated by semicolons, with spaces and a path that does not
            // exist.
            var settings = _s.SettingsFile(
                _s.Configuration("Search", _cabinet, _dialog, Setting("AppendixFilesFromFileCabinet", true),
                                 Search("AppendixSearchCriteria", appendixCabinet, "NO", "{DW:NO}"), Variable("AppendixFilename", "Terms_{DWA:KIND}")),
                _s.Configuration("Files", _cabinet, _dialog, Setting("AppendixFiles", note + "; /no/such/file.pdf ;" + _s.Pdf("Price list"))));

            // Neither configuration updates STATUS, so the second run finds the same document
            // again.
            Run(settings, "Search");
            Run(settings, "Files");

            var mails = _s.Mails();
            Assert.Equal(2, mails.Count);
            // Both appendices have KIND "Conditions", so the second name gets the suffix "_1".
            Assert.Equal("Invoice_4711.pdf, Terms_Conditions.pdf, Terms_Conditions_1.pdf", Attachments(mails[0]));
            // The missing file is left out, and the others follow list order; _s.Pdf("Price list")
            // wrote Price_list.pdf.
            Assert.Equal("Invoice_4711.pdf, note.txt, Price_list.pdf", Attachments(mails[1]));
        }

        [Fact]
        public void DocumentAndAppendixAreMergedAndProtected()
        {
            Documents("4711");
            var appendixCabinet = Guid.NewGuid();
            _s.Cabinet(appendixCabinet, Guid.NewGuid(), Fields, (Doc("4711"), _s.Pdf("Terms")));
            // The password "{Pin}" resolves through the Pin variable to DW:PIN, i.e. "pin4711".
            var settings = _s.SettingsFile(_s.Configuration("Protected", _cabinet, _dialog,
                Setting("AppendixFilesFromFileCabinet", true), Search("AppendixSearchCriteria", appendixCabinet, "NO", "{DW:NO}"),
                Setting("MergeAttachments", true), Setting("ProtectPdfFiles", true), Setting("PasswordForPdfFiles", "{Pin}"), Variable("Pin", "{DW:PIN}")));

            Run(settings, "Protected");

            // Merging leaves one attachment, named after the main document.
            var attachment = Assert.Single(Assert.Single(_s.Mails()).Attachments);
            Assert.Equal("Invoice_4711.pdf", attachment.ContentDisposition.FileName);
            Assert.Contains("Incorrect password", Pdfinfo(attachment, null));
            // Two pages: the one-page invoice plus the one-page appendix.
            Assert.Matches(@"Pages:\s+2", Pdfinfo(attachment, "pin4711"));
        }

        [Fact]
        public void SimulationMailsToTheTestRecipientWithinItsLimit()
        {
            Documents("1", "2", "3");
            // Three documents against a limit of 2; CC and BCC are set to show that they are not
            // used in test mode.
            var settings = _s.SettingsFile(_s.Configuration("Simulation", _cabinet, _dialog,
                Setting("IsTestmode", true), Setting("TestmodeLimit", 2), Setting("TestmodeRecipient", "test@example.com"),
                Setting("TestmodeSubjectPrefix", "[TEST] "), Setting("TestmodeBodyPrefix", "Simulation: "),
                Variable("CC", "cc@example.com"), Variable("BCC", "bcc@example.com"), Update("STATUS", "sent")));

            Run(settings, "Simulation");

            var mails = _s.Mails();
            Assert.Equal(2, mails.Count);
            // The sink records envelope recipients in X-RcptTo, so every mail went only to the
            // test recipient.
            Assert.All(mails, m => Assert.Equal("test@example.com", m.Headers["X-RcptTo"]));
            Assert.Equal(new[] { "[TEST] Invoice 1", "[TEST] Invoice 2" }, mails.Select(m => m.Subject));
            // The body prefix goes before the default body "Your invoice".
            Assert.Equal("Simulation: Your invoice", mails[0].TextBody.Trim());
            // The Update to "sent" did not reach the document; test mode leaves the index
            // unchanged.
            Assert.Equal("new", _s.Index(_cabinet, 1)["STATUS"]);
        }

        [Fact]
        public void FilesGoToTheFallbackFolderWhenNoMailIsSent()
        {
            Documents("4711");
            // {ConfigurationName} in the location yields one folder per configuration.
            var fallback = Path.Combine(_s.Folder, "fallback", "{ConfigurationName}");
            // "NotAllowed" blocks sending with an empty SendByEmailAllowed. "MailFails" points at
            // a port with no listener, so sending fails.
            var settings = _s.SettingsFile(
                _s.Configuration("NotAllowed", _cabinet, _dialog, Variable("SendByEmailAllowed", ""), Variable("AppendixFilename", "Copy_{DW:NO}"),
                                 Setting("IsMailErrorFallback", true), Setting("MailErrorFallbackLocation", fallback)),
                _s.Configuration("MailFails", _cabinet, _dialog, Setting("SmtpPort", FreePort()), Variable("AppendixFilename", "Copy_{DW:NO}"),
                                 Setting("IsMailErrorFallback", true), Setting("MailErrorFallbackLocation", fallback)));

            Run(settings, "NotAllowed");
            Run(settings, "MailFails");

            Assert.Empty(_s.Mails());
            // The fallback file takes its name from AppendixFilename, "Copy_{DW:NO}".
            Assert.True(File.Exists(Path.Combine(_s.Folder, "fallback", "NotAllowed", "Copy_4711.pdf")));
            Assert.True(File.Exists(Path.Combine(_s.Folder, "fallback", "MailFails", "Copy_4711.pdf")));
        }

        [Fact]
        public void SendStatusIsWrittenBackToTheDocument()
        {
            Documents("4711");
            // {EmailHasBeenSent} takes EmailSendStatusFalseValue or EmailSendStatusTrueValue.
            // "Retry" replaces the default search with STATUS = "failed" and uses the working
            // default port.
            var settings = _s.SettingsFile(
                _s.Configuration("Fails", _cabinet, _dialog, Setting("SmtpPort", FreePort()), Setting("UpdateDocuwareOnMailError", true),
                                 Setting("EmailSendStatusFalseValue", "failed"), Update("STATUS", "{EmailHasBeenSent}", "NOTE", "mail to {DW:EMAIL}")),
                _s.Configuration("Retry", _cabinet, _dialog, Search("SearchCriteria", Guid.Empty, "STATUS", "failed"),
                                 Setting("EmailSendStatusTrueValue", "sent"), Update("STATUS", "{EmailHasBeenSent}")));

            Run(settings, "Fails");
            // The failed send was still written back because UpdateDocuwareOnMailError is set.
            Assert.Equal("failed", _s.Index(_cabinet, 1)["STATUS"]);
            Assert.Equal("mail to c4711@example.com", _s.Index(_cabinet, 1)["NOTE"]);

            Run(settings, "Retry");
            Assert.Equal("sent", _s.Index(_cabinet, 1)["STATUS"]);
            // Only the retry reached the sink.
            Assert.Single(_s.Mails());
        }

        [Fact]
        public void SendLimitEndsTheRun()
        {
            Documents("1", "2", "3");
            var settings = _s.SettingsFile(_s.Configuration("Limited", _cabinet, _dialog, Setting("SendLimit", 2)));

            Run(settings, "Limited");

            // Document 3 is not mailed once two mails have been sent.
            Assert.Equal(new[] { "Invoice 1", "Invoice 2" }, _s.Mails().Select(m => m.Subject));
        }

        [Fact]
        public void OnlyTheNamedActiveConfigurationRuns()
        {
            Documents("4711");
            var settings = _s.SettingsFile(
                _s.Configuration("Active", _cabinet, _dialog, Variable("Subject", "from Active")),
                _s.Configuration("Inactive", _cabinet, _dialog, Setting("IsActive", false), Variable("Subject", "from Inactive")));

            // Asking for an inactive configuration by name sends nothing.
            Run(settings, "Inactive");
            Assert.Empty(_s.Mails());

            // Without a name, only the active configuration runs.
            new ConfigurationProcessor(settings).ProcessConfiguration();
            Assert.Equal("from Active", Assert.Single(_s.Mails()).Subject);
            // A settings file with no configurations must run without throwing.
            new ConfigurationProcessor(_s.SettingsFile()).ProcessConfiguration();
        }
    }
}
