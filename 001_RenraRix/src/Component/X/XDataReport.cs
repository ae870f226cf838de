/*
 * Drives usage reporting and user feedback through the CommUtilities Report and Feedback classes.
 * One lazily created XDataReport owns a Report built from the product name, version and app type;
 * Report() starts it with the license's registered email, and disposal or finalization saves it.
 * The static ReportFeedback overloads turn their input into a JToken, then build and start a fresh
 * Feedback that carries every top-level property and, on request, the application log files.
 */
using System;
using System.Runtime.CompilerServices;
using Newtonsoft.Json.Linq;
using RenraRix.Data.Manager;
using RenraRix.Util.Extension;
using Feedback = Zenvitor.CommUtilities.Feedback;
using Report = Zenvitor.CommUtilities.Report;

namespace RenraRix.Component.X
{
    internal class XDataReport : IDisposable
    {
        private static XDataReport _instance;
        private readonly Report _zenvitorReport;

        private XDataReport()
        {
            _zenvitorReport = new Report(
                System.Windows.Forms.Application.ProductName, Program.AppSettings.Version,
                Program.AppSettings.AppType);
        }

        ~XDataReport()
        {
            Dispose(false);
        }

        public string RegisterEmail { get; set; }

        public static XDataReport Instance
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                // The getter is synchronized on the type, so concurrent first calls create only
                // one instance.
                return _instance ?? (_instance = new XDataReport());
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) has already saved the report, so suppressing the finalizer keeps
            // SaveReport from running a second time.
            GC.SuppressFinalize(this);
        }


        protected virtual void Dispose(bool disposing)
        {
            SaveReport();
        }

        public void Report()
        {
            if (_zenvitorReport != null)
            {
                _zenvitorReport.StartReport(true, XPhoneManager.XwLicense.RegisteredEmail);
            }
        }

        private void SaveReport()
        {
            if (_zenvitorReport != null)
            {
                _zenvitorReport.SaveReport();
            }
        }

        public static object ReportFeedback(object objFeedback, bool isUploadLogs)
        {
            if (objFeedback is JToken)
            {
                return ReportFeedback(objFeedback as JToken, isUploadLogs);
            }

            // Anything that is not a JToken is serialized with ToJson and parsed back through the
            // string overload.
            return ReportFeedback(objFeedback.ToJson(), isUploadLogs);
        }

        public static object ReportFeedback(string jsonFeedback, bool isUploadLogs)
        {
            return ReportFeedback(jsonFeedback.ToJToken(), isUploadLogs);
        }

        public static object ReportFeedback(JToken joFeedback, bool isUploadLogs)
        {
            string language = XPhoneManager.XLanguage.GetCurrentLanguage();

            Feedback report = new Feedback(
                System.Windows.Forms.Application.ProductName, Program.AppSettings.Version,
                language, Program.AppSettings.AppType, false);

            // An exception while reading either key is swallowed, so the feedback continues with
            // whichever fields were already set.
            try
            {
                // A missing "notes" or "contact" key leaves that field unset.
                report.Description = joFeedback["notes"]?.ToString();
                report.Contact = joFeedback["contact"]?.ToString();
            }
            catch
            {

            }

            // An empty contact falls back to the registered email, but only when that email is
            // non-empty and IsPublicLicense returns false.
            if (string.IsNullOrEmpty(report.Contact) && !string.IsNullOrEmpty(XPhoneManager.XwLicense.RegisteredEmail) && !XPhoneManager.XwLicense.IsPublicLicense("") && !XPhoneManager.XwLicense.IsPublicLicense(""))
            {
                report.Contact = XPhoneManager.XwLicense.RegisteredEmail;
            }

            // The cast requires a JSON object. Every top-level property is passed as a text
            // parameter, including notes and contact.
            foreach (var parameter in ((JObject)joFeedback).Properties())
            {
                report.AddParameters(parameter.Name, parameter.Value.ToString());
            }

            report.FeedbackType = Zenvitor.CommUtilities.enumFeedbackType.Suggestion;
            if (isUploadLogs)
            {
                var cefDebugLogFile = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "CefDebug.log");
                var cefReleaseLogFile = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "CefRelease.log");

                report.AddLogFile(Zenvitor.CommUtilities.Config.CommUtilitiesLogFile);
                report.AddLogFile(Global.XPhoneLogFile1);
                report.AddLogFile(Global.XPhoneLogFile2);
                report.AddLogFile(Global.XPhoneLogFile3);
                report.AddLogFile(Global.XPhoneLogFile4);
                report.AddLogFile(cefDebugLogFile, true);
                report.AddLogFile(cefReleaseLogFile, true);
            }
            report.StartFeedback(false);

            // A fixed token with status 1 is returned after StartFeedback. Nothing from the
            // Feedback object feeds into it.
            return "{\"status\":1}".ToJToken();
        }
    }
}
