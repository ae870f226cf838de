/*
 * Associates file extensions with this executable under HKEY_CURRENT_USER\Software\Classes, which
 * needs no machine-wide registry writes. Each extension key's default value names a class (product
 * name plus extension), and that class's shell\open\command runs the program with the opened file.
 * CheckExtension reports whether both keys already hold exactly these values; the Set methods
 * write them, overwriting whatever was there.
 */
using System.Windows.Forms;
using Microsoft.Win32;

namespace RenraRix.Util
{
    /// <summary>
    /// Opens app packages and backups with this program, through the current user's file classes.
    /// </summary>
    internal static class XAssociation
    {
        public static readonly string[] AppExtensions = { ".apk", ".ipa" };

        public const string BackupExtension = ".xbk";

        private static string Command
        {
            // Quoted so paths with spaces survive; the shell replaces %1 with the path of the file
            // being opened.
            get { return string.Format("\"{0}\" \"%1\"", Application.ExecutablePath); }
        }

        private static string ClassName(string extension)
        {
            return Application.ProductName + extension;
        }

        public static bool CheckExtension(string extension)
        {
            using (var key = Registry.CurrentUser.OpenSubKey(@"Software\Classes\" + ClassName(extension) + @"\shell\open\command"))
            using (var ext = Registry.CurrentUser.OpenSubKey(@"Software\Classes\" + extension))
            {
                // Both keys must exist and match exactly; if the executable moves, Command
                // changes, the check fails and the association must be set again.
                return key != null && ext != null && (string)key.GetValue(string.Empty) == Command && (string)ext.GetValue(string.Empty) == ClassName(extension);
            }
        }

        public static void SetExtension(string extension)
        {
            using (var ext = Registry.CurrentUser.CreateSubKey(@"Software\Classes\" + extension))
            {
                ext.SetValue(string.Empty, ClassName(extension));
            }
            using (var key = Registry.CurrentUser.CreateSubKey(@"Software\Classes\" + ClassName(extension) + @"\shell\open\command"))
            {
                key.SetValue(string.Empty, Command);
            }
        }

        public static bool CheckAppExtension()
        {
            foreach (var extension in AppExtensions)
            {
                if (!CheckExtension(extension))
                {
                    // Stops at the first extension that is not associated, so true means both .apk
                    // and .ipa are.
                    return false;
                }
            }
            return true;
        }

        public static void SetAppExtension()
        {
            foreach (var extension in AppExtensions)
            {
                SetExtension(extension);
            }
        }

        public static void SetBackupExtension()
        {
            SetExtension(BackupExtension);
        }
    }
}
