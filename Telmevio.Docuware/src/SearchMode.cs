namespace Telmevio.Docuware
{
    /// <summary>
    /// How the criteria of a search are related to each other.
    /// </summary>
    public enum SearchMode
    {
        /// <summary>The server's default: every criterion must match (as <see cref="And"/>).</summary>
        Auto,

        /// <summary>Every criterion must match.</summary>
        And,

        /// <summary>At least one criterion must match.</summary>
        Or
    }
}
