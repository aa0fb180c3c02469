// Part of the stand-in for the Vintasoft Imaging SDK (not served): runs the Debian tools that do the image work
// (imagemagick's convert, tesseract) on a page written to a temporary PNG file.
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;

namespace Vintasoft.Imaging
{
    /// <summary>
    /// Runs command-line tools.
    /// </summary>
    internal static class ExternalTool
    {
        /// <summary>imagemagick's convert (by full path: another convert may come first on PATH).</summary>
        internal const string Convert = "/usr/bin/convert";

        /// <summary>
        /// Runs a program and returns its standard output (UTF-8); throws when it fails.
        /// </summary>
        internal static string Run(string program, string arguments)
        {
            var start = new ProcessStartInfo(program, arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                StandardOutputEncoding = Encoding.UTF8
            };
            using (var process = Process.Start(start))
            {
                var error = process.StandardError.ReadToEndAsync();
                var output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                    throw new InvalidOperationException(program + " failed: " + error.Result);
                return output;
            }
        }

        /// <summary>
        /// Writes a bitmap to a new temporary PNG file with the given resolution.
        /// </summary>
        internal static string WritePng(Bitmap bitmap, Resolution resolution)
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png");
            using (var copy = new Bitmap(bitmap))
            {
                copy.SetResolution(resolution.Horizontal, resolution.Vertical);
                copy.Save(file, ImageFormat.Png);
            }
            return file;
        }

        /// <summary>
        /// Lets imagemagick's convert process the image with the given options and puts the result into the image.
        /// </summary>
        internal static void ConvertInPlace(VintasoftImage image, string options)
        {
            var input = WritePng(image.Bitmap, image.Resolution);
            var output = Path.ChangeExtension(input, ".out.png");
            try
            {
                Run(Convert, "\"" + input + "\" " + options + " \"" + output + "\"");
                image.SetBitmap(ImageLoader.ReadBitmap(File.ReadAllBytes(output)));
            }
            finally
            {
                File.Delete(input);
                File.Delete(output);
            }
        }
    }
}
