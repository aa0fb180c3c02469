using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Telmevio.Docuware
{
    /// <summary>
    /// The index values of a document, or the criteria of a search, in a file cabinet.
    /// Field names are compared without regard to case.
    /// </summary>
    public class MetadataCollection : IEnumerable<Metadata>
    {
        #region Private Members

        private readonly List<Metadata> _items = new List<Metadata>();

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the file cabinet the values belong to.
        /// </summary>
        public Guid FileCabinetGuid { get; set; }

        /// <summary>
        /// Gets the value of the named field, or null when the collection has no such field.
        /// </summary>
        public Metadata this[string fieldName]
        {
            get { return _items.FirstOrDefault(m => string.Equals(m.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Tells whether the collection holds a value for the named field.
        /// </summary>
        public bool Contains(string fieldName)
        {
            return this[fieldName] != null;
        }

        /// <summary>
        /// Sets the value of the named field; a missing field is added only when <paramref name="addIfMissing"/> is true.
        /// </summary>
        public void SetValue(string fieldName, string value, bool addIfMissing)
        {
            var item = this[fieldName];
            if (item != null)
                item.FieldValue = value;
            else if (addIfMissing)
                _items.Add(new Metadata(fieldName, value));
        }

        /// <summary>
        /// Enumerates the values in the order they were added.
        /// </summary>
        public IEnumerator<Metadata> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion
    }
}
