// Stand-in for the DocuWare document server, the server that Telmevio.Docuware's PlatformServicesProxy
// talks to. A small HTTP server on 127.0.0.1 that keeps its users, file cabinets, search dialogs and
// documents in a data folder and answers the proxy's XML requests from it.
//
// Start:  mono DocuwareServer.exe <port> <dataFolder>
//
// Data folder:
//   users.xml                                   <Users Organization="Demo"><User Name="robot" Password="secret" /></Users>
//   cabinets/<cabinet guid>/cabinet.xml         <FileCabinet Name="Invoices">
//                                                 <Dialog Guid="<dialog guid>" Name="Search" Type="Search">
//                                                   <Field DatabaseName="COMPANY" DisplayName="Company" /> ...
//                                                 </Dialog> ...
//                                               </FileCabinet>
//   cabinets/<cabinet guid>/documents/<id>/index.xml   <Index><Field Name="COMPANY">Acme</Field> ...</Index>
//   cabinets/<cabinet guid>/documents/<id>/<files>     the document's files (a .pdf among them for the PDF export)
//
// The folder is read on every request, so it can be changed while the server runs.

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace DocuwareServer
{
    /// <summary>
    /// The stand-in server: a request loop over an <see cref="HttpListener"/>.
    /// </summary>
    public static class Program
    {
        #region Private Members

        private static string _data;
        private static readonly Dictionary<string, string> _sessions = new Dictionary<string, string>();

        #endregion

        /// <summary>
        /// Serves http://127.0.0.1:&lt;port&gt;/ from the data folder until the process is ended.
        /// </summary>
        public static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("Usage: DocuwareServer <port> <dataFolder>");
                return 2;
            }

            _data = Path.GetFullPath(args[1]);
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + int.Parse(args[0]) + "/");
            listener.Start();
            Console.WriteLine("Listening on http://127.0.0.1:{0}/ with data in {1}", args[0], _data);

            while (true)
                Handle(listener.GetContext());
        }

        #region Request handling

        private static void Handle(HttpListenerContext context)
        {
            var status = 200;
            var type = "application/xml; charset=utf-8";
            byte[] answer;
            try
            {
                answer = Route(context.Request, ref type);
            }
            catch (Failure ex)
            {
                status = ex.Status;
                answer = Encoding.UTF8.GetBytes(ex.Message);
                type = "text/plain; charset=utf-8";
            }
            catch (Exception ex)
            {
                status = 500;
                answer = Encoding.UTF8.GetBytes(ex.Message);
                type = "text/plain; charset=utf-8";
            }

            Console.WriteLine("{0} {1} -> {2}", context.Request.HttpMethod, context.Request.Url.PathAndQuery, status);
            try
            {
                context.Response.StatusCode = status;
                context.Response.ContentType = type;
                context.Response.ContentLength64 = answer.Length;
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                context.Response.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Answer not delivered: " + ex.Message);
            }
        }

        private static byte[] Route(HttpListenerRequest request, ref string type)
        {
            var parts = request.Url.AbsolutePath.Trim('/').Split('/');
            var post = request.HttpMethod == "POST";
            var body = post ? XElement.Load(request.InputStream) : null;

            if (post && parts.Length == 1 && parts[0] == "login")
                return Xml(Login(body));

            var session = request.Headers["X-Session"] ?? string.Empty;
            if (!_sessions.ContainsKey(session))
                throw new Failure(401, "Not logged in.");

            if (post && parts.Length == 1 && parts[0] == "logout")
            {
                Console.WriteLine("Session of {0} ended", _sessions[session]);
                _sessions.Remove(session);
                return Xml(new XElement("Ok"));
            }

            if (parts[0] != "cabinets")
                throw new Failure(404, "Unknown request " + request.Url.AbsolutePath);

            if (!post && parts.Length == 1)
                return Xml(new XElement("FileCabinets", CabinetFolders().Select(folder => new XElement("FileCabinet",
                    new XAttribute("Guid", Guid.Parse(Path.GetFileName(folder))),
                    new XAttribute("Name", (string)LoadCabinet(folder).Attribute("Name"))))));

            var cabinetFolder = FindCabinet(parts[1]);
            var cabinet = LoadCabinet(cabinetFolder);

            if (!post && parts.Length == 3 && parts[2] == "dialogs")
            {
                var dialogType = request.QueryString["type"] ?? "Search";
                return Xml(new XElement("Dialogs", cabinet.Elements("Dialog")
                    .Where(d => string.Equals((string)d.Attribute("Type") ?? "Search", dialogType, StringComparison.OrdinalIgnoreCase))
                    .Select(d => new XElement("Dialog", d.Attribute("Guid"), d.Attribute("Name")))));
            }

            if (!post && parts.Length == 5 && parts[2] == "dialogs" && parts[4] == "fields")
                return Xml(new XElement("Fields", FindDialog(cabinet, Guid.Parse(parts[3])).Elements("Field")));

            if (post && parts.Length == 3 && parts[2] == "search")
                return Xml(Search(cabinetFolder, cabinet, body));

            if (parts.Length == 5 && parts[2] == "documents")
            {
                var documentFolder = Path.Combine(cabinetFolder, "documents", parts[3]);
                if (!File.Exists(Path.Combine(documentFolder, "index.xml")))
                    throw new Failure(404, "No document " + parts[3] + " in file cabinet " + parts[1]);

                if (!post && parts[4] == "files")
                    return Xml(new XElement("Files", DocumentFiles(documentFolder).Select(file =>
                        new XElement("File", new XAttribute("Name", Path.GetFileName(file)), Convert.ToBase64String(File.ReadAllBytes(file))))));

                if (!post && parts[4] == "pdf")
                {
                    // The stand-in keeps no annotations, so with or without them the answer is the document's PDF file.
                    var pdf = DocumentFiles(documentFolder).FirstOrDefault(f => f.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase));
                    if (pdf == null)
                        throw new Failure(404, "Document " + parts[3] + " has no PDF file");
                    type = "application/pdf";
                    return File.ReadAllBytes(pdf);
                }

                if (post && parts[4] == "fields")
                {
                    var index = XElement.Load(Path.Combine(documentFolder, "index.xml"));
                    foreach (var field in body.Elements("Field"))
                    {
                        var name = (string)field.Attribute("Name");
                        var existing = index.Elements("Field").FirstOrDefault(f => Same((string)f.Attribute("Name"), name));
                        if (existing != null)
                            existing.Value = field.Value;
                        else
                            index.Add(new XElement("Field", new XAttribute("Name", name), field.Value));
                    }
                    index.Save(Path.Combine(documentFolder, "index.xml"));
                    return Xml(new XElement("Ok"));
                }
            }

            throw new Failure(404, "Unknown request " + request.HttpMethod + " " + request.Url.AbsolutePath);
        }

        #endregion

        #region Jobs

        private static XElement Login(XElement body)
        {
            var users = XElement.Load(Path.Combine(_data, "users.xml"));
            var name = (string)body.Attribute("UserName");
            var organization = (string)users.Attribute("Organization");
            var known = users.Elements("User").Any(u => Same((string)u.Attribute("Name"), name)
                                                        && (string)u.Attribute("Password") == (string)body.Attribute("Password"));
            if (!known || (organization != null && !Same(organization, (string)body.Attribute("Organization"))))
                throw new Failure(401, "Login refused: wrong user name, password or organization.");

            var id = Guid.NewGuid().ToString("N");
            _sessions[id] = name;
            Console.WriteLine("Session of {0} started (client '{1}')", name, (string)body.Attribute("Client"));
            return new XElement("Session", new XAttribute("Id", id));
        }

        /// <summary>
        /// A criterion matches an equal value (case ignored, '*' any text); blank criteria are left out;
        /// Or needs one criterion to match, Auto and And need all; no criteria match every document.
        /// With a dialog, the criteria must name fields of that dialog.
        /// </summary>
        private static XElement Search(string cabinetFolder, XElement cabinet, XElement body)
        {
            var criteria = body.Elements("Criterion").Where(c => c.Value.Length > 0).ToList();
            var dialogGuid = (Guid)body.Attribute("Dialog");
            if (dialogGuid != Guid.Empty)
            {
                var dialog = FindDialog(cabinet, dialogGuid);
                foreach (var criterion in criteria)
                    if (!dialog.Elements("Field").Any(f => Same((string)f.Attribute("DatabaseName"), (string)criterion.Attribute("Field"))))
                        throw new Failure(400, "Field " + (string)criterion.Attribute("Field") + " is not in dialog " + dialogGuid);
            }

            var patterns = criteria.Select(c => new
            {
                Field = (string)c.Attribute("Field"),
                Pattern = new Regex("^" + Regex.Escape(c.Value).Replace(@"\*", ".*") + "$", RegexOptions.IgnoreCase | RegexOptions.Singleline)
            }).ToList();
            var any = (string)body.Attribute("Mode") == "Or";

            var result = new XElement("Documents");
            var documents = Path.Combine(cabinetFolder, "documents");
            var ids = Directory.Exists(documents)
                          ? Directory.GetDirectories(documents).Select(Path.GetFileName).Where(n => n.All(char.IsDigit)).Select(int.Parse).OrderBy(n => n)
                          : Enumerable.Empty<int>();
            foreach (var id in ids)
            {
                var indexFile = Path.Combine(documents, id.ToString(), "index.xml");
                if (!File.Exists(indexFile))
                    continue;
                var index = XElement.Load(indexFile);
                var matches = patterns.Select(p => p.Pattern.IsMatch(
                    index.Elements("Field").Where(f => Same((string)f.Attribute("Name"), p.Field)).Select(f => f.Value).FirstOrDefault() ?? string.Empty));
                if (patterns.Count == 0 || (any ? matches.Any(m => m) : matches.All(m => m)))
                    result.Add(new XElement("Document", new XAttribute("Id", id), index.Elements("Field")));
            }
            return result;
        }

        #endregion

        #region Data folder

        private static IEnumerable<string> CabinetFolders()
        {
            var root = Path.Combine(_data, "cabinets");
            return Directory.Exists(root)
                       ? Directory.GetDirectories(root).Where(d => Guid.TryParse(Path.GetFileName(d), out _) && File.Exists(Path.Combine(d, "cabinet.xml"))).OrderBy(d => d)
                       : Enumerable.Empty<string>();
        }

        private static string FindCabinet(string guid)
        {
            Guid wanted;
            var folder = Guid.TryParse(guid, out wanted) ? CabinetFolders().FirstOrDefault(d => Guid.Parse(Path.GetFileName(d)) == wanted) : null;
            if (folder == null)
                throw new Failure(404, "No file cabinet " + guid);
            return folder;
        }

        private static XElement LoadCabinet(string folder)
        {
            return XElement.Load(Path.Combine(folder, "cabinet.xml"));
        }

        private static XElement FindDialog(XElement cabinet, Guid guid)
        {
            var dialog = cabinet.Elements("Dialog").FirstOrDefault(d => (Guid)d.Attribute("Guid") == guid);
            if (dialog == null)
                throw new Failure(404, "No dialog " + guid + " in file cabinet " + (string)cabinet.Attribute("Name"));
            return dialog;
        }

        private static IEnumerable<string> DocumentFiles(string documentFolder)
        {
            return Directory.GetFiles(documentFolder).Where(f => Path.GetFileName(f) != "index.xml").OrderBy(f => f, StringComparer.Ordinal);
        }

        private static bool Same(string a, string b)
        {
            return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        private static byte[] Xml(XElement element)
        {
            return Encoding.UTF8.GetBytes(element.ToString(SaveOptions.DisableFormatting));
        }

        #endregion

        /// <summary>
        /// An answer other than 200: its HTTP status and text.
        /// </summary>
        private class Failure : Exception
        {
            public Failure(int status, string message)
                : base(message)
            {
                Status = status;
            }

            public int Status { get; private set; }
        }
    }
}
