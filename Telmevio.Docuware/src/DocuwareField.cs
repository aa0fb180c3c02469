using System;

namespace Telmevio.Docuware
{
    /// <summary>
    /// A field of a dialog. Sorts by display name, then by database name.
    /// </summary>
    public class DocuwareField : IComparable<DocuwareField>
    {
        /// <summary>
        /// Gets or sets the database name of the field (the name index values are kept under).
        /// </summary>
        public string DatabaseName { get; set; }

        /// <summary>
        /// Gets or sets the name the dialog shows for the field.
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Compares by display name, then by database name, without regard to case.
        /// </summary>
        public int CompareTo(DocuwareField other)
        {
            if (other == null)
                return 1;
            var result = string.Compare(DisplayName, other.DisplayName, StringComparison.CurrentCultureIgnoreCase);
            return result != 0 ? result : string.Compare(DatabaseName, other.DatabaseName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
