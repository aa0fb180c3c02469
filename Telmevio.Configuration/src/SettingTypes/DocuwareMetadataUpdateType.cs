using Telmevio.Docuware;

namespace Telmevio.Configuration.SettingTypes
{
    /// <summary>
    /// The value of a <see cref="SettingsType.DocuwareMetadataUpdate"/> variable: the index values written back
    /// to a document, possibly with placeholders.
    /// </summary>
    public class DocuwareMetadataUpdateType
    {
        /// <summary>
        /// Gets or sets the values per field.
        /// </summary>
        public MetadataCollection MetadataCollection { get; set; }
    }
}
