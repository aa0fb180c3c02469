using System.IO;

namespace Telmevio.Common
{
    /// <summary>
    /// A file that is processed, with the flag whether it can be converted.
    /// </summary>
    public class TelmevioFile
    {
        /// <summary>
        /// Full path of the file.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// True when the file can be converted (e.g. to PDF).
        /// </summary>
        public bool Convertible { get; set; }

        /// <summary>
        /// File information of <see cref="Path"/>.
        /// </summary>
        public FileInfo FileInfo
        {
            get { return new FileInfo(Path); }
        }

        public static implicit operator string(TelmevioFile file)
        {
            return file == null ? null : file.Path;
        }

        public static implicit operator TelmevioFile(string path)
        {
            return path == null ? null : new TelmevioFile { Path = path, Convertible = true };
        }

        public override string ToString()
        {
            return Path;
        }
    }
}
