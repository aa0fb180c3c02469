using System;

namespace Telmevio.Imaging
{
    /// <summary>
    /// How a value read from a page (OCR or text layer) is compared with a match value. Flags combine.
    /// </summary>
    [Flags]
    public enum MatchRule
    {
        /// <summary>No rule; read as NotEmpty.</summary>
        None = 0,

        /// <summary>The value is blank.</summary>
        Empty = 1,

        /// <summary>The value is not blank.</summary>
        NotEmpty = 2,

        /// <summary>The value equals the match value.</summary>
        Exact = 4,

        /// <summary>The value contains the match value.</summary>
        Contains = 8,

        /// <summary>Runs of blanks are reduced before comparing.</summary>
        IgnoreWhitespaces = 16,

        /// <summary>Compare without case.</summary>
        IgnoreCase = 32,

        /// <summary>The value is filtered by the regular expression first.</summary>
        ApplyFilter = 64,

        /// <summary>A page matches when its value differs from the last matching one.</summary>
        ValueChanged = 128
    }

    /// <summary>
    /// Which pages of a merged PDF get the background.
    /// </summary>
    public enum PdfMergeMode
    {
        /// <summary>Only the first page; the others are blank.</summary>
        FirstPageOnly,

        /// <summary>All pages but the first.</summary>
        FollowingPagesOnly,

        /// <summary>Every page.</summary>
        AllPages,

        /// <summary>One background for the first page, another for the following pages.</summary>
        FollowingPagesDifferent
    }
}
