// Stand-in for the phone device library. A phone is a folder <dataDir>/Phones/<name>/ holding
// device.json (Name, Model, SerialNum, Platform, ConnectMode), a folder per file category (albums
// are subfolders) and an XML store per item category (items keyed by their ID attribute). The
// monitor announces each phone folder present, and ones added or removed later. Requests go
// through DeviceInvoke(json) and MonitorInvoke(json); the device does the work on its folder.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace XPhoneLib
{
    public enum XPhone_ErrorCode
    {
        NoERROR_process = 0,
        ERROR_InvalidParam = 1,
        ERROR_NotFound = 2,
        ERROR_NotSupport = 3,
        ERROR_Failed = 4
    }

    public enum XPhone_DeviceChange { Add, Del }

    public enum XPhone_DevicePlatform { Unknown, Android, iOS }

    public enum XPhone_ConnectMode { Unknown, USB, WIFI }

    public enum XPhone_FileType { FileType_File, FileType_Directory }

    public enum OperationType { None, Add, Update, Delete }

    public interface IXPhoneDeviceEvent
    {
        void XPhoneDeviceChanged(IXPhoneDevice pXPhoneDevice, XPhone_DeviceChange changeType);
    }

    /// <summary>
    /// The monitor's own news (a phone refused, a connection by code).
    /// </summary>
    public interface IXPhoneMonitorEvent
    {
        void MonitorEvent(string key, string value);
    }

    /// <summary>
    /// What a device reports by itself, such as the result of a sent message.
    /// </summary>
    public interface IXPhoneAutoNotify
    {
        void AutoNotify(string deviceId, string key, string param, XPhone_ErrorCode result, string value);
    }

    public interface IProgressCallback
    {
        void Progress(string param, int done, int total);
    }

    public interface IGetInfoListCallback
    {
        void InfoList(string param, XPhone_ErrorCode result, string xml);
    }

    public interface IXPhoneUtil
    {
    }

    /// <summary>
    /// This class is empty here and offers no members.
    /// </summary>
    public class XPhoneUtilClass : IXPhoneUtil
    {
    }

    public interface IXPhoneMonitor
    {
        void Init(int flags, int interval, string dataDir, IXPhoneDeviceEvent deviceEvent);
        void RegisterMonitorEvent(IXPhoneMonitorEvent monitorEvent);
        void StartListen();
        void UnInit();
        XPhone_ErrorCode MonitorInvoke(string json, out string result);
    }

    public interface IXPhoneDevice
    {
        string DeviceID { get; }
        void RegisterCallback(IXPhoneAutoNotify autoNotify, IProgressCallback progress, IGetInfoListCallback infoList);
        XPhone_ErrorCode DisConnectDevice();
        XPhone_ErrorCode GetDeviceInfo(int kind, out string result);
        XPhone_DevicePlatform GetPlatform();
        XPhone_ConnectMode GetConnectMode();
        XPhone_ErrorCode DeviceInvoke(string json, out string result);
    }

    public class XPhoneMonitorClass : IXPhoneMonitor
    {
        private readonly Dictionary<string, XPhoneDevice> _devices = new Dictionary<string, XPhoneDevice>();
        private string _phonesDir;
        private string _settingsFile;
        private IXPhoneDeviceEvent _deviceEvent;
        private IXPhoneMonitorEvent _monitorEvent;
        private Timer _timer;

        public void Init(int flags, int interval, string dataDir, IXPhoneDeviceEvent deviceEvent)
        {
            _phonesDir = Path.Combine(dataDir, "Phones");
            _settingsFile = Path.Combine(dataDir, "monitor.json");
            _deviceEvent = deviceEvent;
            Directory.CreateDirectory(_phonesDir);
        }

        public void RegisterMonitorEvent(IXPhoneMonitorEvent monitorEvent)
        {
            _monitorEvent = monitorEvent;
        }

        /// <summary>
        /// Phones are found only by polling the Phones folder: once at once, then every second,
        /// with no connection to real hardware.
        /// </summary>
        public void StartListen()
        {
            Scan(null);
            _timer = new Timer(Scan, null, 1000, 1000);
        }

        public void UnInit()
        {
            if (_timer != null)
            {
                _timer.Dispose();
            }
        }

        /// <summary>
        /// Announces the phone folders that appeared or went away since the last scan.
        /// </summary>
        private void Scan(object state)
        {
            lock (_devices)
            {
                var present = Directory.GetDirectories(_phonesDir).Where(d => File.Exists(Path.Combine(d, "device.json"))).ToList();
                foreach (var dir in present.Where(d => !_devices.ContainsKey(d)))
                {
                    var device = new XPhoneDevice(dir);
                    _devices[dir] = device;
                    Notify(device, XPhone_DeviceChange.Add);
                }
                foreach (var dir in _devices.Keys.Where(d => !present.Contains(d)).ToList())
                {
                    var device = _devices[dir];
                    _devices.Remove(dir);
                    Notify(device, XPhone_DeviceChange.Del);
                }
            }
        }

        private void Notify(XPhoneDevice device, XPhone_DeviceChange change)
        {
            try
            {
                _deviceEvent.XPhoneDeviceChanged(device, change);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("XPhoneMonitor: " + ex.Message);
            }
        }

        /// <summary>
        /// Keys: GetAllowIOSWIFI and AllowIOSWIFI (Value: serial number, State "1" or "0"), and
        /// VCodeConnect (Value: the code shown on a phone, its device.json VCode).
        /// </summary>
        public XPhone_ErrorCode MonitorInvoke(string json, out string result)
        {
            result = string.Empty;
            var request = JObject.Parse(json);
            var settings = File.Exists(_settingsFile) ? JObject.Parse(File.ReadAllText(_settingsFile)) : new JObject();
            string value = (string)request["Value"];
            switch ((string)request["Key"])
            {
                case "GetAllowIOSWIFI":
                    result = (string)settings["WIFI_" + value] ?? "0";
                    return XPhone_ErrorCode.NoERROR_process;
                case "AllowIOSWIFI":
                    settings["WIFI_" + value] = (string)request["State"] == "1" ? "1" : "0";
                    File.WriteAllText(_settingsFile, settings.ToString());
                    return XPhone_ErrorCode.NoERROR_process;
                case "VCodeConnect":
                    lock (_devices)
                    {
                        var device = _devices.Values.FirstOrDefault(d => !string.IsNullOrEmpty(value) && (string)d.Info["VCode"] == value);
                        if (device == null)
                        {
                            return XPhone_ErrorCode.ERROR_NotFound;
                        }
                        // A code match here only marks the phone as connected; no pairing or
                        // network link takes place.
                        device.Connected = true;
                        result = device.DeviceID;
                    }
                    if (_monitorEvent != null)
                    {
                        _monitorEvent.MonitorEvent("VCodeConnect", result);
                    }
                    return XPhone_ErrorCode.NoERROR_process;
                default:
                    return XPhone_ErrorCode.ERROR_NotSupport;
            }
        }
    }

    public class XPhoneDevice : IXPhoneDevice
    {
        private static readonly string[] FileCategories = { "Photo", "Video", "Music", "Ringtone", "EBook", "VoiceMemo", "App", "File" };
        private static readonly string[] ItemCategories = { "Contact", "ContactGroup", "Message", "CallHistory", "BookMark", "Notes" };

        private readonly string _dir;
        private readonly object _lock = new object();
        private IXPhoneAutoNotify _autoNotify;
        private IProgressCallback _progress;
        private IGetInfoListCallback _infoList;

        public XPhoneDevice(string dir)
        {
            _dir = dir;
        }

        public string DeviceID
        {
            get { return Path.GetFileName(_dir); }
        }

        public bool Connected { get; set; }

        internal JObject Info
        {
            get { return JObject.Parse(File.ReadAllText(Path.Combine(_dir, "device.json"))); }
        }

        public void RegisterCallback(IXPhoneAutoNotify autoNotify, IProgressCallback progress, IGetInfoListCallback infoList)
        {
            _autoNotify = autoNotify;
            _progress = progress;
            _infoList = infoList;
        }

        public XPhone_ErrorCode DisConnectDevice()
        {
            Connected = false;
            return XPhone_ErrorCode.NoERROR_process;
        }

        /// <summary>
        /// Kind 0: device.json with the ID and the connection state.
        /// </summary>
        public XPhone_ErrorCode GetDeviceInfo(int kind, out string result)
        {
            var info = Info;
            info["ID"] = DeviceID;
            info["Connected"] = Connected;
            result = info.ToString(Newtonsoft.Json.Formatting.None);
            return XPhone_ErrorCode.NoERROR_process;
        }

        public XPhone_DevicePlatform GetPlatform()
        {
            XPhone_DevicePlatform platform;
            return Enum.TryParse((string)Info["Platform"], true, out platform) ? platform : XPhone_DevicePlatform.Unknown;
        }

        public XPhone_ConnectMode GetConnectMode()
        {
            XPhone_ConnectMode mode;
            return Enum.TryParse((string)Info["ConnectMode"], true, out mode) ? mode : XPhone_ConnectMode.Unknown;
        }

        /// <summary>
        /// One request: {"Op": ..., "Category": ..., "Param": ...}. With a Param, lists answer
        /// through IGetInfoListCallback and transfers report their progress.
        /// </summary>
        public XPhone_ErrorCode DeviceInvoke(string json, out string result)
        {
            result = string.Empty;
            JObject request;
            try
            {
                request = JObject.Parse(json);
            }
            catch (Exception)
            {
                return XPhone_ErrorCode.ERROR_InvalidParam;
            }
            string category = (string)request["Category"] ?? string.Empty;
            string op = (string)request["Op"];
            try
            {
                XPhone_ErrorCode code;
                lock (_lock)
                {
                    code = ItemCategories.Contains(category) ? ItemInvoke(op, category, request, out result)
                        : FileCategories.Contains(category) ? FileInvoke(op, category, request, out result)
                        : PhoneInvoke(op, request, out result);
                }
                string param = (string)request["Param"];
                if (code == XPhone_ErrorCode.NoERROR_process && (op == "List" || op == "GetAlbum") && param != null && _infoList != null)
                {
                    string xml = result;
                    ThreadPool.QueueUserWorkItem(s => _infoList.InfoList(param, code, xml));
                }
                return code;
            }
            catch (FileNotFoundException)
            {
                return XPhone_ErrorCode.ERROR_NotFound;
            }
            catch (DirectoryNotFoundException)
            {
                return XPhone_ErrorCode.ERROR_NotFound;
            }
            catch (Exception ex)
            {
                result = ex.Message;
                return XPhone_ErrorCode.ERROR_Failed;
            }
        }

        private XPhone_ErrorCode PhoneInvoke(string op, JObject request, out string result)
        {
            result = string.Empty;
            var info = Info;
            switch (op)
            {
                // Connecting here only sets the flag that GetDeviceInfo reports as Connected; no
                // link to a phone is opened.
                case "Connect":
                    Connected = true;
                    return XPhone_ErrorCode.NoERROR_process;
                case "SetName":
                    info["Name"] = (string)request["Name"];
                    File.WriteAllText(Path.Combine(_dir, "device.json"), info.ToString());
                    return XPhone_ErrorCode.NoERROR_process;
                // The screenshot here is a blank white PNG, sized by ScreenWidth and ScreenHeight
                // from device.json (360 by 640 when either is absent), so it never shows a phone's
                // screen.
                case "Screenshot":
                    using (var image = new Bitmap((int?)info["ScreenWidth"] ?? 360, (int?)info["ScreenHeight"] ?? 640))
                    using (var stream = new MemoryStream())
                    {
                        using (var graphics = Graphics.FromImage(image))
                        {
                            graphics.Clear(Color.White);
                        }
                        image.Save(stream, ImageFormat.Png);
                        result = Convert.ToBase64String(stream.ToArray());
                    }
                    return XPhone_ErrorCode.NoERROR_process;
                case "Backup":
                    return Backup((string)request["File"], (string)request["Param"]);
                case "Restore":
                    // The phone keeps its own identity (device.json).
                    using (var zip = ZipFile.OpenRead((string)request["File"]))
                    {
                        foreach (var entry in zip.Entries.Where(e => e.Name.Length > 0 && e.FullName != "device.json"))
                        {
                            string target = Path.Combine(_dir, entry.FullName);
                            Directory.CreateDirectory(Path.GetDirectoryName(target));
                            entry.ExtractToFile(target, true);
                        }
                    }
                    return XPhone_ErrorCode.NoERROR_process;
                default:
                    return XPhone_ErrorCode.ERROR_NotSupport;
            }
        }

        private XPhone_ErrorCode Backup(string file, string param)
        {
            var files = Directory.GetFiles(_dir, "*", SearchOption.AllDirectories);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                for (int i = 0; i < files.Length; i++)
                {
                    zip.CreateEntryFromFile(files[i], files[i].Substring(_dir.Length + 1).Replace('\\', '/'));
                    ReportProgress(param, i + 1, files.Length);
                }
            }
            return XPhone_ErrorCode.NoERROR_process;
        }

        private void ReportProgress(string param, int done, int total)
        {
            if (param != null && _progress != null)
            {
                _progress.Progress(param, done, total);
            }
        }

        private static string[] Strings(JToken token)
        {
            return token == null ? new string[0] : token.Select(t => (string)t).ToArray();
        }

        #region Items
        private string StoreFile(string category)
        {
            return Path.Combine(_dir, category + ".xml");
        }

        private XDocument LoadStore(string category)
        {
            string file = StoreFile(category);
            return File.Exists(file) ? XDocument.Load(file) : null;
        }

        private XPhone_ErrorCode ItemInvoke(string op, string category, JObject request, out string result)
        {
            result = string.Empty;
            var store = LoadStore(category);
            var ids = Strings(request["IDs"]);
            switch (op)
            {
                case "List":
                    result = store == null ? string.Empty : store.ToString();
                    return XPhone_ErrorCode.NoERROR_process;
                case "Update":
                    // Each item of the document replaces the stored one with its ID; an item with
                    // no ID, or ID -1, is added under a new ID, and an ID that is not stored is not
                    // found. The stored items are returned.
                    var items = XDocument.Parse((string)request["Items"]);
                    if (store == null)
                    {
                        store = new XDocument(new XElement(items.Root.Name));
                    }
                    int next = store.Root.Elements().Select(e => int.TryParse((string)e.Attribute("ID"), out var n) ? n : 0).DefaultIfEmpty(0).Max();
                    var saved = new XElement(items.Root.Name);
                    foreach (var item in items.Root.Elements())
                    {
                        string id = (string)item.Attribute("ID");
                        bool isNew = id == null || id == "-1";
                        var old = isNew ? null : store.Root.Elements().FirstOrDefault(e => (string)e.Attribute("ID") == id);
                        if (isNew)
                        {
                            item.SetAttributeValue("ID", (++next).ToString());
                        }
                        else if (old == null)
                        {
                            return XPhone_ErrorCode.ERROR_NotFound;
                        }
                        StoreHead(item);
                        if (isNew)
                        {
                            store.Root.Add(item);
                        }
                        else
                        {
                            old.ReplaceWith(item);
                        }
                        saved.Add(item);
                    }
                    store.Save(StoreFile(category));
                    result = saved.ToString();
                    return XPhone_ErrorCode.NoERROR_process;
                case "Delete":
                    if (store == null || ids.Any(id => store.Root.Elements().All(e => (string)e.Attribute("ID") != id)))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    store.Root.Elements().Where(e => ids.Contains((string)e.Attribute("ID"))).Remove();
                    store.Save(StoreFile(category));
                    return XPhone_ErrorCode.NoERROR_process;
                // A call or a sent message here only adds an outgoing record to the category's
                // store; nothing is dialled or delivered, and a Send with a Param is reported
                // through AutoNotify with the store's result as if it had gone out.
                case "Call":
                case "Send":
                    // A call made and a message sent are stored as outgoing (type 2) items.
                    var record = new XElement("Message",
                        new XAttribute("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")), new XAttribute("MsgType", "2"), new XAttribute("Read", "1"),
                        new XElement("Phone", (string)request["Phone"]), new XElement("Content", (string)request["Content"] ?? string.Empty));
                    var added = new XDocument(new XElement("Messages", record)).ToString();
                    var code = ItemInvoke("Update", category, new JObject { ["Items"] = added }, out result);
                    string sendParam = (string)request["Param"];
                    if (op == "Send" && sendParam != null && _autoNotify != null)
                    {
                        string sent = result;
                        ThreadPool.QueueUserWorkItem(s => _autoNotify.AutoNotify(DeviceID, "MessageSend", sendParam, code, sent));
                    }
                    return code;
                default:
                    return XPhone_ErrorCode.ERROR_NotSupport;
            }
        }

        /// <summary>
        /// A contact's Head naming a file on the computer is copied in as heads/ID.png.
        /// </summary>
        private void StoreHead(XElement item)
        {
            var head = item.Element("Head");
            if (head != null && Path.IsPathRooted(head.Value) && File.Exists(head.Value))
            {
                string name = "heads/" + (string)item.Attribute("ID") + ".png";
                Directory.CreateDirectory(Path.Combine(_dir, "heads"));
                File.Copy(head.Value, Path.Combine(_dir, name), true);
                head.Value = name;
            }
        }
        #endregion

        #region Files
        private string FullPath(string category, string relative)
        {
            string root = Path.GetFullPath(Path.Combine(_dir, category));
            string full = Path.GetFullPath(Path.Combine(root, (relative ?? string.Empty).Replace('\\', '/').TrimStart('/')));
            if (!full.StartsWith(root))
            {
                throw new FileNotFoundException(relative);
            }
            return full;
        }

        private XElement Describe(string category, string full)
        {
            string root = Path.GetFullPath(Path.Combine(_dir, category));
            string relative = full.Length > root.Length ? full.Substring(root.Length + 1).Replace('\\', '/') : string.Empty;
            bool isDir = Directory.Exists(full);
            var element = new XElement("FileInfo",
                new XAttribute("ID", relative),
                new XAttribute("ShowName", Path.GetFileName(full)),
                new XAttribute("FileType", isDir ? XPhone_FileType.FileType_Directory : XPhone_FileType.FileType_File),
                new XAttribute("ModifyTime", (isDir ? Directory.GetLastWriteTime(full) : File.GetLastWriteTime(full)).ToString("yyyy-MM-dd HH:mm:ss")),
                new XElement("Path", relative));
            if (!isDir)
            {
                element.Add(new XAttribute("Size", new System.IO.FileInfo(full).Length));
            }
            return element;
        }

        private string Describe(string category, IEnumerable<string> fulls)
        {
            return new XDocument(new XElement("Files", fulls.Select(f => Describe(category, f)))).ToString();
        }

        /// <summary>
        /// An album is an existing folder below the category's own folder.
        /// </summary>
        private bool IsAlbum(string category, string full)
        {
            return Directory.Exists(full) && full != FullPath(category, string.Empty);
        }

        private XPhone_ErrorCode FileInvoke(string op, string category, JObject request, out string result)
        {
            result = string.Empty;
            Directory.CreateDirectory(Path.Combine(_dir, category));
            string album = FullPath(category, (string)request["Album"]);
            var ids = Strings(request["IDs"]);
            var files = Strings(request["Files"]);
            string param = (string)request["Param"];
            switch (op)
            {
                case "GetAlbum":
                    result = Describe(category, Directory.GetDirectories(album).OrderBy(d => d));
                    break;
                case "List":
                    if (!Directory.Exists(album))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    // Apps moved into a folder are still installed, so apps are listed from all folders.
                    var entries = category == "File"
                        ? Directory.GetDirectories(album).OrderBy(d => d).Concat(Directory.GetFiles(album).OrderBy(f => f))
                        : Directory.GetFiles(album, "*", category == "App" ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly).OrderBy(f => f);
                    result = Describe(category, entries);
                    break;
                case "Info":
                    var found = ids.Select(id => FullPath(category, id)).ToList();
                    if (found.Any(f => !File.Exists(f) && !Directory.Exists(f)))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    result = Describe(category, found);
                    break;
                case "AddAlbum":
                    string created = Path.Combine(album, (string)request["Name"]);
                    if (Directory.Exists(created))
                    {
                        return XPhone_ErrorCode.ERROR_InvalidParam;
                    }
                    Directory.CreateDirectory(created);
                    result = Describe(category, new[] { created });
                    break;
                case "DeleteAlbum":
                    if (!IsAlbum(category, album))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    Directory.Delete(album, true);
                    break;
                case "RenameAlbum":
                    if (!IsAlbum(category, album))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    string renamed = Path.Combine(Path.GetDirectoryName(album), (string)request["Name"]);
                    Directory.Move(album, renamed);
                    result = Describe(category, new[] { renamed });
                    break;
                case "Import":
                    var imported = new List<string>();
                    for (int i = 0; i < files.Length; i++)
                    {
                        string target = Path.Combine(album, Path.GetFileName(files[i]));
                        File.Copy(files[i], target, true);
                        imported.Add(target);
                        ReportProgress(param, i + 1, files.Length);
                    }
                    result = Describe(category, imported);
                    break;
                case "Export":
                    // Files names the computer's target of each ID, in order.
                    if (ids.Length != files.Length || ids.Any(id => !File.Exists(FullPath(category, id))))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    for (int i = 0; i < ids.Length; i++)
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(files[i]));
                        File.Copy(FullPath(category, ids[i]), files[i], true);
                        ReportProgress(param, i + 1, ids.Length);
                    }
                    break;
                case "Delete":
                    var doomed = ids.Select(id => FullPath(category, id)).ToList();
                    if (doomed.Any(f => !File.Exists(f) && !Directory.Exists(f)))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    foreach (var f in doomed)
                    {
                        if (Directory.Exists(f))
                        {
                            Directory.Delete(f, true);
                        }
                        else
                        {
                            File.Delete(f);
                        }
                    }
                    break;
                case "Move":
                    Directory.CreateDirectory(album);
                    var moved = new List<string>();
                    foreach (var id in ids)
                    {
                        string target = Path.Combine(album, Path.GetFileName(FullPath(category, id)));
                        File.Move(FullPath(category, id), target);
                        moved.Add(target);
                    }
                    result = Describe(category, moved);
                    break;
                // The icon is read only from res/ entries named ic_launcher*.png, taking the
                // largest by uncompressed length; no package manifest is consulted.
                case "Icon":
                    // An app package is a zip archive: its own launcher icon as base64 PNG, or
                    // nothing when it has none (or is no archive).
                    try
                    {
                        using (var zip = ZipFile.OpenRead(FullPath(category, ids.Single())))
                        {
                            var icon = zip.Entries.Where(e => e.FullName.StartsWith("res/") && e.Name.StartsWith("ic_launcher") && e.Name.EndsWith(".png")).OrderByDescending(e => e.Length).FirstOrDefault();
                            if (icon != null)
                            {
                                using (var stream = icon.Open())
                                using (var png = new MemoryStream())
                                {
                                    stream.CopyTo(png);
                                    result = Convert.ToBase64String(png.ToArray());
                                }
                            }
                        }
                    }
                    catch (InvalidDataException)
                    {
                    }
                    break;
                // Setting a ringtone or wallpaper here only writes the item's ID into device.json
                // under Ringtone or Wallpaper; nothing on a phone changes.
                case "Set":
                    // Ringtone or Wallpaper: the item is kept in device.json.
                    if (ids.Length != 1 || !File.Exists(FullPath(category, ids[0])))
                    {
                        return XPhone_ErrorCode.ERROR_NotFound;
                    }
                    var info = Info;
                    info[category == "Ringtone" ? "Ringtone" : "Wallpaper"] = ids[0];
                    File.WriteAllText(Path.Combine(_dir, "device.json"), info.ToString());
                    break;
                default:
                    return XPhone_ErrorCode.ERROR_NotSupport;
            }
            return XPhone_ErrorCode.NoERROR_process;
        }
        #endregion
    }
}
