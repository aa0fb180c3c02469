namespace Telmevio.Configuration
{
    /// <summary>
    /// The kind of a configuration variable, which decides what its value holds.
    /// </summary>
    public enum SettingsType
    {
        /// <summary>Plain text, possibly with placeholders (the administration tool's name).</summary>
        Simple = 0,

        /// <summary>Plain text (the name the console evaluates); the same as <see cref="Simple"/>.</summary>
        Static = Simple,

        /// <summary>Plain text (the name placeholders are scanned under); the same as <see cref="Simple"/>.</summary>
        Text = Simple,

        /// <summary>A query whose first value is the variable's value; the value is a <see cref="SettingTypes.SqlType"/>.</summary>
        Sql = 1,

        /// <summary>Search criteria of a file cabinet; the value is a <see cref="SettingTypes.DocuwareSearchType"/>.</summary>
        DocuwareSearch = 2,

        /// <summary>Index values written back to a document; the value is a <see cref="SettingTypes.DocuwareMetadataUpdateType"/>.</summary>
        DocuwareMetadataUpdate = 3,

        /// <summary>A user-defined function (text).</summary>
        Udf = 4,

        /// <summary>Users of the Active Directory (text).</summary>
        ActiveDirectoryUsers = 5,

        /// <summary>Groups of the Active Directory (text).</summary>
        ActiveDirectoryGroups = 6,

        /// <summary>A note that documents the configuration (text).</summary>
        Documentation = 7
    }
}
