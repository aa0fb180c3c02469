/*
 * Integration tests run PlatformServicesProxy against a DocuwareServer process started from a
 * fresh temporary data folder. The folder holds one cabinet with one search dialog over STATUS and
 * COMPANY, plus three documents. xUnit creates the class anew for each test, so each test gets its
 * own server, data and logged-in proxy; Dispose logs out, kills the server and deletes the folder,
 * in that order. Criteria builds a MetadataCollection from name/value pairs, and Search joins the
 * found document ids with commas so that expectations read like "1,3".
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Telmevio.Docuware;
using Telmevio.Docuware.PlatformServices;
using Xunit;

namespace Telmevio.Tests.Docuware
{
    public sealed class PlatformServicesProxyTests : IDisposable
    {
        /// <summary>
        /// Being static, these Guids are shared by all tests in a run, but each test writes them
        /// into its own data folder.
        /// </summary>
        private static readonly Guid Cabinet = Guid.NewGuid();
        private static readonly Guid Dialog = Guid.NewGuid();

        private readonly string _data = Path.Combine(Path.GetTempPath(), "dw-" + Guid.NewGuid().ToString("N"));
        private readonly DocuwareStandIn _server;
        private readonly PlatformServicesProxy _dms;

        public PlatformServicesProxyTests()
        {
            DocuwareStandIn.WriteUsers(_data, "Demo", "robot", "secret");
            DocuwareStandIn.AddCabinet(_data, Cabinet, "Invoices", Dialog, "Invoice search", "STATUS", "COMPANY");
            var pdf = Path.Combine(_data, "a.pdf");
            File.WriteAllText(pdf, "%PDF-1.4 doc 1");
            var note = Path.Combine(_data, "b.txt");
            File.WriteAllText(note, "note");
            // Document 1 has two files and documents 2 and 3 have none; the companies are Acme
            // GmbH, Beta AG and Acme Inc, and the statuses are new, sent and sent.
            DocuwareStandIn.AddDocument(_data, Cabinet, 1, Index("Acme GmbH", "new"), pdf, note);
            DocuwareStandIn.AddDocument(_data, Cabinet, 2, Index("Beta AG", "sent"));
            DocuwareStandIn.AddDocument(_data, Cabinet, 3, Index("Acme Inc", "sent"));

            _server = DocuwareStandIn.Start(_data);
            _dms = Connect("secret");
            _dms.Login("");
        }

        public void Dispose()
        {
            _dms.Logout();
            _server.Dispose();
            Directory.Delete(_data, true);
        }

        [Fact]
        public void WrongPasswordIsRefused()
        {
            var dms = Connect("wrong");

            // A refused login throws InvalidOperationException, and later calls on the same proxy
            // still throw, so no session is left behind.
            var ex = Assert.Throws<InvalidOperationException>(() => dms.Login(""));
            Assert.Contains("refused", ex.Message);
            Assert.Throws<InvalidOperationException>(() => dms.GetFileCabinets(false));
            dms.Logout();
        }

        [Fact]
        public void ListsFileCabinets()
        {
            var cabinet = Assert.Single(_dms.GetFileCabinets(false));

            Assert.Equal(Cabinet, cabinet.Guid);
            Assert.Equal("Invoices", cabinet.Name);
        }

        [Fact]
        public void ListsSearchDialogsOfACabinet()
        {
            var dialog = Assert.Single(_dms.GetDialogs(Cabinet, DialogType.Search, false));

            Assert.Equal(Dialog, dialog.Guid);
            Assert.Equal("Invoice search", dialog.Name);
            Assert.Equal(Cabinet, dialog.AssociatedFileCabinetGuid);
        }

        [Fact]
        public void ListsDialogFieldsSortable()
        {
            var fields = _dms.GetDialogFields(Cabinet, Dialog);
            // The dialog lists STATUS before COMPANY, so the expected COMPANY, STATUS order shows
            // that Sort orders the fields by DatabaseName.
            fields.Sort();

            Assert.Equal(new[] { "COMPANY", "STATUS" }, fields.Select(f => f.DatabaseName));
        }

        [Theory]
        [InlineData("COMPANY", "acme gmbh", "1")]
        [InlineData("COMPANY", "Acme*", "1,3")]
        [InlineData("STATUS", "", "1,2,3")]
        public void SearchMatchesEqualValuesAndWildcards(string field, string value, string expected)
        {
            Assert.Equal(expected, Search(SearchMode.Auto, field, value));
        }

        [Theory]
        [InlineData(SearchMode.And, "3")]
        [InlineData(SearchMode.Or, "1,2,3")]
        public void SearchModeCombinesTheCriteria(SearchMode mode, string expected)
        {
            Assert.Equal(expected, Search(mode, "COMPANY", "Acme*", "STATUS", "sent"));
        }

        [Fact]
        public void ExportDocumentWritesTheOriginalFiles()
        {
            var files = _dms.ExportDocument(Cabinet, 1, null);

            // The exported files keep the stored names and order, and files[1] holds the copied
            // text of b.txt.
            Assert.Equal(new[] { "a.pdf", "b.txt" }, files.Select(f => Path.GetFileName(f.Path)));
            Assert.Equal("note", File.ReadAllText(files[1].Path));
        }

        [Fact]
        public void ExportDocumentWithAnnotationsReturnsThePdf()
        {
            var path = _dms.ExportDocumentWithAnnotations(Cabinet, 1, true);

            Assert.Equal("%PDF-1.4 doc 1", File.ReadAllText(path));
        }

        [Fact]
        public void ModifiedIndexValuesAreFoundByALaterSearch()
        {
            // Single asserts that exactly one document matches Acme GmbH.
            var document = _dms.SearchFileCabinetFast(Cabinet, Dialog, Criteria("COMPANY", "Acme GmbH"), SearchMode.And).Single();
            document.MetadataList.SetValue("STATUS", "sent", true);
            // SENT_ON is not one of the cabinet's dialog fields, yet once ModifyDocumentMetadata
            // has stored it, a search on it finds the document.
            document.MetadataList.SetValue("SENT_ON", "2026-12-15", true);

            _dms.ModifyDocumentMetadata(Cabinet, document);

            // COMPANY still holds its old value, so the modify call keeps the index values that
            // were not set.
            var found = _dms.SearchFileCabinet(Cabinet, Criteria("SENT_ON", "2026-12-15", "STATUS", "sent"), SearchMode.And).Single();
            Assert.Equal(1, found.DocumentId);
            Assert.Equal("Acme GmbH", found.MetadataList["COMPANY"].FieldValue);
        }

        private PlatformServicesProxy Connect(string password)
        {
            return new PlatformServicesProxy { UserName = "robot", Password = password, Organization = "Demo", DocuwareServer = _server.Url };
        }

        private string Search(SearchMode mode, params string[] criteria)
        {
            return string.Join(",", _dms.SearchFileCabinetFast(Cabinet, Dialog, Criteria(criteria), mode).Select(d => d.DocumentId));
        }

        /// <summary>
        /// Pairs are read two at a time, so an odd count throws at pairs[i + 1].
        /// </summary>
        private static MetadataCollection Criteria(params string[] pairs)
        {
            var criteria = new MetadataCollection { FileCabinetGuid = Cabinet };
            for (var i = 0; i < pairs.Length; i += 2)
                criteria.SetValue(pairs[i], pairs[i + 1], true);
            return criteria;
        }

        private static Dictionary<string, string> Index(string company, string status)
        {
            return new Dictionary<string, string> { { "COMPANY", company }, { "STATUS", status } };
        }
    }
}
