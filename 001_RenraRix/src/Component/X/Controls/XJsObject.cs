/*
 * Receives string commands from web page script and carries them out on the window that hosts the
 * page. PowerSuperCall parses the string as JSON and dispatches on its Key to window moves,
 * resizes and state changes on the owner form, process and shell launches, main-form actions and
 * feedback submission. Input that cannot be parsed, has no Key or has an unknown Key goes
 * unchanged to the main form's XPhoneManager. GetParam and GetLanguage answer synchronously by
 * calling XPhoneManager on the main form's thread. The main form is read afresh on every use and
 * may be null, so each path that touches it checks first.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Zenvitor.CommUtilities;
using Zenvitor.CommUtilities.Passport;
using Zenvitor.Infrastructure;
using Zenvitor.Infrastructure.Extension;
using Newtonsoft.Json.Linq;
using RenraRix.Util;
using RenraRix.Util.Extension;
using RenraRix.Util.NativeMethod;
using RenraRix.Control;
using RenraRix.Control.FormEx;
using CefSharp;

namespace RenraRix.Component.X.Controls
{
    internal class XJsObject : IWebBrowserEventHandler
    {
        public const string DefaultObject = "WebBoundData";

        private readonly XFormBase _formOwner;

        /// <summary>
        /// Reads Program.MainForm on each access rather than caching it, so a main form created or
        /// replaced later is seen.
        /// </summary>
        private static FormMain FormMain
        {
            get { return Program.MainForm; }
        }

        public XJsObject(XFormBase formOwner)
        {
            _formOwner = formOwner;
        }

        /// <summary>
        /// Returns at once: the command runs later through BeginInvokeIfRequired on the owner
        /// form's thread, so callers get no result or error back. Keys that read fields index
        /// jsonParam["Value"] directly, so Value must be present for them.
        /// </summary>
        public void PowerSuperCall(string strParam)
        {
            _formOwner.BeginInvokeIfRequired(new Action<string>(arg =>
            {
                var jsonParam = arg.ToJToken();
                // Input that is not JSON or has no Key is not rejected. It is forwarded raw, the
                // same way an unknown Key is in the default case.
                if (jsonParam == null || jsonParam["Key"] == null)
                {
                    if (FormMain != null && FormMain.XPhoneManager != null)
                    {
                        FormMain.XPhoneManager.PowerSuperCall(arg);
                    }
                    return;
                }

                var key = jsonParam["Key"].ToString();
                switch (key)
                {
                    case "HitTest":
                        // Only HTCAPTION acts, and only when the form is not maximized. Releasing
                        // capture and sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows start
                        // a window drag, as if the title bar had been pressed.
                        var hitTest = jsonParam["Value"].ToObject<NativeMethods.HitTests>();
                        if (hitTest == NativeMethods.HitTests.HTCAPTION &&
                            _formOwner.WindowState != FormWindowState.Maximized)
                        {
                            NativeMethods.ReleaseCapture();
                            NativeMethods.SendMessage(new HandleRef(_formOwner, _formOwner.Handle),
                                (int)NativeMethods.WindowsMessages.WM_NCLBUTTONDOWN,
                                (IntPtr)(int)NativeMethods.HitTests.HTCAPTION, IntPtr.Zero);
                        }
                        break;
                    case "StartProcess":
                        {
                            // Only programs in the program's own folder are started.
                            var path = Path.GetFullPath(Path.Combine(Application.StartupPath, Convert.ToString(jsonParam["Value"]["Path"])));
                            // GetFullPath resolves ".." segments, and Path.Combine returns an
                            // absolute Path unchanged, so the folder test sees the real target. A
                            // path such as "..\\x.exe" resolves outside the folder and is skipped.
                            if (!path.IsInFolder(Application.StartupPath))
                            {
                                break;
                            }
                            // With UseShellExecute false the file is started directly as an
                            // executable with the given Arguments, running in its own folder.
                            // Process.Start can return null, hence the null-conditional Dispose,
                            // which frees only the handle and leaves the process running.
                            var startInfo = new ProcessStartInfo(path, Convert.ToString(jsonParam["Value"]["Arguments"]))
                            {
                                UseShellExecute = false,
                                WorkingDirectory = Path.GetDirectoryName(path)
                            };
                            Process.Start(startInfo)?.Dispose();
                        }
                        break;
                    case "ShellOpenPath":
                        {
                            // A folder is opened; a file is selected in its folder, not run.
                            var path = Convert.ToString(jsonParam["Value"]["Path"]);
                            // Paths that do not exist are ignored. File.Exists decides whether
                            // Explorer gets a file argument or a folder argument.
                            if (Directory.Exists(path) || File.Exists(path))
                            {
                                Process.Start("Explorer.exe", path.ToExplorerParameter(File.Exists(path)))?.Dispose();
                            }
                        }
                        break;
                    case "ShellOpenUrl":
                        Convert.ToString(jsonParam["Value"]["Path"]).OpenUrl();
                        break;
                    case "SetFormCaption":
                        _formOwner.Text = Convert.ToString(jsonParam["Value"]["Caption"]);
                        break;
                    case "SetFormRect":
                        // Layout is suspended so the four edits settle together, and the finally
                        // block resumes it even if a field fails to convert to int. Each field is
                        // optional: {"Left":10,"Width":800} moves and widens the form but keeps
                        // Top and Height.
                        _formOwner.SuspendLayout();
                        try
                        {
                            if (jsonParam["Value"]["Left"] != null)
                            {
                                _formOwner.Left = jsonParam["Value"]["Left"].ToObject<int>();
                            }
                            if (jsonParam["Value"]["Top"] != null)
                            {
                                _formOwner.Top = jsonParam["Value"]["Top"].ToObject<int>();
                            }
                            if (jsonParam["Value"]["Width"] != null)
                            {
                                _formOwner.Width = jsonParam["Value"]["Width"].ToObject<int>();
                            }
                            if (jsonParam["Value"]["Height"] != null)
                            {
                                _formOwner.Height = jsonParam["Value"]["Height"].ToObject<int>();
                            }
                        }
                        finally
                        {
                            _formOwner.ResumeLayout();
                        }
                        break;
                    case "SetFormState":
                        // ToObject converts either the enum name or its number to FormWindowState.
                        _formOwner.WindowState = jsonParam["Value"]["State"].ToObject<FormWindowState>();
                        break;
                    case "SetFormFullScreen":
                        // Convert.ToBoolean turns a missing IsRestore into false.
                        _formOwner.FullScreen(Convert.ToBoolean(jsonParam["Value"]["IsRestore"]));
                        break;
                    case "ExitForm":
                        _formOwner.Close();
                        break;
                    case "MainFormMin":
                        if (FormMain != null)
                        {
                            // IsRestore true restores the main form to Normal; false or missing
                            // minimizes it.
                            FormMain.WindowState = Convert.ToBoolean(jsonParam["Value"]["IsRestore"])
                                ? FormWindowState.Normal
                                : FormWindowState.Minimized;
                        }
                        break;
                    case "MainFormMax":
                        if (FormMain != null)
                        {
                            // Same rule as MainFormMin, except that false maximizes the main form.
                            FormMain.WindowState = Convert.ToBoolean(jsonParam["Value"]["IsRestore"])
                                ? FormWindowState.Normal
                                : FormWindowState.Maximized;
                        }
                        break;
                    case "MainFormRestorePadding":
                        if (FormMain != null)
                        {
                            FormMain.StatePhotoOpen = false;
                        }
                        break;
                    case "MainFormExit":
                        if (FormMain != null)
                        {
                            FormMain.Close();
                        }
                        break;
                    case "ReloadWebkit":
                        _formOwner.XWebView.Reload(true);
                        break;
                    case "ShowTool":
                        _formOwner.XWebView.ShowDevTools();
                        break;
                    case "CheckUpdates":
                        if (FormMain != null)
                        {
                            FormMain.CheckForUpdates(true);
                        }
                        break;
                    case "ShowAccountCenter":
                        if (FormMain != null)
                        {
                            // Invoke blocks until the passport call returns on the main form's
                            // thread.
                            FormMain.Invoke(new Action(() => Passport.Instance.DisplayPassportAccount()));
                        }
                        break;
                    case "ShowMessageCenter":
                        if (FormMain != null)
                        {
                            FormMain.Invoke(new Action(() => Passport.Instance.DisplayPassportMessage()));
                        }
                        break;
                    case "ShowFeedback":
                        // Both CEF logs live in the startup folder and are added with the extra
                        // true flag. The other logs use paths held in Config and Global.
                        var debugLog = Path.Combine(Application.StartupPath, "CefDebug.log");
                        var releaseLog = Path.Combine(Application.StartupPath, "CefRelease.log");
                        Feedback.AddLogFile(Config.CommUtilitiesLogFile);
                        Feedback.AddLogFile(Global.XPhoneLogFile1);
                        Feedback.AddLogFile(Global.XPhoneLogFile2);
                        Feedback.AddLogFile(Global.XPhoneLogFile3);
                        Feedback.AddLogFile(Global.XPhoneLogFile4);
                        Feedback.AddLogFile(debugLog, true);
                        Feedback.AddLogFile(releaseLog, true);
                        // Submission comes after every AddLogFile call, so all listed logs are
                        // added before it runs.
                        Feedback.SubmitFeedback();
                        break;
                    case "ShowPassportTrialReminder":
                        if (FormMain != null)
                        {
                            FormMain.Invoke(new Action(() => FormMain.DisplayPassportTrialReminder()));
                        }
                        break;
                    default:
                        // Unknown keys reach XPhoneManager as the original string, not as the
                        // parsed token.
                        if (FormMain != null && FormMain.XPhoneManager != null)
                        {
                            FormMain.XPhoneManager.PowerSuperCall(arg);
                        }
                        break;
                }
            }), strParam);
        }

        /// <summary>
        /// Blocks the calling script thread until XPhoneManager answers on the main form's thread.
        /// Returns null when the main form or its manager is absent; the as cast also yields null
        /// for a non-string result.
        /// </summary>
        public string GetParam(string strParam)
        {
            if (FormMain == null || FormMain.XPhoneManager == null)
            {
                return null;
            }

            return FormMain.InvokeIfRequired(new Func<string, string>(FormMain.XPhoneManager.GetParam), strParam) as
                string;
        }

        /// <summary>
        /// Same pattern as GetParam, with the isAttribute flag passed through.
        /// </summary>
        public string GetLanguage(string strParam, bool isAttribute)
        {
            if (FormMain == null || FormMain.XPhoneManager == null)
            {
                return null;
            }

            return FormMain.InvokeIfRequired(new Func<string, bool, string>(FormMain.XPhoneManager.GetLanguage),
                strParam,
                isAttribute) as string;
        }
    }
}
