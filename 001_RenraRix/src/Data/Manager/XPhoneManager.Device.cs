/*
 * Carries each page request to a phone and back. PostWork runs the request on a BackgroundWorker
 * and looks up the device by the page's ID. It then answers through Response<key> with the work's
 * value, a device error code, or the exception text. Invoke sends one JSON request and turns a
 * failing code into XPhoneException, which PostWork converts into an error answer. Long requests
 * register a PendingRequest under a fresh Param in a notifier's synchronized dictionary before
 * calling the device; the notifier answers when the device reports, and the handler returns
 * NoAnswer so the page is not answered twice. Devices are kept in _deviceDict while present and
 * recorded in _disconnectedDeviceDict once removed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using Newtonsoft.Json.Linq;
using RenraRix.Component.X.Controls;
using RenraRix.Data.ConfigFile;
using RenraRix.Util;
using RenraRix.Util.Extension;
using XLicenseLib;
using XPhoneLib;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix.Data.Manager
{
    /// <summary>
    /// The device round trip shared by the handlers, and the phones that come and go.
    /// </summary>
    internal partial class XPhoneManager
    {
        public static readonly XWLicense XwLicense = new XWLicense();

        /// <summary>
        /// Returned by a handler's work when the page is answered elsewhere (a notifier, or
        /// SetLastScreenImage).
        /// </summary>
        private static readonly object NoAnswer = new object();

        /// <summary>
        /// A device error, answered as the Post template answers it.
        /// </summary>
        private class XPhoneException : Exception
        {
            /// <summary>
            /// The code's name becomes the exception message, and Code is what the error answer
            /// carries as its Value.
            /// </summary>
            public XPhoneException(XPhone_ErrorCode code) : base(code.ToString())
            {
                Code = code;
            }

            public XPhone_ErrorCode Code { get; private set; }
        }

        /// <summary>
        /// A long request waiting in a notifier's ParaDict: the notifier answers the page with it.
        /// </summary>
        internal class PendingRequest
        {
            /// <summary>
            /// Key names the page function Response&lt;Key&gt;, and ID is echoed back so the page
            /// can match the answer. ToValue converts the device's text; when it is null, the text
            /// is passed on as it is.
            /// </summary>
            public string Key;
            public string ID;
            public Func<string, object> ToValue;

            public void Answer(XPhone_ErrorCode code, string result)
            {
                // Instance is read at answer time; when there is none, the answer is dropped.
                var manager = Instance;
                if (manager == null)
                {
                    return;
                }
                try
                {
                    // On success the answer is {ID, Value}. On a failing code it is {ID, Value:
                    // the code's name, Key}, the same shape PostWork gives an XPhoneException.
                    manager.XJavaScript.CallWebkit("Response" + Key, code == XPhone_ErrorCode.NoERROR_process
                        ? (object)new { ID, Value = ToValue == null ? result : ToValue(result) }
                        : new { ID, Value = code.ToString(), Key });
                }
                catch (Exception ex)
                {
                    // If ToValue throws, for example on XML that does not parse, the error is
                    // logged and the exception message is answered instead.
                    Log.E(ex);
                    manager.XJavaScript.CallWebkit("Response" + Key, new { ID, Value = ex.Message, Key });
                }
            }

            public void Progress(int done, int total)
            {
                var manager = Instance;
                if (manager != null)
                {
                    // The percentage uses integer division: 3 of 8 gives 300 / 8 = 37. A total of
                    // 0 reports 100 instead of dividing by zero.
                    manager.XJavaScript.CallWebkit("Response" + Key, new { ID, Progress = total == 0 ? 100 : done * 100 / total });
                }
            }
        }

        private void Answer(string key, object result)
        {
            // Every answer goes to the page function named Response plus the request key.
            XJavaScript.CallWebkit("Response" + key, result);
        }

        /// <summary>
        /// Runs work on a BackgroundWorker like Post; with a device ID, only for a device in
        /// _deviceDict. work returns the Value of the answer, or NoAnswer.
        /// </summary>
        private void PostWork(string key, JToken joValue, bool needDevice, Func<IXPhoneDevice, JToken, object> work)
        {
            // A device request without an ID is answered at once with a status-0 error, and no
            // worker is started.
            if (needDevice && (joValue == null || joValue["ID"] == null))
            {
                Answer(key, new ReturnErrorFormat<string>("参数错误(无ID)。"));
                return;
            }
            // The ID is read on the calling thread and echoed in every answer; it is null for
            // local work that has none.
            string id = joValue == null ? null : Convert.ToString(joValue["ID"]);
            BackgroundWorker task = new BackgroundWorker();
            task.DoWork += (sender, args) =>
            {
                IXPhoneDevice device = null;
                // When the lookup yields no IXPhoneDevice, the answer is an error message as Value
                // and work is not run.
                if (needDevice && (device = _deviceDict[id] as IXPhoneDevice) == null)
                {
                    args.Result = new { ID = id, Value = "ID不存在。" };
                    return;
                }
                try
                {
                    // PostLocal may pass a null joValue, so work receives an empty JObject
                    // instead.
                    object value = work(device, joValue ?? new JObject());
                    // Returning NoAnswer sets no result, so the completed handler sends nothing.
                    args.Result = value == NoAnswer ? null : new { ID = id, Value = value };
                }
                catch (XPhoneException ex)
                {
                    // Device errors stay on the result path and carry the key. Any other exception
                    // ends DoWork and arrives in args.Error.
                    args.Result = new { ID = id, Value = ex.Code.ToString(), Key = key };
                }
            };
            task.RunWorkerCompleted += (sender, args) =>
            {
                if (args.Error != null)
                {
                    // The full exception text is flattened onto one line by replacing newlines
                    // with commas, and is then logged.
                    Answer(key, new { ID = id, Value = args.Error.ToString().Replace(Environment.NewLine, ", ") });
                    Log.E(args.Error);
                }
                else if (args.Result != null)
                {
                    Answer(key, args.Result);
                }
            };
            task.RunWorkerAsync(joValue);
        }

        private void PostDevice(string key, JToken joValue, Func<IXPhoneDevice, JToken, object> work)
        {
            PostWork(key, joValue, true, work);
        }

        private void PostLocal(string key, JToken joValue, Func<JToken, object> work)
        {
            // Local work ignores the device argument, which PostWork leaves null when needDevice
            // is false.
            PostWork(key, joValue, false, (device, value) => work(value));
        }

        /// <summary>
        /// Runs on the main window's thread and returns what it returns.
        /// </summary>
        private T OnForm<T>(Func<T> func)
        {
            return (T)_formMain.InvokeIfRequired(func);
        }

        /// <summary>
        /// One device request; a failing code throws XPhoneException.
        /// </summary>
        private static string Invoke(IXPhoneDevice device, object request)
        {
            string result;
            // The request object is serialized to JSON; anonymous objects, JObjects and the page's
            // own token all pass through here.
            XPhone_ErrorCode code = device.DeviceInvoke(request.ToJson(), out result);
            if (code != XPhone_ErrorCode.NoERROR_process)
            {
                throw new XPhoneException(code);
            }
            return result;
        }

        /// <summary>
        /// A list request answered through the info notifier.
        /// </summary>
        private object InvokeList(IXPhoneDevice device, string key, JToken joValue, JObject request, Func<string, object> toValue)
        {
            string param = GetStringParameter();
            // The device reports the list under this Param, which is how XPhoneNotifierInfo finds
            // the pending request. Setting request["Param"] is why callers pass a JObject.
            XPhoneInfoNotifierParaDict[param] = new PendingRequest { Key = key, ID = Convert.ToString(joValue["ID"]), ToValue = toValue };
            request["Param"] = param;
            try
            {
                Invoke(device, request);
            }
            catch
            {
                XPhoneInfoNotifierParaDict.Remove(param);
                throw;
            }
            return NoAnswer;
        }

        /// <summary>
        /// A transfer: the progress notifier reports to the page while it runs.
        /// </summary>
        private string InvokeTransfer(IXPhoneDevice device, string key, JToken joValue, JObject request)
        {
            string param = GetStringParameter();
            // This entry has no ToValue because it only forwards progress to the page while Invoke
            // runs.
            XPhoneProgressNotifierParaDict[param] = new PendingRequest { Key = key, ID = Convert.ToString(joValue["ID"]) };
            request["Param"] = param;
            try
            {
                return Invoke(device, request);
            }
            finally
            {
                // Invoke returns when the transfer ends, and the entry is removed on success or
                // failure; later progress for this Param is ignored.
                XPhoneProgressNotifierParaDict.Remove(param);
            }
        }

        private static T FromXml<T>(string xml, string root = null) where T : class
        {
            // Null or empty text gives null rather than a serializer error; malformed text makes
            // XmlSerializer throw InvalidOperationException.
            if (string.IsNullOrEmpty(xml))
            {
                return null;
            }
            // A root name overrides the root element XmlSerializer expects, as a bare array such
            // as ContactGroupInfo[] needs.
            var serializer = root == null ? new XmlSerializer(typeof(T)) : new XmlSerializer(typeof(T), new XmlRootAttribute(root));
            using (var reader = new StringReader(xml))
            {
                return (T)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Declares UTF-8, the encoding the text is written to files in.
        /// </summary>
        private class Utf8StringWriter : StringWriter
        {
            public override Encoding Encoding
            {
                get { return Encoding.UTF8; }
            }
        }

        private static string ToXml(object document, string root = null)
        {
            // Writing uses the same root override, so a document written here reads back through
            // FromXml with the same root.
            var serializer = root == null ? new XmlSerializer(document.GetType()) : new XmlSerializer(document.GetType(), new XmlRootAttribute(root));
            using (var writer = new Utf8StringWriter())
            {
                serializer.Serialize(writer, document);
                return writer.ToString();
            }
        }

        private static string[] Strings(JToken token)
        {
            // Example: ["1","2"] gives {"1","2"}, a single value 5 gives {"5"}, and a missing
            // token gives an empty array.
            return token == null ? new string[0] : token.Type == JTokenType.Array ? token.Select(t => Convert.ToString(t)).ToArray() : new[] { Convert.ToString(token) };
        }

        private static JToken DeviceInfo(IXPhoneDevice device)
        {
            string info;
            device.GetDeviceInfo(0, out info);
            // The info text is parsed into a JToken so it can be indexed, as PhoneBackup does with
            // Name.
            return info.ToJToken();
        }

        #region Device found and removed
        private void SendFoundDeviceNotify(IXPhoneDevice device)
        {
            XJavaScript.CallWebkit("ResponseFoundDevice", new { ID = device.DeviceID, Value = DeviceInfo(device) });
        }

        /// <summary>
        /// The device gets the notifiers and is kept under its ID.
        /// </summary>
        private void PostAddDevice(IXPhoneDevice device)
        {
            // The notifiers are registered before the device is stored, so they are in place
            // before any handler can find the device.
            device.RegisterCallback(_xPhoneAutoNotify, _xPhoneProgressNotifier, _xPhoneInfoNotifier);
            _disconnectedDeviceDict.Remove(device.DeviceID);
            // A returning device leaves the disconnected list, and the same ID replaces any older
            // entry.
            _deviceDict[device.DeviceID] = device;
            XJavaScript.CallWebkit("ResponseAddDevice", new { ID = device.DeviceID, Value = DeviceInfo(device) });
        }

        private void SendDeleteDevice(IXPhoneDevice device)
        {
            _deviceDict.Remove(device.DeviceID);
            // The time of removal is kept under the ID until PostAddDevice sees that device again.
            _disconnectedDeviceDict[device.DeviceID] = DateTime.Now;
            XJavaScript.CallWebkit("ResponseDeleteDevice", new { ID = device.DeviceID });
        }
        #endregion

        #region Phone
        private void PostResponsePhoneConnect(JToken joValue)
        {
            // The answer is true when the device returned any text; a failing code throws.
            PostDevice("PhoneConnect", joValue, (device, v) => Invoke(device, new { Op = "Connect" }) != null);
        }

        private void PostResponsePhoneDisConnect(JToken joValue)
        {
            PostDevice("PhoneDisConnect", joValue, (device, v) =>
            {
                // DisConnectDevice reports only a code, which is checked here the same way Invoke
                // checks it.
                XPhone_ErrorCode code = device.DisConnectDevice();
                if (code != XPhone_ErrorCode.NoERROR_process)
                {
                    throw new XPhoneException(code);
                }
                return true;
            });
        }

        private void PostResponsePhoneGetDeviceInfo(JToken joValue)
        {
            PostDevice("PhoneGetDeviceInfo", joValue, (device, v) => DeviceInfo(device));
        }

        private void PostResponsePhoneSetDeviceName(JToken joValue)
        {
            PostDevice("PhoneSetDeviceName", joValue, (device, v) => Invoke(device, new { Op = "SetName", Name = Convert.ToString(v["Name"]) }) != null);
        }

        /// <summary>
        /// The page's request goes to the device as it is.
        /// </summary>
        private void PostResponsePhoneDeviceInvoke(JToken joValue)
        {
            // The forwarded JSON still holds the page's ID field along with the rest of the
            // request.
            PostDevice("PhoneDeviceInvoke", joValue, (device, v) => Invoke(device, v));
        }

        private void PostResponseUtilMonitorInvoke(JToken joValue)
        {
            PostLocal("UtilMonitorInvoke", joValue, v =>
            {
                string result;
                XPhone_ErrorCode code = XPhoneMonitor.MonitorInvoke(v.ToJson(), out result);
                // Unlike the device handlers, a failing monitor code is answered as an ordinary
                // Value holding the code's name, without Key.
                return code == XPhone_ErrorCode.NoERROR_process ? result : code.ToString();
            });
        }

        /// <summary>
        /// Connects the phone that shows the code; the answer is its ID.
        /// </summary>
        private void PostResponseUtilVCodeConnect(JToken joValue)
        {
            PostLocal("UtilVCodeConnect", joValue, v =>
            {
                string result;
                // Here a failing code throws, so the answer carries Key like the other device
                // errors.
                XPhone_ErrorCode code = XPhoneMonitor.MonitorInvoke(new { Key = "VCodeConnect", Value = Convert.ToString(v["Code"]) }.ToJson(), out result);
                if (code != XPhone_ErrorCode.NoERROR_process)
                {
                    throw new XPhoneException(code);
                }
                return result;
            });
        }

        /// <summary>
        /// The whole phone into a backup file of the backup folder, kept in the backups list.
        /// </summary>
        private void PostResponsePhoneBackup(JToken joValue)
        {
            PostDevice("PhoneBackup", joValue, (device, v) =>
            {
                string name = Convert.ToString(DeviceInfo(device)["Name"]);
                // The file name is the device's Name and the current time as yyyyMMdd-HHmmss plus
                // the backup extension, in the backup folder; GetValidPath picks a free path.
                string file = Program.AppSettings.BackupDir.GetValidPath(string.Format("{0} {1:yyyyMMdd-HHmmss}", name, DateTime.Now), XAssociation.BackupExtension);
                // InvokeTransfer blocks until the backup ends and throws on a failing code, so the
                // file is added to the list only after a successful backup.
                InvokeTransfer(device, "PhoneBackup", v, new JObject { ["Op"] = "Backup", ["File"] = file });
                var backups = new XBackups();
                // The list is reloaded before adding, so entries saved since it was last read are
                // kept.
                backups.Load();
                backups.Add(file);
                backups.Save();
                return file;
            });
        }

        /// <summary>
        /// Only a backup of the backups list can be restored.
        /// </summary>
        private void PostResponsePhoneRestore(JToken joValue)
        {
            PostDevice("PhoneRestore", joValue, (device, v) =>
            {
                string file = Convert.ToString(v["Path"]);
                var backups = new XBackups();
                backups.Load();
                // Paths are compared case-insensitively; a path that is not in the list gets
                // ERROR_NotFound before the device is called.
                if (!backups.PathList.Contains(file, StringComparer.OrdinalIgnoreCase))
                {
                    throw new XPhoneException(XPhone_ErrorCode.ERROR_NotFound);
                }
                InvokeTransfer(device, "PhoneRestore", v, new JObject { ["Op"] = "Restore", ["File"] = file });
                return file;
            });
        }
        #endregion

        #region Screen
        private Image Screenshot(IXPhoneDevice device)
        {
            using (var stream = new MemoryStream(Convert.FromBase64String(Invoke(device, new { Op = "Screenshot" }))))
            {
                // The device answers with Base64 image data. Image.FromStream needs its stream for
                // as long as the image lives, so the image is copied into a Bitmap before the
                // stream is disposed.
                return new Bitmap(Image.FromStream(stream));
            }
        }

        private void PostResponsePhoneRefreshScreen(JToken joValue)
        {
            PostDevice("PhoneRefreshScreen", joValue, (device, v) =>
            {
                using (var image = Screenshot(device))
                {
                    // SetLastScreenImage receives the page's ID and answers the page itself, and
                    // the using disposes the fetched image once that call returns. The handler
                    // then returns NoAnswer so PostWork does not answer a second time.
                    SetLastScreenImage(Convert.ToString(v["ID"]), image);
                }
                return NoAnswer;
            });
        }

        /// <summary>
        /// The last screen image, or an error answer when there is none yet.
        /// </summary>
        private Image LastScreenImage()
        {
            if (_lastScreenImage == null)
            {
                throw new XPhoneException(XPhone_ErrorCode.ERROR_NotFound);
            }
            return _lastScreenImage;
        }

        private string SaveScreen(Image image, string file)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            // The image is always encoded as PNG, whatever extension the path has.
            image.Save(file, ImageFormat.Png);
            return file;
        }

        private string ScreenFileName()
        {
            // Names the file Screenshot plus the time as yyyyMMdd-HHmmss with .png, in the
            // screenshot folder; GetValidPath chooses a free path.
            return Program.AppSettings.ScreenshotDir.GetValidPath(string.Format("Screenshot {0:yyyyMMdd-HHmmss}", DateTime.Now), ".png");
        }

        private void PostResponsePhoneScreenToClipboard(JToken joValue)
        {
            PostDevice("PhoneScreenToClipboard", joValue, (device, v) =>
            {
                var image = LastScreenImage();
                // The clipboard needs an STA thread, which the worker thread is not, so the copy
                // runs on the main window's thread.
                return OnForm(() =>
                {
                    Clipboard.SetImage(image);
                    return true;
                });
            });
        }

        private void PostResponsePhoneScreenToDirectory(JToken joValue)
        {
            PostDevice("PhoneScreenToDirectory", joValue, (device, v) => SaveScreen(LastScreenImage(), ScreenFileName()));
        }

        private void PostResponsePhoneScreenToFile(JToken joValue)
        {
            // Path is taken from the page as it is; its folder is created if needed.
            PostDevice("PhoneScreenToFile", joValue, (device, v) => SaveScreen(LastScreenImage(), Convert.ToString(v["Path"])));
        }

        /// <summary>
        /// Shows the last screen image on the whole screen; a click closes it.
        /// </summary>
        private void PostResponsePhoneScreenToFullScreen(JToken joValue)
        {
            PostDevice("PhoneScreenToFullScreen", joValue, (device, v) =>
            {
                // The full-screen window gets its own copy of the bitmap, separate from
                // _lastScreenImage.
                var image = new Bitmap(LastScreenImage());
                return OnForm(() =>
                {
                    // The form is built on the main window's thread and shown owned by it, without
                    // a taskbar button.
                    var form = new Form { BackColor = Color.Black, ShowInTaskbar = false };
                    var picture = new PictureBoxEx { Dock = DockStyle.Fill, Image = image, SizeMode = PictureBoxSizeMode.Zoom };
                    picture.Click += (sender, args) => form.Close();
                    form.Controls.Add(picture);
                    form.Show(_formMain);
                    form.FullScreen(false);
                    return true;
                });
            });
        }

        /// <summary>
        /// A screenshot of the phone saved in the screenshot folder.
        /// </summary>
        private void PostResponsePhotoMirrorScreenShot(JToken joValue)
        {
            PostDevice("MirrorScreenShot", joValue, (device, v) =>
            {
                // Unlike the other screen handlers, this one takes a fresh screenshot instead of
                // using the last image, and answers under MirrorScreenShot with the saved path.
                using (var image = Screenshot(device))
                {
                    return SaveScreen(image, ScreenFileName());
                }
            });
        }

        private void PostResponsePhoneSetWallpaper(JToken joValue)
        {
            // The Items are sent as IDs under the Photo category with Op Set.
            PostDevice("PhoneSetWallpaper", joValue, (device, v) => Invoke(device, new { Op = "Set", Category = "Photo", IDs = Strings(v["Items"]) }) != null);
        }
        #endregion
    }

    /// <summary>
    /// Answers list requests with the device's list.
    /// </summary>
    internal class XPhoneNotifierInfo : IGetInfoListCallback
    {
        /// <summary>
        /// The dictionary is synchronized because requests are added from worker threads while the
        /// device's callbacks read and remove them.
        /// </summary>
        public readonly Hashtable ParaDict = Hashtable.Synchronized(new Hashtable());

        public void InfoList(string param, XPhone_ErrorCode result, string xml)
        {
            var request = ParaDict[param] as XPhoneManager.PendingRequest;
            if (request != null)
            {
                // The entry is removed before answering, so each request is answered once even if
                // the device reports the same Param again.
                ParaDict.Remove(param);
                request.Answer(result, xml);
            }
        }
    }

    /// <summary>
    /// Reports the progress of transfers to the page.
    /// </summary>
    internal class XPhoneNotifierProgress : IProgressCallback
    {
        public readonly Hashtable ParaDict = Hashtable.Synchronized(new Hashtable());

        public void Progress(string param, int done, int total)
        {
            // Progress entries are not removed here; InvokeTransfer removes them when the transfer
            // ends, and an unknown Param is ignored.
            var request = ParaDict[param] as XPhoneManager.PendingRequest;
            if (request != null)
            {
                request.Progress(done, total);
            }
        }
    }

    /// <summary>
    /// Answers a sent message with what the device reports.
    /// </summary>
    internal class XPhoneNotifyAuto : IXPhoneAutoNotify
    {
        public readonly Hashtable ParaDict = Hashtable.Synchronized(new Hashtable());

        public void AutoNotify(string deviceId, string key, string param, XPhone_ErrorCode result, string value)
        {
            // Requests are matched by Param only; deviceId and key are not consulted. As in
            // XPhoneNotifierInfo, the entry is removed before the page is answered.
            var request = ParaDict[param] as XPhoneManager.PendingRequest;
            if (request != null)
            {
                ParaDict.Remove(param);
                request.Answer(result, value);
            }
        }
    }

    /// <summary>
    /// Passes the monitor's news to the page as Monitor&lt;key&gt;(value).
    /// </summary>
    internal class XPhoneNotifyMonitor : IXPhoneMonitorEvent
    {
        public void MonitorEvent(string key, string value)
        {
            // Each event goes to the page function Monitor plus the key, with the value as JSON;
            // events are dropped while there is no manager.
            var manager = XPhoneManager.Instance;
            if (manager != null)
            {
                manager.XJavaScript.CallWebkit("Monitor" + key, value);
            }
        }
    }
}
