// Stand-in for the Vintasoft Imaging SDK (not served): Vintasoft.Imaging.Pdf, the PDF document and its controller.
// The document model, page import, saving and encryption are handed on to PDFsharp 6.2.4; text, glyphs and fonts to
// PdfPig 0.1.16; rendering (and so the runtime messages) to poppler's pdftoppm (see PdfRenderer).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Pdf.IO;
using Vintasoft.Imaging.Pdf.Security;
using Vintasoft.Imaging.Pdf.Tree;
using Vintasoft.Imaging.Pdf.Tree.Fonts;

namespace Vintasoft.Imaging.Pdf
{
    /// <summary>
    /// PDF versions.
    /// </summary>
    public enum PdfFormat
    {
        /// <summary>PDF 1.6.</summary>
        Pdf_16 = 16,

        /// <summary>PDF 1.7.</summary>
        Pdf_17 = 17
    }

    /// <summary>
    /// Compressions of images written into a PDF.
    /// </summary>
    [Flags]
    public enum PdfImageCompression
    {
        /// <summary>Uncompressed.</summary>
        None = 0,

        /// <summary>Chosen per image.</summary>
        Auto = 1,

        /// <summary>DCT (JPEG).</summary>
        Jpeg = 2,

        /// <summary>CCITT group 4 (bitonal).</summary>
        CcittFaxG42D = 4,

        /// <summary>Flate (ZIP).</summary>
        Zip = 8,

        /// <summary>LZW.</summary>
        Lzw = 16
    }

    /// <summary>
    /// Filters of a PDF stream.
    /// </summary>
    [Flags]
    public enum PdfCompression
    {
        /// <summary>No filter.</summary>
        None = 0,

        /// <summary>CCITTFaxDecode.</summary>
        CcittFax = 1,

        /// <summary>FlateDecode.</summary>
        Flate = 2,

        /// <summary>LZWDecode.</summary>
        Lempel_Ziv_Welch = 4,

        /// <summary>DCTDecode.</summary>
        Dct = 8
    }

    /// <summary>
    /// A message that processing (rendering) a document raised.
    /// </summary>
    public class PdfRuntimeMessage : Exception
    {
        internal PdfRuntimeMessage(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// A problem that processing could work around.
    /// </summary>
    public class PdfRuntimeWarning : PdfRuntimeMessage
    {
        internal PdfRuntimeWarning(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// A problem that spoiled processing.
    /// </summary>
    public class PdfRuntimeError : PdfRuntimeMessage
    {
        internal PdfRuntimeError(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// A PDF document, opened from a file or stream or created new.
    /// </summary>
    public class PdfDocument : IDisposable
    {
        #region Private Variables

        private PdfSharp.Pdf.PdfDocument _document;
        private byte[] _source;
        private readonly string _fileName;
        private string _password;
        private PdfSharp.Pdf.PdfDocument _importSource;
        private UglyToad.PdfPig.PdfDocument _textSource;
        private XPdfForm _form;
        private PdfPageCollection _pages;
        private readonly List<PdfRuntimeMessage> _runtimeMessages = new List<PdfRuntimeMessage>();
        private readonly Dictionary<string, PdfFont> _fonts = new Dictionary<string, PdfFont>();

        #endregion

        #region Constructors

        /// <summary>
        /// Creates an empty document in memory.
        /// </summary>
        public PdfDocument()
        {
            _document = new PdfSharp.Pdf.PdfDocument();
        }

        /// <summary>
        /// Opens the document of a file; SaveChanges and Pack write back to it.
        /// </summary>
        public PdfDocument(string fileName) : this(fileName, FileMode.Open, FileAccess.ReadWrite, PdfFormat.Pdf_16)
        {
        }

        /// <summary>
        /// Creates a new, empty document of the given version that SaveChanges writes to the file.
        /// </summary>
        public PdfDocument(string fileName, PdfFormat format) : this(fileName, FileMode.Create, FileAccess.ReadWrite, format)
        {
        }

        /// <summary>
        /// Opens (or, with FileMode.Create, creates) the document of a file.
        /// </summary>
        public PdfDocument(string fileName, FileMode mode, FileAccess access, PdfFormat format)
        {
            _fileName = fileName;
            if (mode == FileMode.Create)
                _document = new PdfSharp.Pdf.PdfDocument { Version = (int)format };
            else
                Load(File.ReadAllBytes(fileName));
        }

        /// <summary>
        /// Opens the document of a stream; the stream keeps its position.
        /// </summary>
        public PdfDocument(Stream stream)
        {
            var buffer = new MemoryStream();
            long position = stream.Position;
            stream.CopyTo(buffer);
            stream.Position = position;
            Load(buffer.ToArray());
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The pages.
        /// </summary>
        public PdfPageCollection Pages
        {
            get { return _pages ?? (_pages = new PdfPageCollection(this, _document)); }
        }

        /// <summary>
        /// The bookmarks (outlines).
        /// </summary>
        public PdfBookmarkCollection Bookmarks
        {
            get { return new PdfBookmarkCollection(_document.Outlines); }
        }

        /// <summary>
        /// Supplies fonts that the document does not embed when pages are rendered.
        /// </summary>
        public FontProgramsControllerBase FontProgramsController { get; set; }

        /// <summary>
        /// The messages rendering raised since the last ClearRuntimeMessages.
        /// </summary>
        public IEnumerable<PdfRuntimeMessage> RuntimeMessages
        {
            get { return _runtimeMessages; }
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Writes the document to its file.
        /// </summary>
        public void SaveChanges()
        {
            Pack();
        }

        /// <summary>
        /// Writes the document to its file, with only the objects still in use.
        /// </summary>
        public void Pack()
        {
            var buffer = new MemoryStream();
            _document.Save(buffer, false);
            File.WriteAllBytes(_fileName, buffer.ToArray());
            // PDFsharp forbids any use of a saved document, so the document goes on from the written file.
            Unload();
            Load(buffer.ToArray());
        }

        /// <summary>
        /// Writes the document to its file as the given version, encrypted as given.
        /// </summary>
        public void Pack(PdfFormat format, EncryptionSystem encryptionSystem)
        {
            _document.Version = (int)format;
            encryptionSystem.ApplyTo(_document);
            _password = encryptionSystem.OwnerPassword;
            Pack();
        }

        /// <summary>
        /// Writes the document to a stream.
        /// </summary>
        public void Save(Stream stream)
        {
            _document.Save(stream, false);
        }

        /// <summary>
        /// Removes the logical structure tree (tagged PDF).
        /// </summary>
        public void RemoveStructureTree()
        {
            _document.Internals.Catalog.Elements.Remove("/StructTreeRoot");
        }

        /// <summary>
        /// All fonts the pages draw text with.
        /// </summary>
        public PdfFont[] GetFonts()
        {
            return TextSource.GetPages().SelectMany(p => p.Letters).Select(l => GetFont(l.FontName)).Distinct().ToArray();
        }

        /// <summary>
        /// Frees what was read for text extraction and drawing.
        /// </summary>
        public void ClearCache()
        {
            _textSource?.Dispose();
            _textSource = null;
        }

        /// <summary>
        /// Forgets the runtime messages collected so far.
        /// </summary>
        public void ClearRuntimeMessages()
        {
            _runtimeMessages.Clear();
        }

        /// <summary>
        /// Closes the document.
        /// </summary>
        public void Dispose()
        {
            Unload();
        }

        #endregion

        #region Internal Functions

        /// <summary>
        /// The document as PdfPig reads it (text, glyphs, fonts, images).
        /// </summary>
        internal UglyToad.PdfPig.PdfDocument TextSource
        {
            get
            {
                return _textSource ?? (_textSource = UglyToad.PdfPig.PdfDocument.Open(_source,
                    new UglyToad.PdfPig.ParsingOptions { Password = _password ?? string.Empty }));
            }
        }

        /// <summary>
        /// The file as read or last written.
        /// </summary>
        internal byte[] Source
        {
            get { return _source; }
        }

        internal void AddRuntimeMessage(PdfRuntimeMessage message)
        {
            _runtimeMessages.Add(message);
        }

        internal PdfFont GetFont(string name)
        {
            PdfFont font;
            if (!_fonts.TryGetValue(name, out font))
                _fonts.Add(name, font = new PdfFont(name));
            return font;
        }

        /// <summary>
        /// A page of this document in the form PDFsharp imports into another document.
        /// </summary>
        internal PdfSharp.Pdf.PdfPage GetImportPage(int index)
        {
            if (_source == null)
                return _document.Pages[index];
            return (_importSource ?? (_importSource = PdfReader.Open(new MemoryStream(_source), _password, PdfDocumentOpenMode.Import))).Pages[index];
        }

        /// <summary>
        /// A page of this document as a form to draw on another page.
        /// </summary>
        internal XPdfForm GetForm(int index)
        {
            if (_form == null)
                _form = XPdfForm.FromStream(new MemoryStream(_source));
            _form.PageIndex = index;
            return _form;
        }

        #endregion

        #region Private Functions

        private void Load(byte[] source)
        {
            _source = source;
            _document = PdfReader.Open(new MemoryStream(source), _password, PdfDocumentOpenMode.Modify);
            _pages = null;
        }

        private void Unload()
        {
            ClearCache();
            _form?.Dispose();
            _form = null;
            _importSource?.Dispose();
            _importSource = null;
            _document?.Dispose();
        }

        #endregion
    }

    /// <summary>
    /// Opens documents and finds the page an image was rendered from.
    /// </summary>
    public static class PdfDocumentController
    {
        /// <summary>
        /// Opens the document of a stream; the stream keeps its position.
        /// </summary>
        public static PdfDocument OpenDocument(Stream stream)
        {
            return new PdfDocument(stream);
        }

        /// <summary>
        /// The PDF page an image was rendered from, or null when the image does not come from a PDF.
        /// </summary>
        public static PdfPage GetPageAssociatedWithImage(VintasoftImage image)
        {
            return image.SourcePdfFile == null ? null : new PdfDocument(image.SourcePdfFile, FileMode.Open, FileAccess.Read, PdfFormat.Pdf_16).Pages[image.SourcePageIndex];
        }
    }
}
