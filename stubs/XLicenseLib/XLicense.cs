// Stand-in for the licence library. Registration asks the program's compare and server-check
// classes, and a stored licence counts only when the compare passes it; they ask the licence
// server's client, which always refuses here, so no code is ever accepted and no key is made. The
// trial counts days from the first run, kept beside the licence file.
using System;
using System.IO;
using System.Windows.Forms;
using XLicenseLib;

namespace XLicenseLib
{
    public enum XWLicense_RegisterState
    {
        REGSTATE_FAILURE = 0,
        REGSTATE_SUCCESS = 1
    }

    public interface IXWCompare
    {
        XWLicense_RegisterState Compare(string bstrEmail, string bstrCode);
    }

    public interface IXWServerValid
    {
        XWLicense_RegisterState ServerValid(string bstrEmail, string bstrCode);
    }

    /// <summary>
    /// The licence as the phone manager sees it; its state is the one of <see cref="License"/>.
    /// </summary>
    public class XWLicense
    {
        public string RegisteredEmail
        {
            get { return License.RegisteredEmail; }
        }

        /// <summary>
        /// A public licence is a code shared by many users; the stand-in knows none.
        /// </summary>
        public bool IsPublicLicense(string code)
        {
            return false;
        }

        /// <summary>
        /// The code must pass the offline compare and the server check; it is kept only then.
        /// </summary>
        public XWLicense_RegisterState Register(string email, string code, IXWCompare compare, IXWServerValid server)
        {
            if (compare.Compare(email, code) != XWLicense_RegisterState.REGSTATE_SUCCESS ||
                server.ServerValid(email, code) != XWLicense_RegisterState.REGSTATE_SUCCESS)
            {
                return XWLicense_RegisterState.REGSTATE_FAILURE;
            }
            License.Save(email, code);
            return XWLicense_RegisterState.REGSTATE_SUCCESS;
        }

        public void ClearInfo()
        {
            License.Save(string.Empty, string.Empty);
        }
    }
}

/// <summary>
/// The licence state the program asks (registered, e-mail, trial days).
/// </summary>
public static class License
{
    public interface ILicenseCompare : IXWCompare
    {
    }

    /// <summary>
    /// Folder of the licence file; the program's data folder by default.
    /// </summary>
    public static string SaveLocation { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName);

    private static string LicenseFile
    {
        get { return Path.Combine(SaveLocation, "license.dat"); }
    }

    private static string[] Read()
    {
        return File.Exists(LicenseFile) ? File.ReadAllLines(LicenseFile) : new string[0];
    }

    internal static void Save(string email, string code)
    {
        Directory.CreateDirectory(SaveLocation);
        string[] lines = Read();
        string firstRun = lines.Length > 0 ? lines[0] : DateTime.Today.ToString("yyyy-MM-dd");
        File.WriteAllLines(LicenseFile, new[] { firstRun, email, code });
    }

    /// <summary>
    /// The program's own check of a code; the program hands it in at start.
    /// </summary>
    public static ILicenseCompare LicenseCompare { get; set; }

    /// <summary>
    /// A stored licence counts only when its code passes the program's check.
    /// </summary>
    public static bool IsRegistered
    {
        get
        {
            string[] lines = Read();
            return lines.Length > 2 && lines[2].Length > 0 && LicenseCompare != null &&
                LicenseCompare.Compare(lines[1], lines[2]) == XWLicense_RegisterState.REGSTATE_SUCCESS;
        }
    }

    public static string RegisteredEmail
    {
        get { return IsRegistered ? Read()[1] : string.Empty; }
    }

    /// <summary>
    /// Days of the trial left, counted from the first time this is asked; never below 0.
    /// </summary>
    public static int GetTrialDaysLeft(int trialDays)
    {
        string[] lines = Read();
        if (lines.Length == 0)
        {
            Save(string.Empty, string.Empty);
            lines = Read();
        }
        DateTime firstRun = DateTime.ParseExact(lines[0], "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture);
        return Math.Max(0, trialDays - (int)(DateTime.Today - firstRun).TotalDays);
    }
}
