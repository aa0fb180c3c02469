using Telmevio.Docuware;

namespace Telmevio.Configuration.SettingTypes
{
    /// <summary>
    /// The value of a <see cref="SettingsType.DocuwareSearch"/> variable: search criteria (the file cabinet
    /// in their FileCabinetGuid) and how they are related.
    /// </summary>
    public class DocuwareSearchType
    {
        /// <summary>
        /// Gets or sets the criteria: a value per field, possibly with placeholders.
        /// </summary>
        public MetadataCollection SearchCriteria { get; set; }

        /// <summary>
        /// Gets or sets how the criteria are related.
        /// </summary>
        public SearchMode SearchMode { get; set; }
    }
}
