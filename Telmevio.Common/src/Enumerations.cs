using System;

namespace Telmevio.Common
{
    #region enumerations

    /// <summary>
    /// How files that get the same name are numbered.
    /// </summary>
    public enum RenameOption
    {
        [EnumDescription("Increment by ignoring file extension")]
        Increment,

        [EnumDescription("Incrementation by whole filename")]
        IncrementWholeFilename
    }

    /// <summary>
    /// Which files <see cref="FileSystem.CopyTelmevioFiles"/> copies and how.
    /// </summary>
    [Flags]
    public enum TelmevioFileCopyOption
    {
        /// <summary>Overwrite files that already exist at the destination.</summary>
        CopyAndOverwrite = 1,

        /// <summary>The files are copied because they could not be converted.</summary>
        Unconvertible = 2,

        /// <summary>Only the files that are not selected for conversion (not convertible) are copied.</summary>
        NotSelected = 4
    }

    /// <summary>
    /// What happens to a conversion when some of its files are not convertible.
    /// </summary>
    public enum UnconvertibleOption
    {
        [EnumDescription("Ignore all files")]
        IgnoreAll,

        [EnumDescription("Store all files")]
        StoreAll,

        [EnumDescription("Ignore unconvertible files")]
        Ignore,

        [EnumDescription("Store unconvertible files")]
        Store
    }

    #endregion
}
