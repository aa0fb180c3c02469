using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Telmevio.Common
{
    /// <summary>
    /// File and folder helpers: the application data folder, temporary locations under one root, file naming
    /// and copying.
    /// </summary>
    public static class FileSystem
    {
        private static readonly char[] _invalidChars = Path.GetInvalidFileNameChars().Union("\\/:*?\"<>|").ToArray();

        /// <summary>
        /// Values for the {Name} placeholders of <see cref="ParseDirectoryName"/>.
        /// </summary>
        public static Dictionary<string, string> DirectoryParserCustomVariables { get; } = new Dictionary<string, string>();

        #region folders

        /// <summary>
        /// The product folder under the user's application data; created when missing.
        /// </summary>
        public static string GetAppDataDirectory()
        {
            var directory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Telmevio", "DocuRouter");
            Directory.CreateDirectory(directory);
            return directory;
        }

        /// <summary>
        /// The root of all temporary locations; created when missing.
        /// </summary>
        public static string GetTemporaryDirectory()
        {
            var directory = Path.Combine(Path.GetTempPath(), "Telmevio");
            Directory.CreateDirectory(directory);
            return directory;
        }

        /// <summary>
        /// A new, unused folder name under the temporary root.
        /// </summary>
        public static string GetUniqueTemporaryDirectory(bool create)
        {
            var directory = Path.Combine(GetTemporaryDirectory(), Guid.NewGuid().ToString("N"));
            if (create) Directory.CreateDirectory(directory);
            return directory;
        }

        /// <summary>
        /// Creates an empty file with a unique name under the temporary root. The extension may be given
        /// with or without the dot.
        /// </summary>
        public static string GetTemporaryFile(string extension)
        {
            extension = (extension ?? string.Empty).TrimStart('.');
            var file = Path.Combine(GetTemporaryDirectory(), Guid.NewGuid().ToString("N") + (extension.Length > 0 ? "." + extension : string.Empty));
            File.Create(file).Dispose();
            return file;
        }

        /// <summary>
        /// Deletes the files of a folder, with its subfolders when <paramref name="recursive"/> is set, and the
        /// folder itself when <paramref name="deleteDirectory"/> is set.
        /// </summary>
        public static void CleanTemporaryDirectory(string directory, bool recursive, bool deleteDirectory)
        {
            if (!Directory.Exists(directory)) return;

            foreach (var file in Directory.GetFiles(directory))
                File.Delete(file);

            if (recursive)
                foreach (var subDirectory in Directory.GetDirectories(directory))
                    Directory.Delete(subDirectory, true);

            if (deleteDirectory)
                Directory.Delete(directory, recursive);
        }

        /// <summary>
        /// Empties the temporary root.
        /// </summary>
        public static void CleanupAllTemporaryLocations()
        {
            CleanTemporaryDirectory(GetTemporaryDirectory(), true, false);
        }

        /// <summary>
        /// Replaces the {Name} placeholders of a path with the values of <see cref="DirectoryParserCustomVariables"/>.
        /// </summary>
        public static string ParseDirectoryName(string directory)
        {
            if (directory == null) return null;
            foreach (var variable in DirectoryParserCustomVariables)
                directory = directory.Replace("{" + variable.Key + "}", RemoveInvalidChars(variable.Value ?? string.Empty));
            return directory;
        }

        #endregion

        #region files

        /// <summary>
        /// Replaces the characters that are not allowed in a file name.
        /// </summary>
        public static string RemoveInvalidChars(string name, string replacement = "_")
        {
            if (name == null) return null;
            return string.Join(replacement, name.Split(_invalidChars));
        }

        /// <summary>
        /// Renames the files in their folders after the name pattern (the extension stays); files that would get
        /// the same name are numbered Name_1, Name_2, ... as the option says. An empty pattern keeps the names.
        /// </summary>
        public static void NormalizeFiles(ref List<TelmevioFile> files, string namePattern, RenameOption option)
        {
            if (string.IsNullOrWhiteSpace(namePattern)) return;

            // The files are moved aside first, so that no file of the list is overwritten by another one's new name.
            var aside = files.ConvertAll(file =>
            {
                var path = file.Path + "." + Guid.NewGuid().ToString("N");
                File.Move(file.Path, path);
                return path;
            });

            var counters = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            var result = new List<TelmevioFile>(files.Count);
            for (var i = 0; i < files.Count; i++)
            {
                var extension = Path.GetExtension(files[i].Path);
                var target = Path.Combine(Path.GetDirectoryName(files[i].Path), GetIncrementedName(namePattern, extension, option, counters));
                if (File.Exists(target)) File.Delete(target);
                File.Move(aside[i], target);
                result.Add(new TelmevioFile { Path = target, Convertible = files[i].Convertible });
            }
            files = result;
        }

        /// <summary>
        /// Copies files into a folder (its {Name} placeholders filled, created when missing), named after the
        /// pattern when one is given. Only the files that are not convertible are copied with
        /// <see cref="TelmevioFileCopyOption.NotSelected"/>; existing files are overwritten with
        /// <see cref="TelmevioFileCopyOption.CopyAndOverwrite"/> and kept otherwise, the copy then being numbered.
        /// </summary>
        public static void CopyTelmevioFiles(List<TelmevioFile> files, string destination, TelmevioFileCopyOption option, string filePattern)
        {
            destination = ParseDirectoryName(destination);
            Directory.CreateDirectory(destination);

            var counters = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            foreach (var file in files)
            {
                if (option.HasFlag(TelmevioFileCopyOption.NotSelected) && file.Convertible) continue;

                var extension = Path.GetExtension(file.Path);
                var name = string.IsNullOrWhiteSpace(filePattern) ? Path.GetFileNameWithoutExtension(file.Path) : filePattern;
                var target = Path.Combine(destination, GetIncrementedName(name, extension, RenameOption.Increment, counters));
                if (!option.HasFlag(TelmevioFileCopyOption.CopyAndOverwrite))
                    while (File.Exists(target))
                        target = Path.Combine(destination, GetIncrementedName(name, extension, RenameOption.Increment, counters));

                File.Copy(file.Path, target, true);
            }
        }

        private static string GetIncrementedName(string name, string extension, RenameOption option, Dictionary<string, int> counters)
        {
            var key = option == RenameOption.Increment ? extension : string.Empty;
            int counter;
            counters.TryGetValue(key, out counter);
            counters[key] = counter + 1;
            return (counter == 0 ? name : name + "_" + counter) + extension;
        }

        #endregion
    }
}
