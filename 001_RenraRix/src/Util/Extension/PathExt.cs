/*
 * Path helpers for Windows shell use: quoting for Explorer, folder containment, opening Explorer
 * with items selected, non-colliding file names, sanitizing path text, unused temp names and
 * relative paths. The GetValidPath overloads chain from full path, to directory plus name, to
 * directory plus name plus extension, each passing its parts through GetValidPathname, which uses
 * RelativeTo to split off a drive root before cleaning each segment. Sanitizing failures are
 * logged and answered with a best-effort path instead of an exception.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.NativeMethod;
using Zenvitor.Infrastructure.Utility;
using LogHelper = Zenvitor.Infrastructure.Utility.Log;

namespace RenraRix.Util.Extension
{
    public static class PathExt
    {
        public static string ToExplorerParameter(this string str, bool select = false)
        {
            // If the path contains a command shell metacharacter (&), a quotation mark, or a space
            // enclose the whole path in quotation marks (")
            return string.Format("{2}{0}{1}{0}", '\"', str, select ? "/select," : string.Empty);
        }

        /// <summary>
        /// Whether the path, made full, lies inside the folder.
        /// </summary>
        public static bool IsInFolder(this string path, string folder)
        {
            // The folder is not made full and gets exactly one trailing separator, so "C:\ab\x" is
            // not inside "C:\a" and "C:\a" is not inside itself.
            return Path.GetFullPath(path).StartsWith(folder.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
        }

        public static void OpenFolderAndSelectFiles(this string folderOrFile, params string[] filesToSelect)
        {
            if (!Directory.Exists(folderOrFile) && !File.Exists(folderOrFile))
                return;

            // Shell item ID lists are created before the try so the finally block can release each
            // one with FreeCoTaskMem; files that do not exist are left out of the selection.
            var dir = NativeMethods.ILCreateFromPath(folderOrFile);
            var pidls = filesToSelect.Where(File.Exists).Select(NativeMethods.ILCreateFromPath).ToArray();
            try
            {
                if (Directory.Exists(folderOrFile))
                {
                    if (pidls.Length == 0)
                    {
                        NativeMethods.SHOpenFolderAndSelectItems(dir, 1, new[] {IntPtr.Zero},
                            NativeMethods.OpenFolderAndSelectItems.Default);
                    }
                    else
                    {
                        NativeMethods.SHOpenFolderAndSelectItems(dir, (uint) pidls.Length, pidls,
                            NativeMethods.OpenFolderAndSelectItems.Default);
                    }
                }
                else if (File.Exists(folderOrFile))
                {
                    // For a file, a count of zero makes the shell open the file's parent folder
                    // and select the file.
                    NativeMethods.SHOpenFolderAndSelectItems(dir, 0, null, NativeMethods.OpenFolderAndSelectItems.Default);
                }
            }
            catch
            {
            }
            finally
            {
                Marshal.FreeCoTaskMem(dir);
                pidls.ForEach(Marshal.FreeCoTaskMem);
            }
        }
        public static string GetValidPath(this string path, string[] existsPaths = null)
        {
            path = path.GetValidPathname();
            return Path.GetDirectoryName(path).GetValidPath(Path.GetFileName(path), existsPaths);
        }

        public static string GetValidPath(this string dir, string name, string[] existsPaths = null)
        {
            name = name.GetValidPathname();

            // Extension.GetValidFilename will remove the ext from name or add a unexpected trailing space
            return dir.GetValidPath(Path.GetFileNameWithoutExtension(name), Path.GetExtension(name), existsPaths);
        }

        public static string GetValidPath(this string dir, string name, string ext, string[] existsPaths = null)
        {
            try
            {
                dir = dir.GetValidPathname();
                name = name.GetValidPathname();
                ext = ext.GetValidPathname();

                if (!string.IsNullOrEmpty(ext))
                {
                    ext = ext.Trim();
                    if (!ext.StartsWith("."))
                    {
                        ext = "." + ext;
                    }
                }

                // A name already ending in the extension, compared ignoring case, loses it, so
                // "Report.TXT" with ".txt" does not become "Report.TXT.txt".
                if (Path.HasExtension(name) && string.Equals(Path.GetExtension(name), ext, StringComparison.OrdinalIgnoreCase))
                {
                    name = Path.GetFileNameWithoutExtension(name);
                }

                var path = Path.Combine(dir, $"{name}{ext}");
                var i = 0;
                // Candidates run name.ext, then name (1).ext, name (2).ext and so on; one is taken
                // when no file has that path and existsPaths does not contain it by exact string.
                // Example: with report.txt on disk and "report (1).txt" listed, the result is
                // report (2).txt.
                while ((i++) < int.MaxValue)
                {
                    if (!File.Exists(path) && (existsPaths == null || !existsPaths.Contains(path)))
                        break;
                    path = Path.Combine(dir, $"{name} ({i}){ext}");
                }

                return path;
            }
            catch (Exception ex)
            {
                LogHelper.W(ex);

                return Path.Combine(dir, $"{name}{ext}");
            }
        }

        public static string GetValidPathname(this string str)
        {
            try
            {
                str = str?.Trim();
                if (string.IsNullOrEmpty(str))
                    return str ?? string.Empty;

                str = str.Replace('/', Path.DirectorySeparatorChar);
                // The text before the first ':' is kept as a drive root only when a separator
                // follows it; otherwise the whole text is treated as relative, so a ':' inside a
                // name becomes '_'.
                var root = str.Split(Path.VolumeSeparatorChar)[0] + Path.VolumeSeparatorChar;
                if (!str.StartsWith(root + Path.DirectorySeparatorChar))
                {
                    root = string.Empty;
                }

                // Example: "C:/dir/a?b.txt" has root "C:", RelativeTo leaves "dir\a?b.txt",
                // invalid characters in each segment become '_', and the result is
                // "C:\dir\a_b.txt".
                var path = str.RelativeTo(root, @"\");
                root = string.IsNullOrEmpty(root) ? string.Empty : root;
                path = string.IsNullOrEmpty(path)
                    ? string.Empty
                    : string.Join(new string(Path.DirectorySeparatorChar, 1),
                        path.Split(Path.DirectorySeparatorChar)
                            .Select(s => string.Join("_", s.Split(Path.GetInvalidFileNameChars()))).ToArray());

                return !string.IsNullOrEmpty(root) ? root + Path.DirectorySeparatorChar + path : path;
            }
            catch (Exception ex)
            {
                LogHelper.W(ex);
                // On failure the trimmed input is returned uncleaned.
                return str;
            }
        }

        public static string GetTempFilePath()
        {
            return GetTempFilePath(null);
        }

        public static string GetTempFilePath(this string ext)
        {
            string path;

            // Names are "tmp", a 32-digit hex GUID and the extension, which is ".tmp" when none is
            // given and gets a dot added when it lacks one; the loop retries while a file or
            // directory already holds the name.
            do
                path =
                    Path.Combine(Path.GetTempPath(),
                        $"tmp{Guid.NewGuid():N}{(string.IsNullOrEmpty(ext) ? ".tmp" : ext.StartsWith(".") ? ext : "." + ext)}");
            while (File.Exists(path) || Directory.Exists(path));

            return path;
        }

        /// <summary>
        /// Segments are matched case-insensitively by position up to the first that differs;
        /// matched ones are dropped, and each leftover destination segment becomes "..". Example:
        /// "C:\a\b\c" to "C:\a\x" gives "..\b\c".
        /// </summary>
        public static string RelativeTo(this string strSrc, string strDest, string separator = @"\")
        {
            // An empty destination leaves the source unchanged, which is how GetValidPathname
            // handles paths with no root.
            if (string.IsNullOrEmpty(strDest))
                return strSrc ?? string.Empty;
            // Input is split on both slash kinds, ignoring empty segments; the separator argument
            // only joins the output.
            var a1 = strSrc.Split(@"\/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            var a2 = strDest.Split(@"\/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            for (var i = 0; i < Math.Min(a1.Length, a2.Length); i++)
            {
                if (!string.Equals(a1[i], a2[i], StringComparison.OrdinalIgnoreCase))
                {
                    break;
                }
                a1[i] = a2[i] = null;
            }

            // Joining treats the nulled, matched segments as empty, and splitting again with
            // RemoveEmptyEntries removes them.
            a1 = string.Join(@"\", a1).Split(@"\".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            a2 = string.Join(@"\", a2).Split(@"\".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            return string.Join(separator, Enumerable.Repeat("..", a2.Length).Concat(a1).ToArray());
        }
    }
}
