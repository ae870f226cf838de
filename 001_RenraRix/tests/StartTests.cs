/*
 * Drives the running program end to end through the App helper: page calls go in through the web
 * view's Call method or App.Send, App.Param and App.Call, and the test reads back window state,
 * script lines written to the page, files on disk and posts received by App.Server. The covered
 * areas are start-up, window commands, file dialogs, update checks, settings, languages, licence,
 * feedback, sign-in windows and the informational GetParam keys. Several tests change shared state
 * such as the language, the export folder or the licence file.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Component.X;
using RenraRix.Data.ConfigFile;
using Xunit;

namespace RenraRix.Tests
{
    /// <summary>
    /// The program's start, window commands, updates, settings, language, licence, report,
    /// feedback, sign-in and the other GetParam keys.
    /// </summary>
    public class StartTests
    {
        [Fact]
        public void StartLoadsSettingsShowsThePageAndReports()
        {
            App.Ensure();
            Assert.True(File.Exists(Global.SettingsFile));
            Assert.Contains("Language=English", File.ReadAllText(Global.SettingsFile));
            Assert.True(Directory.Exists(Program.AppSettings.BackupDir));
            Assert.Contains("WebBoundData", Program.MainForm.XWebView.Html);
            Assert.True(App.OnUi(() => Program.MainForm.Visible));
            // The body arrives as "content=" followed by Base64 whose decoded text is itself
            // Base64, so it is decoded twice to reach the plain report.
            string report = Encoding.UTF8.GetString(Convert.FromBase64String(Encoding.UTF8.GetString(Convert.FromBase64String(App.Server.WaitForPost("/report").Substring("content=".Length)))));
            // Fifteen fields joined by '&' means the report text holds exactly fourteen
            // ampersands.
            Assert.Equal(15, report.Split('&').Length);
        }

        [Fact]
        public void WindowCommandsChangeTheWindow()
        {
            App.Send("SetFormCaption", new { Caption = "Phones" });
            App.Send("SetFormRect", new { Left = 10, Top = 20, Width = 900, Height = 600 });
            // The value 2 is sent as the command's whole payload rather than as an object.
            App.Send("HitTest", 2);
            App.Send("MainFormRestorePadding", new { });
            // The pause gives the window time to apply the queued commands before they are read
            // back.
            Thread.Sleep(500);
            Assert.Equal("Phones", App.OnUi(() => Program.MainForm.Text));
            Assert.Equal(new System.Drawing.Size(900, 600), App.OnUi(() => Program.MainForm.Size));
            // After MainFormRestorePadding the padding must equal the form's own EdgeThickness.
            Assert.Equal(Program.MainForm.EdgeThickness, App.OnUi(() => Program.MainForm.Padding));
            App.Send("SetFormFullScreen", new { IsRestore = false });
            Thread.Sleep(500);
            Assert.Equal(FormBorderStyle.None, App.OnUi(() => Program.MainForm.FormBorderStyle));
            App.Send("SetFormFullScreen", new { IsRestore = true });
            Thread.Sleep(500);
            Assert.Equal(FormBorderStyle.Sizable, App.OnUi(() => Program.MainForm.FormBorderStyle));
            // Leaving full screen must bring back the 900 by 600 size set before, so the bounds
            // are kept across the switch.
            Assert.Equal(new System.Drawing.Size(900, 600), App.OnUi(() => Program.MainForm.Size));
            App.Send("ShowTool", new { });
            // The prefix check accepts a script line for developer tools either shown or disabled.
            App.Page.Wait(l => l.StartsWith("// developer tools"));
        }

        [Fact]
        public void WebViewsAreReleasedAndDisabledButtonsFade()
        {
            App.Ensure();
            Assert.True(App.OnUi(() =>
            {
                var view = new RenraRix.Component.X.Controls.XWebView(Program.MainForm);
                view.Dispose();
                return view.IsDisposed;
            }));
            // The red pixel starts fully opaque (alpha 255). A disabled button is expected to draw
            // its image at about half opacity, so alpha must land between 120 and 135, around 127.
            Assert.InRange(App.OnUi(() =>
            {
                var normal = new System.Drawing.Bitmap(4, 4);
                normal.SetPixel(0, 0, System.Drawing.Color.Red);
                using (var button = new Zenvitor.AudioRecorder.Free.Controls.Common.ImageButton { NormalImage = normal })
                {
                    button.Enabled = false;
                    return (int)((System.Drawing.Bitmap)button.Image).GetPixel(0, 0).A;
                }
            }), 120, 135);
        }

        [Fact]
        public void FileDialogsAnswerWhatIsChosen()
        {
            App.Ensure();
            // The closer thread starts first because the dialog opens during the call. Closing it
            // without a choice yields an empty JSON array for open and an empty string for save.
            new Thread(() => App.Close(App.WaitForForm(f => f.Modal))).Start();
            Assert.Equal("[]", App.Param("UtilGetDialogOpenFiles", new { Filter = "Text|*.txt" }));
            new Thread(() => App.Close(App.WaitForForm(f => f.Modal))).Start();
            Assert.Equal(string.Empty, App.Param("UtilGetDialogSaveFile", new { FileName = "a.txt" }));
        }

        [Fact]
        public void ACallWithoutKeyGoesToThePhoneManager()
        {
            App.Send("ReloadWebkit", new { });
            // ReloadWebkit is expected to reload the page ignoring the cache.
            App.Page.Wait(l => l == "location.reload(true)");
            Program.MainForm.XWebView.Call("PowerSuperCall not json");
            // Text that is not JSON is answered with a script named after that text and carrying
            // an error message.
            App.Page.Wait(l => l.StartsWith("not json(") && l.Contains("非json"));
            Program.MainForm.XWebView.Call("PowerSuperCall {\"Value\":1}");
            // Valid JSON with no Key member is answered with a different error message.
            App.Page.Wait(l => l.Contains("无Key"));
        }

        [Fact]
        public void CheckUpdatesShowsTheNewVersionAndThenTheLatestVersionMessage()
        {
            // The served feed offers version 9.1 with a changelog and a push note whose
            // HTML-escaped content "News" becomes page text.
            App.Server.Files["/update.xml"] = "<item><version>9.1</version><url>http://127.0.0.1:18766/setup.zip</url><changelog>Notes</changelog><push height=\"80\"><en>&lt;p&gt;News&lt;/p&gt;</en></push></item>";
            App.Send("CheckUpdates", new { });
            Func<Form, bool> offered = f => f.GetType().Name == "frmUpdate" && f.Controls.Cast<System.Windows.Forms.Control>().Any(c => c.Text.Contains("( V9.1 )"));
            var update = App.WaitForForm(offered);
            update.Invoke(new Action(() => ((Button)update.Controls["buttonRemindLater"]).PerformClick()));
            // Choosing "Remind me later" must still write the push note to push.html in the app
            // data folder.
            Assert.Contains("News", File.ReadAllText(Path.Combine(Global.AppdataDir, "push.html")));

            // While "Remind me later" holds, an automatic check shows nothing; a manual one does.
            App.OnUi(() => { Program.MainForm.CheckForUpdates(false); return true; });
            // The pause leaves the automatic check enough time to open a form if it were going to.
            Thread.Sleep(1500);
            Assert.DoesNotContain(Application.OpenForms.Cast<Form>().ToArray(), f => f.GetType().Name == "frmUpdate");
            App.Send("CheckUpdates", new { });
            App.Close(App.WaitForForm(offered));

            // With 2.4.4 served, the test expects the check to find nothing newer and show the
            // latest-version message.
            App.Server.Files["/update.xml"] = "<item><version>2.4.4</version></item>";
            App.Send("CheckUpdates", new { });
            var latest = App.WaitForForm(f => App.MessageBoxText(f) == "You are using the latest version!");
            App.Close(latest);
        }

        [Fact]
        public void SettingsAreReadAndSetWithTheFolderMove()
        {
            var settings = JToken.Parse(App.Param("GetSettings"));
            Assert.Equal("pro", (string)settings["AppType"]);
            // The settings JSON must carry no FileName member.
            Assert.Null(settings["FileName"]);
            Directory.CreateDirectory(Program.AppSettings.ExportDir);
            File.WriteAllText(Path.Combine(Program.AppSettings.ExportDir, "kept.txt"), "x");
            string moved = Path.Combine(App.Root, "Export2");
            // IsMove asks for the folder contents to move too. The call answers true, and the new
            // folder is stored in memory and in the settings file.
            Assert.True((bool)App.Call("UtilSetSettings", new { Key = "ExportDir", Value = moved, IsMove = true })["Value"]);
            Assert.Equal(moved, Program.AppSettings.ExportDir);
            Assert.Contains("ExportDir=" + moved, File.ReadAllText(Global.SettingsFile));
            // The file may be moved after the call returns, so this polls up to 50 times at 100
            // ms, about five seconds.
            for (int i = 0; i < 50 && !File.Exists(Path.Combine(moved, "kept.txt")); i++)
            {
                Thread.Sleep(100);
            }
            Assert.True(File.Exists(Path.Combine(moved, "kept.txt")));
        }

        [Fact]
        public void LanguagesAreListedAndSwitched()
        {
            var all = JToken.Parse(App.Param("GetAllLanguage"))["languages"];
            Assert.Contains(all, l => (string)l["code"] == "German" && (string)l["name"] == "Deutsch");
            Program.MainForm.XWebView.Call("GetParam {\"Key\":\"SetCurLanguage\",\"Value\":{\"Language\":\"German\"}}");
            Assert.Equal("German", (string)JToken.Parse(App.Param("GetCurLanguage"))["language"]);
            Assert.Equal("Rückmeldung", Program.MainForm.XWebView.Call("GetLanguage langFeedback false"));
            Assert.Equal("Forum", Program.MainForm.XWebView.Call("GetLanguage langForum false"));
            // A key with no text in the current language comes back as the key itself.
            Assert.Equal("NoSuchText", Program.MainForm.XWebView.Call("GetLanguage NoSuchText false"));
            // The setting is checked after a pause, since it may be saved after the language
            // switch.
            Thread.Sleep(300);
            Assert.Equal("German", Program.AppSettings.Language);
            // Switching back to English keeps the language predictable for the other tests.
            Program.MainForm.XWebView.Call("GetParam {\"Key\":\"SetCurLanguage\",\"Value\":{\"Language\":\"English\"}}");
            Assert.Equal("English", (string)JToken.Parse(App.Param("GetCurLanguage"))["language"]);
        }

        [Fact]
        public void TheLicenceRefusesEveryCodeAndTheTrialStays()
        {
            Assert.Equal("3", App.Param("GetTrialLeftDays"));
            string file = Path.Combine(License.SaveLocation, "license.dat");
            // Keeping the first line and replacing the next two with an address and code makes the
            // licence file hold a registration that must not be accepted.
            File.WriteAllLines(file, new[] { File.ReadAllLines(file)[0], "forged@example.org", "AAAA-BBBB" });
            Assert.Equal("0", App.Param("GetRegisterState"));
            // Registering with the same code gives status 0, and the reported e-mail then stays
            // the Windows user name.
            Assert.Equal(0, (int)App.Call("Register", new { Email = "a@b.c", Code = "AAAA-BBBB" })["Value"]["status"]);
            Assert.Equal(Environment.UserName, App.Param("GetRegisterEmail"));
            Assert.Equal(1, (int)App.Call("RegisterClearInfo", new { })["Value"]["status"]);
        }

        [Fact]
        public void FeedbackIsPostedWithItsLogs()
        {
            // The log written here must appear in the posted feedback, checked below as "log
            // line".
            File.WriteAllText(Zenvitor.CommUtilities.Config.CommUtilitiesLogFile, "log line");
            var answer = XDataReport.ReportFeedback("{\"notes\":\"It works\",\"contact\":\"me@example.org\",\"page\":\"contacts\"}", true);
            Assert.Equal(1, (int)((JToken)answer)["status"]);
            string post = App.Server.WaitForPost("/feedback");
            Assert.Contains("It works", post);
            Assert.Contains("me@example.org", post);
            // The page name is posted under a field named param_page.
            Assert.Contains("param_page", post);
            Assert.Contains("log line", post);

            App.Send("ShowFeedback", new { });
            var form = App.WaitForForm(f => f.Text == "Feedback");
            App.OnUi(() =>
            {
                form.Controls["Description"].Text = "From the window";
                ((Button)form.Controls["Send"]).PerformClick();
                return true;
            });
            post = App.Server.WaitForPost("/feedback");
            Assert.Contains("From the window", post);
            // The window's post is multipart form data with an apptype field holding "pro".
            Assert.Contains("name=\"apptype\"\r\n\r\npro\r\n", post);
            App.Close(form);
        }

        [Fact]
        public void SignInWindowsAreTheStandIn()
        {
            App.Send("ShowAccountCenter", new { });
            App.Send("ShowPassportTrialReminder", new { });
            Thread.Sleep(500);
            // Only the last window's text is kept, so after both commands it is the trial reminder
            // showing three days.
            Assert.Equal("Trial: 3 day(s) left.", Zenvitor.CommUtilities.Passport.Passport.Instance.LastShown);
        }

        [Fact]
        public void AssociationAndInfoParams()
        {
            // The false argument means a missing key raises no error, so the association check
            // always starts from false.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\Classes\" + Application.ProductName + ".apk", false);
            Assert.Equal("False", App.Param("CheckAssociation"));
            App.Param("SetAssociation");
            Assert.Equal("True", App.Param("CheckAssociation"));
            Assert.Equal("http://www.vendor.example/support/support.html", (string)JToken.Parse(App.Param("GetUrlInfo"))["Support"]);
            var appInfo = JToken.Parse(App.Param("GetAppInfo"));
            Assert.Equal(Environment.UserName, (string)appInfo["UserName"]);
            // GetAppInfo must not expose the licence save location.
            Assert.Null(appInfo["LicenseSaveLocation"]);
            Assert.Equal("0", App.Param("GetIsOnlineVersion"));
            Assert.Equal("False", App.Param("ExistsIOSRecorder"));
            // An unknown key gives an empty string, not an error.
            Assert.Equal(string.Empty, App.Param("NoSuchKey"));
            Assert.StartsWith("data:image/png;base64,", App.Param("UtilGetIcon", new { Path = Global.SettingsFile }));
        }
    }
}
