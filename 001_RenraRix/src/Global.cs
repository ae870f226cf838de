/*
 * Builds every path the program reads or writes from three user folders (roaming application data,
 * pictures and documents), each joined with the product name. Each getter recomputes its path on
 * every read. The settings, backups and phone log paths are built from AppdataDir, so setting it
 * moves them all at once; screenshots and exports do not follow it.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace RenraRix
{
    /// <summary>
    /// The program's folders and files. Everything lives under AppdataDir, which a run may point
    /// elsewhere before the first use.
    /// </summary>
    internal static class Global
    {
        /// <summary>
        /// Evaluated once, when the class is first used; a new value only affects paths read after
        /// it is set.
        /// </summary>
        public static string AppdataDir { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName);

        public static string SettingsFile => Path.Combine(AppdataDir, "Settings.ini");

        public static string BackupsFile => Path.Combine(AppdataDir, "Backups.xml");

        public static string ScreenshotDir => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), Application.ProductName);

        public static string BackupDir => Path.Combine(AppdataDir, "Backup");

        public static string ExportDir => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Application.ProductName);

        public static string XPhoneDataDir => Path.Combine(AppdataDir, "XPhone");

        public static string XPhoneLogFile1 => Path.Combine(XPhoneDataDir, "XPhoneMonitor.log");

        public static string XPhoneLogFile2 => Path.Combine(XPhoneDataDir, "XPhoneDevice.log");

        public static string XPhoneLogFile3 => Path.Combine(XPhoneDataDir, "XPhoneAndroid.log");

        public static string XPhoneLogFile4 => Path.Combine(XPhoneDataDir, "XPhoneiOS.log");
    }
}
