/*
 * Tests file-system helpers on real files in unique temporary folders. They cover renaming a batch
 * to one base name, copying chosen files into a folder whose path holds placeholders, stripping
 * invalid filename characters, and creating and cleaning up temporary files. NewFile writes each
 * file's own name as its content, so the origin of a renamed file can be read back.
 */
using System.Collections.Generic;
using System;
using System.IO;
using System.Linq;
using Telmevio.Common;
using Xunit;

namespace Telmevio.Tests.Common
{
    public class FileSystemTests
    {
        private static string NewFolder()
        {
            return FileSystem.GetUniqueTemporaryDirectory(true);
        }

        private static TelmevioFile NewFile(string folder, string name, bool convertible = true)
        {
            var path = Path.Combine(folder, name);
            File.WriteAllText(path, name);
            return new TelmevioFile { Path = path, Convertible = convertible };
        }

        private static string[] Names(string folder)
        {
            // Ordinal ordering keeps the expected arrays stable, and uppercase sorts first, so
            // Doc.bin and Doc.pdf come before b.bin.
            return Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal).ToArray();
        }

        [Fact]
        public void NormalizeFiles_IncrementsPerExtension()
        {
            var folder = NewFolder();
            var files = new List<TelmevioFile> { NewFile(folder, "a.pdf"), NewFile(folder, "b.pdf"), NewFile(folder, "c.docx"), NewFile(folder, "d.docx") };

            // With Increment the counter restarts for each extension. The two pdf files become
            // Invoice and Invoice_1, and the two docx files do the same.
            FileSystem.NormalizeFiles(ref files, "Invoice", RenameOption.Increment);

            Assert.Equal(new[] { "Invoice.pdf", "Invoice_1.pdf", "Invoice.docx", "Invoice_1.docx" }, files.ConvertAll(f => Path.GetFileName(f.Path)));
            Assert.Equal("b.pdf", File.ReadAllText(files[1].Path));
            Assert.False(File.Exists(Path.Combine(folder, "a.pdf")));
        }

        [Fact]
        public void NormalizeFiles_IncrementsOverWholeFilename()
        {
            var folder = NewFolder();
            var files = new List<TelmevioFile> { NewFile(folder, "a.pdf"), NewFile(folder, "Invoice.pdf"), NewFile(folder, "c.docx") };

            // With IncrementWholeFilename one counter spans all extensions, so the docx gets _2.
            // The content checks show that a.pdf takes Invoice.pdf and the file already named
            // Invoice.pdf moves to Invoice_1.pdf.
            FileSystem.NormalizeFiles(ref files, "Invoice", RenameOption.IncrementWholeFilename);

            Assert.Equal(new[] { "Invoice.pdf", "Invoice_1.pdf", "Invoice_2.docx" }, files.ConvertAll(f => Path.GetFileName(f.Path)));
            Assert.Equal("a.pdf", File.ReadAllText(files[0].Path));
            Assert.Equal("Invoice.pdf", File.ReadAllText(files[1].Path));
        }

        [Fact]
        public void CopyTelmevioFiles_FillsPlaceholdersAndSelectsUnconvertible()
        {
            var folder = NewFolder();
            var files = new List<TelmevioFile> { NewFile(folder, "a.pdf"), NewFile(folder, "b.bin", false) };
            FileSystem.DirectoryParserCustomVariables.Clear();
            FileSystem.DirectoryParserCustomVariables.Add("ConfigurationName", "Inv/oices");
            var destination = Path.Combine(folder, "out", "{ConfigurationName}");

            // Only the unconvertible b.bin is copied. The slash in the variable's value becomes an
            // underscore in the folder name. Copying a second time yields b_1.bin instead of
            // overwriting.
            FileSystem.CopyTelmevioFiles(files, destination, TelmevioFileCopyOption.Unconvertible | TelmevioFileCopyOption.NotSelected, "");
            FileSystem.CopyTelmevioFiles(files, destination, TelmevioFileCopyOption.Unconvertible | TelmevioFileCopyOption.NotSelected, "");

            var target = Path.Combine(folder, "out", "Inv_oices");
            Assert.Equal(new[] { "b.bin", "b_1.bin" }, Names(target));

            // Given a new name, CopyAndOverwrite copies both files as Doc and leaves the earlier
            // copies in place beside them.
            FileSystem.CopyTelmevioFiles(files, destination, TelmevioFileCopyOption.CopyAndOverwrite, "Doc");
            Assert.Equal(new[] { "Doc.bin", "Doc.pdf", "b.bin", "b_1.bin" }, Names(target));
        }

        [Fact]
        public void RemoveInvalidChars_UsesReplacement()
        {
            // With no replacement argument each invalid character becomes an underscore; an empty
            // replacement deletes them.
            Assert.Equal("a_b_c_d", FileSystem.RemoveInvalidChars("a:b/c?d"));
            Assert.Equal("abcd", FileSystem.RemoveInvalidChars("a:b\\c*d", ""));
        }

        [Fact]
        public void TemporaryFiles_AreCreatedAndCleanedUp()
        {
            // The extension is accepted with or without a leading dot, and the dot is never
            // doubled.
            var withDot = FileSystem.GetTemporaryFile(".tif");
            var withoutDot = FileSystem.GetTemporaryFile("pdf");

            Assert.True(File.Exists(withDot));
            Assert.EndsWith(".tif", withDot);
            Assert.False(withDot.EndsWith("..tif"));
            Assert.EndsWith(".pdf", withoutDot);

            // Cleanup deletes the temporary files but leaves the temporary directory itself in
            // place.
            FileSystem.CleanupAllTemporaryLocations();

            Assert.False(File.Exists(withDot));
            Assert.True(Directory.Exists(FileSystem.GetTemporaryDirectory()));
        }
    }
}
