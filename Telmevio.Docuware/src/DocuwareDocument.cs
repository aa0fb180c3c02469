namespace Telmevio.Docuware
{
    /// <summary>
    /// A document found in a file cabinet.
    /// </summary>
    public class DocuwareDocument
    {
        /// <summary>
        /// Gets or sets the id of the document within its file cabinet.
        /// </summary>
        public int DocumentId { get; set; }

        /// <summary>
        /// Gets or sets the index values of the document.
        /// </summary>
        public MetadataCollection MetadataList { get; set; }
    }
}
