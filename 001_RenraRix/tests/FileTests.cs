/*
 * Checks the file categories of Phone1, which share one command pattern: the category name
 * followed by GetList, Import, Export, DeleteMul and the like. Items on the phone side are named
 * by paths relative to the category, such as "Camera/a.png". The tests check both the answers and
 * the folders under PhonesDir. LocalFiles makes the sources on the computer side, and IconCentre
 * decodes an app icon that comes back as a PNG data URI.
 */
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using static RenraRix.Tests.App;

namespace RenraRix.Tests
{
    /// <summary>
    /// The file categories of Phone1: one path for photos, videos, music, ringtones, e-books,
    /// voice memos, apps and files.
    /// </summary>
    public class FileTests
    {
        private static string[] Names(JToken files)
        {
            // Takes ShowName from each entry of an answer array, keeping the order.
            return files.Select(f => (string)f["ShowName"]).ToArray();
        }

        /// <summary>
        /// Two files of this computer with the given extension.
        /// </summary>
        private static string[] LocalFiles(string ext)
        {
            // One folder per extension; calling again with the same extension rewrites the same
            // two files.
            string dir = Path.Combine(App.Root, "local-" + ext);
            Directory.CreateDirectory(dir);
            var files = new[] { Path.Combine(dir, "one." + ext), Path.Combine(dir, "two." + ext) };
            foreach (var file in files)
            {
                // Each file holds its own name, so "one.jpg" is 7 bytes.
                File.WriteAllText(file, Path.GetFileName(file));
            }
            return files;
        }

        [Fact]
        public void PhotoAlbumsImportExportAndDelete()
        {
            App.Ensure();
            // MakePhone created only the Camera album.
            Assert.Equal(new[] { "Camera" }, Names(Value("PhotoGetAlbum", new { ID = "Phone1" })));
            Value("PhotoAddAlbum", new { ID = "Phone1", Name = "Trip" });
            Assert.Equal("Holiday", (string)Value("PhotoUpdateAlbumName", new { ID = "Phone1", Album = "Trip", Name = "Holiday" })[0]["ShowName"]);
            // Without an Album to rename, the answer is ERROR_NotFound.
            Assert.Equal("ERROR_NotFound", (string)Value("PhotoUpdateAlbumName", new { ID = "Phone1", Name = "Pictures" }));
            var imported = Value("PhotoImport", new { ID = "Phone1", Album = "Holiday", Files = LocalFiles("jpg") });
            // An imported item's ID is the album name, a slash and the file name.
            Assert.Equal(new[] { "Holiday/one.jpg", "Holiday/two.jpg" }, imported.Select(f => (string)f["ID"]).ToArray());
            Assert.Equal(new[] { "one.jpg", "two.jpg" }, Names(Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" })));
            string folder = Path.Combine(App.Root, "photos");
            var exported = Value("PhotoExport", new { ID = "Phone1", Items = new[] { "Camera/a.png", "Holiday/one.jpg", "Camera/a.png" }, Path = folder });
            // Asking for the same item twice gives a numbered copy: the second a.png is written as
            // "a (1).png", and the answer keeps the request order.
            Assert.Equal(new[] { "a.png", "one.jpg", "a (1).png" }, exported.Select(f => Path.GetFileName((string)f)).ToArray());
            Assert.StartsWith("data:image/png;base64,", (string)Value("PhotoGetShortcut", new { ID = "Phone1", Items = new[] { "Camera/a.png" } }));
            // Deleting an item that is not there answers ERROR_NotFound.
            Assert.Equal("ERROR_NotFound", (string)Value("PhotoDeleteMul", new { ID = "Phone1", Items = new[] { "Holiday/none.jpg" } }));
            Assert.True((bool)Value("PhotoDeleteMul", new { ID = "Phone1", Items = new[] { "Holiday/one.jpg" } }));
            Assert.Equal(new[] { "two.jpg" }, Names(Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" })));
            Assert.True((bool)Value("PhotoDeleteAlbum", new { ID = "Phone1", Album = "Holiday" }));
            // Once the album is deleted, listing it is an error, not an empty list.
            Assert.Equal("ERROR_NotFound", (string)Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" }));
        }

        [Fact]
        public void OtherCategoriesShareThePath()
        {
            App.Ensure();
            // Each kind uses its lowercased name as the extension; for example, VoiceMemo imports
            // one.voicememo and two.voicememo.
            foreach (var kind in new[] { "Video", "Music", "Ringtone", "EBook", "VoiceMemo" })
            {
                Value(kind + "Import", new { ID = "Phone1", Files = LocalFiles(kind.ToLower()) });
                Assert.Equal(2, Value(kind + "GetList", new { ID = "Phone1" }).Count());
                string folder = Path.Combine(App.Root, "out-" + kind);
                // Export returns one path per exported item.
                Assert.Equal(2, Value(kind + "Export", new { ID = "Phone1", Items = new[] { "one." + kind.ToLower(), "two." + kind.ToLower() }, Path = folder }).Count());
                Assert.True((bool)Value(kind + "DeleteMul", new { ID = "Phone1", Items = new[] { "one." + kind.ToLower() } }));
                Assert.Single(Value(kind + "GetList", new { ID = "Phone1" }));
            }
            // The chosen ringtone is recorded in device.json.
            Assert.True((bool)Value("RingtoneSet", new { ID = "Phone1", Items = new[] { "two.ringtone" } }));
            Assert.Contains("two.ringtone", File.ReadAllText(Path.Combine(App.PhonesDir, "Phone1", "device.json")));
            // E-books have no albums, so the answer is an empty array.
            Assert.Empty(Value("EBookGetAlbum", new { ID = "Phone1" }));
        }

        [Fact]
        public void AppsInstallBackUpMoveAndUninstall()
        {
            App.Ensure();
            var packages = LocalFiles("apk");
            // The first package is replaced by a zip that holds a launcher icon, a solid red 48×48
            // PNG; the second package stays plain text with no icon.
            File.Delete(packages[0]);
            using (var zip = ZipFile.Open(packages[0], ZipArchiveMode.Create))
            using (var icon = new Bitmap(48, 48))
            using (var stream = zip.CreateEntry("res/mipmap-hdpi/ic_launcher.png").Open())
            {
                Graphics.FromImage(icon).Clear(Color.Red);
                icon.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            }
            Value("AppInstall", new { ID = "Phone1", Files = packages });
            Assert.Equal(new[] { "one.apk", "two.apk" }, Names(Value("AppGetList", new { ID = "Phone1" })));
            string backup = Path.Combine(App.Root, "apps");
            // Backup answers with an array of the paths it wrote.
            Assert.True(File.Exists((string)Value("AppBackup", new { ID = "Phone1", Items = new[] { "one.apk" }, Path = backup })[0]));
            // Sampling (60, 60) needs an icon at least 61 pixels on each side; the red comes from
            // the zip, and the package without an icon gives some other colour.
            Assert.Equal(Color.Red.ToArgb(), IconCentre("one.apk").ToArgb());
            Assert.NotEqual(Color.Red.ToArgb(), IconCentre("two.apk").ToArgb());
            // Moving an app to the SDCard album puts that album in front of its ID.
            Assert.Equal("SDCard/two.apk", (string)Value("AppMove", new { ID = "Phone1", Album = "SDCard", Items = new[] { "two.apk" } })[0]["ID"]);
            Assert.True((bool)Value("AppUninstall", new { ID = "Phone1", Items = new[] { "one.apk" } }));
            Assert.Equal(new[] { "SDCard/two.apk" }, Value("AppGetList", new { ID = "Phone1" }).Select(f => (string)f["ID"]).ToArray());
        }

        private static Color IconCentre(string app)
        {
            string data = (string)Value("AppGetIcon", new { ID = "Phone1", Items = new[] { app } });
            // Strips the data-URI prefix before decoding the base64 PNG.
            using (var icon = new Bitmap(new MemoryStream(System.Convert.FromBase64String(data.Substring("data:image/png;base64,".Length)))))
            {
                return icon.GetPixel(60, 60);
            }
        }

        [Fact]
        public void FilesAndFolders()
        {
            App.Ensure();
            // The root lists the Download folder before readme.txt, as MakePhone set them up.
            Assert.Equal(new[] { "Download", "readme.txt" }, Names(Value("FileGetRootDirectory", new { ID = "Phone1" })));
            Assert.Equal(new[] { "c.txt" }, Names(Value("FileGetList", new { ID = "Phone1", Path = "Download" })));
            // readme.txt holds "readme", which is 6 bytes.
            Assert.Equal(6, (long)Value("FileGetInfo", new { ID = "Phone1", Items = new[] { "readme.txt" } })[0]["Size"]);
            Value("FileCreateDirectory", new { ID = "Phone1", Name = "Docs" });
            string local = Path.Combine(App.Root, "tree");
            Directory.CreateDirectory(Path.Combine(local, "inner"));
            File.WriteAllText(Path.Combine(local, "top.txt"), "top");
            File.WriteAllText(Path.Combine(local, "inner", "deep.txt"), "deep");
            Assert.Equal("Docs/tree", (string)Value("FileImportDirectory", new { ID = "Phone1", Album = "Docs", Path = local })["ID"]);
            // A missing source folder answers ERROR_NotFound and, as the next line checks, leaves
            // no folder behind on the phone.
            Assert.Equal("ERROR_NotFound", (string)Value("FileImportDirectory", new { ID = "Phone1", Album = "Docs", Path = local + "-missing" }));
            Assert.False(Directory.Exists(Path.Combine(App.PhonesDir, "Phone1", "File", "Docs", "tree-missing")));
            // The directory import copies nested folders too.
            Assert.Equal(new[] { "deep.txt" }, Names(Value("FileGetList", new { ID = "Phone1", Path = "Docs/tree/inner" })));
            Value("FileImport", new { ID = "Phone1", Album = "Docs", Files = LocalFiles("txt") });
            string folder = Path.Combine(App.Root, "files");
            Assert.Equal("deep", File.ReadAllText((string)Value("FileExport", new { ID = "Phone1", Items = new[] { "Docs/tree/inner/deep.txt" }, Path = folder })[0]));
            // Deleting Docs removes its whole tree.
            Assert.True((bool)Value("FileDelete", new { ID = "Phone1", Items = new[] { "Docs" } }));
            Assert.Equal("ERROR_NotFound", (string)Value("FileGetInfo", new { ID = "Phone1", Items = new[] { "Docs" } }));
            // A path that climbs out of the File folder is answered with ERROR_NotFound.
            Assert.Equal("ERROR_NotFound", (string)Value("FileGetList", new { ID = "Phone1", Path = "../.." }));
        }
    }
}
