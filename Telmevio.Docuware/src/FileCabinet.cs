using System;

namespace Telmevio.Docuware
{
    /// <summary>
    /// A file cabinet of the document server.
    /// </summary>
    public class FileCabinet
    {
        /// <summary>
        /// Gets or sets the id of the file cabinet.
        /// </summary>
        public Guid Guid { get; set; }

        /// <summary>
        /// Gets or sets the name of the file cabinet.
        /// </summary>
        public string Name { get; set; }
    }
}
