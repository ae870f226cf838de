/*
 * Main prepares Windows Forms rendering, then Start loads the settings, creates the main window,
 * hands it to the phone manager to start listening, and sends the data report. Application.Run
 * blocks until the main window closes, and only then are the report and the phone manager
 * disposed.
 */
using System;
using System.Windows.Forms;
using RenraRix.Component.X;
using RenraRix.Control;
using RenraRix.Data.ConfigFile;
using RenraRix.Data.Manager;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix
{
    internal static class Program
    {
        public static XSettings AppSettings { get; private set; }

        public static FormMain MainForm { get; private set; }

        /// <summary>
        /// Loads the settings, creates the main window and the phone manager, and listens for phones.
        /// </summary>
        public static void Start()
        {
            Application.ThreadException += (sender, args) => Log.E(args.Exception);
            AppSettings = new XSettings();
            AppSettings.Load();
            MainForm = new FormMain();
            XPhoneManager.CreateInstance(MainForm).StartListen();
            XDataReport.Instance.Report();
        }

        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            // Must come before any window exists, which is why it precedes Start; calling it later
            // throws.
            Application.SetCompatibleTextRenderingDefault(false);
            Start();
            Application.Run(MainForm);
            XDataReport.Instance.Dispose();
            XPhoneManager.Instance.Dispose();
        }
    }
}
