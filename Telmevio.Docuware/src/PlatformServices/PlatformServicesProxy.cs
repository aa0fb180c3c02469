using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;
using Telmevio.Common;

namespace Telmevio.Docuware.PlatformServices
{
    /// <summary>
    /// Client of the DocuWare document server at <see cref="DocuwareServer"/>: logs in, lists file cabinets,
    /// dialogs and fields, searches, exports documents and writes index values back. It sends and receives
    /// XML over HTTP; after <see cref="Login"/> every request carries the session id.
    /// </summary>
    public class PlatformServicesProxy
    {
        #region Private Members

        private const string SessionHeader = "X-Session";

        private string _session;

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the user name to log in with.
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// Gets or sets the password to log in with.
        /// </summary>
        public string Password { get; set; }

        /// <summary>
        /// Gets or sets the organization to log in to.
        /// </summary>
        public string Organization { get; set; }

        /// <summary>
        /// Gets or sets the base URL of the server, e.g. http://127.0.0.1:9080/.
        /// </summary>
        public string DocuwareServer { get; set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// Sets <see cref="DocuwareServer"/> and <see cref="Organization"/> to their defaults:
        /// a server on this machine at port 9080 and the user's domain.
        /// </summary>
        public void InitializeConnectionSettings()
        {
            DocuwareServer = "http://127.0.0.1:9080/";
            Organization = Environment.UserDomainName;
        }

        /// <summary>
        /// Logs in with <see cref="UserName"/>, <see cref="Password"/> and <see cref="Organization"/>.
        /// Throws <see cref="InvalidOperationException"/> when the server refuses the credentials.
        /// </summary>
        /// <param name="clientName">Name the server lists the session under; may be empty.</param>
        public void Login(string clientName)
        {
            var answer = Send("POST", "login", new XElement("Login",
                                                              new XAttribute("UserName", UserName ?? string.Empty),
                                                              new XAttribute("Password", Password ?? string.Empty),
                                                              new XAttribute("Organization", Organization ?? string.Empty),
                                                              new XAttribute("Client", clientName ?? string.Empty)));
            _session = (string)answer.Attribute("Id");
        }

        /// <summary>
        /// Ends the session; does nothing when not logged in.
        /// </summary>
        public void Logout()
        {
            if (_session == null)
                return;
            try
            {
                Send("POST", "logout", new XElement("Logout"));
            }
            finally
            {
                _session = null;
            }
        }

        /// <summary>
        /// Lists the file cabinets of the organization.
        /// </summary>
        /// <param name="includeBaskets">Whether document trays are listed too; the server keeps file cabinets only.</param>
        public IEnumerable<FileCabinet> GetFileCabinets(bool includeBaskets)
        {
            return Send("GET", "cabinets").Elements("FileCabinet")
                .Select(e => new FileCabinet { Guid = (Guid)e.Attribute("Guid"), Name = (string)e.Attribute("Name") })
                .ToList();
        }

        /// <summary>
        /// Lists the dialogs of a file cabinet that are of the given type.
        /// </summary>
        /// <param name="addSearchWithoutDialog">Whether an entry with an empty Guid (search over all fields) is added in front.</param>
        public IEnumerable<DocuwareDialog> GetDialogs(Guid fileCabinet, DialogType type, bool addSearchWithoutDialog)
        {
            var dialogs = Send("GET", "cabinets/" + fileCabinet + "/dialogs?type=" + type).Elements("Dialog")
                .Select(e => new DocuwareDialog { Guid = (Guid)e.Attribute("Guid"), Name = (string)e.Attribute("Name"), AssociatedFileCabinetGuid = fileCabinet })
                .ToList();
            if (addSearchWithoutDialog)
                dialogs.Insert(0, new DocuwareDialog { Guid = Guid.Empty, Name = "Search without dialog", AssociatedFileCabinetGuid = fileCabinet });
            return dialogs;
        }

        /// <summary>
        /// Lists the fields of a dialog.
        /// </summary>
        public List<DocuwareField> GetDialogFields(Guid fileCabinet, Guid dialog)
        {
            return Send("GET", "cabinets/" + fileCabinet + "/dialogs/" + dialog + "/fields").Elements("Field")
                .Select(e => new DocuwareField { DatabaseName = (string)e.Attribute("DatabaseName"), DisplayName = (string)e.Attribute("DisplayName") })
                .ToList();
        }

        /// <summary>
        /// Searches a file cabinet through a search dialog. A criterion matches an equal value (case ignored,
        /// '*' is a wildcard); <paramref name="mode"/> combines the criteria; no criteria find every document.
        /// </summary>
        public IEnumerable<DocuwareDocument> SearchFileCabinetFast(Guid fileCabinet, Guid searchDialog, MetadataCollection criteria, SearchMode mode)
        {
            var body = new XElement("Search", new XAttribute("Dialog", searchDialog), new XAttribute("Mode", mode),
                                    (criteria ?? new MetadataCollection()).Select(m => new XElement("Criterion", new XAttribute("Field", m.FieldName), m.FieldValue ?? string.Empty)));

            var documents = new List<DocuwareDocument>();
            foreach (var element in Send("POST", "cabinets/" + fileCabinet + "/search", body).Elements("Document"))
            {
                var metadata = new MetadataCollection { FileCabinetGuid = fileCabinet };
                foreach (var field in element.Elements("Field"))
                    metadata.SetValue((string)field.Attribute("Name"), field.Value, true);
                documents.Add(new DocuwareDocument { DocumentId = (int)element.Attribute("Id"), MetadataList = metadata });
            }
            return documents;
        }

        /// <summary>
        /// Searches a file cabinet over all its fields, as <see cref="SearchFileCabinetFast"/> does.
        /// </summary>
        public IEnumerable<DocuwareDocument> SearchFileCabinet(Guid fileCabinet, MetadataCollection criteria, SearchMode mode)
        {
            return SearchFileCabinetFast(fileCabinet, Guid.Empty, criteria, mode);
        }

        /// <summary>
        /// Exports the original files of a document.
        /// </summary>
        /// <param name="targetDirectory">Folder to write the files to; null for a new temporary folder.</param>
        public List<TelmevioFile> ExportDocument(Guid fileCabinet, int documentId, string targetDirectory)
        {
            var directory = targetDirectory ?? FileSystem.GetUniqueTemporaryDirectory(true);
            Directory.CreateDirectory(directory);

            var files = new List<TelmevioFile>();
            foreach (var element in Send("GET", DocumentPath(fileCabinet, documentId) + "/files").Elements("File"))
            {
                var path = Path.Combine(directory, Path.GetFileName((string)element.Attribute("Name")));
                File.WriteAllBytes(path, Convert.FromBase64String(element.Value));
                files.Add(new TelmevioFile { Path = path, Convertible = true });
            }
            return files;
        }

        /// <summary>
        /// Exports a document as one PDF file into a new temporary folder and returns its path.
        /// </summary>
        public string ExportDocumentWithAnnotations(Guid fileCabinet, int documentId, bool withAnnotations)
        {
            var bytes = Request("GET", DocumentPath(fileCabinet, documentId) + "/pdf?annotations=" + withAnnotations, null);
            var path = Path.Combine(FileSystem.GetUniqueTemporaryDirectory(true), documentId + ".pdf");
            File.WriteAllBytes(path, bytes);
            return path;
        }

        /// <summary>
        /// Writes the index values of <paramref name="document"/> back to the server; fields the document
        /// does not have yet are added.
        /// </summary>
        public void ModifyDocumentMetadata(Guid fileCabinet, DocuwareDocument document)
        {
            Send("POST", DocumentPath(fileCabinet, document.DocumentId) + "/fields",
                 new XElement("Fields", document.MetadataList.Select(m => new XElement("Field", new XAttribute("Name", m.FieldName), m.FieldValue ?? string.Empty))));
        }

        #endregion

        #region Private Methods

        private static string DocumentPath(Guid fileCabinet, int documentId)
        {
            return "cabinets/" + fileCabinet + "/documents/" + documentId;
        }

        private XElement Send(string method, string path, XElement body = null)
        {
            return XElement.Parse(Encoding.UTF8.GetString(Request(method, path, body)));
        }

        private byte[] Request(string method, string path, XElement body)
        {
            var request = (HttpWebRequest)WebRequest.Create((DocuwareServer ?? string.Empty).TrimEnd('/') + "/" + path);
            request.Method = method;
            if (_session != null)
                request.Headers[SessionHeader] = _session;
            if (body != null)
            {
                var bytes = Encoding.UTF8.GetBytes(body.ToString(SaveOptions.DisableFormatting));
                request.ContentType = "application/xml; charset=utf-8";
                using (var stream = request.GetRequestStream())
                    stream.Write(bytes, 0, bytes.Length);
            }

            try
            {
                using (var response = request.GetResponse())
                    return ReadAll(response);
            }
            catch (WebException ex) when (ex.Response != null)
            {
                using (ex.Response)
                    throw new InvalidOperationException("DocuWare server: " + Encoding.UTF8.GetString(ReadAll(ex.Response)), ex);
            }
        }

        private static byte[] ReadAll(WebResponse response)
        {
            using (var stream = response.GetResponseStream())
            using (var memory = new MemoryStream())
            {
                stream.CopyTo(memory);
                return memory.ToArray();
            }
        }

        #endregion
    }
}
