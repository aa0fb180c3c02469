// Helpers of the runner tests: services (DocuWare stand-in, SMTP sink read with MimeKit), a PDF, settings files.

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using MimeKit;
using Telmevio.Tests.Docuware;

namespace Telmevio.Tests.Runner
{
    /// <summary>The DocuWare stand-in (user robot/secret of organization Demo) and the SMTP sink.</summary>
    public sealed class RunnerServices : IDisposable
    {
        /// <summary>
        /// The aiosmtpd process; Dispose kills it.
        /// </summary>
        private readonly Process _sink;

        public RunnerServices()
        {
            // A unique temporary folder holds DocuWare data, mails, PDFs and settings files, so
            // Dispose removes everything with one delete.
            Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "runner-" + Guid.NewGuid().ToString("N"))).FullName;
            // Users are written before the DocuWare service starts; the credentials match those in
            // Configuration.
            DocuwareStandIn.WriteUsers(DocuwareData, "Demo", "robot", "secret");
            Docuware = DocuwareStandIn.Start(DocuwareData);
            SmtpPort = FreePort();
            // The Mailbox handler stores each received message as a file in a maildir under
            // Folder/mail; Mails reads its "new" subfolder.
            _sink = Process.Start(new ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" + SmtpPort +
                                                       " -c aiosmtpd.handlers.Mailbox \"" + Path.Combine(Folder, "mail") + "\"") { UseShellExecute = false });
            // Tries to connect up to 150 times, 100 ms apart (about 15 s), and returns on the
            // first success; the sleep sits in the increment, after each failed try.
            for (var i = 0; i < 150; i++, Thread.Sleep(100))
                try { new TcpClient("127.0.0.1", SmtpPort).Close(); return; }
                catch (SocketException) { }
            // Reached only when every attempt was refused.
            throw new InvalidOperationException("The SMTP sink did not start.");
        }

        public string Folder { get; }

        public string DocuwareData => Path.Combine(Folder, "dw");

        public DocuwareStandIn Docuware { get; }

        public int SmtpPort { get; }

        /// <summary>
        /// DocuWare stops first, then the sink is killed by id; ArgumentException means the process
        /// is already gone.
        /// </summary>
        public void Dispose()
        {
            Docuware.Dispose();
            try { Process.GetProcessById(_sink.Id).Kill(); }
            catch (ArgumentException) { }
            // Waits up to 5 s so the sink has exited before its folder is deleted.
            _sink.WaitForExit(5000);
            Directory.Delete(Folder, true);
        }

        /// <summary>The mails the sink received, oldest first.</summary>
        public List<MimeMessage> Mails() =>
            Directory.GetFiles(Path.Combine(Folder, "mail", "new")).OrderBy(File.GetLastWriteTimeUtc).Select(f => MimeMessage.Load(f)).ToList();

        /// <summary>
        /// Deletes only the files in "new", where the sink puts delivered mail.
        /// </summary>
        public void ClearMails() => Array.ForEach(Directory.GetFiles(Path.Combine(Folder, "mail", "new")), File.Delete);

        /// <summary>
        /// Port 0 lets the system pick a free port, and the listener is closed again. Nothing
        /// listens there afterwards, which the tests use as an SMTP port that fails.
        /// </summary>
        public static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>A one-page PDF file that shows the text.</summary>
        public string Pdf(string text)
        {
            // Content stream that draws the text in font F1 at 18 points, at position 20,50.
            var content = "BT /F1 18 Tf 20 50 Td (" + text + ") Tj ET";
            var pdf = new StringBuilder("%PDF-1.4\n");
            // Byte offset of each object, needed for the cross-reference table; StringBuilder
            // length equals bytes because the file is written as ASCII.
            var offsets = new List<int>();
            // Object numbers follow this order (1 catalog, 2 pages, 3 page, 4 content, 5 font),
            // which the "n 0 R" references rely on.
            foreach (var body in new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 300 100] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
            })
            {
                // Recorded before the object is appended, so it points at "n 0 obj"; the first
                // object sits at 9, right after "%PDF-1.4\n".
                offsets.Add(pdf.Length);
                pdf.Append(offsets.Count).Append(" 0 obj\n").Append(body).Append("\nendobj\n");
            }
            var xref = pdf.Length;
            // Six entries: object 0 as the free head, then one 20-byte line per object, e.g.
            // offset 9 gives "0000000009 00000 n ".
            pdf.Append("xref\n0 6\n0000000000 65535 f \n").Append(string.Concat(offsets.Select(o => o.ToString("D10") + " 00000 n \n")));
            // startxref gives the byte offset of the xref table taken before it was written.
            pdf.Append("trailer\n<< /Size 6 /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            // Spaces become underscores, e.g. "Invoice 4711" becomes Invoice_4711.pdf; calling
            // again with the same text overwrites that file.
            var path = Path.Combine(Folder, text.Replace(' ', '_') + ".pdf");
            File.WriteAllText(path, pdf.ToString(), Encoding.ASCII);
            return path;
        }

        /// <summary>
        /// A configuration that searches the dialog for STATUS = new and mails to the sink, with the variables the
        /// console reads; <paramref name="content"/> adds settings and variables or replaces those of the same name.
        /// </summary>
        public XElement Configuration(string name, Guid cabinet, Guid dialog, params XElement[] content)
        {
            // Defaults every configuration needs: DocuWare login, SMTP sink, the mail variables
            // and a search for STATUS = new (Guid.Empty cabinet).
            var parts = new List<XElement>
            {
                Setting("IsActive", true), Setting("DocuwareServer", Docuware.Url), Setting("DocuwareOrganization", "Demo"),
                Setting("DocuwareUserName", "robot"), Setting("DocuwarePassword", "secret"), Setting("DocuwareFileCabinet", cabinet),
                Setting("DocuwareSearchDialog", dialog), Setting("SmtpServer", "127.0.0.1"), Setting("SmtpPort", SmtpPort),
                Variable("SendByEmailAllowed", "yes"), Variable("Filename", "Invoice_{DW:NO}"), Variable("AppendixFilename", ""),
                Variable("Recipient", "{DW:EMAIL}"), Variable("Subject", "Invoice {DW:NO}"), Variable("Body", ""),
                Variable("BodyPlainText", "Your invoice"), Variable("Sender", "robot@example.com"), Variable("CC", ""),
                Variable("BCC", ""), Variable("ReplyTo", ""), Search("SearchCriteria", Guid.Empty, "STATUS", "new")
            };
            foreach (var part in content)
                parts.RemoveAll(p => p.Name == part.Name && (string)p.Attribute("Name") == (string)part.Attribute("Name"));
            // Defaults come first and the added items last, so any replaced item moves to the end.
            return new XElement("Configuration", new XAttribute("Name", name), parts, content);
        }

        /// <summary>Writes the configurations to a new settings file and returns its path.</summary>
        public string SettingsFile(params XElement[] configurations)
        {
            // A unique name per call lets several settings files exist in one folder.
            var path = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".xml");
            new XElement("Settings", configurations).Save(path);
            return path;
        }

        /// <summary>A new file cabinet with a search dialog over the fields, and its documents 1, 2, ...</summary>
        public void Cabinet(Guid cabinet, Guid dialog, string[] fields, params (Dictionary<string, string> Index, string Pdf)[] documents)
        {
            DocuwareStandIn.AddCabinet(DocuwareData, cabinet, "Cabinet", dialog, "Search", fields);
            // Document ids start at 1 in the order given, which Index(cabinet, 1) relies on.
            for (var i = 0; i < documents.Length; i++)
                DocuwareStandIn.AddDocument(DocuwareData, cabinet, i + 1, documents[i].Index, documents[i].Pdf);
        }

        /// <summary>The index values of a document as the stand-in keeps them.</summary>
        public Dictionary<string, string> Index(Guid cabinet, int id) =>
            XElement.Load(Path.Combine(DocuwareData, "cabinets", cabinet.ToString(), "documents", id.ToString(), "index.xml"))
                    .Elements("Field").ToDictionary(f => (string)f.Attribute("Name"), f => f.Value);

        /// <summary>
        /// XElement turns the value into text, e.g. true becomes "true" and a Guid its usual string
        /// form.
        /// </summary>
        public static XElement Setting(string name, object value) => new XElement("Setting", new XAttribute("Name", name), value);

        /// <summary>
        /// IsInternal is true only for types starting with "Docuware", i.e. searches and metadata
        /// updates. A null value adds no content.
        /// </summary>
        public static XElement Variable(string name, string value, string type = "Static", object content = null) =>
            new XElement("Variable", new XAttribute("Name", name), new XAttribute("Type", type), new XAttribute("IsInternal", type.StartsWith("Docuware")), value, content);

        /// <summary>
        /// The query runs against the MySQL test database; DefaultValue is set as an attribute.
        /// </summary>
        public static XElement Sql(string name, string query, string defaultValue) =>
            Variable(name, null, "Sql", new object[] { new XAttribute("DefaultValue", defaultValue), new XElement("Sql", new XAttribute("DatabaseType", "MySql"),
                new XAttribute("ConnectionString", Database.SqlProviderTests.MySqlConnection), query) });

        /// <summary>
        /// Criteria are combined with Mode "And".
        /// </summary>
        public static XElement Search(string name, Guid cabinet, params string[] fieldsAndValues) =>
            Variable(name, null, "DocuwareSearch", new XElement("Search", new XAttribute("Mode", "And"), new XAttribute("FileCabinet", cabinet), Fields(fieldsAndValues)));

        /// <summary>
        /// Always named "MetadataUpdate", so a second Update passed to Configuration replaces the
        /// first.
        /// </summary>
        public static XElement Update(params string[] fieldsAndValues) =>
            Variable("MetadataUpdate", null, "DocuwareMetadataUpdate", new XElement("Update", Fields(fieldsAndValues)));

        /// <summary>
        /// Pairs name and value, e.g. ("STATUS", "x", "NOTE", "y") gives two Field elements; a
        /// trailing odd name is dropped by the division.
        /// </summary>
        private static IEnumerable<XElement> Fields(string[] fieldsAndValues) =>
            Enumerable.Range(0, fieldsAndValues.Length / 2).Select(i => new XElement("Field", new XAttribute("Name", fieldsAndValues[2 * i]), fieldsAndValues[2 * i + 1]));
    }
}
