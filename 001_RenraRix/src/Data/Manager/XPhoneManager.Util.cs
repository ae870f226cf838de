/*
 * Carries out requests on this computer rather than the device, each passed to PostLocal with a
 * lambda that turns the request value into an answer. Work that touches the clipboard, the tips
 * panel or a dialog runs inside OnForm, and dialogs are owned by _formMain. The last three methods
 * are not posted but return their string at once. Licence requests copy License.IsRegistered into
 * ZenvitorUpdater after each change.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using LorviVio;
using Newtonsoft.Json.Linq;
using QRCoder;
using RenraRix.Data.ConfigFile;
using RenraRix.Data.Interface;
using RenraRix.Util.Extension;
using RenraRix.Util.NativeMethod;
using XLicenseLib;
using Zenvitor.CommUtilities;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix.Data.Manager
{
    /// <summary>
    /// The commands done on this computer: clipboard, tips, dialogs, settings, backups, logs, QR
    /// code, wallpaper, modules and the licence.
    /// </summary>
    internal partial class XPhoneManager
    {
        private void PostResponseUtilClipboardSet(JToken joValue)
        {
            PostLocal("UtilClipboardSet", joValue, v => OnForm(() =>
            {
                // A missing Text becomes an empty string, and Clipboard.SetText throws
                // ArgumentNullException for empty text.
                Clipboard.SetText(Convert.ToString(v["Text"]));
                return true;
            }));
        }

        private void PostResponseUtilShowTips(JToken joValue)
        {
            PostLocal("UtilShowTips", joValue, v => OnForm(() =>
            {
                _formMain.TipsPanel.ShowTips(Convert.ToString(v["Text"]));
                return true;
            }));
        }

        private void PostResponseUtilGetDialogDirectory(JToken joValue)
        {
            PostLocal("UtilGetDialogDirectory", joValue, v => OnForm(() =>
            {
                using (var dialog = new FolderBrowserDialog { SelectedPath = Convert.ToString(v["Path"]) })
                {
                    // Cancelling gives an empty string; Path only preselects the starting folder.
                    return dialog.ShowDialog(_formMain) == DialogResult.OK ? dialog.SelectedPath : string.Empty;
                }
            }));
        }

        /// <summary>
        /// The backups of the list with their sizes in bytes.
        /// </summary>
        private void PostResponseUtilGetBackupDirectoryInfo(JToken joValue)
        {
            PostLocal("UtilGetBackupDirectoryInfo", joValue, v =>
            {
                var backups = new XBackups();
                backups.Load();
                // Length throws FileNotFoundException if a listed backup no longer exists.
                return new
                {
                    Directory = Program.AppSettings.BackupDir,
                    Backups = backups.PathList.Select(p => new { Path = p, Size = new System.IO.FileInfo(p).Length, Time = File.GetLastWriteTime(p) }).ToArray()
                };
            });
        }

        /// <summary>
        /// The log files that exist, zipped into the file Path under a free name.
        /// </summary>
        private void PostResponseUtilSaveLogAs(JToken joValue)
        {
            PostLocal("UtilSaveLogAs", joValue, v =>
            {
                // GetValidPath may change the chosen name, which is why the answer is the path
                // actually written.
                string file = Convert.ToString(v["Path"]).GetValidPath();
                // Missing logs are skipped; with none found, an empty zip is still created.
                var logs = new[] { Log.LogFile, Config.CommUtilitiesLogFile, Global.XPhoneLogFile1, Global.XPhoneLogFile2, Global.XPhoneLogFile3, Global.XPhoneLogFile4 }.Where(File.Exists);
                using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
                {
                    foreach (var log in logs)
                    {
                        zip.CreateEntryFromFile(log, Path.GetFileName(log));
                    }
                }
                return file;
            });
        }

        /// <summary>
        /// A PNG QR code of Text, as a data URI.
        /// </summary>
        private void PostResponseUtilCreateWifiScanQRCode(JToken joValue)
        {
            PostLocal("UtilCreateWifiScanQRCode", joValue, v =>
            {
                using (var generator = new QRCodeGenerator())
                using (var data = generator.CreateQrCode(Convert.ToString(v["Text"]), QRCodeGenerator.ECCLevel.Q))
                {
                    // ECC level Q lets about a quarter of the code be damaged and still read;
                    // GetGraphic(8) draws each module 8 pixels wide.
                    return "data:image/png;base64," + Convert.ToBase64String(new PngByteQRCode(data).GetGraphic(8));
                }
            });
        }

        /// <summary>
        /// The desktop wallpaper (a Windows call).
        /// </summary>
        private void PostResponseUtilSetWallpaper(JToken joValue)
        {
            // The flags value 3 writes the setting to the user profile and broadcasts the change;
            // the answer is the native call's result.
            PostLocal("UtilSetWallpaper", joValue, v => NativeMethods.SystemParametersInfo(NativeMethods.SPI_SETDESKWALLPAPER, 0, Convert.ToString(v["Path"]), 3));
        }

        /// <summary>
        /// Starts the module program Directory\File of the program's folder with its Arguments
        /// (URL-escaped) when Execute is set; the answer is the program's path.
        /// </summary>
        private void PostResponseUtilUpdateModule(JToken joValue)
        {
            PostLocal("UtilUpdateModule", joValue, v =>
            {
                string file = Path.Combine(Application.StartupPath, Convert.ToString(v["Directory"]), Convert.ToString(v["File"]));
                // Directory or File may hold ".." or a rooted path, which Path.Combine lets
                // override the program folder, so the result is also checked with IsInFolder; a
                // missing file or one outside is answered as NotFound.
                if (!File.Exists(file) || !file.IsInFolder(Application.StartupPath))
                {
                    throw new XPhoneException(XPhoneLib.XPhone_ErrorCode.ERROR_NotFound);
                }
                // Without Execute, or when false, nothing starts and only the path is returned.
                if (v["Execute"] != null && v["Execute"].ToObject<bool>())
                {
                    // Arguments arrive URL-escaped, e.g. "a%20b" becomes "a b"; the file starts
                    // directly in its own folder and its handle is released without waiting.
                    Process.Start(new ProcessStartInfo(file, Uri.UnescapeDataString(Convert.ToString(v["Arguments"]))) { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(file) })?.Dispose();
                }
                return file;
            });
        }

        private void PostResponseUtilSetSettings(JToken joValue)
        {
            PostLocal("UtilSetSettings", joValue, v =>
            {
                // IsMove is false when absent.
                Program.AppSettings.Set(Convert.ToString(v["Key"]), Convert.ToString(v["Value"]), v["IsMove"] != null && v["IsMove"].ToObject<bool>());
                return true;
            });
        }

        /// <summary>
        /// The code is checked by the program's compare and server-check classes; the answer's
        /// status is 1 only when it is accepted.
        /// </summary>
        private void PostResponseRegister(JToken joValue)
        {
            PostLocal("Register", joValue, v =>
            {
                // Any state other than REGSTATE_SUCCESS gives status 0.
                var state = XwLicense.Register(Convert.ToString(v["Email"]), Convert.ToString(v["Code"]), XPhoneXWCompare, new XPhoneWXVerifySN());
                ZenvitorUpdater.IsRegistered = License.IsRegistered;
                return new { status = state == XWLicense_RegisterState.REGSTATE_SUCCESS ? 1 : 0 };
            });
        }

        private void PostResponseRegisterClearInfo(JToken joValue)
        {
            PostLocal("RegisterClearInfo", joValue, v =>
            {
                XwLicense.ClearInfo();
                ZenvitorUpdater.IsRegistered = License.IsRegistered;
                return new { status = 1 };
            });
        }

        /// <summary>
        /// The files chosen (Filter, Multiselect), as a JSON array; empty when cancelled.
        /// </summary>
        private string UtilGetDialogOpenFiles(JToken joValue)
        {
            // Multiselect is on unless the request sets it false; a null request or a missing
            // field both allow several files.
            using (var dialog = new OpenFileDialog { Multiselect = joValue == null || joValue["Multiselect"] == null || joValue["Multiselect"].ToObject<bool>() })
            {
                if (joValue != null && joValue["Filter"] != null)
                {
                    dialog.Filter = Convert.ToString(joValue["Filter"]);
                }
                // Cancelling gives an empty JSON array, not an empty string as in
                // UtilGetDialogSaveFile.
                return (dialog.ShowDialog(_formMain) == DialogResult.OK ? dialog.FileNames : new string[0]).ToJson();
            }
        }

        private string UtilGetDialogSaveFile(JToken joValue)
        {
            using (var dialog = new SaveFileDialog { FileName = joValue == null ? string.Empty : Convert.ToString(joValue["FileName"]) })
            {
                if (joValue != null && joValue["Filter"] != null)
                {
                    dialog.Filter = Convert.ToString(joValue["Filter"]);
                }
                return dialog.ShowDialog(_formMain) == DialogResult.OK ? dialog.FileName : string.Empty;
            }
        }

        /// <summary>
        /// The icon of the file Path as a PNG data URI.
        /// </summary>
        private string UtilGetIcon(JToken joValue)
        {
            // ExtractAssociatedIcon throws FileNotFoundException when Path does not exist.
            using (var icon = Icon.ExtractAssociatedIcon(Convert.ToString(joValue["Path"])))
            using (var bitmap = icon.ToBitmap())
            using (var stream = new MemoryStream())
            {
                bitmap.Save(stream, ImageFormat.Png);
                return "data:image/png;base64," + Convert.ToBase64String(stream.ToArray());
            }
        }
    }
}
