namespace Telmevio.Docuware
{
    /// <summary>
    /// The kind of a file cabinet dialog.
    /// </summary>
    public enum DialogType
    {
        /// <summary>A search dialog.</summary>
        Search
    }
}
