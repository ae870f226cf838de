/*
 * Helpers for the common services: an Accept-Language header built from the UI culture, a side log
 * that swallows its own failures, product and URL information read from the common library, a
 * usage report, and feedback posted with log files as a multipart form. Report and Feedback can
 * each run synchronously or on a thread-pool thread, and both write their outcome to Config's log.
 * Feedback also keeps a static list of log files, which the Send button of its window moves into
 * the feedback it posts.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using LorviVio;

namespace Zenvitor.CommUtilities
{
    public static class Utils
    {
        /// <summary>
        /// The Accept-Language value of this user's culture, e.g. "fr-FR,fr;q=0.9,en;q=0.8", or
        /// with withQuality false "fr-FR,fr,en".
        /// </summary>
        public static string GetHttpAcceptLanguage(bool withQuality)
        {
            var culture = CultureInfo.CurrentUICulture;
            var names = new List<string>();
            // The order sets the preference: the full culture name, then its language, then
            // English; duplicates are dropped, so "en-US" gives "en-US", "en" with "en" only once.
            foreach (var name in new[] { culture.Name, culture.TwoLetterISOLanguageName, "en" })
            {
                // Skips the invariant culture's empty name and its "iv" language code, so an
                // invariant UI culture yields just "en".
                if (name.Length > 0 && name != "iv" && !names.Contains(name))
                {
                    names.Add(name);
                }
            }
            // The first name carries no q, and each later one drops by 0.1; invariant formatting
            // keeps a dot as the decimal separator whatever the locale.
            return string.Join(",", names.Select((n, i) => withQuality && i > 0 ? string.Format(CultureInfo.InvariantCulture, "{0};q={1:0.0}", n, 1 - i / 10.0) : n));
        }
    }

    public static class Config
    {
        /// <summary>
        /// Defaults to the same folder as Global.AppdataDir's default, but does not follow later
        /// changes to it.
        /// </summary>
        public static string CommUtilitiesLogFile { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName, "CommUtilities.log");

        internal static void Log(string text)
        {
            // Any failure, such as a locked file or missing rights, is swallowed, so logging never
            // breaks the caller.
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(CommUtilitiesLogFile));
                File.AppendAllText(CommUtilitiesLogFile, string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", DateTime.Now, text, Environment.NewLine));
            }
            catch
            {
            }
        }
    }

    public static class CommInfo
    {
        /// <summary>
        /// The defaults are read once, when CommInfo is first used. LicenseCompare stores nothing
        /// here: it reads and writes License.LicenseCompare directly, whereas LicenseSaveLocation
        /// keeps the value read at construction.
        /// </summary>
        public class AppInfoData
        {
            public string ProductName { get; set; } = Application.ProductName;
            public string Version { get; set; } = Application.ProductVersion;
            public string UserName { get; set; } = Environment.UserName;
            public License.ILicenseCompare LicenseCompare { get { return License.LicenseCompare; } set { License.LicenseCompare = value; } }
            public string LicenseSaveLocation { get; set; } = License.SaveLocation;
            public string ActivateType { get; set; } = "SerialNumber";
        }

        /// <summary>
        /// The vendor's pages for the current language, from the common library.
        /// </summary>
        public class UrlInfoData
        {
            public string Language { get; set; } = "English";
            /// <summary>
            /// Each getter calls the common library again on every read; only Support and Forum
            /// depend on Language, while Update and News are keyed by product name.
            /// </summary>
            public string Support => Convert.ToString(CommProduct.getSupportUrl(Language));
            public string Update => CommProduct.getUpdateUrl(Application.ProductName);
            public string News => CommProduct.getNewsUrl(Application.ProductName);
            public string Forum => CommLanguage.Langs.get_langOnlineForum(Language);
            public string Copyright => CommProduct.Copyright;
        }

        public static AppInfoData AppInfo { get; } = new AppInfoData();

        public static UrlInfoData UrlInfo { get; } = new UrlInfoData();
    }

    public enum enumFeedbackType
    {
        Suggestion,
        Bug,
        Question
    }

    /// <summary>
    /// The usage report of a session, sent through the common library's ZenvitorReport.
    /// </summary>
    public class Report
    {
        private readonly ZenvitorReport _report;
        private string _email = string.Empty;

        public Report(string productName, string version, string appType)
        {
            _report = new ZenvitorReport(productName, version);
            AppType = appType;
        }

        public string AppType { get; private set; }

        public bool StartReport(bool isAsync, string email)
        {
            // Stored before the branch so the queued Send reads it; a null email is sent as an
            // empty one.
            _email = email ?? string.Empty;
            if (isAsync)
            {
                // True here only means the work was queued; the real outcome goes to the log
                // alone.
                ThreadPool.QueueUserWorkItem(state => Send());
                return true;
            }
            return Send();
        }

        /// <summary>
        /// Sends the report of the whole session, as the program closes.
        /// </summary>
        public bool SaveReport()
        {
            // Reuses the email of the last StartReport, or an empty one if none was started.
            return Send();
        }

        private bool Send()
        {
            bool sent = _report.StartReport(_email);
            Config.Log("Report " + AppType + ": " + (sent ? "sent" : "not sent"));
            return sent;
        }
    }

    /// <summary>
    /// A feedback message with its parameters and log files, posted as a form to the feedback URL.
    /// The static members collect log files for the feedback window of SubmitFeedback.
    /// </summary>
    public class Feedback
    {
        /// <summary>
        /// Shared by all instances and threads, hence the locks; it holds files collected for the
        /// next Send in the feedback window, which empties it.
        /// </summary>
        private static readonly List<KeyValuePair<string, bool>> PendingLogs = new List<KeyValuePair<string, bool>>();
        /// <summary>
        /// Pairs of file path and tail-only flag; paths that do not exist when posting are skipped.
        /// </summary>
        private readonly List<KeyValuePair<string, bool>> _logs = new List<KeyValuePair<string, bool>>();
        private readonly Dictionary<string, string> _parameters = new Dictionary<string, string>();
        private readonly string _product;
        private readonly string _version;
        private readonly string _language;
        private readonly string _appType;

        public static string FeedbackUrl { get; set; } = "http://support.vendor.example/feedback.php";

        /// <summary>
        /// The log tail sent of a file added with tailOnly, in bytes.
        /// </summary>
        public const int TailBytes = 64 * 1024;

        public Feedback(string product, string version, string language, string appType, bool isRegistered)
        {
            _product = product;
            _version = version;
            _language = language;
            _appType = appType;
            // Sent with every post; AddParameters can overwrite it.
            _parameters["registered"] = isRegistered ? "1" : "0";
        }

        public string Description { get; set; }

        public string Contact { get; set; }

        public enumFeedbackType FeedbackType { get; set; }

        /// <summary>
        /// The answer of the last post, or the error.
        /// </summary>
        public string Result { get; private set; }

        public void AddParameters(string name, string value)
        {
            // A repeated name replaces the earlier value.
            _parameters[name] = value;
        }

        public void AddLogFile(string file, bool tailOnly = false)
        {
            _logs.Add(new KeyValuePair<string, bool>(file, tailOnly));
        }

        public static void AddLogFile(string file, bool? tailOnly = null)
        {
            lock (PendingLogs)
            {
                // A null flag counts as false, so the whole file is sent.
                PendingLogs.Add(new KeyValuePair<string, bool>(file, tailOnly == true));
            }
        }

        public bool StartFeedback(bool isAsync)
        {
            if (isAsync)
            {
                // True here only means the post was queued; Result and the log show whether it
                // succeeded.
                ThreadPool.QueueUserWorkItem(state => Post());
                return true;
            }
            return Post();
        }

        /// <summary>
        /// Posts as multipart/form-data: the fields, then each log file that exists.
        /// </summary>
        private bool Post()
        {
            try
            {
                // A fresh random boundary for each post, so it is not expected to occur inside a
                // field or log content.
                string boundary = "----" + Guid.NewGuid().ToString("N");
                var body = new MemoryStream();
                // All text parts are UTF-8; log bytes are written raw between them.
                Action<string> write = text =>
                {
                    var bytes = Encoding.UTF8.GetBytes(text);
                    body.Write(bytes, 0, bytes.Length);
                };
                var fields = new Dictionary<string, string>
                {
                    { "product", _product }, { "version", _version }, { "language", _language }, { "apptype", _appType },
                    { "type", FeedbackType.ToString() }, { "description", Description ?? string.Empty }, { "contact", Contact ?? string.Empty }
                };
                // The fixed fields come first, then each extra parameter with a param_ prefix,
                // e.g. registered is sent as param_registered.
                foreach (var field in fields.Concat(_parameters.Select(p => new KeyValuePair<string, string>("param_" + p.Key, p.Value))))
                {
                    write(string.Format("--{0}\r\nContent-Disposition: form-data; name=\"{1}\"\r\n\r\n{2}\r\n", boundary, field.Key, field.Value));
                }
                // Existence is checked once here; a file that vanishes before it is read throws,
                // and the whole post fails through the catch below.
                foreach (var log in _logs.Where(l => File.Exists(l.Key)))
                {
                    byte[] content = File.ReadAllBytes(log.Key);
                    // Keeps only the last 64 KiB, e.g. a 100,000-byte log added with tailOnly
                    // sends bytes 34,464 to 99,999.
                    if (log.Value && content.Length > TailBytes)
                    {
                        content = content.Skip(content.Length - TailBytes).ToArray();
                    }
                    write(string.Format("--{0}\r\nContent-Disposition: form-data; name=\"log\"; filename=\"{1}\"\r\nContent-Type: text/plain\r\n\r\n", boundary, Path.GetFileName(log.Key)));
                    body.Write(content, 0, content.Length);
                    write("\r\n");
                }
                // The boundary with two trailing dashes closes the body.
                write("--" + boundary + "--\r\n");
                // With Proxy null the request goes straight to the server, bypassing any system
                // proxy.
                using (var client = new WebClient { Proxy = null })
                {
                    client.Headers[HttpRequestHeader.ContentType] = "multipart/form-data; boundary=" + boundary;
                    // UploadData posts and returns the response body, decoded here as UTF-8; an
                    // HTTP error status throws a WebException, which lands in the catch.
                    Result = Encoding.UTF8.GetString(client.UploadData(FeedbackUrl, body.ToArray()));
                }
                Config.Log("Feedback sent: " + Result);
                return true;
            }
            catch (Exception ex)
            {
                // Any failure, whether a file read, the network or a server error, becomes Result
                // with false, so callers never see the exception.
                Result = ex.Message;
                Config.Log("Feedback not sent: " + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Opens the feedback window; Send posts what the user wrote with the collected log files.
        /// </summary>
        public static Form SubmitFeedback()
        {
            var form = new Form { Text = "Feedback", Width = 420, Height = 320, StartPosition = FormStartPosition.CenterScreen };
            var description = new TextBox { Name = "Description", Multiline = true, Dock = DockStyle.Fill };
            var contact = new TextBox { Name = "Contact", Dock = DockStyle.Bottom };
            var send = new Button { Name = "Send", Text = "Send", Dock = DockStyle.Bottom };
            // Description, the Fill control, is added first because docking starts from the
            // last-added control: Send takes the bottom edge, Contact sits above it, and
            // Description fills the rest.
            form.Controls.Add(description);
            form.Controls.Add(contact);
            form.Controls.Add(send);
            send.Click += (sender, args) =>
            {
                // Version and app type come from the program's settings, so Program.Start must
                // have loaded AppSettings before Send is clicked.
                var feedback = new Feedback(Application.ProductName, RenraRix.Program.AppSettings.Version, CommInfo.UrlInfo.Language, RenraRix.Program.AppSettings.AppType, License.IsRegistered)
                {
                    Description = description.Text,
                    Contact = contact.Text
                };
                // The collected files are moved under the lock and the list is cleared, so each
                // file goes with one submission only, even when that post fails.
                lock (PendingLogs)
                {
                    feedback._logs.AddRange(PendingLogs);
                    PendingLogs.Clear();
                }
                form.Tag = feedback;
                // Posts synchronously on the UI thread, so the window waits for the server; the
                // outcome appears in the title, and the Feedback stays in form.Tag for its Result.
                form.Text = feedback.StartFeedback(false) ? "Feedback: sent" : "Feedback: not sent";
            };
            // Show rather than ShowDialog, so the method returns at once and the window runs on
            // its own.
            form.Show();
            return form;
        }
    }
}
