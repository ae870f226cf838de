using System;
using System.Drawing;
using System.Windows.Forms;
using LorviVio;
using RenraRix.Component.X.Controls;
using RenraRix.Control.FormEx;
using RenraRix.Data.Manager;
using RenraRix.Properties;
using Zenvitor.CommUtilities;

namespace RenraRix.Control
{
    /// <summary>
    /// The main window: the page, the tips panel over it and the push content under it.
    /// </summary>
    internal class FormMain : XFormBase
    {
        private bool _statePhotoOpen;

        public FormMain()
        {
            Text = Application.ProductName;
            ClientSize = new Size(1000, 680);
            StartPosition = FormStartPosition.CenterScreen;
            TipsPanel = new TipsPanel { Dock = DockStyle.Top, Height = 64, Visible = false };
            PushContentBrowser = new WebBrowser { Dock = DockStyle.Bottom, Height = 90, ScriptErrorsSuppressed = true };
            Controls.Add(TipsPanel);
            Controls.Add(PushContentBrowser);
            TipsPanel.BringToFront();
            Feedback.FeedbackUrl = Settings.Default.FeedbackUrl;
            XWebView.LoadHtml(Resources.index);
            ZenvitorUpdater.InitAutoUpdate(Application.ProductName, Icon, XPhoneManager.XLanguage.GetCurrentLanguage(), Settings.Default.UpdateUrl,
                Global.AppdataDir, Global.SettingsFile, PushContentBrowser, LatestVersionText, License.IsRegistered);
            UpdateCommInfo();
        }

        public TipsPanel TipsPanel { get; private set; }

        public WebBrowser PushContentBrowser { get; private set; }

        public XPhoneManager XPhoneManager
        {
            get { return XPhoneManager.Instance; }
        }

        /// <summary>
        /// While a photo is open the page fills the window; setting it back restores the edge.
        /// </summary>
        public bool StatePhotoOpen
        {
            get { return _statePhotoOpen; }
            set
            {
                _statePhotoOpen = value;
                Padding = value ? Padding.Empty : EdgeThickness;
            }
        }

        private static string LatestVersionText
        {
            get { return XPhoneManager.XLanguage.GetLanguageValue("LatestVersion") ?? "You are using the latest version!"; }
        }

        /// <summary>
        /// A manual check shows its dialogs; an automatic one only an offered update, and not
        /// while "Remind me later" holds.
        /// </summary>
        public void CheckForUpdates(bool isManual)
        {
            ZenvitorUpdater.startCheck(!isManual, this, isManual);
        }

        public void DisplayPassportTrialReminder()
        {
            Zenvitor.CommUtilities.Passport.Passport.Instance.DisplayPassportTrialReminder(License.GetTrialDaysLeft(3));
        }

        /// <summary>
        /// At start and after a language change: the settings, the common texts and the push
        /// content follow the current language.
        /// </summary>
        public void UpdateCommInfo()
        {
            string language = XPhoneManager.XLanguage.GetCurrentLanguage();
            Program.AppSettings.Set("Language", language);
            CommInfo.UrlInfo.Language = language;
            ZenvitorUpdater.LangLatestVerion = LatestVersionText;
            ZenvitorUpdater.CurrentLanguage = language;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            CheckForUpdates(false);
        }
    }
}
