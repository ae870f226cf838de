using System.IO;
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
            return files.Select(f => (string)f["ShowName"]).ToArray();
        }

        /// <summary>
        /// Two files of this computer with the given extension.
        /// </summary>
        private static string[] LocalFiles(string ext)
        {
            string dir = Path.Combine(App.Root, "local-" + ext);
            Directory.CreateDirectory(dir);
            var files = new[] { Path.Combine(dir, "one." + ext), Path.Combine(dir, "two." + ext) };
            foreach (var file in files)
            {
                File.WriteAllText(file, Path.GetFileName(file));
            }
            return files;
        }

        [Fact]
        public void PhotoAlbumsImportExportAndDelete()
        {
            App.Ensure();
            Assert.Equal(new[] { "Camera" }, Names(Value("PhotoGetAlbum", new { ID = "Phone1" })));
            Value("PhotoAddAlbum", new { ID = "Phone1", Name = "Trip" });
            Assert.Equal("Holiday", (string)Value("PhotoUpdateAlbumName", new { ID = "Phone1", Album = "Trip", Name = "Holiday" })[0]["ShowName"]);
            var imported = Value("PhotoImport", new { ID = "Phone1", Album = "Holiday", Files = LocalFiles("jpg") });
            Assert.Equal(new[] { "Holiday/one.jpg", "Holiday/two.jpg" }, imported.Select(f => (string)f["ID"]).ToArray());
            Assert.Equal(new[] { "one.jpg", "two.jpg" }, Names(Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" })));
            string folder = Path.Combine(App.Root, "photos");
            var exported = Value("PhotoExport", new { ID = "Phone1", Items = new[] { "Camera/a.png", "Holiday/one.jpg", "Camera/a.png" }, Path = folder });
            Assert.Equal(new[] { "a.png", "one.jpg", "a (1).png" }, exported.Select(f => Path.GetFileName((string)f)).ToArray());
            Assert.StartsWith("data:image/png;base64,", (string)Value("PhotoGetShortcut", new { ID = "Phone1", Items = new[] { "Camera/a.png" } }));
            Assert.Equal("ERROR_NotFound", (string)Value("PhotoDeleteMul", new { ID = "Phone1", Items = new[] { "Holiday/none.jpg" } }));
            Value("PhotoDeleteMul", new { ID = "Phone1", Items = new[] { "Holiday/one.jpg" } });
            Assert.Equal(new[] { "two.jpg" }, Names(Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" })));
            Value("PhotoDeleteAlbum", new { ID = "Phone1", Album = "Holiday" });
            Assert.Equal("ERROR_NotFound", (string)Value("PhotoGetList", new { ID = "Phone1", Album = "Holiday" }));
        }

        [Fact]
        public void OtherCategoriesShareThePath()
        {
            App.Ensure();
            foreach (var kind in new[] { "Video", "Music", "Ringtone", "EBook", "VoiceMemo" })
            {
                Value(kind + "Import", new { ID = "Phone1", Files = LocalFiles(kind.ToLower()) });
                Assert.Equal(2, Value(kind + "GetList", new { ID = "Phone1" }).Count());
                string folder = Path.Combine(App.Root, "out-" + kind);
                Assert.Equal(2, Value(kind + "Export", new { ID = "Phone1", Items = new[] { "one." + kind.ToLower(), "two." + kind.ToLower() }, Path = folder }).Count());
                Value(kind + "DeleteMul", new { ID = "Phone1", Items = new[] { "one." + kind.ToLower() } });
                Assert.Single(Value(kind + "GetList", new { ID = "Phone1" }));
            }
            Assert.True(Value("RingtoneSet", new { ID = "Phone1", Items = new[] { "two.ringtone" } }) != null);
            Assert.Contains("two.ringtone", File.ReadAllText(Path.Combine(App.PhonesDir, "Phone1", "device.json")));
            Assert.Empty(Value("EBookGetAlbum", new { ID = "Phone1" }));
        }

        [Fact]
        public void AppsInstallBackUpMoveAndUninstall()
        {
            App.Ensure();
            Value("AppInstall", new { ID = "Phone1", Files = LocalFiles("apk") });
            Assert.Equal(new[] { "one.apk", "two.apk" }, Names(Value("AppGetList", new { ID = "Phone1" })));
            string backup = Path.Combine(App.Root, "apps");
            Assert.True(File.Exists((string)Value("AppBackup", new { ID = "Phone1", Items = new[] { "one.apk" }, Path = backup })[0]));
            Assert.StartsWith("data:image/png;base64,", (string)Value("AppGetIcon", new { ID = "Phone1", Items = new[] { "one.apk" } }));
            Assert.Equal("SDCard/two.apk", (string)Value("AppMove", new { ID = "Phone1", Album = "SDCard", Items = new[] { "two.apk" } })[0]["ID"]);
            Value("AppUninstall", new { ID = "Phone1", Items = new[] { "one.apk" } });
            Assert.Empty(Value("AppGetList", new { ID = "Phone1" }));
        }

        [Fact]
        public void FilesAndFolders()
        {
            App.Ensure();
            Assert.Equal(new[] { "Download", "readme.txt" }, Names(Value("FileGetRootDirectory", new { ID = "Phone1" })));
            Assert.Equal(new[] { "c.txt" }, Names(Value("FileGetList", new { ID = "Phone1", Path = "Download" })));
            Assert.Equal(6, (long)Value("FileGetInfo", new { ID = "Phone1", Items = new[] { "readme.txt" } })[0]["Size"]);
            Value("FileCreateDirectory", new { ID = "Phone1", Name = "Docs" });
            string local = Path.Combine(App.Root, "tree");
            Directory.CreateDirectory(Path.Combine(local, "inner"));
            File.WriteAllText(Path.Combine(local, "top.txt"), "top");
            File.WriteAllText(Path.Combine(local, "inner", "deep.txt"), "deep");
            Assert.Equal("Docs/tree", (string)Value("FileImportDirectory", new { ID = "Phone1", Album = "Docs", Path = local })["ID"]);
            Assert.Equal(new[] { "deep.txt" }, Names(Value("FileGetList", new { ID = "Phone1", Path = "Docs/tree/inner" })));
            Value("FileImport", new { ID = "Phone1", Album = "Docs", Files = LocalFiles("txt") });
            string folder = Path.Combine(App.Root, "files");
            Assert.Equal("deep", File.ReadAllText((string)Value("FileExport", new { ID = "Phone1", Items = new[] { "Docs/tree/inner/deep.txt" }, Path = folder })[0]));
            Value("FileDelete", new { ID = "Phone1", Items = new[] { "Docs" } });
            Assert.Equal("ERROR_NotFound", (string)Value("FileGetInfo", new { ID = "Phone1", Items = new[] { "Docs" } }));
            Assert.Equal("ERROR_NotFound", (string)Value("FileGetList", new { ID = "Phone1", Path = "../.." }));
        }
    }
}
