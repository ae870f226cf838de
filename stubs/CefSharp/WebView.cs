// Stand-in for the CefSharp renderer: a plain WinForms control that plays the page's part through
// standard input and output. Each line read ("PowerSuperCall <json>", "GetParam <json>" or
// "GetLanguage <key> <true|false>") is passed to the registered object; what GetParam and
// GetLanguage return, and every script the program runs, is written to standard output, one line
// each. It renders nothing.
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;

namespace CefSharp
{
    public class BrowserSettings
    {
        public bool DragDropDisabled { get; set; }
        public bool DeveloperToolsDisabled { get; set; }
        public bool ApplicationCacheDisabled { get; set; }
        public bool PageCacheDisabled { get; set; }
        public bool HistoryDisabled { get; set; }
        public bool FullscreenEnabled { get; set; }
        public bool TabToLinksDisabled { get; set; }
    }
}

namespace CefSharp.WinForms
{
    public class WebView : Control
    {
        private readonly Dictionary<string, object> _objects = new Dictionary<string, object>();
        private static int _readerStarted;

        public string Address { get; private set; }
        public string Html { get; private set; }
        public BrowserSettings BrowserSettings { get; private set; }
        public bool IsBrowserInitialized { get; private set; }
        public double ZoomLevel { get; set; }

        public WebView(string address, BrowserSettings settings)
        {
            Address = address;
            BrowserSettings = settings;
        }

        public void RegisterJsObject(string name, object objectToBind)
        {
            _objects[name] = objectToBind;
        }

        public void LoadHtml(string html)
        {
            Html = html;
        }

        /// <summary>
        /// The page's side of a script call: the script is written out as one line.
        /// </summary>
        public void ExecuteScript(string script)
        {
            Console.Out.WriteLine(script.Replace("\r", "").Replace("\n", " "));
            Console.Out.Flush();
        }

        public void Reload(bool ignoreCache)
        {
            ExecuteScript("location.reload(" + ignoreCache.ToString().ToLower() + ")");
        }

        public void ShowDevTools()
        {
            ExecuteScript(BrowserSettings != null && BrowserSettings.DeveloperToolsDisabled ? "// developer tools disabled" : "// developer tools shown");
        }

        public IntPtr GetBrowserHandle()
        {
            return IsHandleCreated ? Handle : IntPtr.Zero;
        }

        public virtual void OnInitialized()
        {
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (IsBrowserInitialized)
            {
                return;
            }
            IsBrowserInitialized = true;
            try
            {
                OnInitialized();
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("WebView.OnInitialized: " + ex.Message);
            }
            if (Interlocked.Exchange(ref _readerStarted, 1) == 0)
            {
                new Thread(ReadPage) { IsBackground = true }.Start();
            }
        }

        /// <summary>
        /// Reads the page's calls from standard input until it ends.
        /// </summary>
        private void ReadPage()
        {
            string line;
            while ((line = Console.In.ReadLine()) != null)
            {
                try
                {
                    string answer = Call(line.Trim());
                    if (answer != null)
                    {
                        Console.Out.WriteLine(answer);
                        Console.Out.Flush();
                    }
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine("WebView: " + ex.Message);
                }
            }
        }

        /// <summary>
        /// Passes one page line to the bound object; returns what GetParam or GetLanguage answer.
        /// </summary>
        public string Call(string line)
        {
            if (line.Length == 0 || _objects.Count == 0)
            {
                return null;
            }
            int space = line.IndexOf(' ');
            string method = space < 0 ? line : line.Substring(0, space);
            string rest = space < 0 ? string.Empty : line.Substring(space + 1);
            object target = null;
            foreach (var bound in _objects.Values)
            {
                target = bound;
            }
            switch (method)
            {
                case "PowerSuperCall":
                    target.GetType().GetMethod("PowerSuperCall").Invoke(target, new object[] { rest });
                    return null;
                case "GetParam":
                    return Convert.ToString(target.GetType().GetMethod("GetParam").Invoke(target, new object[] { rest }));
                case "GetLanguage":
                    int last = rest.LastIndexOf(' ');
                    bool isAttribute = last > 0 && bool.TryParse(rest.Substring(last + 1), out var flag) && flag;
                    string key = last > 0 && (rest.EndsWith(" true") || rest.EndsWith(" false")) ? rest.Substring(0, last) : rest;
                    return Convert.ToString(target.GetType().GetMethod("GetLanguage").Invoke(target, new object[] { key, isAttribute }));
                default:
                    return "unknown call: " + method;
            }
        }
    }
}
