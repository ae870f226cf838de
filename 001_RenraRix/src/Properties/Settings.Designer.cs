using System.CodeDom.Compiler;
using System.Configuration;

namespace RenraRix.Properties
{
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")]
    internal sealed class Settings : ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings) Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [ApplicationScopedSetting]
        [DefaultSettingValue("http://support.vendor.example/update/renrarix.xml")]
        public string UpdateUrl
        {
            get { return (string) this["UpdateUrl"]; }
        }

        [ApplicationScopedSetting]
        [DefaultSettingValue("http://support.vendor.example/feedback.php")]
        public string FeedbackUrl
        {
            get { return (string) this["FeedbackUrl"]; }
        }
    }
}
