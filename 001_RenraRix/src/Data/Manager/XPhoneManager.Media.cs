/*
 * Turns file-category requests (photos, videos, music, ringtones, e-books, voice memos, apps and
 * the device file system) into device calls and shapes their answers. Each per-category one-liner
 * picks a response key, a category and, for PostFileOp, a device op, and hands them to a few
 * shared helpers that all go through PostDevice with a lambda given the device and the request
 * value. Device replies are XML that ReadFiles turns into FileInfo arrays. Export, open and
 * thumbnail requests share ExportFiles, which first copies device items into a local folder.
 * Folder import walks a local tree, creating each device folder before sending its files.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Util.Extension;
using XPhoneLib;
using Zenvitor.Infrastructure.Extension;
using FileInfo = RenraRix.Data.Type.FileInfo;

namespace RenraRix.Data.Manager
{
    /// <summary>
    /// Photo, video, music, ringtone, e-book, voice memo, app and file commands: one path for all
    /// file categories of the device. Files cross as FileInfo items; IDs are paths on the device.
    /// </summary>
    internal partial class XPhoneManager
    {
        /// <summary>
        /// Gives an empty array instead of null when FromXml yields null, so callers need no null
        /// check, though Single on the result still throws when no item came back.
        /// </summary>
        private static FileInfo[] ReadFiles(string xml)
        {
            return FromXml<FileInfo[]>(xml, "Files") ?? new FileInfo[0];
        }

        private void PostFileAlbums(string key, JToken joValue, string category)
        {
            PostDevice(key, joValue, (device, v) => InvokeList(device, key, v, new JObject { ["Op"] = "GetAlbum", ["Category"] = category }, ReadFiles));
        }

        /// <summary>
        /// The files of the album (or folder) named in Album.
        /// </summary>
        private void PostFileList(string key, JToken joValue, string category, string albumField = "Album")
        {
            // Only the field read from v changes with albumField; it is always sent as "Album", so
            // FileGetList sends v["Path"] and FileGetRootDirectory sends v["Root"] under that
            // name.
            PostDevice(key, joValue, (device, v) => InvokeList(device, key, v, new JObject { ["Op"] = "List", ["Category"] = category, ["Album"] = v[albumField] }, ReadFiles));
        }

        /// <summary>
        /// The answer is the items the device names, or true when it names none (deletes, set).
        /// </summary>
        private void PostFileOp(string key, JToken joValue, string category, string op)
        {
            PostDevice(key, joValue, (device, v) =>
            {
                // Album, Name and Items are sent for every op, used or not; Convert.ToString turns
                // a missing field (a null token) into an empty string.
                string result = Invoke(device, new { Op = op, Category = category, Album = Convert.ToString(v["Album"]), Name = Convert.ToString(v["Name"]), IDs = Strings(v["Items"]) });
                // An empty reply, as from Delete or Set, becomes the answer true; any other reply
                // is read as a file list, as from AddAlbum, which names the folder it created.
                return result.Length == 0 ? (object)true : ReadFiles(result);
            });
        }

        /// <summary>
        /// Copies the computer's Files into the album, with progress; the answer is the new items.
        /// </summary>
        private void PostFileImport(string key, JToken joValue, string category)
        {
            // Files holds local paths; the transfer's reply is parsed into the items added on the
            // device.
            PostDevice(key, joValue, (device, v) => ReadFiles(InvokeTransfer(device, key, v, new JObject { ["Op"] = "Import", ["Category"] = category, ["Album"] = v["Album"], ["Files"] = new JArray(Strings(v["Files"])) })));
        }

        /// <summary>
        /// Copies the items into the folder Path (the export folder without), each under a free
        /// name, with progress; the answer is the files written.
        /// </summary>
        private string[] ExportFiles(IXPhoneDevice device, string key, JToken joValue, string category, string folder)
        {
            // IDs are device paths, so Path.GetFileName gives the local name to start from, e.g.
            // "/DCIM/a.jpg" gives "a.jpg".
            var ids = Strings(joValue["Items"]);
            var targets = new string[ids.Length];
            for (int i = 0; i < ids.Length; i++)
            {
                // Only targets already chosen (indexes below i) are handed to GetValidPath, so two
                // items both named a.jpg can be given distinct paths; every name is settled before
                // any copy starts.
                targets[i] = folder.GetValidPath(Path.GetFileName(ids[i]), targets.Take(i).ToArray());
            }
            // IDs and Files are parallel arrays: item i is written to targets[i], so neither array
            // may be reordered.
            InvokeTransfer(device, key, joValue, new JObject { ["Op"] = "Export", ["Category"] = category, ["IDs"] = new JArray(ids), ["Files"] = new JArray(targets) });
            // The answer is the planned local paths; the transfer's reply is not read.
            return targets;
        }

        private void PostFileExport(string key, JToken joValue, string category)
        {
            // The configured export folder is used only when the request has no Path field.
            PostDevice(key, joValue, (device, v) => ExportFiles(device, key, v, category, Convert.ToString(v["Path"] ?? Program.AppSettings.ExportDir)));
        }

        /// <summary>
        /// Copies the item to a temporary file and opens it on this computer.
        /// </summary>
        private void PostFileOpen(string key, JToken joValue, string category)
        {
            PostDevice(key, joValue, (device, v) =>
            {
                // Single needs exactly one item in Items; none or several throw
                // InvalidOperationException before anything is opened. The copy goes to a
                // product-named folder under the temp folder.
                string file = ExportFiles(device, key, v, category, Path.Combine(Path.GetTempPath(), Application.ProductName)).Single();
                Process.Start(file);
                return file;
            });
        }

        /// <summary>
        /// A 120x120 PNG of the item: an app's own icon from the device, the picture itself, or
        /// else the icon of its file type.
        /// </summary>
        private void PostFileShortcut(string key, JToken joValue, string category)
        {
            PostDevice(key, joValue, (device, v) =>
            {
                // Only apps ask the device for an icon, returned as base64 image bytes; every
                // other category starts with an empty string and so goes on to export the item.
                string icon = category == "App" ? Invoke(device, new { Op = "Icon", Category = category, IDs = Strings(v["Items"]) }) : string.Empty;
                // A non-empty icon skips the export and leaves file null, which the next step uses
                // to pick how the image is loaded; an app with no icon is exported like any other
                // item.
                string file = icon.Length > 0 ? null : ExportFiles(device, key, v, category, Path.Combine(Path.GetTempPath(), Application.ProductName)).Single();
                Image source;
                try
                {
                    // Image.FromFile throws OutOfMemoryException when GDI+ cannot read the file as
                    // an image, as for a song or e-book.
                    source = file == null ? new Bitmap(new MemoryStream(Convert.FromBase64String(icon))) : Image.FromFile(file);
                }
                catch (OutOfMemoryException)
                {
                    // Such a file is shown by the icon associated with its file type instead of a
                    // preview.
                    source = Icon.ExtractAssociatedIcon(file).ToBitmap();
                }
                // Disposing source after scaling releases the file Image.FromFile holds open; the
                // thumbnail is fitted into 120x120 with ImageLayout.Zoom and bicubic resampling.
                using (source)
                using (var thumbnail = source.ScaleImage(new Size(120, 120), ImageLayout.Zoom, InterpolationMode.HighQualityBicubic))
                using (var stream = new MemoryStream())
                {
                    thumbnail.Save(stream, ImageFormat.Png);
                    return "data:image/png;base64," + Convert.ToBase64String(stream.ToArray());
                }
            });
        }

        #region Photo
        /// <summary>
        /// Renaming an album maps to the device op RenameAlbum and multi-delete to Delete.
        /// </summary>
        private void PostResponsePhotoGetAlbum(JToken joValue) { PostFileAlbums("PhotoGetAlbum", joValue, "Photo"); }
        private void PostResponsePhotoGetList(JToken joValue) { PostFileList("PhotoGetList", joValue, "Photo"); }
        private void PostResponsePhotoGetShortcut(JToken joValue) { PostFileShortcut("PhotoGetShortcut", joValue, "Photo"); }
        private void PostResponsePhotoAddAlbum(JToken joValue) { PostFileOp("PhotoAddAlbum", joValue, "Photo", "AddAlbum"); }
        private void PostResponsePhotoDeleteAlbum(JToken joValue) { PostFileOp("PhotoDeleteAlbum", joValue, "Photo", "DeleteAlbum"); }
        private void PostResponsePhotoUpdateAlbumName(JToken joValue) { PostFileOp("PhotoUpdateAlbumName", joValue, "Photo", "RenameAlbum"); }
        private void PostResponsePhotoImport(JToken joValue) { PostFileImport("PhotoImport", joValue, "Photo"); }
        private void PostResponsePhotoExport(JToken joValue) { PostFileExport("PhotoExport", joValue, "Photo"); }
        private void PostResponsePhotoOpen(JToken joValue) { PostFileOpen("PhotoOpen", joValue, "Photo"); }
        private void PostResponsePhotoDeleteMul(JToken joValue) { PostFileOp("PhotoDeleteMul", joValue, "Photo", "Delete"); }
        #endregion

        #region Video
        private void PostResponseVideoGetAlbum(JToken joValue) { PostFileAlbums("VideoGetAlbum", joValue, "Video"); }
        private void PostResponseVideoGetList(JToken joValue) { PostFileList("VideoGetList", joValue, "Video"); }
        private void PostResponseVideoGetShortcut(JToken joValue) { PostFileShortcut("VideoGetShortcut", joValue, "Video"); }
        private void PostResponseVideoAddAlbum(JToken joValue) { PostFileOp("VideoAddAlbum", joValue, "Video", "AddAlbum"); }
        private void PostResponseVideoDeleteAlbum(JToken joValue) { PostFileOp("VideoDeleteAlbum", joValue, "Video", "DeleteAlbum"); }
        private void PostResponseVideoUpdateAlbumName(JToken joValue) { PostFileOp("VideoUpdateAlbumName", joValue, "Video", "RenameAlbum"); }
        private void PostResponseVideoImport(JToken joValue) { PostFileImport("VideoImport", joValue, "Video"); }
        private void PostResponseVideoExport(JToken joValue) { PostFileExport("VideoExport", joValue, "Video"); }
        private void PostResponseVideoOpen(JToken joValue) { PostFileOpen("VideoOpen", joValue, "Video"); }
        private void PostResponseVideoDeleteMul(JToken joValue) { PostFileOp("VideoDeleteMul", joValue, "Video", "Delete"); }
        #endregion

        #region Music
        private void PostResponseMusicGetAlbum(JToken joValue) { PostFileAlbums("MusicGetAlbum", joValue, "Music"); }
        private void PostResponseMusicGetList(JToken joValue) { PostFileList("MusicGetList", joValue, "Music"); }
        private void PostResponseMusicGetShortcut(JToken joValue) { PostFileShortcut("MusicGetShortcut", joValue, "Music"); }
        private void PostResponseMusicAddAlbum(JToken joValue) { PostFileOp("MusicAddAlbum", joValue, "Music", "AddAlbum"); }
        private void PostResponseMusicDeleteAlbum(JToken joValue) { PostFileOp("MusicDeleteAlbum", joValue, "Music", "DeleteAlbum"); }
        private void PostResponseMusicUpdateAlbumName(JToken joValue) { PostFileOp("MusicUpdateAlbumName", joValue, "Music", "RenameAlbum"); }
        private void PostResponseMusicImport(JToken joValue) { PostFileImport("MusicImport", joValue, "Music"); }
        private void PostResponseMusicExport(JToken joValue) { PostFileExport("MusicExport", joValue, "Music"); }
        private void PostResponseMusicOpen(JToken joValue) { PostFileOpen("MusicOpen", joValue, "Music"); }
        private void PostResponseMusicDeleteMul(JToken joValue) { PostFileOp("MusicDeleteMul", joValue, "Music", "Delete"); }
        #endregion

        #region Ringtone
        private void PostResponseRingtoneGetList(JToken joValue) { PostFileList("RingtoneGetList", joValue, "Ringtone"); }
        private void PostResponseRingtoneSet(JToken joValue) { PostFileOp("RingtoneSet", joValue, "Ringtone", "Set"); }
        private void PostResponseRingtoneImport(JToken joValue) { PostFileImport("RingtoneImport", joValue, "Ringtone"); }
        private void PostResponseRingtoneExport(JToken joValue) { PostFileExport("RingtoneExport", joValue, "Ringtone"); }
        private void PostResponseRingtoneOpen(JToken joValue) { PostFileOpen("RingtoneOpen", joValue, "Ringtone"); }
        private void PostResponseRingtoneDeleteMul(JToken joValue) { PostFileOp("RingtoneDeleteMul", joValue, "Ringtone", "Delete"); }
        #endregion

        #region E-book
        private void PostResponseEBookGetAlbum(JToken joValue) { PostFileAlbums("EBookGetAlbum", joValue, "EBook"); }
        private void PostResponseEBookGetList(JToken joValue) { PostFileList("EBookGetList", joValue, "EBook"); }
        private void PostResponseEBookImport(JToken joValue) { PostFileImport("EBookImport", joValue, "EBook"); }
        private void PostResponseEBookExport(JToken joValue) { PostFileExport("EBookExport", joValue, "EBook"); }
        private void PostResponseEBookOpen(JToken joValue) { PostFileOpen("EBookOpen", joValue, "EBook"); }
        private void PostResponseEBookDeleteMul(JToken joValue) { PostFileOp("EBookDeleteMul", joValue, "EBook", "Delete"); }
        #endregion

        #region Voice memo
        private void PostResponseVoiceMemoGetList(JToken joValue) { PostFileList("VoiceMemoGetList", joValue, "VoiceMemo"); }
        private void PostResponseVoiceMemoImport(JToken joValue) { PostFileImport("VoiceMemoImport", joValue, "VoiceMemo"); }
        private void PostResponseVoiceMemoExport(JToken joValue) { PostFileExport("VoiceMemoExport", joValue, "VoiceMemo"); }
        private void PostResponseVoiceMemoDeleteMul(JToken joValue) { PostFileOp("VoiceMemoDeleteMul", joValue, "VoiceMemo", "Delete"); }
        #endregion

        #region App
        /// <summary>
        /// Apps reuse the file helpers: install is an import, uninstall a Delete, backup an export,
        /// and the icon request the thumbnail path.
        /// </summary>
        private void PostResponseAppGetList(JToken joValue) { PostFileList("AppGetList", joValue, "App"); }
        private void PostResponseAppGetIcon(JToken joValue) { PostFileShortcut("AppGetIcon", joValue, "App"); }
        private void PostResponseAppInstall(JToken joValue) { PostFileImport("AppInstall", joValue, "App"); }
        private void PostResponseAppUninstall(JToken joValue) { PostFileOp("AppUninstall", joValue, "App", "Delete"); }
        private void PostResponseAppBackup(JToken joValue) { PostFileExport("AppBackup", joValue, "App"); }
        private void PostResponseAppMove(JToken joValue) { PostFileOp("AppMove", joValue, "App", "Move"); }
        #endregion

        #region File
        private void PostResponseFileGetRootDirectory(JToken joValue) { PostFileList("FileGetRootDirectory", joValue, "File", "Root"); }
        private void PostResponseFileGetList(JToken joValue) { PostFileList("FileGetList", joValue, "File", "Path"); }
        private void PostResponseFileGetInfo(JToken joValue) { PostFileOp("FileGetInfo", joValue, "File", "Info"); }
        private void PostResponseFileImport(JToken joValue) { PostFileImport("FileImport", joValue, "File"); }
        private void PostResponseFileExport(JToken joValue) { PostFileExport("FileExport", joValue, "File"); }
        private void PostResponseFileOpen(JToken joValue) { PostFileOpen("FileOpen", joValue, "File"); }
        /// <summary>
        /// Creating a directory is the AddAlbum op, the same one ImportDirectory sends for each
        /// folder.
        /// </summary>
        private void PostResponseFileCreateDirectory(JToken joValue) { PostFileOp("FileCreateDirectory", joValue, "File", "AddAlbum"); }
        private void PostResponseFileDelete(JToken joValue) { PostFileOp("FileDelete", joValue, "File", "Delete"); }

        /// <summary>
        /// The computer's folder Path with its files and subfolders into the device folder Album.
        /// </summary>
        private void PostResponseFileImportDirectory(JToken joValue)
        {
            PostDevice("FileImportDirectory", joValue, (device, v) =>
            {
                string folder = Convert.ToString(v["Path"]);
                // The local folder is checked before anything is created on the device, so a
                // missing Path fails with NotFound and changes nothing there.
                if (!Directory.Exists(folder))
                {
                    throw new XPhoneException(XPhone_ErrorCode.ERROR_NotFound);
                }
                // The answer is the one device folder made for Path itself, not those made for its
                // subfolders.
                return ReadFiles(ImportDirectory(device, v, Convert.ToString(v["Album"]), folder)).Single();
            });
        }

        private string ImportDirectory(IXPhoneDevice device, JToken joValue, string album, string folder)
        {
            // The device folder takes the local folder's last name, e.g. C:\Docs\Trips gives
            // "Trips", and is created inside album, a device path.
            string created = Invoke(device, new { Op = "AddAlbum", Category = "File", Album = album, Name = Path.GetFileName(folder) });
            // The new folder's ID is the destination for this folder's files and the parent of its
            // subfolders, so it must exist before the import below.
            string target = ReadFiles(created).Single().ID;
            // GetFiles lists only files directly in this folder; deeper ones go through the
            // recursive calls. An empty folder still sends an Import with an empty Files list.
            InvokeTransfer(device, "FileImportDirectory", joValue, new JObject { ["Op"] = "Import", ["Category"] = "File", ["Album"] = target, ["Files"] = new JArray(Directory.GetFiles(folder)) });
            // Depth-first: for C:\Docs holding a.txt and Trips\b.txt, the device gets folder Docs,
            // then a.txt, then a Trips folder inside Docs, then b.txt.
            foreach (var sub in Directory.GetDirectories(folder))
            {
                ImportDirectory(device, joValue, target, sub);
            }
            return created;
        }
        #endregion
    }
}
