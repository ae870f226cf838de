/*
 * Connects the embedded web page to the phone library. One process-wide instance owns the device
 * monitor, receives device add and remove callbacks, and answers the JSON requests the page sends.
 * PowerSuperCall routes asynchronous commands by their "Key" to response methods, which reply
 * through XJavaScript.CallWebkit, while GetParam answers synchronous queries by returning a string
 * at once. Connected devices are kept in synchronized hashtables keyed by the ID string the page
 * sends, and these tables are also read from BackgroundWorker threads. CreateInstance must run
 * before Instance is non-null, and StartListen starts monitoring. Dispose disconnects and releases
 * each stored device and the monitor, then clears the singleton.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.IO;
using XPhoneLib;
using XLanguageLib;
using Zenvitor.CommUtilities;
using RenraRix.Component.X;
using RenraRix.Component.X.Controls;
using Newtonsoft.Json.Linq;
using RenraRix.Control;
using RenraRix.Control.FormEx;
using Passport = Zenvitor.CommUtilities.Passport;
using RenraRix.Data.Interface;
using RenraRix.Language;
using RenraRix.Util;
using RenraRix.Util.Extension;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix.Data.Manager
{
    internal partial class XPhoneManager : IDisposable, IWebBrowserEventHandler, IXPhoneDeviceEvent
    {
        #region Variable
        /// <summary>
        /// Form whose web view supplies XJavaScript; the constructor rejects null, so every call to
        /// XJavaScript can dereference it.
        /// </summary>
        private readonly FormMain _formMain;
        /// <summary>
        /// Set once in the static constructor before any instance exists. GetParam, GetLanguage and
        /// the recorder launch arguments all read it.
        /// </summary>
        public static readonly IXLanguage XLanguage;
        public static readonly IXPhoneUtil XPhoneUtil;
        public readonly IXPhoneMonitor XPhoneMonitor;
        /// <summary>
        /// The notifier fields keep these exact concrete types because the ParaDict properties
        /// below cast them back. Changing an initializer to another implementation would make those
        /// casts throw InvalidCastException.
        /// </summary>
        private readonly IXPhoneAutoNotify _xPhoneAutoNotify = new XPhoneNotifyAuto();
        private readonly IXPhoneMonitorEvent _xPhoneMonitorNotify = new XPhoneNotifyMonitor();
        private static readonly License.ILicenseCompare XPhoneXWCompare = new XPhoneXWCompareSN();
        private readonly IProgressCallback _xPhoneProgressNotifier = new XPhoneNotifierProgress();
        private readonly IGetInfoListCallback _xPhoneInfoNotifier = new XPhoneNotifierInfo();
        /// <summary>
        /// Maps a device ID string (Convert.ToString of the page's "ID" value) to its device
        /// object. Hashtable.Synchronized locks each single call, so worker threads can read it
        /// while device callbacks add or remove entries.
        /// </summary>
        private readonly Hashtable _deviceDict = Hashtable.Synchronized(new Hashtable());
        private readonly Hashtable _devicePPTDict = Hashtable.Synchronized(new Hashtable());
        private readonly Hashtable _disconnectedDeviceDict = Hashtable.Synchronized(new Hashtable());
        /// <summary>
        /// Exposes each notifier's own ParaDict through a cast of the interface field, so
        /// per-request data can be stored where the notifier can read it.
        /// </summary>
        private Hashtable XPhoneProgressNotifierParaDict { get { return ((XPhoneNotifierProgress)_xPhoneProgressNotifier).ParaDict; } }
        private Hashtable XPhoneInfoNotifierParaDict { get { return ((XPhoneNotifierInfo)_xPhoneInfoNotifier).ParaDict; } }
        private Hashtable MessageSendParaDict { get { return ((XPhoneNotifyAuto)_xPhoneAutoNotify).ParaDict; } }
        /// <summary>
        /// Private copy of the most recent screen frame, made by SetLastScreenImage. It is disposed
        /// when replaced and again in Dispose.
        /// </summary>
        private Image _lastScreenImage;
        /// <summary>
        /// Volatile so that a true value written in StartListen is seen by reads on other threads.
        /// </summary>
        private volatile bool _isListened;
        private static XPhoneManager _instance;
        /// <summary>
        /// Backing counter for GetIntParameter; it is only changed through Interlocked.Increment.
        /// </summary>
        private static int _iParam;
        private static readonly Size MaxHeadSize = new Size(514, 514);
        #endregion

        #region Constructor
        /// <summary>
        /// Runs once before first use. It sets up the language component and the shared utility
        /// before any instance is created, so GetParam and GetLanguage can rely on them, and hands
        /// the licence check to the licence library.
        /// </summary>
        static XPhoneManager()
        {
            // Init receives the product name and data directory before any language files are
            // parsed. ParseLanguage then reads the "lang" folder next to the executable.
            XLanguage = new XLanguageClass();
            XLanguage.Init(Application.ProductName, Global.AppdataDir);
            XLanguage.ParseLanguage(Path.Combine(Application.StartupPath, "lang"));
            // Passes the language reported by GetCurrentLanguage back in, so the parsed files for
            // that language become active before the first lookup.
            XLanguage.ChangeCurrentLanguage(XLanguage.GetCurrentLanguage());
            XPhoneUtil = new XPhoneUtilClass();
            // Hands the licence comparer to the shared app info, so licence checks elsewhere use
            // it as soon as the type is first touched.
            CommInfo.AppInfo.LicenseCompare = XPhoneXWCompare;
        }

        /// <summary>
        /// Private, so CreateInstance is the only way to build a manager and the singleton rule
        /// holds.
        /// </summary>
        private XPhoneManager(FormMain mainForm)
        {
            if (mainForm == null)
            {
                throw new ArgumentNullException("mainForm");
            }

            _formMain = mainForm;
            XPhoneMonitor = new XPhoneMonitorClass();
            // Passing this registers the manager as the device-event sink, which is how
            // XPhoneDeviceChanged gets called. The two zero arguments are passed as they stand.
            XPhoneMonitor.Init(0, 0, Global.XPhoneDataDir, this);
            // Registers the monitor-event notifier after Init, once the monitor has its data
            // directory.
            XPhoneMonitor.RegisterMonitorEvent(_xPhoneMonitorNotify);
        }

        # region method
        /// <summary>
		/// 开始监听设备插入活移除.
		/// </summary>
        public void StartListen()
        {
            // The flag makes repeated StartListen calls start the monitor only once per instance.
            if (!_isListened)
            {
                _isListened = true;
                XPhoneMonitor.StartListen();
            }
        }
        # endregion
        #endregion

        #region Property
        /// <summary>
		/// XPhoneManager object
		/// </summary>
        public static XPhoneManager Instance
        {
            // A synchronized static accessor locks on the type, which is the same lock
            // CreateInstance holds. A reader therefore never sees the instance while
            // CreateInstance is still assigning it.
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return _instance; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            private set { _instance = value; }
        }
        #endregion

        #region Create Instance
        /// <summary>
        /// 创建实例
        /// </summary>
        /// <param name="mainForm">FormMain sender</param>
        /// <returns>XPhoneManager new object</returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public static XPhoneManager CreateInstance(FormMain mainForm)
        {
            // Later calls return the existing manager and ignore their mainForm argument. For
            // example, a second call with another form still gets the manager bound to the first
            // form. Only after Dispose sets Instance to null does the next call build a new one.
            XPhoneManager instance = Instance;
            if (instance == null)
            {
                instance = new XPhoneManager(mainForm);
                Instance = instance;
            }
            return instance;
        }
        
        /// <summary>
        /// Read through the form on every access, so it always uses the web view the form holds at
        /// that moment.
        /// </summary>
        public XJavaScript XJavaScript
        {
            get { return _formMain.XWebView.XJavaScript; }
        }

        /// <summary>
        /// If Dispose was never called, the finalizer still disconnects and releases the devices
        /// and the monitor through Dispose(false).
        /// </summary>
        ~XPhoneManager()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            // After a full dispose, SuppressFinalize stops the finalizer from running the same
            // release steps a second time.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// 释放资源
        /// </summary>
        /// <param name="disposing">必须释放</param>
        protected virtual void Dispose(bool disposing)
        {
            // Frees the GDI+ handle behind the cached screen copy.
            if (_lastScreenImage != null)
            {
                _lastScreenImage.Dispose();
            }
            
            //释放所有实例
            foreach (IXPhoneDevice device in _deviceDict.Values.OfType<IXPhoneDevice>())
            {
                // Each device is first disconnected and then its COM wrapper is released. Release
                // must come last because the wrapper cannot be used after ReleaseComObject. An
                // exception from one device goes to Log.W, and the loop goes on to the next
                // device.
                try
                {
                    //断开设备连接
                    device.DisConnectDevice();
                    //释放对象(COM)
                    Marshal.ReleaseComObject(device);
                }
                catch (Exception ex)
                {
                    Log.W(ex);
                }
            }

            try
            {
                // UnInit is called before the wrapper is released, for the same ordering reason as
                // the devices. Any exception goes to Log.W so that the singleton is still cleared
                // below.
                XPhoneMonitor.UnInit();
                Marshal.ReleaseComObject(XPhoneMonitor);
            }
            catch (Exception ex)
            {
                Log.W(ex);
            }

            // Clearing the singleton lets a later CreateInstance build a new manager.
            Instance = null;
        }
        #endregion

        #region internal static method
        /// <summary>
        /// Interlocked.Increment returns the value after incrementing, so the first call returns 1,
        /// then 2, and so on, with no duplicates across threads. After int.MaxValue it wraps to
        /// int.MinValue.
        /// </summary>
        public static int GetIntParameter()
        {
            return Interlocked.Increment(ref _iParam);
        }

        /// <summary>
        /// Decimal text of the next counter value; for example, the seventh call overall returns
        /// "7".
        /// </summary>
        public static string GetStringParameter()
        {
            return Convert.ToString(GetIntParameter());
        }
        #endregion

        #region Implements InterFace

        /// <summary>
        /// Monitor callback. For Add, the page is notified that a device was found before the
        /// device is posted for adding. For Del, the page is notified first and the COM wrapper is
        /// released afterwards, so the device object must not be touched after that. Other change
        /// types are ignored.
        /// </summary>
        public void XPhoneDeviceChanged(IXPhoneDevice pXPhoneDevice, XPhone_DeviceChange changeType)
        {
            switch (changeType)
            {
                case XPhone_DeviceChange.Add:
                    SendFoundDeviceNotify(pXPhoneDevice);
                    PostAddDevice(pXPhoneDevice);
                    break;
                case XPhone_DeviceChange.Del:
                    SendDeleteDevice(pXPhoneDevice);
                    Marshal.ReleaseComObject(pXPhoneDevice);
                    break;
            }
        }

        /// <summary>
        /// Entry point for asynchronous page commands shaped like
        /// {"Key":"PhotoGetList","Value":{...}}. "Value" may be missing, and it is then passed on
        /// as null. Replies come later through CallWebkit, not as a return value.
        /// </summary>
        public void PowerSuperCall(string strParam)
        {
            JToken joParam = strParam.ToJToken();
            if (joParam == null)
            {
                // With no parsable JSON there is no Key, so the raw parameter string is used as
                // the callback name for the error reply.
                XJavaScript.CallWebkit(strParam, new ReturnErrorFormat<string>("参数错误(非json)。"));
                return;
            }
            if (joParam["Key"] == null)
            {
                XJavaScript.CallWebkit(strParam, new ReturnErrorFormat<string>("参数错误(无Key)。"));
                return;
            }
            JToken joValue = joParam["Value"];

            // Several keys share one method: DeleteDevice uses the disconnect path, and each
            // singular Delete or Move key uses its multi-item version.
            switch (joParam["Key"].ToString())
            {
                case "PhoneConnect": PostResponsePhoneConnect(joValue); break;
                case "DeleteDevice":
                case "PhoneDisConnect": PostResponsePhoneDisConnect(joValue); break;
                case "PhoneGetDeviceInfo": PostResponsePhoneGetDeviceInfo(joValue); break;
                case "PhoneSetDeviceName": PostResponsePhoneSetDeviceName(joValue); break;
                case "PhoneBackup": PostResponsePhoneBackup(joValue); break;
                case "PhoneRestore": PostResponsePhoneRestore(joValue); break;
                case "PhoneRefreshScreen": PostResponsePhoneRefreshScreen(joValue); break;
                case "PhoneScreenToClipboard": PostResponsePhoneScreenToClipboard(joValue); break;
                case "PhoneScreenToDirectory": PostResponsePhoneScreenToDirectory(joValue); break;
                case "PhoneScreenToFile": PostResponsePhoneScreenToFile(joValue); break;
                case "PhoneScreenToFullScreen": PostResponsePhoneScreenToFullScreen(joValue); break;
                case "PhoneSetWallpaper": PostResponsePhoneSetWallpaper(joValue); break;
                case "PhoneDeviceInvoke": PostResponsePhoneDeviceInvoke(joValue); break;
                case "ContactGetGroup": PostResponseContactGetGroup(joValue); break;
                case "ContactAddGroup": PostResponseContactAddGroup(joValue); break;
                case "ContactDeleteGroup": PostResponseContactDeleteGroup(joValue); break;
                case "ContactUpdateGroupName": PostResponseContactUpdateGroupName(joValue); break;
                case "ContactGetList": PostResponseContactGetList(joValue); break;
                case "ContactUpdate": PostResponseContactUpdate(joValue); break;
                case "ContactImport": PostResponseContactImport(joValue); break;
                case "ContactExport": PostResponseContactExport(joValue); break;
                case "ContactDelete":
                case "ContactDeleteMul": PostResponseContactDeleteMul(joValue); break;
                case "ContactMove":
                case "ContactMoveMul": PostResponseContactMoveMul(joValue); break;
                case "PhotoGetAlbum": PostResponsePhotoGetAlbum(joValue); break;
                case "PhotoGetList": PostResponsePhotoGetList(joValue); break;
                case "PhotoGetShortcut": PostResponsePhotoGetShortcut(joValue); break;
                case "PhotoAddAlbum": PostResponsePhotoAddAlbum(joValue); break;
                case "PhotoDeleteAlbum": PostResponsePhotoDeleteAlbum(joValue); break;
                case "PhotoUpdateAlbumName": PostResponsePhotoUpdateAlbumName(joValue); break;
                case "PhotoImport": PostResponsePhotoImport(joValue); break;
                case "PhotoExport": PostResponsePhotoExport(joValue); break;
                case "PhotoOpen": PostResponsePhotoOpen(joValue); break;
                case "PhotoDelete":
                case "PhotoDeleteMul": PostResponsePhotoDeleteMul(joValue); break;
                case "MirrorScreenShot": PostResponsePhotoMirrorScreenShot(joValue); break;
                case "VideoGetAlbum": PostResponseVideoGetAlbum(joValue); break;
                case "VideoGetList": PostResponseVideoGetList(joValue); break;
                case "VideoGetShortcut": PostResponseVideoGetShortcut(joValue); break;
                case "VideoAddAlbum": PostResponseVideoAddAlbum(joValue); break;
                case "VideoDeleteAlbum": PostResponseVideoDeleteAlbum(joValue); break;
                case "VideoUpdateAlbumName": PostResponseVideoUpdateAlbumName(joValue); break;
                case "VideoImport": PostResponseVideoImport(joValue); break;
                case "VideoExport": PostResponseVideoExport(joValue); break;
                case "VideoOpen": PostResponseVideoOpen(joValue); break;
                case "VideoDelete":
                case "VideoDeleteMul": PostResponseVideoDeleteMul(joValue); break;
                case "MusicGetAlbum": PostResponseMusicGetAlbum(joValue); break;
                case "MusicGetList": PostResponseMusicGetList(joValue); break;
                case "MusicGetShortcut": PostResponseMusicGetShortcut(joValue); break;
                case "MusicAddAlbum": PostResponseMusicAddAlbum(joValue); break;
                case "MusicDeleteAlbum": PostResponseMusicDeleteAlbum(joValue); break;
                case "MusicUpdateAlbumName": PostResponseMusicUpdateAlbumName(joValue); break;
                case "MusicImport": PostResponseMusicImport(joValue); break;
                case "MusicExport": PostResponseMusicExport(joValue); break;
                case "MusicOpen": PostResponseMusicOpen(joValue); break;
                case "MusicDelete":
                case "MusicDeleteMul": PostResponseMusicDeleteMul(joValue); break;
                case "RingtoneGetList": PostResponseRingtoneGetList(joValue); break;
                case "RingtoneSet": PostResponseRingtoneSet(joValue); break;
                case "RingtoneAdd":
                case "RingtoneImport": PostResponseRingtoneImport(joValue); break;
                case "RingtoneExport": PostResponseRingtoneExport(joValue); break;
                case "RingtoneOpen": PostResponseRingtoneOpen(joValue); break;
                case "RingtoneDelete":
                case "RingtoneDeleteMul": PostResponseRingtoneDeleteMul(joValue); break;
                case "EBookGetAlbum": PostResponseEBookGetAlbum(joValue); break;
                case "EBookGetList": PostResponseEBookGetList(joValue); break;
                case "EBookAdd":
                case "EBookImport": PostResponseEBookImport(joValue); break;
                case "EBookExport": PostResponseEBookExport(joValue); break;
                case "EBookOpen": PostResponseEBookOpen(joValue); break;
                case "EBookDelete":
                case "EBookDeleteMul": PostResponseEBookDeleteMul(joValue); break;
                case "AppGetList": PostResponseAppGetList(joValue); break;
                case "AppGetIcon": PostResponseAppGetIcon(joValue); break;
                case "AppInstall": PostResponseAppInstall(joValue); break;
                case "AppUninstall": PostResponseAppUninstall(joValue); break;
                case "AppBackup": PostResponseAppBackup(joValue); break;
                case "AppMove":PostResponseAppMove(joValue);break;
                case "CallHistoryGetList": PostResponseCallHistoryGetList(joValue); break;
                case "CallHistoryDelete":
                case "CallHistoryDeleteMul": PostResponseCallHistoryDeleteMul(joValue); break;
                case "CallMake": PostResponseCallMake(joValue); break;
                case "MessageGetList": PostResponseMessageGetList(joValue); break;
                case "MessageDelete":
                case "MessageDeleteMul": PostResponseMessageDeleteMul(joValue); break;
                case "MessageExport": PostResponseMessageExport(joValue); break;
                case "MessageSend": PostResponseMessageSend(joValue); break;
                case "BookMarkGetList": PostResponseBookMarkGetList(joValue); break;
                case "BookMarkUpdate": PostResponseBookMarkUpdate(joValue); break;
                case "BookMarkImport": PostResponseBookMarkImport(joValue); break;
                case "BookMarkExport": PostResponseBookMarkExport(joValue); break;
                case "BookMarkDelete":
                case "BookMarkDeleteMul": PostResponseBookMarkDeleteMul(joValue); break;
                case "NotesGetList": PostResponseNotesGetList(joValue); break;
                case "NotesUpdate": PostResponseNotesUpdate(joValue); break;
                case "NotesImport": PostResponseNotesImport(joValue); break;
                case "NotesExport": PostResponseNotesExport(joValue); break;
                case "NotesDelete":
                case "NotesDeleteMul": PostResponseNotesDeleteMul(joValue); break;
                case "VoiceMemoGetList": PostResponseVoiceMemoGetList(joValue); break;
                case "VoiceMemoImport": PostResponseVoiceMemoImport(joValue); break;
                case "VoiceMemoExport": PostResponseVoiceMemoExport(joValue); break;
                case "VoiceMemoDelete":
                case "VoiceMemoDeleteMul": PostResponseVoiceMemoDeleteMul(joValue); break;
                case "FileGetRootDirectory": PostResponseFileGetRootDirectory(joValue); break;
                case "FileGetList": PostResponseFileGetList(joValue); break;
                case "FileGetInfo": PostResponseFileGetInfo(joValue); break;
                case "FileImportDirectory": PostResponseFileImportDirectory(joValue); break;
                case "FileImport": PostResponseFileImport(joValue); break;
                case "FileExport": PostResponseFileExport(joValue); break;
                case "FileOpen": PostResponseFileOpen(joValue); break;
                case "FileCreateDirectory": PostResponseFileCreateDirectory(joValue); break;
                case "FileDelete": PostResponseFileDelete(joValue); break;
                case "UtilVCodeConnect": PostResponseUtilVCodeConnect(joValue); break;
                case "UtilCreateWifiScanQRCode": PostResponseUtilCreateWifiScanQRCode(joValue); break;
                case "UtilGetBackupDirectoryInfo": PostResponseUtilGetBackupDirectoryInfo(joValue); break;
                case "UtilClipboardSet": PostResponseUtilClipboardSet(joValue); break;
                case "UtilSetSettings": PostResponseUtilSetSettings(joValue); break;
                case "UtilShowTips": PostResponseUtilShowTips(joValue); break;
                case "UtilSetWallpaper": PostResponseUtilSetWallpaper(joValue); break;
                case "UtilMonitorInvoke": PostResponseUtilMonitorInvoke(joValue); break;
                case "UtilGetDialogDirectory": PostResponseUtilGetDialogDirectory(joValue); break;
                case "UtilSaveLogAs": PostResponseUtilSaveLogAs(joValue); break;
                case "UtilUpdateModule": PostResponseUtilUpdateModule(joValue); break;
                case "Register": PostResponseRegister(joValue); break;
                case "RegisterClearInfo": PostResponseRegisterClearInfo(joValue); break;
                // The recorder keys reuse the module-update path. They build a module description
                // in JSON whose Arguments field is URL-escaped with Uri.EscapeDataString, so a
                // space in the screenshot folder becomes %20 and the embedded quotes survive
                // inside the JSON string. The Name, ID and File values are passed as they stand.
                case "StartIOSRecorder": PostResponseUtilUpdateModule(string.Format(@"{{""Name"":""Zenvitor iOS Recorder"",""ID"":110, ""Type"":""pm"",""Execute"":true,""Directory"":"""",""File"":""iOS Recorder.exe"",""Arguments"":""{0}""}}", Uri.EscapeDataString(string.Format(@"-outFolder ""{0}"" -appFolder ""{1}"" -appLang {2}", Program.AppSettings.ScreenshotDir, Global.AppdataDir, XLanguage.GetCurrentLanguage())))
                                                                                       .ToJToken());break;
                // Same shape as the iOS recorder entry. Only the Name, ID and executable file
                // differ.
                case "StartAndroidRecorder": PostResponseUtilUpdateModule(string.Format(@"{{""Name"":""Zenvitor Android Recorder"",""ID"":100,""Type"":""pm"",""Execute"":true,""Directory"":"""",""File"":""Android Recorder.exe"",""Arguments"":""{0}""}}", Uri.EscapeDataString(string.Format(@"-outFolder ""{0}"" -appFolder ""{1}"" -appLang {2}", Program.AppSettings.ScreenshotDir, Global.AppdataDir, XLanguage.GetCurrentLanguage()))).ToJToken());break;
                // Sent with the logs on a worker thread; the page gets no reply.
                case "UtilFeedback": PostLocal("UtilFeedback", joValue, v => { XDataReport.ReportFeedback(v, true); return NoAnswer; }); break;
                // For an unknown key, the key itself is used as the callback name, so the page
                // receives the error under the name it used.
                default: XJavaScript.CallWebkit(joParam["Key"].ToString(), new ReturnErrorFormat<string>("参数错误(未支持的Key：" + joParam["Key"] + ")。")); break;
            }
        }

        /// <summary>
        /// Synchronous query channel: the answer is returned directly as a string. It stays empty
        /// when the JSON is invalid, Key is missing, the key is unknown, the device ID is not
        /// present, or the case only performs an action (SetCurLanguage, SetAssociation).
        /// </summary>
        public string GetParam(string strParam)
        {
            string value = string.Empty;

            JToken joParam = strParam.ToJToken();
            if (joParam != null && joParam["Key"] != null)
            {
                JToken joValue = joParam["Value"];

                switch (joParam["Key"].ToString())
                {
                    case "GetPlatform":
                        {
                            // Device queries need both Value and Value.ID. An unknown ID leaves
                            // the answer empty rather than raising an error.
                            if (joValue!=null&&joValue["ID"] != null)
                            {
                                var id = Convert.ToString(joValue["ID"]);
                                if (_deviceDict.ContainsKey(id))
                                {
                                    // Returns the enum member name as text, not its number.
                                    XPhoneLib.XPhone_DevicePlatform platform = ((XPhoneLib.IXPhoneDevice)_deviceDict[id]).GetPlatform();
                                    value = platform.ToString();
                                }
                            }
                            break;
                        }
                    case "GetConnectMode":
                        {
                            if (joValue != null && joValue["ID"] != null)
                            {
                                var id = Convert.ToString(joValue["ID"]);
                                if (_deviceDict.ContainsKey(id))
                                {
                                    XPhoneLib.XPhone_ConnectMode connectmode = ((XPhoneLib.IXPhoneDevice)_deviceDict[id]).GetConnectMode();
                                    value = connectmode.ToString();
                                }
                            }
                            break;
                        }
                    case "GetAllLanguage":
                        {
                            ArrayList arrayList = new ArrayList();
                            // The language codes come back as an array that is cast to string[].
                            // Each code is paired with its "LangName" attribute.
                            string[] languages = (string[])XLanguage.GetAllLanguage();
                            for (int i = 0; i < languages.Length; ++i)
                            {
                                string code = languages[i];
                                string name = XLanguage.GetLanguageAttribute(code, "LangName");
                                arrayList.Add(new { code = code, name = name });
                            }
                            // Produces {"languages":[{"code":...,"name":...},...]}.
                            value = JsonString.ToJson(new { languages = arrayList });
                            break;
                        }
                    case "GetCurLanguage":
                        {
                            string cLanguage = XLanguage.GetCurrentLanguage();
                            value = JsonString.ToJson(new { language = cLanguage, name = XLanguage.GetLanguageAttribute(cLanguage, "LangName") });
                            break;
                        }
                    case "SetCurLanguage":
                        {
                            if (joValue != null && joValue["Language"] != null)
                            {
                                XLanguage.ChangeCurrentLanguage(Convert.ToString(joValue["Language"]));
                                // The language changes at once on the calling thread.
                                // UpdateCommInfo is queued to the form's thread without waiting,
                                // so this call returns before the form refreshes.
                                _formMain.BeginInvokeIfRequired(new Action(_formMain.UpdateCommInfo));
                            }
                            break;
                        }
                    case "CheckAssociation":
                        {
                            value = XAssociation.CheckAppExtension().ToString();
                            break;
                        }
                    case "SetAssociation":
                        {
                            XAssociation.SetAppExtension();
                            XAssociation.SetBackupExtension();
                            break;
                        }
                    case "GetSettings":
                        {
                            // Serializes the settings object but leaves out the properties named
                            // in this semicolon-separated list.
                            value = JsonString.ToJson(Program.AppSettings, "FileName;Parameter;Pattern;ReadOnly;Error".Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries), false, false);
                            break;
                        }
                    case "GetRegisterState":
                        {
                            value = "0";
                            // Returns "1" when either a licence is registered or the passport has
                            // not expired, and "0" only when neither holds.
                            if (License.IsRegistered || !Passport.Passport.Instance.IsExpired)
                            {
                                value = "1";
                            }
                            break;
                        }
                    case "GetIsOnlineVersion":
                        value = "0";
                        break;
                    case "GetTrialLeftDays":
                        // Days left, formatted with the invariant culture. The argument 3 is
                        // passed as it stands.
                        value = License.GetTrialDaysLeft(3).ToString(CultureInfo.InvariantCulture);
                        break;
                    case "GetRegisterEmail":
                        // Fallback chain: the licence email, then the passport email, then the app
                        // user name. The result can still be null or empty if all three are.
                        value = License.RegisteredEmail;
                        if (string.IsNullOrEmpty(value))
                        {
                            value = Passport.Passport.Instance.UserEmail;
                        }
                        if (string.IsNullOrEmpty(value))
                        {
                            value = CommInfo.AppInfo.UserName;
                        }
                        break;
                    case "UtilGetDialogOpenFiles":
                        value = UtilGetDialogOpenFiles(joValue);
                        break;
                    case "UtilGetDialogSaveFile":
                        value = UtilGetDialogSaveFile(joValue);
                        break;
                    case "UtilGetIcon":
                        value = UtilGetIcon(joValue);
                        break;
                    case "GetAllowIOSWIFI":
                        {
                            // Starts as "False" and becomes "True" only when every lookup below
                            // succeeds.
                            value = false.ToString();
                            if (joValue != null && joValue["ID"] != null)
                            {
                                var id = Convert.ToString(joValue["ID"]);

                                // GetDeviceInfo(0, ...) must succeed and return JSON containing
                                // "SerialNum". The serial number, not the page's ID, identifies
                                // the device to the monitor.
                                if (_deviceDict.ContainsKey(id) && ((XPhoneLib.IXPhoneDevice)_deviceDict[id]).GetDeviceInfo(0, out var getDeviceInfoResult) == XPhoneLib.XPhone_ErrorCode.NoERROR_process)
                                {
                                    string serialNum = Convert.ToString(JsonString.ToJToken(getDeviceInfoResult)["SerialNum"]);
                                    if (!string.IsNullOrEmpty(serialNum))
                                    {
                                        try
                                        {
                                            // Asks the monitor with
                                            // {"Key":"GetAllowIOSWIFI","Value":serial}. A reply of
                                            // "1" or "True" gives "True". A reply of "0" fails the
                                            // text match, and Convert.ToBoolean("0") then throws
                                            // FormatException, which is logged, so the answer
                                            // stays "False".
                                            if (XPhoneMonitor.MonitorInvoke(new { Key = "GetAllowIOSWIFI", Value = serialNum }.ToJson(), out var invokeResult) == XPhoneLib.XPhone_ErrorCode.NoERROR_process)
                                            {
                                                //1.EnableWIFIAirPlay=True,0.EnableWIFIAirPlay=False
                                                if (String.Equals(invokeResult, "1", StringComparison.OrdinalIgnoreCase) ||
                                                    Convert.ToBoolean(invokeResult))
                                                {
                                                    value = true.ToString();
                                                }
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            Log.W(ex);
                                        }
                                    }
                                }
                            }
                            break;
                        }
                    case "SetAllowIOSWIFI":
                        {
                            value = false.ToString();
                            if (joValue != null && joValue["ID"] != null)
                            {
                                var id = Convert.ToString(joValue["ID"]);

                                if (_deviceDict.ContainsKey(id) && ((XPhoneLib.IXPhoneDevice)_deviceDict[id]).GetDeviceInfo(0, out var getDeviceInfoResult) == XPhoneLib.XPhone_ErrorCode.NoERROR_process)
                                {
                                    string serialNum = Convert.ToString(JsonString.ToJToken(getDeviceInfoResult)["SerialNum"]);
                                    if (!string.IsNullOrEmpty(serialNum))
                                    {
                                        try
                                        {
                                            // State is read as a boolean and sent as "1" or "0". A
                                            // "True" answer means only that the monitor call
                                            // succeeded, not which state is now set.
                                            if (XPhoneMonitor.MonitorInvoke(new { Key = "AllowIOSWIFI", Value = serialNum, State = (Convert.ToBoolean(joValue["State"])) ? "1" : "0" }.ToJson(), out var invokeResult) == XPhoneLib.XPhone_ErrorCode.NoERROR_process)
                                            {
                                                //1.EnableWIFIAirPlay=True,0.EnableWIFIAirPlay=False
                                                value = true.ToString();
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            Log.W(ex);
                                        }
                                    }
                                }
                            }
                            break;
                        }
                    case "ExistsIOSRecorder":
                        {
                            // Checks for the recorder executable in the application folder.
                            value = File.Exists(Path.Combine(Application.StartupPath, "iOS Recorder.exe")).ToString();
                            break;
                        }
                    case "GetUrlInfo":
                        value = JsonString.ToJson(CommInfo.UrlInfo);
                        break;
                    case "GetAppInfo":
                        // Serializes the app info without the licence-related properties named
                        // here.
                        value = JsonString.ToJson(CommInfo.AppInfo, new[] { "LicenseCompare", "LicenseSaveLocation", "ActivateType" }, false, false);
                        break;
                }
            }
            return value;
        }

        /// <summary>
        /// Looks up display text for the page. The four fixed keys use the shared strings with
        /// "lang" removed, so "langForum" asks Lang.GetComm for "Forum". Otherwise it returns
        /// either a language value, falling back to the key when the lookup is null, or an
        /// attribute of the current language. Any exception logs the key and returns the key
        /// itself.
        /// </summary>
        public string GetLanguage(string strParam, bool isAttribute)
        {
            try
            {
                string[] fixArray = { "langForum", "langTutorial", "langFeedback", "langSupport" };
                if (strParam.InArray(fixArray))
                {
                    return Lang.GetComm(strParam.Replace("lang", ""));
                }
                else if (!isAttribute)
                {
                    return XLanguage.GetLanguageValue(strParam) ?? strParam;
                }
                return XLanguage.GetLanguageAttribute(XLanguage.GetCurrentLanguage(), strParam);
            }
            catch
            {
                Log.I(strParam);
                return strParam;
            }
        }
        #endregion

        #region Private method
        /// <summary>
        /// A null image does nothing, and the previous frame stays cached. Otherwise the old copy
        /// is disposed, the new frame is copied, encoded as PNG, and sent to the page as a base64
        /// data URI under "ResponsePhoneRefreshScreen" with the device ID.
        /// </summary>
        private void SetLastScreenImage(string id, Image lastScreenImage)
        {
            if (lastScreenImage != null)
            {
                if (_lastScreenImage != null)
                {
                    _lastScreenImage.Dispose();
                }
                // new Bitmap makes an independent copy, so the caller may dispose its own image
                // afterwards without affecting the cache.
                _lastScreenImage = new Bitmap(lastScreenImage);
                if (_lastScreenImage != null)
                {
                    using (MemoryStream memoryStream = new MemoryStream())
                    {
                        // The stream is encoded into memory only; it is disposed with the using
                        // block once the base64 text has been built.
                        _lastScreenImage.Save(memoryStream, ImageFormat.Png);
                        XJavaScript.CallWebkit("ResponsePhoneRefreshScreen", new
                        {
                            ID = id,
                            Value = string.Format("data:image/png;base64,{0}", Convert.ToBase64String(memoryStream.ToArray()))
                        });
                    }
                }
            }
        }

        /// <summary>
        /// Runs a device request on a BackgroundWorker and replies to "Response". A missing ID is
        /// answered at once with an error and no worker is started. DoWork runs on a pool thread.
        /// RunWorkerCompleted runs on the creating thread's synchronization context when there is
        /// one, such as the UI thread.
        /// </summary>
        private void Post(JToken joValue)
        {
            if (joValue["ID"] == null)
            {
                XJavaScript.CallWebkit("Response", new ReturnErrorFormat<string>("参数错误(无ID)。"));
                return;
            }
            BackgroundWorker task = new BackgroundWorker();
            task.DoWork += (sender, args) =>
            {
                // The ID is read again from the worker argument, which is the same JToken passed
                // to RunWorkerAsync.
                string deviceId = Convert.ToString(((JToken)args.Argument)["ID"]);
                if (_deviceDict.ContainsKey(deviceId))
                {
                    IXPhoneDevice device = (IXPhoneDevice)_deviceDict[deviceId];
                    XPhone_ErrorCode callresult = XPhone_ErrorCode.NoERROR_process;
                    if (callresult == XPhone_ErrorCode.NoERROR_process)
                    {
                        // On success the reply is {ID, Value:{}} with an empty JSON object.
                        args.Result = new { ID = deviceId, Value = new JObject() };
                    }
                    else
                    {
                        args.Result = new { ID = deviceId, Value = callresult.ToString(), Key = "函数名" };
                    }
                }
                else
                {
                    // An ID not in the device table is answered as a normal result carrying a
                    // message, not as an error.
                    args.Result = new { ID = deviceId, Value = "ID不存在。" };
                }
            };
            task.RunWorkerCompleted += (sender, args) =>
            {
                if (args.Error != null)
                {
                    // An exception thrown in DoWork arrives here as args.Error. Its text is
                    // flattened onto one line by replacing line breaks with ", " before it is sent
                    // with the ID, and it is also passed to Log.E.
                    XJavaScript.CallWebkit("Response", new { ID = Convert.ToString(joValue["ID"]), Value = args.Error.ToString().Replace(Environment.NewLine, ", ") });
                    Log.E(args.Error);
                }
                else if (args.Cancelled)
                {
                    // A cancelled run answers with the ID and Cancel = true instead of a result.
                    XJavaScript.CallWebkit("Response", new { ID = Convert.ToString(joValue["ID"]), Cancel = true });
                }
                else
                {
                    XJavaScript.CallWebkit("Response", args.Result);
                }
            };
            // The request token becomes args.Argument for DoWork; the completion handler reads the
            // same token through the closure.
            task.RunWorkerAsync(joValue);
        }
        #endregion
    }
}
