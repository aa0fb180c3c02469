namespace Telmevio.Configuration
{
    /// <summary>
    /// A placeholder an editor offers for insertion, grouped by category.
    /// </summary>
    public class Placeholder
    {
        /// <summary>
        /// Gets or sets the group the placeholder is listed under.
        /// </summary>
        public string Category { get; set; }

        /// <summary>
        /// Gets or sets the name that is inserted as {Name}.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets a value shown with the placeholder.
        /// </summary>
        public string Value { get; set; }
    }
}
