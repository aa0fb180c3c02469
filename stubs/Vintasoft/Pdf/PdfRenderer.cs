// Part of the stand-in for the Vintasoft Imaging SDK (not served): renders PDF pages to PNG files with poppler's
// pdftoppm (Debian poppler-utils) and collects what poppler reports about the file.
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Vintasoft.Imaging.Pdf
{
    /// <summary>
    /// Renders PDF pages with pdftoppm.
    /// </summary>
    internal static class PdfRenderer
    {
        /// <summary>
        /// Renders pages firstPage..lastPage (1-based) at a resolution and returns the PNG files in page order; the
        /// lines poppler wrote to stderr ("Syntax Warning: ...", "Syntax Error (pos): ...") go to messages.
        /// </summary>
        internal static List<string> RenderPages(byte[] pdf, float dpi, int firstPage, int lastPage, List<string> messages)
        {
            string directory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(directory);
            string input = Path.Combine(directory, "in.pdf");
            File.WriteAllBytes(input, pdf);
            var start = new ProcessStartInfo("pdftoppm", string.Format(CultureInfo.InvariantCulture,
                "-r {0} -f {1} -l {2} -png \"{3}\" \"{4}\"", dpi, firstPage, lastPage, input, Path.Combine(directory, "page")))
            {
                UseShellExecute = false,
                RedirectStandardError = true
            };
            using (var process = Process.Start(start))
            {
                string line;
                while ((line = process.StandardError.ReadLine()) != null)
                    messages.Add(line);
                process.WaitForExit();
            }
            File.Delete(input);
            // pdftoppm numbers the files page-N.png with N zero-padded to the width of the page count.
            return Directory.GetFiles(directory, "page-*.png").OrderBy(f => f.Length).ThenBy(f => f, System.StringComparer.Ordinal).ToList();
        }
    }
}
