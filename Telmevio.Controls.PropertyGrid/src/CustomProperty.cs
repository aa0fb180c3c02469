using System.Drawing.Design;

namespace Telmevio.Controls.Telmevio.Controls
{
    /// <summary>
    /// One row of a <see cref="PropertyGridEx"/>: a named value shown under a category, edited in place.
    /// </summary>
    public class CustomProperty
    {
        #region ctor

        /// <summary>
        /// Creates an empty, editable and visible row.
        /// </summary>
        public CustomProperty()
        {
            Visible = true;
        }

        /// <summary>
        /// Creates a row with all its display settings.
        /// </summary>
        public CustomProperty(string name, object value, bool isReadOnly, string category, string description, bool visible)
        {
            Name = name;
            Value = value;
            IsReadOnly = isReadOnly;
            Category = category;
            Description = description;
            Visible = visible;
        }

        #endregion ctor

        #region properties

        /// <summary>
        /// The row label.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The value shown and edited; its type decides the grid's converter.
        /// </summary>
        public object Value { get; set; }

        /// <summary>
        /// Whether the grid refuses edits of this row.
        /// </summary>
        public bool IsReadOnly { get; set; }

        /// <summary>
        /// The category row the property is listed under.
        /// </summary>
        public string Category { get; set; }

        /// <summary>
        /// The text shown in the description pane when the row is selected.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Whether the row is listed at all; hidden rows keep their value.
        /// </summary>
        public bool Visible { get; set; }

        /// <summary>
        /// Free data of the caller.
        /// </summary>
        public object Tag { get; set; }

        /// <summary>
        /// The editor the grid opens for this row instead of the one of the value's type.
        /// </summary>
        public UITypeEditor CustomEditor { get; set; }

        /// <summary>
        /// Whether the grid re-reads every row after this one changed.
        /// </summary>
        internal bool RefreshAll { get; set; }

        #endregion properties
    }
}
