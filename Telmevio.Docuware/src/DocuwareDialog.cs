using System;

namespace Telmevio.Docuware
{
    /// <summary>
    /// A dialog of a file cabinet.
    /// </summary>
    public class DocuwareDialog
    {
        /// <summary>
        /// Gets or sets the id of the dialog (empty for searching without a dialog).
        /// </summary>
        public Guid Guid { get; set; }

        /// <summary>
        /// Gets or sets the display name of the dialog.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the id of the file cabinet the dialog belongs to.
        /// </summary>
        public Guid AssociatedFileCabinetGuid { get; set; }
    }
}
