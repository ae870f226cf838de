/*
 * Holds the application's settings, marked for IniFile storage under "Settings", with defaults set
 * in the constructor and read and written through the Configuration base by Load and Save. Callers
 * change values by key through Set, which parses the string, assigns the matching property and
 * saves at once. The three directory properties share one rule: after Load, an assignment made
 * through Set with isMove true first starts a background copy from the old directory to the new
 * one. _initialized and _isMove are the shared state that gate that copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Management;
using Zenvitor.CommUtilities;
using Zenvitor.Infrastructure.Configuration;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix.Data.ConfigFile
{
    [ConfigurationPattern(Pattern.IniFile, "Settings")]
    internal class XSettings : Configuration
    {
        #region All Settings

        [ConfigurationIgnore]
        public Dictionary<string, long> DriveFreeSpace
        {
            // Queries the drives on every read, so the result is a fresh snapshot keyed by drive ID
            // with free space in bytes; cache it if you read it often.
            get
            {
                var dict = new Dictionary<string, long>();
                // Key example: a drive named C:\ is stored as C:, so lookups use the letter and
                // colon only.
                foreach (var disk in DriveInfo.GetDrives())
                {
                    // Drives that report no free space, such as an empty optical drive, give 0.
                    dict[disk.Name.TrimEnd('\\')] = disk.IsReady ? disk.AvailableFreeSpace : 0;
                }
                return dict;
            }
        }

        /// <summary>
        /// Within this class both are assigned only in the constructor; the private setter keeps
        /// other classes from changing them.
        /// </summary>
        public string Version { get; private set; }

        public string VersionCode { get; private set; }

        public string AppType { get; set; }

        private string _screenshotDir;
        /// <summary>
        /// The setter only acts when the new value is empty or differs from the current one
        /// ignoring case, and it copies the old directory only when Set armed the move after Load.
        /// </summary>
        public string ScreenshotDir
        {
            get { return _screenshotDir; }
            set
            {
                // Example: current C:\Shots and value c:\shots match, so nothing happens; a null
                // or empty value always passes and clears the field.
                if (string.IsNullOrEmpty(value) || !value.Equals(_screenshotDir, StringComparison.OrdinalIgnoreCase))
                {
                    // A copy needs all three: Load has run, the old directory exists on disk, and
                    // Set passed isMove true.
                    if (_initialized && Directory.Exists(_screenshotDir) && _isMove)
                    {
                        // Disarming before the worker starts limits the flag to one assignment, so
                        // the next plain assignment moves nothing.
                        _isMove = false;
                        // 后台线程复制文件
                        var worker = new BackgroundWorker();
                        worker.DoWork += (sender, args) =>
                        {
                            // Anonymous types cannot be named, so a template object of the same
                            // shape tells CastTo which type to recover from the boxed argument.
                            var dir = args.Argument.CastTo(new { SrcDir = default(string), DestDir = default(string) });
                            dir.SrcDir.Copy(dir.DestDir);
                        };
                        // The old path is read here, before the field is overwritten below; DoWork
                        // runs on a thread-pool thread, so the setter returns while the copy may
                        // still be running.
                        worker.RunWorkerAsync(new { SrcDir = _screenshotDir, DestDir = value });
                    }
                    _screenshotDir = value;
                }
            }
        }

        private string _backupDir;
        /// <summary>
        /// Same update and copy rule as ScreenshotDir, applied to the backup directory.
        /// </summary>
        public string BackupDir
        {
            get { return _backupDir; }
            set
            {
                if (string.IsNullOrEmpty(value) || !value.Equals(_backupDir, StringComparison.OrdinalIgnoreCase))
                {
                    if (_initialized && Directory.Exists(_backupDir) && _isMove)
                    {
                        _isMove = false;
                        // 后台线程复制文件
                        var worker = new BackgroundWorker();
                        worker.DoWork += (sender, args) =>
                        {
                            var dir = args.Argument.CastTo(new { SrcDir = default(string), DestDir = default(string) });
                            dir.SrcDir.Copy(dir.DestDir);
                        };
                        worker.RunWorkerAsync(new { SrcDir = _backupDir, DestDir = value });
                    }
                    _backupDir = value;
                }
            }
        }

        private string _exportDir;
        /// <summary>
        /// Same update and copy rule as ScreenshotDir, applied to the export directory.
        /// </summary>
        public string ExportDir
        {
            get { return _exportDir; }
            set
            {
                if (string.IsNullOrEmpty(value) || !value.Equals(_exportDir, StringComparison.OrdinalIgnoreCase))
                {
                    if (_initialized && Directory.Exists(_exportDir) && _isMove)
                    {
                        _isMove = false;
                        // 后台线程复制文件
                        var worker = new BackgroundWorker();
                        worker.DoWork += (sender, args) =>
                        {
                            var dir = args.Argument.CastTo(new { SrcDir = default(string), DestDir = default(string) });
                            dir.SrcDir.Copy(dir.DestDir);
                        };
                        worker.RunWorkerAsync(new { SrcDir = _exportDir, DestDir = value });
                    }
                    _exportDir = value;
                }
            }
        }

        public string Language { get; set; }

        public bool StartupOnBoot { get; set; }

        public ActionOnConnect OnConnect { get; set; }

        public ActionOnClose OnClose { get; set; }

        public AppLocation AppInstallLocation { get; set; }

        public bool InstallOnDClick { get; set; }

        public bool CheckAssociatedOnStartup { get; set; }

        public bool OverwriteExisted { get; set; }

        public bool PopupNewMessage { get; set; }

        public bool PopupExportTips { get; set; }

        public bool PopupDeleteConfirm { get; set; }

        public bool NoRemindReopeniBooks { get; set; }

        public bool NoRemindReopenSettings { get; set; }

        public bool NoRemindReopenVoiceMemo { get; set; }

        public ScaleModes ScaleMode { get; set; }

        public bool IsSaasVersion { get; set; }

        public bool IsVolVersion { get; set; }

        /// <summary>
        /// Recomputed from Utils.GetHttpAcceptLanguage on every Load, so a stored value is replaced
        /// each time Load runs.
        /// </summary>
        public string HttpAcceptLanguage { get; set; }
        
        // 父窗口句柄
        public int ParentHandle { get; set; }
        #endregion

        /// <summary>
        /// Defaults hold until Load; the directory fields are written directly, bypassing the
        /// setters, and _initialized is still false, so no copy can start here.
        /// </summary>
        public XSettings() : base(Global.SettingsFile)
        {
            // 默认值使用High Dpi
            ScaleMode = ScaleModes.ByDpi;
            // 退出动作提示
            OnClose = ActionOnClose.Alert;

            // 安装位置自动
            AppInstallLocation = AppLocation.Auto;

            // 新消息提示
            PopupNewMessage = true;

            // 导出提示
            PopupExportTips = true;
            // 删除确认
            PopupDeleteConfirm = true;

            AppType = "pro";
            Version = "2.4.4";
            VersionCode = "244";
            
            Language = "English";

            // 初始化为默认位置
            _screenshotDir = Global.ScreenshotDir;
            _backupDir = Global.BackupDir;
            _exportDir = Global.ExportDir;
        }

        //是否已初始化，否则SET操作会触发移动文件逻辑
        private bool _initialized;
        /// <summary>
        /// One-shot flag: Set turns it on just before a directory assignment, and the setter clears
        /// it when it starts a copy.
        /// </summary>
        private bool _isMove;

        /// <summary>
        /// Order matters: base.Load runs while _initialized is false, so directory values assigned
        /// during it cannot trigger a copy; only afterwards are the directories checked.
        /// </summary>
        public override void Load()
        {
            base.Load();
            _initialized = true;
            // 检查目录不存在
            if (!Directory.Exists(ScreenshotDir))
            {
                // Creation failures are swallowed, leaving the setting unchanged even when the
                // folder cannot be made.
                try { Directory.CreateDirectory(ScreenshotDir); }
                catch { }
            }

            if (!Directory.Exists(BackupDir))
            {
                try { Directory.CreateDirectory(BackupDir); }
                catch { }
            }

            // Error, checked after loading, is only logged, so Load carries on with whatever
            // values were read.
            if (Error != null)
            {
                Log.W(Error);
            }

            //HTTP Language
            HttpAcceptLanguage = Utils.GetHttpAcceptLanguage(false);
            // Saving at the end writes the defaults and the fresh HttpAcceptLanguage back to the
            // file.
            Save();
        }
        public override void Save()
        {
            // The base save runs first, then any Error it reports is logged rather than thrown.
            base.Save();
            if (Error != null)
            {
                Log.W(Error);
            }
        }

        /// <summary>
        /// Maps a key name to one property, parses strValue for it, then saves; unknown keys change
        /// nothing but still cause a save. Version, AppType, ScaleMode and the other unlisted
        /// properties cannot be changed through this method.
        /// </summary>
        public void Set(string strKey, string strValue, bool isMove = false)
        {
            try
            {
                switch (strKey)
                {
                    case "StartupOnBoot":
                        bool isStartupOnBoot;
                        // bool.TryParse ignores case and surrounding spaces: "True" or " true "
                        // gives true, while "yes", "1" or null gives false, the same rule for
                        // every flag below.
                        StartupOnBoot = bool.TryParse(strValue, out isStartupOnBoot) && isStartupOnBoot;
                        break;
                    case "Language":
                        Language = strValue;
                        break;
                    case "ScreenshotDir": // 是否移动
                        // _isMove must be set before the assignment because the setter reads it.
                        _isMove = isMove;
                        ScreenshotDir = strValue;
                        break;
                    case "BackupDir":
                        _isMove = isMove;
                        BackupDir = strValue;
                        break;
                    case "ExportDir":
                        _isMove = isMove;
                        ExportDir = strValue;
                        break;
                    case "OnConnect":
                        OnConnect = strValue.ToEnum<ActionOnConnect>();
                        break;
                    case "OnClose":
                        OnClose = strValue.ToEnum<ActionOnClose>();
                        break;
                    case "AppInstallLocation":
                        AppInstallLocation = strValue.ToEnum<AppLocation>();
                        break;
                    case "InstallOnDClick":
                        bool isInstallOnDClick;
                        InstallOnDClick = bool.TryParse(strValue, out isInstallOnDClick) && isInstallOnDClick;
                        break;
                    case "CheckAssociatedOnStartup":
                        bool isCheckAssociatedOnStartup;
                        CheckAssociatedOnStartup = bool.TryParse(strValue, out isCheckAssociatedOnStartup) && isCheckAssociatedOnStartup;
                        break;
                    case "OverwriteExisted":
                        bool isOverwriteExisted;
                        OverwriteExisted = bool.TryParse(strValue, out isOverwriteExisted) && isOverwriteExisted;
                        break;
                    case "PopupNewMessage":
                        bool isPopupNewMessage;
                        PopupNewMessage = bool.TryParse(strValue, out isPopupNewMessage) && isPopupNewMessage;
                        break;
                    case "PopupExportTips":
                        bool isPopupExportTips;
                        PopupExportTips = bool.TryParse(strValue, out isPopupExportTips) && isPopupExportTips;
                        break;
                    case "PopupDeleteConfirm":
                        bool isPopupDeleteConfirm;
                        PopupDeleteConfirm = bool.TryParse(strValue, out isPopupDeleteConfirm) && isPopupDeleteConfirm;
                        break;
                    case "NoRemindReopeniBooks":
                        bool isNoRemindReopeniBooks;
                        NoRemindReopeniBooks = bool.TryParse(strValue, out isNoRemindReopeniBooks) && isNoRemindReopeniBooks;
                        break;
                    case "NoRemindReopenSettings":
                        bool isNoRemindReopenSettings;
                        NoRemindReopenSettings = bool.TryParse(strValue, out isNoRemindReopenSettings) && isNoRemindReopenSettings;
                        break;
                    case "NoRemindReopenVoiceMemo":
                        bool isNoRemindReopenVoiceMemo;
                        NoRemindReopenVoiceMemo = bool.TryParse(strValue, out isNoRemindReopenVoiceMemo) && isNoRemindReopenVoiceMemo;
                        break;
                }
            }
            catch (Exception ex)
            {
                // Failures are logged and the save below still runs, persisting any properties
                // changed earlier.
                Log.W(ex);
            }
            Save();
        }
    }
}
