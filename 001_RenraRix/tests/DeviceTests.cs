/*
 * Drives Phone1 and a temporary Phone2 through page commands and checks both the answers and the
 * files they change. Phones come and go as their folders under PhonesDir are created or deleted.
 * Commands are sent through App.Value, through App.Send followed by App.Answer, or through
 * App.Param. Tests that rename Phone1 set the name back, so the shared program stays as the other
 * tests expect it.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Data.ConfigFile;
using Xunit;
using static RenraRix.Tests.App;

namespace RenraRix.Tests
{
    /// <summary>
    /// Phones found and removed, the Phone commands, backups and the screen.
    /// </summary>
    public class DeviceTests
    {
        [Fact]
        public void APhoneFolderComingAndGoingReachesThePage()
        {
            App.Ensure();
            string dir = App.MakePhone("Phone2");
            // A new folder is reported twice: first as found, with its device.json fields, then as
            // added, with its folder name as the ID.
            Assert.Equal("Model X", (string)App.Answer("ResponseFoundDevice")["Value"]["Model"]);
            Assert.Equal("Phone2", (string)App.Answer("ResponseAddDevice")["ID"]);
            Assert.Equal("Android", App.Param("GetPlatform", new { ID = "Phone2" }));
            Directory.Delete(dir, true);
            Assert.Equal("Phone2", (string)App.Answer("ResponseDeleteDevice")["ID"]);
            // Once the phone is removed, commands for its ID answer with the not-found text, and
            // GetParam answers with an empty string.
            Assert.Equal("ID不存在。", (string)Value("PhoneGetDeviceInfo", new { ID = "Phone2" }));
            Assert.Equal(string.Empty, App.Param("GetPlatform", new { ID = "Phone2" }));
        }

        [Fact]
        public void PhoneCommandsReachTheDeviceAndTheMonitor()
        {
            Assert.True((bool)Value("PhoneConnect", new { ID = "Phone1" }));
            Assert.True((bool)Value("PhoneGetDeviceInfo", new { ID = "Phone1" })["Connected"]);
            Assert.True((bool)Value("PhoneSetDeviceName", new { ID = "Phone1", Name = "Renamed" }));
            Assert.Equal("Renamed", (string)Value("PhoneGetDeviceInfo", new { ID = "Phone1" })["Name"]);
            Value("PhoneSetDeviceName", new { ID = "Phone1", Name = "Phone1" });
            // An unknown Op is refused with ERROR_NotSupport.
            Assert.Equal("ERROR_NotSupport", (string)Value("PhoneDeviceInvoke", new { ID = "Phone1", Op = "Fly" }));
            Assert.Equal("0", (string)Value("UtilMonitorInvoke", new { Key = "GetAllowIOSWIFI", Value = "SN-Phone1" }));
            // The code matches the VCode that MakePhone wrote: "1234" followed by the name.
            Assert.Equal("Phone1", (string)Value("UtilVCodeConnect", new { Code = "1234Phone1" }));
            // Besides the answer, the page also gets a MonitorVCodeConnect call naming the phone.
            App.Page.Wait(l => l == "MonitorVCodeConnect(\"Phone1\")");
            Assert.Equal("ERROR_NotFound", (string)Value("UtilVCodeConnect", new { Code = "0000" }));
            // DeleteDevice is answered by a ResponsePhoneDisConnect call; the phone stays known
            // but is disconnected.
            App.Send("DeleteDevice", new { ID = "Phone1" });
            Assert.True((bool)App.Answer("ResponsePhoneDisConnect")["Value"]);
            Assert.False((bool)Value("PhoneGetDeviceInfo", new { ID = "Phone1" })["Connected"]);
            // Without an ID, the whole answer is read, and its Status is 0.
            Assert.Equal(0, (int)App.Call("PhoneConnect", new { })["Status"]);
        }

        [Fact]
        public void ConnectModeAndWifiParams()
        {
            App.Ensure();
            // Param answers are strings: "USB" comes from device.json, booleans come as "True" or
            // "False", and an unknown phone reads as "False".
            Assert.Equal("USB", App.Param("GetConnectMode", new { ID = "Phone1" }));
            Assert.Equal("True", App.Param("SetAllowIOSWIFI", new { ID = "Phone1", State = true }));
            Assert.Equal("True", App.Param("GetAllowIOSWIFI", new { ID = "Phone1" }));
            App.Param("SetAllowIOSWIFI", new { ID = "Phone1", State = false });
            Assert.Equal("False", App.Param("GetAllowIOSWIFI", new { ID = "Phone1" }));
            Assert.Equal("False", App.Param("GetAllowIOSWIFI", new { ID = "NoPhone" }));
        }

        [Fact]
        public void BackupAndRestoreThroughTheBackupsList()
        {
            string readme = Path.Combine(App.PhonesDir, "Phone1", "File", "readme.txt");
            string file = (string)Value("PhoneBackup", new { ID = "Phone1" });
            // The backup is written under the configured backup folder.
            Assert.StartsWith(Program.AppSettings.BackupDir, file);
            // Answer skipped the progress lines, so they are still in the buffer, and one of them
            // must report 100.
            Assert.True(App.Page.Has(l => l.StartsWith("ResponsePhoneBackup(") && l.Contains("\"Progress\":100")));
            var info = Value("UtilGetBackupDirectoryInfo", new { });
            Assert.Contains(info["Backups"], b => (string)b["Path"] == file && (long)b["Size"] > 0);
            File.Delete(readme);
            Value("PhoneSetDeviceName", new { ID = "Phone1", Name = "Renamed" });
            Assert.Equal(file, (string)Value("PhoneRestore", new { ID = "Phone1", Path = file }));
            Assert.Equal("readme", File.ReadAllText(readme));
            // The restore brings back the deleted file but keeps the name that was set after the
            // backup.
            Assert.Equal("Renamed", (string)Value("PhoneGetDeviceInfo", new { ID = "Phone1" })["Name"]);
            Value("PhoneSetDeviceName", new { ID = "Phone1", Name = "Phone1" });
            // A path that is not a backup is answered with ERROR_NotFound.
            Assert.Equal("ERROR_NotFound", (string)Value("PhoneRestore", new { ID = "Phone1", Path = readme }));
        }

        [Fact]
        public void TheScreenIsShownSavedAndSet()
        {
            App.Send("PhoneRefreshScreen", new { ID = "Phone1" });
            Assert.StartsWith("data:image/png;base64,", (string)App.Answer("ResponsePhoneRefreshScreen")["Value"]);
            string file = Path.Combine(App.Root, "screen.png");
            Assert.Equal(file, (string)Value("PhoneScreenToFile", new { ID = "Phone1", Path = file }));
            using (var image = System.Drawing.Image.FromFile(file))
            {
                // The saved screen image is 360×640.
                Assert.Equal(new System.Drawing.Size(360, 640), image.Size);
            }
            Assert.StartsWith(Program.AppSettings.ScreenshotDir, (string)Value("PhoneScreenToDirectory", new { ID = "Phone1" }));
            Assert.True(File.Exists((string)Value("MirrorScreenShot", new { ID = "Phone1" })));
            Assert.True((bool)Value("PhoneScreenToFullScreen", new { ID = "Phone1" }));
            // Full screen opens a window that holds a PictureBoxEx; it is closed so that it does
            // not stay open for later tests.
            App.Close(App.WaitForForm(f => f.Controls.OfType<Component.X.Controls.PictureBoxEx>().Any()));
            Assert.True((bool)Value("PhoneSetWallpaper", new { ID = "Phone1", Items = new[] { "Camera/a.png" } }));
            // The wallpaper choice is stored in the phone's device.json.
            Assert.Contains("Camera/a.png", File.ReadAllText(Path.Combine(App.PhonesDir, "Phone1", "device.json")));
            Assert.Equal("ERROR_NotFound", (string)Value("PhoneSetWallpaper", new { ID = "Phone1", Items = new[] { "none.png" } }));
        }
    }
}
