// Test helper for the DocuWare stand-in (stubs/DocuwareServer): fills its data folder and runs it.
//
//   DocuwareStandIn.WriteUsers(folder, organization, userName, password)       users.xml with one user
//   DocuwareStandIn.AddCabinet(folder, cabinet, "Invoices", dialog, "Search", "COMPANY", "STATUS")
//                                                   a file cabinet with one search dialog (display name = field name)
//   DocuwareStandIn.AddDocument(folder, cabinet, 1, new Dictionary<string, string> { { "COMPANY", "Acme" } }, "/path/a.pdf")
//                                                   a document with its index values; the files are copied in
//   using (var server = DocuwareStandIn.Start(folder))    starts it on a free 127.0.0.1 port, waits until it listens
//   {
//       proxy.DocuwareServer = server.Url;                 "http://127.0.0.1:<port>/"
//   }                                                      Dispose kills the process (server.ProcessId)

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml.Linq;

namespace Telmevio.Tests.Docuware
{
    /// <summary>
    /// Runs DocuwareServer.exe as a child process on a data folder and writes that folder's XML
    /// files; Start returns only once the process reports that it is listening, and Dispose kills
    /// the process.
    /// </summary>
    public sealed class DocuwareStandIn : IDisposable
    {
        private readonly Process _process;

        private DocuwareStandIn(Process process, int port)
        {
            _process = process;
            // The trailing slash is part of the URL that callers assign to DocuwareServer.
            Url = "http://127.0.0.1:" + port + "/";
        }

        public string Url { get; }

        public int ProcessId => _process.Id;

        public static DocuwareStandIn Start(string dataFolder)
        {
            // Binding to port 0 makes the OS choose a free loopback port; the listener is stopped
            // straight away so that the server process can bind that port itself.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DocuwareServer.exe");
            var arguments = port + " \"" + dataFolder + "\"";
            // The type Mono.Runtime exists only under Mono, where the exe is run through the mono
            // host with its path as the first argument, e.g. mono "…/DocuwareServer.exe" 5123
            // "/tmp/data".
            var onMono = Type.GetType("Mono.Runtime") != null;
            var process = Process.Start(new ProcessStartInfo(onMono ? "mono" : exe, onMono ? "\"" + exe + "\" " + arguments : arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            });

            var ready = new ManualResetEventSlim();
            // The reader keeps draining stdout until the end of the stream, even after the
            // Listening line, so the child never blocks on a full pipe; being a background thread,
            // it does not keep the test host alive.
            new Thread(() =>
            {
                string line;
                while ((line = process.StandardOutput.ReadLine()) != null)
                    if (line.StartsWith("Listening"))
                        ready.Set();
            }) { IsBackground = true }.Start();

            var server = new DocuwareStandIn(process, port);
            // If no Listening line arrives within 15 s, the process is killed before the exception
            // is thrown, so it does not outlive the failed start.
            if (!ready.Wait(15000))
            {
                server.Dispose();
                throw new InvalidOperationException("The DocuWare stand-in did not start.");
            }
            return server;
        }

        public void Dispose()
        {
            try
            {
                // GetProcessById throws ArgumentException once the process has ended, which the
                // catch below ignores; the 5 s wait lets the process finish, so the caller can
                // delete the data folder afterwards.
                Process.GetProcessById(ProcessId).Kill();
                _process.WaitForExit(5000);
            }
            catch (ArgumentException)
            {
                // already ended
            }
        }

        public static void WriteUsers(string dataFolder, string organization, string userName, string password)
        {
            Directory.CreateDirectory(dataFolder);
            // users.xml is overwritten on each call, so the folder holds only the last user
            // written.
            new XElement("Users", new XAttribute("Organization", organization),
                         new XElement("User", new XAttribute("Name", userName), new XAttribute("Password", password)))
                .Save(Path.Combine(dataFolder, "users.xml"));
        }

        /// <summary>
        /// Each field name serves as both DatabaseName and DisplayName, and the single dialog is of
        /// type Search; the cabinet folder is named by the Guid's default string form.
        /// </summary>
        public static void AddCabinet(string dataFolder, Guid cabinet, string name, Guid dialog, string dialogName, params string[] fields)
        {
            var folder = Directory.CreateDirectory(Path.Combine(dataFolder, "cabinets", cabinet.ToString())).FullName;
            new XElement("FileCabinet", new XAttribute("Name", name),
                         new XElement("Dialog", new XAttribute("Guid", dialog), new XAttribute("Name", dialogName), new XAttribute("Type", "Search"),
                                      fields.Select(f => new XElement("Field", new XAttribute("DatabaseName", f), new XAttribute("DisplayName", f)))))
                .Save(Path.Combine(folder, "cabinet.xml"));
        }

        public static void AddDocument(string dataFolder, Guid cabinet, int id, IDictionary<string, string> index, params string[] files)
        {
            var folder = Directory.CreateDirectory(Path.Combine(dataFolder, "cabinets", cabinet.ToString(), "documents", id.ToString())).FullName;
            // Each dictionary entry becomes a Field element whose Name attribute is the key and
            // whose text is the value.
            new XElement("Index", index.Select(p => new XElement("Field", new XAttribute("Name", p.Key), p.Value)))
                .Save(Path.Combine(folder, "index.xml"));
            // Files keep their names and overwrite earlier copies; passing no files leaves the
            // document with index.xml only.
            foreach (var file in files)
                File.Copy(file, Path.Combine(folder, Path.GetFileName(file)), true);
        }
    }
}
