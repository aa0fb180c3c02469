namespace Telmevio.Docuware
{
    /// <summary>
    /// One index value of a document: the field's database name and its value.
    /// </summary>
    public class Metadata
    {
        #region Constructors

        /// <summary>
        /// Creates an index value for the given field.
        /// </summary>
        public Metadata(string fieldName, string fieldValue)
        {
            FieldName = fieldName;
            FieldValue = fieldValue;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the database name of the field.
        /// </summary>
        public string FieldName { get; private set; }

        /// <summary>
        /// Gets or sets the value of the field.
        /// </summary>
        public string FieldValue { get; set; }

        #endregion
    }
}
