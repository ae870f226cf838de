/*
 * Exercises the utility commands the program carries out on this computer: clipboard, tips,
 * directory dialog, log export, QR code, wallpaper, module and process starts, and relative paths.
 * It also checks how requests without an ID or with an unsupported key are answered. Value,
 * imported statically from App, returns the Value member of a command's answer.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Util.Extension;
using Xunit;
using static RenraRix.Tests.App;

namespace RenraRix.Tests
{
    /// <summary>
    /// The commands done on this computer, and the answers to requests the manager can't take.
    /// </summary>
    public class UtilTests
    {
        [Fact]
        public void ClipboardTipsAndDirectoryDialog()
        {
            Assert.True((bool)Value("UtilClipboardSet", new { Text = "copied" }));
            Assert.Equal("copied", App.OnUi(() => Clipboard.GetText()));
            Assert.Contains("AnimateWindow", (string)Value("UtilShowTips", new { Text = "Done" }));
            App.Send("UtilGetDialogDirectory", new { Path = App.Root });
            App.Close(App.WaitForForm(f => f.Modal));
            // A cancelled directory dialog is answered later under the key
            // ResponseUtilGetDialogDirectory with an empty path.
            Assert.Equal(string.Empty, (string)App.Answer("ResponseUtilGetDialogDirectory")["Value"]);
        }

        [Fact]
        public void LogsAreSavedAsOneZip()
        {
            App.Ensure();
            File.WriteAllText(Zenvitor.CommUtilities.Config.CommUtilitiesLogFile, "comm");
            string file = (string)Value("UtilSaveLogAs", new { Path = Path.Combine(App.Root, "logs.zip") });
            using (var zip = ZipFile.OpenRead(file))
            {
                Assert.Contains(zip.Entries, e => e.Name == "comm.log");
            }
        }

        [Fact]
        public void QrCodeAndWallpaper()
        {
            string qr = (string)Value("UtilCreateWifiScanQRCode", new { Text = "WIFI:S:home;T:WPA;P:secret;;" });
            using (var image = System.Drawing.Image.FromStream(new MemoryStream(Convert.FromBase64String(qr.Substring("data:image/png;base64,".Length)))))
            {
                Assert.True(image.Width > 100);
            }
            Assert.Contains("SystemParametersInfo", (string)Value("UtilSetWallpaper", new { Path = "/tmp/x.png" }));
        }

        [Fact]
        public void ModulesAreStartedWithTheirArguments()
        {
            string dir = Path.Combine(Application.StartupPath, "TestModule");
            Directory.CreateDirectory(dir);
            string script = Path.Combine(dir, "module.sh");
            string output = Path.Combine(App.Root, "module.txt");
            // The script writes its arguments to module.txt, so the test can see exactly what the
            // program passed.
            File.WriteAllText(script, "#!/bin/sh\necho \"$@\" > " + output + "\n");
            System.Diagnostics.Process.Start("chmod", "+x " + script).WaitForExit();
            // The arguments arrive URL-escaped. Once unescaped, the shell groups "b c" as one
            // argument, and echo joins them as "-a b c".
            Assert.Equal(script, (string)Value("UtilUpdateModule", new { Name = "Test", ID = 1, Type = "pm", Execute = true, Directory = "TestModule", File = "module.sh", Arguments = Uri.EscapeDataString("-a \"b c\"") }));
            for (int i = 0; i < 50 && !File.Exists(output); i++)
            {
                Thread.Sleep(100);
            }
            Assert.Equal("-a b c", File.ReadAllText(output).Trim());
            string outside = Path.Combine(App.Root, "outside.sh");
            File.WriteAllText(outside, "#!/bin/sh\necho outside > " + output + ".outside\n");
            System.Diagnostics.Process.Start("chmod", "+x " + outside).WaitForExit();
            // A module file outside the program's own folder is refused with ERROR_NotFound and
            // not run.
            Assert.Equal("ERROR_NotFound", (string)Value("UtilUpdateModule", new { Execute = true, Directory = App.Root, File = "outside.sh" }));
            File.Delete(output);
            App.Send("StartProcess", new { Path = outside, Arguments = "" });
            App.Send("ShellOpenUrl", new { Path = outside });
            // This relative path is resolved under the program folder, so this start is allowed
            // and writes "started".
            App.Send("StartProcess", new { Path = Path.Combine("TestModule", "module.sh"), Arguments = "started" });
            for (int i = 0; i < 50 && !File.Exists(output); i++)
            {
                Thread.Sleep(100);
            }
            // The extra pause lets the two outside starts write their file if they were wrongly
            // run.
            Thread.Sleep(500);
            Assert.Equal("started", File.ReadAllText(output).Trim());
            Assert.False(File.Exists(output + ".outside"));
            Directory.Delete(dir, true);
            App.Send("StartAndroidRecorder", new { });
            // With the module folder deleted, the recorder start answers ERROR_NotFound under
            // ResponseUtilUpdateModule.
            Assert.Equal("ERROR_NotFound", (string)App.Answer("ResponseUtilUpdateModule")["Value"]);
        }

        [Fact]
        public void RelativePathsStopAtTheFirstDifferentSegment()
        {
            // Matching stops at the first segment, where a and x differ. The later shared b is not
            // reused, so the result climbs the two levels x and b, then descends a, b, c.
            Assert.Equal(@"..\..\a\b\c", @"C:\a\b\c".RelativeTo(@"C:\x\b"));
        }

        [Fact]
        public void RequestsWithoutIdOrKeyAreAnswered()
        {
            App.Ensure();
            // A request that needs an ID but has none is answered with an error message instead of
            // being run.
            Assert.Equal("参数错误(无ID)。", (string)App.Call("PhotoGetList", new { Album = "Camera" })["Message"]);
            App.Send("UtilFeedback", new { notes = "From the page", contact = "page@example.org" });
            App.Send("Unknown", new { });
            App.Page.Wait(l => l.StartsWith("Unknown(") && l.Contains("未支持的Key"));
            Assert.Contains("From the page", App.Server.WaitForPost("/feedback"));
            // UtilFeedback posts the feedback but writes no line to the page.
            Assert.False(App.Page.Has(l => l.Contains("UtilFeedback")));
        }
    }
}
