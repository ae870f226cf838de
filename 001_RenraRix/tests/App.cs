/*
 * Starts the whole program once per test run and lets the tests drive it the way the page would.
 * The static constructor moves every data folder, log and remote URL under a fresh temporary
 * folder and the local TestServer. It then creates Phone1, routes standard output into PageOutput,
 * runs the main form on its own STA thread and waits until Phone1 is reported. Commands go in
 * through the form's XWebView.Call, answers come back as output lines that PageOutput collects and
 * Answer parses, and TestServer keeps posted bodies for WaitForPost. Every test shares this one
 * program and one output buffer, so parallel test runs are turned off.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Util.Extension;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenraRix.Tests
{
    /// <summary>
    /// The program started once as Main starts it, on its own UI thread; the page's calls go
    /// through the browser stand-in, and its answers are read from standard output.
    /// </summary>
    internal static class App
    {
        /// <summary>
        /// A new folder for each run, so runs never see each other's files.
        /// </summary>
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "RenraRixTests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Field initializers run before the static constructor body, so this captures the real
        /// console before Console.SetOut replaces it.
        /// </summary>
        public static readonly PageOutput Page = new PageOutput();
        /// <summary>
        /// The port must match the URLs written into the settings below.
        /// </summary>
        public static readonly TestServer Server = new TestServer(18766);

        static App()
        {
            // These are redirected before Program.Start, so nothing the program writes lands in
            // the real user folders.
            Global.AppdataDir = Path.Combine(Root, "AppData");
            License.SaveLocation = Path.Combine(Root, "License");
            Zenvitor.Infrastructure.Utility.Log.LogFile = Path.Combine(Root, "app.log");
            Zenvitor.CommUtilities.Config.CommUtilitiesLogFile = Path.Combine(Root, "comm.log");
            RenraRix.Properties.Settings.Default["UpdateUrl"] = "http://127.0.0.1:18766/update.xml";
            RenraRix.Properties.Settings.Default["FeedbackUrl"] = "http://127.0.0.1:18766/feedback";
            // The report URL lives in another assembly's settings class, which is reached by
            // reflection through its static Default property.
            var lorviVioSettings = typeof(LorviVio.ZenvitorReport).Assembly.GetType("LorviVio.My.MySettings");
            ((System.Configuration.ApplicationSettingsBase)lorviVioSettings.GetProperty("Default").GetValue(null))["ReportUrl"] = "http://127.0.0.1:18766/report";
            // Made before the program starts, so the phone is already there at startup; the
            // constructor waits below for the line reporting its add.
            MakePhone("Phone1");
            // Must come before the UI thread starts, or early page output would reach only the
            // console.
            Console.SetOut(Page);
            var shown = new ManualResetEvent(false);
            var ui = new Thread(() =>
            {
                Program.Start();
                // Hooked before Application.Run, so the first Shown cannot be missed.
                Program.MainForm.Shown += (sender, args) => shown.Set();
                Application.Run(Program.MainForm);
            });
            // Windows Forms needs a single-threaded apartment; as a background thread, it does not
            // keep the test process alive.
            ui.SetApartmentState(ApartmentState.STA);
            ui.IsBackground = true;
            ui.Start();
            // Waits up to 60 s for the form to show, then for Phone1's add line, which Page.Wait
            // removes from the buffer.
            shown.WaitOne(60000);
            Page.Wait(l => l.StartsWith("ResponseAddDevice(") && l.Contains("Phone1"));
        }

        public static string PhonesDir
        {
            get { return Path.Combine(Global.XPhoneDataDir, "Phones"); }
        }

        /// <summary>
        /// A phone folder with two photos, two files and the device.json the stand-in reads.
        /// </summary>
        public static string MakePhone(string name)
        {
            string dir = Path.Combine(Global.XPhoneDataDir, "Phones", name);
            Directory.CreateDirectory(Path.Combine(dir, "Photo", "Camera"));
            Directory.CreateDirectory(Path.Combine(dir, "File", "Download"));
            File.WriteAllText(Path.Combine(dir, "Photo", "Camera", "a.png"), "not an image");
            File.WriteAllText(Path.Combine(dir, "Photo", "Camera", "b.png"), "not an image");
            File.WriteAllText(Path.Combine(dir, "File", "readme.txt"), "readme");
            File.WriteAllText(Path.Combine(dir, "File", "Download", "c.txt"), "c");
            File.WriteAllText(Path.Combine(dir, "device.json"), new JObject { ["Name"] = name, ["Model"] = "Model X", ["SerialNum"] = "SN-" + name, ["Platform"] = "Android", ["ConnectMode"] = "USB", ["VCode"] = "1234" + name }.ToString());
            return dir;
        }

        public static void Ensure()
        {
            Assert.NotNull(Program.MainForm);
        }

        private static string Json(string key, object value)
        {
            // Formatting.None keeps the command on one line, and a null value becomes JSON null
            // rather than a missing key; Json("PhoneConnect", new { ID = "Phone1" }) gives
            // {"Key":"PhoneConnect","Value":{"ID":"Phone1"}}.
            return new JObject { ["Key"] = key, ["Value"] = value == null ? null : JToken.FromObject(value) }.ToString(Newtonsoft.Json.Formatting.None);
        }

        public static void Send(string key, object value)
        {
            Ensure();
            // Returns without waiting; the answer must be collected afterwards with Answer or
            // Page.Wait.
            Program.MainForm.XWebView.Call("PowerSuperCall " + Json(key, value));
        }

        /// <summary>
        /// Sends the command and returns the argument of the page's Response&lt;key&gt; call.
        /// </summary>
        public static JToken Call(string key, object value)
        {
            // The answering function is the key with "Response" in front: PhoneConnect is answered
            // through ResponsePhoneConnect.
            Send(key, value);
            return Answer("Response" + key);
        }

        /// <summary>
        /// The Value of the answer to the command.
        /// </summary>
        public static JToken Value(string key, object value)
        {
            return Call(key, value)["Value"];
        }

        /// <summary>
        /// The argument of the next call of the page function that is not a progress report.
        /// </summary>
        public static JToken Answer(string function)
        {
            // Progress lines are skipped but left in the buffer, so a test can still look for them
            // with Page.Has.
            string line = Page.Wait(l => l.StartsWith(function + "(") && !l.Contains("\"Progress\""));
            // Strips the function name, the "(" and the final ")": for "ResponseX" (9 characters)
            // and the line ResponseX({"Value":1}), the substring starts at 10 and is 11 characters
            // shorter than the line, which leaves {"Value":1}.
            return JToken.Parse(line.Substring(function.Length + 1, line.Length - function.Length - 2));
        }

        public static string Param(string key, object value = null)
        {
            Ensure();
            // Unlike Send, GetParam answers at once, as the string return value.
            return Program.MainForm.XWebView.Call("GetParam " + Json(key, value));
        }

        public static T OnUi<T>(Func<T> func)
        {
            // Runs func on the UI thread and blocks until it returns; Invoke returns object, hence
            // the cast.
            return (T)Program.MainForm.Invoke(func);
        }

        /// <summary>
        /// Waits for an open window that matches, and returns it.
        /// </summary>
        public static Form WaitForForm(Func<Form, bool> match)
        {
            // 300 tries, 100 ms apart, which is about 30 s.
            for (int i = 0; i < 300; i++)
            {
                try
                {
                    // ToArray takes a snapshot of the open forms; if the collection changes while
                    // this thread reads it, InvalidOperationException is caught and the next try
                    // follows.
                    var form = Application.OpenForms.Cast<Form>().ToArray().FirstOrDefault(match);
                    if (form != null)
                    {
                        return form;
                    }
                }
                catch (InvalidOperationException)
                {
                }
                Thread.Sleep(100);
            }
            throw new TimeoutException("no such window");
        }

        /// <summary>
        /// The text of a message box (Mono's MessageBoxForm).
        /// </summary>
        public static string MessageBoxText(Form form)
        {
            // Reads a private field by its name; a form type without that field gives null.
            var field = form.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            return field == null ? null : (string)field.GetValue(form);
        }

        public static void Close(Form form)
        {
            // BeginInvoke queues the close on the form's own thread and does not wait for it.
            form.BeginInvoke(new Action(form.Close));
        }
    }

    /// <summary>
    /// Standard output as the page sees it: one line for each script the program runs.
    /// </summary>
    internal class PageOutput : TextWriter
    {
        /// <summary>
        /// The console from before the redirection; every character is echoed there as well.
        /// </summary>
        private readonly TextWriter _console = Console.Out;
        private readonly List<string> _lines = new List<string>();
        private readonly StringBuilder _current = new StringBuilder();

        public override Encoding Encoding
        {
            get { return Encoding.UTF8; }
        }

        /// <summary>
        /// TextWriter's other Write overloads end up here one character at a time, so this is the
        /// only override needed.
        /// </summary>
        public override void Write(char value)
        {
            _console.Write(value);
            lock (_lines)
            {
                // A line is complete only at "\n", and a trailing "\r" is dropped, so Windows line
                // ends compare equal; waiters are woken for every new line.
                if (value == '\n')
                {
                    _lines.Add(_current.ToString().TrimEnd('\r'));
                    _current.Clear();
                    Monitor.PulseAll(_lines);
                }
                else
                {
                    _current.Append(value);
                }
            }
        }

        /// <summary>
        /// Takes the first line that matches out of what was written, waiting up to 30 s.
        /// </summary>
        public string Wait(Func<string, bool> match)
        {
            // One 30 s deadline for the whole wait, not one per wake-up.
            var until = DateTime.Now.AddSeconds(30);
            lock (_lines)
            {
                while (true)
                {
                    // The oldest match is taken and removed, so the same line cannot answer two
                    // waits.
                    int index = _lines.FindIndex(l => match(l));
                    if (index >= 0)
                    {
                        string line = _lines[index];
                        _lines.RemoveAt(index);
                        return line;
                    }
                    var left = until - DateTime.Now;
                    if (left <= TimeSpan.Zero)
                    {
                        // The message lists the lines still unclaimed, which shows what arrived
                        // instead.
                        throw new TimeoutException("page got no such call; it got: " + string.Join(" | ", _lines));
                    }
                    // Releases the lock while waiting; the PulseAll in Write wakes it to search
                    // again.
                    Monitor.Wait(_lines, left);
                }
            }
        }

        public bool Has(Func<string, bool> match)
        {
            lock (_lines)
            {
                // Only looks: unlike Wait, it removes nothing.
                return _lines.Any(match);
            }
        }
    }

    /// <summary>
    /// The vendor's servers for the tests: GET answers from Files, POST is kept in Posts and
    /// answered "ok".
    /// </summary>
    internal class TestServer
    {
        public readonly Dictionary<string, string> Files = new Dictionary<string, string>();
        public readonly List<KeyValuePair<string, string>> Posts = new List<KeyValuePair<string, string>>();

        public TestServer(int port)
        {
            // Listens only on the loopback address and the given port.
            var listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            // Serves one request at a time on a background thread, in a loop that runs until the
            // process ends.
            new Thread(() =>
            {
                while (true)
                {
                    var context = listener.GetContext();
                    string path = context.Request.Url.AbsolutePath;
                    string body;
                    if (context.Request.HttpMethod == "POST")
                    {
                        using (var reader = new StreamReader(context.Request.InputStream))
                        {
                            // Test threads read Posts in WaitForPost, hence the lock.
                            lock (Posts)
                            {
                                Posts.Add(new KeyValuePair<string, string>(path, reader.ReadToEnd()));
                            }
                        }
                        body = "ok";
                    }
                    else if (!Files.TryGetValue(path, out body))
                    {
                        // A GET to a path that is not in Files gets a 404 with an empty body.
                        context.Response.StatusCode = 404;
                        body = string.Empty;
                    }
                    var bytes = Encoding.UTF8.GetBytes(body);
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
        }

        public string WaitForPost(string path)
        {
            for (int i = 0; i < 300; i++)
            {
                lock (Posts)
                {
                    var post = Posts.FirstOrDefault(p => p.Key == path);
                    // KeyValuePair is a struct, so FirstOrDefault yields a default pair, whose Key
                    // is null, when nothing matches.
                    if (post.Key != null)
                    {
                        // Removed, so a later wait for the same path needs a new post.
                        Posts.Remove(post);
                        return post.Value;
                    }
                }
                Thread.Sleep(100);
            }
            throw new TimeoutException("nothing posted to " + path);
        }
    }
}
